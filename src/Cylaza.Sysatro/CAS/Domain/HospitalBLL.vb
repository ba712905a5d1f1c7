Namespace Cylaza.Sysatro.CAS.Domain

    Public Class HospitalBLL

        ' The hospital/clinic master: the hospital of mhCode when given; otherwise every row, the
        ' signed-in hospital (Session HoCode) first, then hospitals before clinics. The criteria (empty at
        ' the only call) is not read.
        Public Function RetrieveAsDt(Optional ByVal criteria As Core.Criteria = Nothing, Optional ByVal mhCode As String = "") As DataTable
            Dim args As New List(Of Object)
            Dim sql As String = "SELECT MHC_DESC AS HospitalName, MHC_ADDRESS1 AS HospitalAddress1, MHC_ADDRESS2 AS HospitalAddress2," &
                " MHC_ADDRESS3 AS HospitalAddress3, MHC_ADDRESS4 AS HospitalAddress4, MHC_PHONE AS HospitalPhone, MHC_EMAIL AS HospitalEmail" &
                " FROM hospital WHERE 1 = 1"
            If mhCode <> "" Then
                sql &= " AND MH_CODE = @p" & args.Count
                args.Add(mhCode)
            End If
            sql &= " ORDER BY MH_CODE = @p" & args.Count & " DESC, MHC_TYPE = 'C', MH_CODE"
            args.Add(SettingsBLL.SessionHoCode())
            Return Core.DataAccess.GetDataTable(sql, args.ToArray())
        End Function

    End Class

End Namespace
