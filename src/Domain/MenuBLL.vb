Namespace Cylaza.Mediware.CAS.Domain

    Public Class MenuBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' The menus of the module (ModuleCode) and type (MenuType) that the user (UserCode, signed in as
        ''' UserName) holds in the hospital HoCode; ParentId narrows them to one parent menu where given.
        ''' </summary>
        Public Function GetUserMenuData(ByVal HoCode As String, ByVal UserCode As String, ByVal UserName As String, ByVal ModuleCode As String, ByVal MenuType As String, ByVal ParentId As String) As DataTable
            Return _db.GetDataTable("SELECT M.CMENU_UNIQUEID, M.CMENU_DESC, M.CMENU_PARENTID FROM MENUMASTER M JOIN USERMENU R ON R.CMENU_UNIQUEID = M.CMENU_UNIQUEID " &
                "JOIN USERS U ON U.US_CODE = R.US_CODE WHERE R.MH_CODE = @hocode AND R.US_CODE = @uscode AND U.USC_LOGIN = @usname AND M.CMENU_MODULE = @module " &
                "AND M.CMENU_TYPE = @type AND (@parent = '' OR M.CMENU_PARENTID = @parent) ORDER BY M.CMENU_UNIQUEID",
                "hocode", HoCode, "uscode", UserCode, "usname", UserName, "module", ModuleCode, "type", MenuType, "parent", ParentId)
        End Function

    End Class

End Namespace
