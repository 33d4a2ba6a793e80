Namespace Cylaza.Mediware.CAS.Core

    Public Class MenuBLL

        ''' <summary>
        ''' The menu rows granted to the user at the hospital, of the module, status and menu type asked,
        ''' ordered by menu group so that each group's rows come together.
        ''' </summary>
        Public Function GetUserMenuData(ByVal hoCode As String, ByVal userCode As String, ByVal userName As String,
                                        ByVal moduleCode As String, ByVal status As String, ByVal menuType As String) As DataTable
            Return Database.Fill("SELECT m.MenuId, m.MenuName, m.MenuUrl, m.MENUGROUP, m.CMENU_UNIQUEID FROM Menu m" &
                                 " JOIN UserMenu u ON u.MenuId = m.MenuId" &
                                 " WHERE u.HoCode = @p0 AND u.UserCode = @p1 AND m.ModuleCode = @p2 AND m.MenuStatus = @p3 AND m.MenuType = @p4" &
                                 " ORDER BY m.MENUGROUP, m.MenuId", hoCode, userCode, moduleCode, status, menuType)
        End Function

    End Class

End Namespace
