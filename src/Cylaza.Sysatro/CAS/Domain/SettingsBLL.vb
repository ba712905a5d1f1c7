' Loads the signed-in hospital's settings and one doctor's settings into DTOs, taking the first
' row found and keeping the defaults when there is none. GetHospitalSettings gets its hospital
' code from the session through SessionHoCode. Y/N columns count as True only for exactly "Y".
Namespace Cylaza.Sysatro.CAS.Domain

    Public Class SettingsBLL

        ' The signed-in hospital's code, "" outside a session.
        Friend Shared Function SessionHoCode() As String
            Dim ctx As System.Web.HttpContext = System.Web.HttpContext.Current
            If ctx Is Nothing OrElse ctx.Session Is Nothing Then Return ""
            ' Appending "" turns a missing session value into "" instead of Nothing.
            Return ctx.Session("HoCode") & ""
        End Function

        ' The settings of the signed-in hospital (Session HoCode); dDsAccessFrom is Date.MinValue when unset.
        Public Function GetHospitalSettings() As HospitalSettingsDto
            ' These defaults cover the no-row case; the two booleans stay False.
            Dim oDto As New HospitalSettingsDto With {.dDsAccessFrom = Date.MinValue, .DrQualificationNewline = "", .WebImagePath = ""}
            Dim dt As DataTable = Core.DataAccess.GetDataTable("SELECT MHD_DSACCESSFROM, MHC_DRQUALNEWLINE, MHC_LOADHOSPHEADINDS," &
                " MHC_DSAPPRDATEASDISDATE, MHC_WEBIMAGEPATH FROM hospital WHERE MH_CODE = @p0", SessionHoCode())
            If dt.Rows.Count > 0 Then
                Dim dr As DataRow = dt.Rows(0)
                ' Only the date needs a null check, since ToString on DBNull already gives "" for
                ' the other columns.
                If Not IsDBNull(dr("MHD_DSACCESSFROM")) Then oDto.dDsAccessFrom = CDate(dr("MHD_DSACCESSFROM"))
                oDto.DrQualificationNewline = dr("MHC_DRQUALNEWLINE").ToString()
                oDto.LoadHospitalHeadInDS = dr("MHC_LOADHOSPHEADINDS").ToString() = "Y"
                oDto.DsApprDateInstDisDate = dr("MHC_DSAPPRDATEASDISDATE").ToString() = "Y"
                oDto.WebImagePath = dr("MHC_WEBIMAGEPATH").ToString()
            End If
            Return oDto
        End Function

        ''' <summary>
        ''' Settings of one doctor: DirectOPDNumber is "" and EnableTextSelection is False when the
        ''' doctor has no row.
        ''' </summary>
        Public Function GetDoctorSettings(ByVal doCode As String) As DoctorSettingsDto
            Dim oDto As New DoctorSettingsDto With {.DirectOPDNumber = ""}
            Dim dt As DataTable = Core.DataAccess.GetDataTable("SELECT DRC_DIRECTOPDNUMBER, DRC_ENABLETEXTSELECTION FROM doctor_settings WHERE DO_CODE = @p0", doCode)
            If dt.Rows.Count > 0 Then
                oDto.DirectOPDNumber = dt.Rows(0)("DRC_DIRECTOPDNUMBER").ToString()
                oDto.EnableTextSelection = dt.Rows(0)("DRC_ENABLETEXTSELECTION").ToString() = "Y"
            End If
            Return oDto
        End Function

    End Class

End Namespace
