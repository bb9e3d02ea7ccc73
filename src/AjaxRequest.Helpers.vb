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

End Class
