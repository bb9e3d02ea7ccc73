Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The gender written out for a patient's sex code (M, F); another code is shown as it is,
    ''' a missing one as an empty string.
    ''' </summary>
    Private Function GetGender(ByVal sex As Object) As String
        Select Case Convert.ToString(sex)
            Case "M"
                Return "Male"
            Case "F"
                Return "Female"
            Case Else
                Return HttpUtility.HtmlEncode(Convert.ToString(sex))
        End Select
    End Function

    ''' <summary>
    ''' One notification card: a bubble with the count beside the caption; the id, caption and link
    ''' are encoded, the link opens on a click.
    ''' </summary>
    Private Function MakeNotificationCard(ByVal NotifyId As String, ByVal DisplayCaption As String, ByVal NotificationType As Integer, ByVal NotificationCount As Integer, ByVal RedirectUrl As String, Optional ByVal RequireTitleOnPopup As Boolean = False) As String
        Return "<div id ='" & HttpUtility.HtmlAttributeEncode(NotifyId) & "' class='NotificationCard' title='" & HttpUtility.HtmlAttributeEncode(DisplayCaption) & "' data-showtitle='" & RequireTitleOnPopup & "' data-notifytype='" & NotificationType & "' data-count='" & NotificationCount & "' data-url='" & HttpUtility.HtmlAttributeEncode(RedirectUrl) & "' ><span><span class='NotifyBubbleLeft'>" & NotificationCount & "</span> " & HttpUtility.HtmlEncode(DisplayCaption) & "</span></div>"
    End Function

End Class
