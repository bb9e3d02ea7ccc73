Namespace DrugDatabase

    ''' <summary>
    ''' Holds one diagnosis code of a DrugInteractionRequest, with its code type.
    ''' </summary>
    Public Class IcdCode
        Public Property icdCode As String
        Public Property icdCodeType As String
    End Class

End Namespace
