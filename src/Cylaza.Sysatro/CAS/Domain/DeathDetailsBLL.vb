Namespace Cylaza.Sysatro.CAS.Domain

    Public Class DeathDetailsBLL

        Public Function GetDeathDetail(ByVal ptNo As String, ByVal ipNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
