Namespace Cylaza.Mediware.CAS.Domain

    Public Class ImmunizationBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' The remarks kept for the immunization ImmnSlno that hold sWord.
        ''' </summary>
        Public Function GetImmnRemarks(ByVal ImmnSlno As String, ByVal sWord As String) As DataTable
            Return _db.GetDataTable("SELECT DISTINCT IMM_REMARKS FROM IMMNREMARKS WHERE IMM_SLNO = @slno AND IMM_REMARKS ILIKE '%' || @word || '%' ORDER BY IMM_REMARKS",
                "slno", ImmnSlno, "word", sWord)
        End Function

    End Class

End Namespace
