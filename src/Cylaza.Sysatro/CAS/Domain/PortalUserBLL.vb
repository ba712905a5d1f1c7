Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PortalUserBLL

        Public Function GetPortalSettings(ByVal hoCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
