Namespace Cylaza.Mediware.CAS.Domain

    Public Class PostponeSurgeryScheduleBLL

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Built with the string the site gives its BLLs (SettingsBLL.BLLAuthString).
        ''' </summary>
        Public Sub New(ByVal AuthString As String)
        End Sub

    End Class

End Namespace
