Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PatientFileBLL

        Public Function GetScannedFilePath(ByVal ptNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
