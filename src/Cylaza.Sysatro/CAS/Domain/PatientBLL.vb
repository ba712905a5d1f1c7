Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PatientBLL

        ' Patients matching the caller's SQL condition (the WHERE of the query, as given).
        Public Function GetPatientList(ByVal condition As String) As DataTable
            Return Core.DataAccess.GetDataTable("SELECT PT_NO FROM patient WHERE " & condition)
        End Function

    End Class

End Namespace
