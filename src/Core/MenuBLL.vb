Namespace Cylaza.Sysatro.CAS.Core
    Public Class MenuBLL
        ''' <summary>The menu rights (column CMENU_UNIQUEID) of a user in a hospital and module, of one menu type.</summary>
        Public Function GetUserMenuData(ByVal hoCode As String, ByVal userCode As String, ByVal userName As String, ByVal cModule As String, ByVal menuType As String, ByVal parentMenu As String) As DataTable
            Return Db.Table("SELECT cmenu_uniqueid AS ""CMENU_UNIQUEID"" FROM user_menu WHERE ho_code = @p0 AND user_code = @p1 AND cmodule = @p2 AND cmenu_type = @p3 ORDER BY cmenu_uniqueid",
                            hoCode, userCode, cModule, menuType)
        End Function
    End Class
End Namespace
