Namespace Cylaza.Sysatro.CAS.Domain

    Public Class IPConsultBLL

        Public Function GetIPConsultation(ByVal ipNo As String, ByVal ptNo As String, ByVal doCode As String, ByVal currentDate As Date, ByVal a As String, ByVal b As String, ByVal c As Date) As IPConsultDto
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
