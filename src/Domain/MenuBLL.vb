Namespace Cylaza.Mediware.CAS.Domain

    Public Class MenuBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' The menu entries of type MenuType in module ModuleCode, under ParentId (empty: any), that
        ''' the user (code and login name) may open in hospital HoCode.
        ''' </summary>
        Public Function GetUserMenuData(ByVal HoCode As String, ByVal UserCode As String, ByVal UserName As String, ByVal ModuleCode As String, ByVal MenuType As String, ByVal ParentId As String) As DataTable
            Return _db.GetDataTable("SELECT M.CMENU_ID, M.CMENU_UNIQUEID, M.CMENU_NAME FROM MENUMASTER M JOIN USERMENU R ON R.CMENU_ID = M.CMENU_ID " &
                "JOIN USERS U ON U.US_CODE = R.US_CODE WHERE R.MH_CODE = @hocode AND R.US_CODE = @uscode AND U.USC_LOGIN = @login " &
                "AND M.CMENU_MODULE = @module AND M.CMENU_TYPE = @type AND (@parent = '' OR M.CMENU_PARENT = @parent) ORDER BY M.CMENU_ID",
                "hocode", HoCode, "uscode", UserCode, "login", UserName, "module", ModuleCode, "type", MenuType, "parent", ParentId)
        End Function

    End Class

End Namespace
