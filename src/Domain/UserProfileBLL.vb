Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain

    Public Class UserProfileBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' The user's add, edit and delete rights on the screen MenuName of application AppCode in
        ''' hospital MhCode; without a row the user has none.
        ''' </summary>
        Public Function GetUserRights(ByVal UserCode As String, ByVal AppCode As String, ByVal MenuName As String, ByVal MhCode As String) As UserRightsDto
            Dim dto As New UserRightsDto()
            Dim dt As DataTable = _db.GetDataTable("SELECT URC_ADD, URC_EDIT, URC_DELETE FROM USERRIGHTS " &
                "WHERE US_CODE = @uscode AND URC_APPCODE = @appcode AND URC_MENU = @menu AND MH_CODE = @mhcode",
                "uscode", UserCode, "appcode", AppCode, "menu", MenuName, "mhcode", MhCode)
            If dt.Rows.Count > 0 Then
                dto.Add = (dt.Rows(0)("URC_ADD") = "Y")
                dto.Edit = (dt.Rows(0)("URC_EDIT") = "Y")
                dto.Delete = (dt.Rows(0)("URC_DELETE") = "Y")
            End If
            Return dto
        End Function

        ''' <summary>
        ''' The users matching sCondition (a condition on USERS A, or empty: all).
        ''' </summary>
        Public Function GetDatatable(ByVal sCondition As String) As DataTable
            Return _db.GetDataTable("SELECT A.US_CODE AS UserCode, A.USC_NAME AS UserName FROM USERS A" & If(sCondition = "", "", " WHERE " & sCondition) & " ORDER BY A.USC_NAME")
        End Function

    End Class

End Namespace
