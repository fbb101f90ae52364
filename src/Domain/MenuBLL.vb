Imports Datamate.Mediware.CAS.Core

Namespace Datamate.Mediware.CAS.Domain
    Public Class MenuBLL
        'The menu rights (CMENU_UNIQUEID) that the user holds in a module.
        Public Function GetUserMenuData(ByVal HoCode As String, ByVal UserCode As String, ByVal UserName As String, ByVal ModuleCode As String, ByVal MenuType As String, ByVal ParentMenu As String) As DataTable
            ' Returns one row per right held. An empty table means the user holds none of that
            ' menu type in the module, with ho_code also having to match.
            Return DataHelper.GetDataTable("SELECT cmenu_uniqueid FROM user_menu_rights WHERE ho_code = @p0 AND user_code = @p1 AND module_code = @p2 AND menu_type = @p3",
                HoCode, UserCode, ModuleCode, MenuType)
        End Function
    End Class
End Namespace
