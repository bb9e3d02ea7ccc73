Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>A user's rights on one screen of an application.</summary>
    Public Class UserRightsDto
        Public Property Add As Boolean
        Public Property Edit As Boolean
        Public Property Delete As Boolean
    End Class

End Namespace
