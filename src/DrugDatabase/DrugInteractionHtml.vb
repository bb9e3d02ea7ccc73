Namespace DrugDatabase

    Public Class DrugInteractionHtml
        ''' <summary>
        ''' Holds the interactions as HTML, carried as the data of DrugInteractionResponseHtml.
        ''' </summary>
        Public Property html As String
    End Class

End Namespace
