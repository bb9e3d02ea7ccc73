Namespace Cylaza.Mediware.CAS.Core

    Public Class CareDeskSettingsDto
        ''' <summary>
        ''' Each starts as an empty string, so an unset value is never Nothing.
        ''' </summary>
        Public Property MedHistHead As String = ""
        Public Property PastMedHistHead As String = ""
        Public Property PAINSCALE As String = ""
    End Class

End Namespace
