Namespace Cylaza.Mediware.CAS.Domain

    Public Class PostponeSurgeryScheduleBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' Built only with the string registered for the hospital (SettingsBLL.BLLAuthString);
        ''' another one is refused.
        ''' </summary>
        Public Sub New(ByVal AuthString As String)
            If _db.GetDataTable("SELECT 1 FROM HOSPITALSETTINGS WHERE HSC_BLLAUTHSTRING = @auth", "auth", AuthString).Rows.Count = 0 Then
                Throw New UnauthorizedAccessException("PostponeSurgeryScheduleBLL: not authorised")
            End If
        End Sub

    End Class

End Namespace
