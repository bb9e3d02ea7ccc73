Namespace DrugDatabase

    ''' <summary>
    ''' Answer of drug_interactions: the interactions found, as HTML.
    ''' </summary>
    Public Class DrugInteractionResponseHtml
        Public Property data As DrugInteractionHtml
    End Class

End Namespace
