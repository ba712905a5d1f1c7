Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PatientBLL

        Public Function GetPatientList(ByVal condition As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
