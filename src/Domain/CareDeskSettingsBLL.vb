Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain

    Public Class CareDeskSettingsBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' The care desk settings of hospital MhCode; a hospital without a row gets the defaults.
        ''' </summary>
        Public Function GetCareDeskSettings(ByVal MhCode As String) As CareDeskSettingsDto
            ' The DTO is created before the query, so a hospital without a row still gets an
            ' instance with its initial property values.
            Dim dto As New CareDeskSettingsDto()
            Dim dt As DataTable = _db.GetDataTable("SELECT CDC_MEDHISTHEAD, CDC_PASTMEDHISTHEAD, CDC_PAINSCALE FROM CAREDESKSETTINGS WHERE MH_CODE = @mhcode", "mhcode", MhCode)
            ' Only the first row is read. Convert.ToString turns a DBNull column into an empty
            ' string.
            If dt.Rows.Count > 0 Then
                dto.MedHistHead = Convert.ToString(dt.Rows(0)("CDC_MEDHISTHEAD"))
                dto.PastMedHistHead = Convert.ToString(dt.Rows(0)("CDC_PASTMEDHISTHEAD"))
                dto.PAINSCALE = Convert.ToString(dt.Rows(0)("CDC_PAINSCALE"))
            End If
            Return dto
        End Function

    End Class

End Namespace
