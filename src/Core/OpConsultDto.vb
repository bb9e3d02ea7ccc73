Namespace Cylaza.Mediware.CAS.Core

    Public Class OpConsultDto
        ''' <summary>
        ''' This is an Integer, so an unset key reads as 0 rather than Nothing.
        ''' </summary>
        Public Property OpnKey As Integer
    End Class

End Namespace
