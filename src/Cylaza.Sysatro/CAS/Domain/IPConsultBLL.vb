Namespace Cylaza.Sysatro.CAS.Domain

    Public Class IPConsultBLL

        ' The doctor's in-patient consultation of the admission as of currentDate (the newest one not after
        ' it): its OpnKey (0 when there is none) and the other diagnosis, advice and investigation texts
        ' ("" when not written). cvSlno, trSlno and fromDate (the caller passes "", "" and a blank date) have no effect.
        Public Function GetIPConsultation(ByVal ipNo As String, ByVal ptNo As String, ByVal doCode As String, ByVal currentDate As Date, ByVal cvSlno As String, ByVal trSlno As String, ByVal fromDate As Date) As IPConsultDto
            Dim oDto As New IPConsultDto
            Dim dt As DataTable = Core.DataAccess.GetDataTable("SELECT opn_key, ipc_othrdiagnosis, ipc_othradvice, ipc_othrinvestigation FROM consultation" &
                                                               " WHERE ip_no = @p0 AND pt_no = @p1 AND do_code = @p2 AND vsd_date <= @p3" &
                                                               " ORDER BY vsd_date DESC, opn_key DESC LIMIT 1", ipNo, ptNo, doCode, currentDate)
            oDto.IPOthrDiagnosis = ""
            oDto.IPOthrAdvice = ""
            oDto.IPOthrInvestigation = ""
            If dt.Rows.Count > 0 Then
                oDto.OpnKey = CLng(dt.Rows(0)("opn_key"))
                oDto.IPOthrDiagnosis = Convert.ToString(dt.Rows(0)("ipc_othrdiagnosis"))
                oDto.IPOthrAdvice = Convert.ToString(dt.Rows(0)("ipc_othradvice"))
                oDto.IPOthrInvestigation = Convert.ToString(dt.Rows(0)("ipc_othrinvestigation"))
            End If
            Return oDto
        End Function

    End Class

End Namespace
