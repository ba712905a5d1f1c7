' Reads a hospital's portal settings joined to the user named by its default portal user code.
Namespace Cylaza.Sysatro.CAS.Domain

    Public Class PortalUserBLL

        ' The hospital's default portal user.
        Public Function GetPortalSettings(ByVal hoCode As String) As DataTable
            ' Inner join: a default code with no users row yields no rows.
            Return Core.DataAccess.GetDataTable("SELECT u.USC_NAME, p.PSC_DEFPORTALUSCODE FROM portal_settings p" &
                " JOIN users u ON u.USC_CODE = p.PSC_DEFPORTALUSCODE WHERE p.MH_CODE = @p0", hoCode)
        End Function

    End Class

End Namespace
