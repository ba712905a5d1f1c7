Namespace Cylaza.Sysatro.CAS.Domain

    Public Class MenuBLL

        ' The user's menu rights (CMENU_UNIQUEID) in the hospital for the module and menu type.
        Public Function GetUserMenuData(ByVal hoCode As String, ByVal userCode As String, ByVal userName As String, ByVal moduleCode As String, ByVal menuType As String, ByVal menuUniqueId As String) As DataTable
            Return Core.DataAccess.GetDataTable("SELECT m.CMENU_UNIQUEID FROM user_menu u JOIN menu m ON m.CMENU_UNIQUEID = u.CMENU_UNIQUEID" &
                " WHERE u.MH_CODE = @p0 AND u.USC_CODE = @p1 AND m.CMENU_MODULE = @p2 AND m.CMENU_TYPE = @p3", hoCode, userCode, moduleCode, menuType)
        End Function

    End Class

End Namespace
