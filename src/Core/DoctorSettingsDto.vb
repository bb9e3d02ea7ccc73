Namespace Cylaza.Mediware.CAS.Core

    Public Class DoctorSettingsDto
        Public Property EnableTextSelection As Boolean
    End Class

End Namespace
