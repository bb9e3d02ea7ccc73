Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain

    Public Class PhysioBLL

        ''' <summary>
        ''' Each instance creates its own ClassDbFunctions, and the one query below runs through it.
        ''' </summary>
        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>The physiotherapy booking Bkslno; an unknown one gives an empty DTO.</summary>
        Public Function GetAppoinmentDTO(ByVal Bkslno As Long) As PhysioDTO
            Dim dto As New PhysioDTO()
            ' The booking number is sent as the parameter slno instead of being joined into the
            ' SQL text, and only the first row returned is read.
            Dim dt As DataTable = _db.GetDataTable("SELECT * FROM PHYSIOAPPOINTMENT WHERE PAN_SLNO = @slno", "slno", Bkslno)
            If dt.Rows.Count > 0 Then
                Dim r As DataRow = dt.Rows(0)
                dto.PatientNo = r("PT_NO")
                ' The text columns go through Convert.ToString, so a DBNull in them becomes an
                ' empty string.
                dto.PatientName = Convert.ToString(r("PTC_PTNAME"))
                dto.Gender = Convert.ToString(r("PTC_SEX"))
                dto.DOB = r("PTD_DOB")
                dto.Address1 = Convert.ToString(r("PTC_ADD1"))
                dto.Email = Convert.ToString(r("PTC_EMAIL"))
                dto.Mobile = Convert.ToString(r("PTC_MOBILE"))
                dto.DoCode = r("DO_CODE")
                dto.BookDate = r("PAD_BOOKDATE")
                dto.FromTime = r("PAD_FROMTIME")
                dto.ToTime = r("PAD_TOTIME")
                dto.PTC_CONFIRM = r("PTC_CONFIRM")
                dto.PTC_MARK = r("PTC_MARK")
                dto.EntryDate = r("PAD_ENTDATE")
                ' A booking that was never edited can have a DBNull edit date, and then EditDate
                ' keeps the DTO's default value.
                If Not IsDBNull(r("PAD_EDITDATE")) Then dto.EditDate = r("PAD_EDITDATE")
                dto.UserCode = r("US_CODE")
            End If
            Return dto
        End Function

    End Class

End Namespace
