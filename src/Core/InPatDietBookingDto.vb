Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Plain data holder with two string keys that this class does not validate or require.
    ''' </summary>
    Public Class InPatDietBookingDto
        Public Property PatientNo As String
        Public Property InPatNo As String
    End Class

End Namespace
