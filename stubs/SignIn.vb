' Stand-in for the hospital system's log-in page, which is not part of this project: it sets the
' Session keys that the pages read (HoCode, UserCode, UserName, UserRealName, DocName, DoCode)
' from its query string, e.g. SignIn.axd?HoCode=H1&UserCode=U1&DoCode=D1. Mapped in Web.config.
Public Class SignIn
    Implements System.Web.IHttpHandler, System.Web.SessionState.IRequiresSessionState

    Private Shared ReadOnly Keys() As String = {"HoCode", "UserCode", "UserName", "UserRealName", "DocName", "DoCode"}

    Public ReadOnly Property IsReusable As Boolean Implements System.Web.IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
        For Each sKey As String In Keys
            If context.Request.QueryString(sKey) IsNot Nothing Then context.Session(sKey) = context.Request.QueryString(sKey)
        Next
        context.Response.ContentType = "text/plain"
        context.Response.Write("Signed in")
    End Sub

End Class
