Namespace DrugDatabase

    ''' <summary>
    ''' Request of the drug database's drug_info: requestId is the item (requestType) to describe.
    ''' </summary>
    Public Class DrugInfoRequest
        Public Property authorisationId As String
        Public Property requestType As String
        Public Property requestId As String
        Public Property externalMedicine As String
    End Class

End Namespace
