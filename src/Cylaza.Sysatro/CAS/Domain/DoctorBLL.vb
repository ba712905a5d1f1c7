Namespace Cylaza.Sysatro.CAS.Domain

    Public Class DoctorBLL

        ''' <summary>
        ''' Maps criteria field names to qualified columns, ignoring case, so "docode" also maps.
        ''' Any other field name makes the dictionary indexer in Criteria.ToSql throw
        ''' KeyNotFoundException.
        ''' </summary>
        Private Shared ReadOnly CriteriaColumns As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {{"DoCode", "d.DO_CODE"}}

        ' Doctors with their department's summary heading and description; mhCode, when given,
        ' keeps the doctors of that hospital/clinic.
        Public Function RetrieveAsDt(ByVal criteria As Core.Criteria, ByVal mhCode As String) As DataTable
            Dim args As New List(Of Object)
            ' "WHERE 1 = 1" lets each optional condition be appended with a leading AND.
            Dim sql As String = "SELECT d.DOC_NAME AS docname, d.DOC_QUAL AS DocQualification, d.DT_CODE," &
                " p.DPC_HEADDISSUMMPRINT AS dpc_HeadDisSummprint, p.DPC_DESC" &
                " FROM doctor d LEFT JOIN department p ON p.DP_CODE = d.DP_CODE WHERE 1 = 1"
            If criteria IsNot Nothing Then sql &= criteria.ToSql(CriteriaColumns, args)
            ' In VB a Nothing string equals "", so both Nothing and "" skip the hospital filter.
            If mhCode <> "" Then
                ' The placeholder is numbered by args.Count so it follows any placeholders the
                ' criteria used. For example, one criterion takes @p0, so mhCode becomes @p1.
                sql &= " AND d.MH_CODE = @p" & args.Count
                args.Add(mhCode)
            End If
            Return Core.DataAccess.GetDataTable(sql & " ORDER BY d.DO_CODE", args.ToArray())
        End Function

        ''' <summary>
        ''' The LEFT JOIN keeps a doctor who has no speciality; spc_desc is then null.
        ''' </summary>
        Public Function GetDoctorInfo(ByVal doCode As String) As DataTable
            Return Core.DataAccess.GetDataTable("SELECT d.DOC_NAME AS Doc_Name, s.SPC_DESC AS spc_desc" &
                " FROM doctor d LEFT JOIN speciality s ON s.SP_CODE = d.SP_CODE WHERE d.DO_CODE = @p0", doCode)
        End Function

        ' The signature image bytes (sig).
        Public Function GetDoctorSignature(ByVal doCode As String) As DataTable
            Return Core.DataAccess.GetDataTable("SELECT DOC_SIG AS sig FROM doctor WHERE DO_CODE = @p0", doCode)
        End Function

    End Class

End Namespace
