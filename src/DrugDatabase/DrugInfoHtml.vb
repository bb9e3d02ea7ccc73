Namespace DrugDatabase

    ''' <summary>
    ''' Answer of drug_info: the drug's information as HTML.
    ''' </summary>
    Public Class DrugInfoHtml
        Public Property data As String
    End Class

End Namespace
