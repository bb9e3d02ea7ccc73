Namespace Cylaza.Mediware.CAS.Core

    Public Class DiagnosisDto
        Public Property Do_Code As String
        Public Property ICD_Code As String
        Public Property ICD_Version As String
        ''' <summary>
        ''' Favourite is a Boolean and is False when never set.
        ''' </summary>
        Public Property Favourite As Boolean
    End Class

End Namespace
