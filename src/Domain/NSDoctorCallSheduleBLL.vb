Namespace Cylaza.Mediware.CAS.Domain

    Public Class NSDoctorCallSheduleBLL

        Private ReadOnly _db As New ClassDbFunctions()

        Public Function GetDoctorCallStatus(ByVal sWord As String) As DataTable
            ' ILIKE with % on both sides finds sWord anywhere in the text, ignoring case; an empty
            ' sWord lists every status whose text is not null.
            Return _db.GetDataTable("SELECT DCS_CODE, CALLSTATUS FROM DOCTORCALLSTATUS WHERE CALLSTATUS ILIKE '%' || @word || '%' ORDER BY CALLSTATUS", "word", sWord)
        End Function

    End Class

End Namespace
