Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Declares no members, so it holds no state and does nothing.
    ''' </summary>
    Public Class PAssessmentBLL

    End Class

End Namespace
