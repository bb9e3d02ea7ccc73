Imports Cylaza.Mediware.CAS.Core

Namespace Cylaza.Mediware.CAS.Domain

    Public Class CssdBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' The list is sorted by description, and the code comes back under the alias REMARKS_KEY.
        ''' </summary>
        Public Function GetRemarks() As DataTable
            Return _db.GetDataTable("SELECT CR_CODE AS REMARKS_KEY, CRC_DESC AS REMARKS FROM CSSDREMARKS ORDER BY CRC_DESC")
        End Function

        ''' <summary>
        ''' An unknown Slno returns a DTO whose fields are left unset.
        ''' </summary>
        Public Function GetAppointmentDetailsDto(ByVal Slno As Long) As CSSDbookingSaveDto
            Dim dto As New CSSDbookingSaveDto()
            Dim dt As DataTable = _db.GetDataTable("SELECT CBN_SLNO, EQ_CODE, CBD_STARTTIME, CBD_ENDTIME, CBC_REMARKS FROM CSSDBOOKING WHERE CBN_SLNO = @slno", "slno", Slno)
            If dt.Rows.Count > 0 Then
                ' These four columns are assigned as raw objects. Only Remarks goes through
                ' Convert.ToString, which maps DBNull to an empty string.
                dto.Slno = dt.Rows(0)("CBN_SLNO")
                dto.Equipment = dt.Rows(0)("EQ_CODE")
                dto.startTime = dt.Rows(0)("CBD_STARTTIME")
                dto.endTime = dt.Rows(0)("CBD_ENDTIME")
                dto.Remarks = Convert.ToString(dt.Rows(0)("CBC_REMARKS"))
            End If
            Return dto
        End Function

        ''' <summary>
        ''' Saves the booking as a new one, under the next serial number, entered by UserCode.
        ''' </summary>
        Public Sub SaveCSSDbooking(ByVal dto As CSSDbookingSaveDto, ByVal UserCode As String)
            ' The serial number is worked out inside the INSERT as the table's largest CBN_SLNO
            ' plus one, and an empty table gives 1. dto.Slno is not used here.
            _db.ExecuteNonQuery("INSERT INTO CSSDBOOKING (CBN_SLNO, EQ_CODE, CBD_STARTTIME, CBD_ENDTIME, CBC_REMARKS, CBC_ENTUSER) " &
                "SELECT COALESCE(MAX(CBN_SLNO), 0) + 1, @equipment, @start, @end, @remarks, @user FROM CSSDBOOKING",
                "equipment", dto.Equipment, "start", dto.startTime, "end", dto.endTime, "remarks", dto.Remarks, "user", UserCode)
        End Sub

        Public Sub CancelCSSDAppoinment(ByVal dto As CSSDbookingSaveDto)
            ' The row is kept and only flagged Y. dto.Remarks is written to the cancel remarks,
            ' and the booking's own CBC_REMARKS is left unchanged.
            _db.ExecuteNonQuery("UPDATE CSSDBOOKING SET CBC_CANCEL = 'Y', CBC_CANCELREMARKS = @remarks WHERE CBN_SLNO = @slno", "slno", dto.Slno, "remarks", dto.Remarks)
        End Sub

    End Class

End Namespace
