Namespace Cylaza.Mediware.CAS.Core

    Public Class HospitalSettingsDto
        Public Property WebImagePath As String = ""
        Public Property DefaultUnitOfTemp As String = ""
    End Class

End Namespace
