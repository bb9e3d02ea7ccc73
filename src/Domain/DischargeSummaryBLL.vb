Namespace Cylaza.Mediware.CAS.Domain

    Public Class DischargeSummaryBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' External (referring) doctors whose name holds sWord; DoCode picks one doctor.
        ''' </summary>
        Public Function GetReffDoctors(ByVal sWord As String, ByVal DoCode As String) As DataTable
            Return _db.GetDataTable("SELECT RD_CODE AS DoCode, RDC_NAME AS DocName FROM REFDOCTOR " &
                "WHERE RDC_NAME ILIKE '%' || @word || '%' AND (@docode = '' OR RD_CODE = @docode) ORDER BY RDC_NAME",
                "word", sWord, "docode", DoCode)
        End Function

    End Class

End Namespace
