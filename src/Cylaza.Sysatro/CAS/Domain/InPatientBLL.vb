Namespace Cylaza.Sysatro.CAS.Domain

    Public Class InPatientBLL

        Public Function GetInPatientInfo(ByVal ipNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPatientAdmissonsList(ByVal ptNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetSurgeryDate(ByVal inPatientId As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
