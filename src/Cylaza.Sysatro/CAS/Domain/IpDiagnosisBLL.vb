Namespace Cylaza.Sysatro.CAS.Domain

    Public Class IpDiagnosisBLL

        Public Function LoadDiagnosis(ByVal ptNo As String, ByVal opnKey As Object, ByVal x As Object, ByVal doCode As String, ByVal a As String, ByVal b As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
