Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Declares no members, so an instance carries no data of its own.
    ''' </summary>
    Public Class NPODto
    End Class

End Namespace
