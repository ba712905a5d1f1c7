Namespace Cylaza.Sysatro.CAS.Core

    Public Class Criteria

        Public Sub Add(ByVal field As String, ByVal op As String, ByVal value As String, ByVal x As String)
            Throw New NotImplementedException()
        End Sub

        Public Sub Clear()
            Throw New NotImplementedException()
        End Sub

    End Class

End Namespace
