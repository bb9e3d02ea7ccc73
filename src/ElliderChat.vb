''' <summary>
''' One chat message as the chat window reads it.
''' </summary>
Public Class ElliderChat
    Public Property msg As String
    Public Property Uscode As String
    Public Property ToUsCode As String
    Public Property ToUsname As String
    Public Property FromUserName As String
    Public Property GroupChat As String
    Public Property Viewed As String
    Public Property GroupChatUsCode As String
    Public Property ChatTime As String
    Public Property ChatTimeID As Long
End Class
