Imports System.Data

Namespace Cylaza.Mediware.CAS.Core
    Public Class MenuBLL
        ''' <summary>
        ''' The menus of a module and menu type that the user has a right to in the hospital (column CMENU_UNIQUEID).
        ''' </summary>
        Public Function GetUserMenuData(ByVal sHoCode As String, ByVal sUserCode As String, ByVal sUserName As String,
                                        ByVal sModule As String, ByVal sMenuType As String, ByVal sMenuId As String) As DataTable
            Return GetDataTable("SELECT cmenu_uniqueid AS ""CMENU_UNIQUEID"" FROM usermenu WHERE ho_code = @ho AND usr_code = @usr" &
                                " AND cmenu_module = @module AND cmenu_type = @type",
                                "ho", sHoCode, "usr", sUserCode, "module", sModule, "type", sMenuType)
        End Function
    End Class
End Namespace
