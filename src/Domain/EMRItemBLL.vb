Namespace Cylaza.Mediware.CAS.Domain

    Public Class EMRItemBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' The first nCount dictionary words starting with sWord, given with its quotes doubled.
        ''' </summary>
        Public Function GetDictionaryWords(ByVal sWord As String, ByVal nCount As Integer) As DataTable
            Return _db.GetDataTable("SELECT MDC_WORD FROM MEDDICTIONARY WHERE MDC_WORD ILIKE @word || '%' ORDER BY MDC_WORD LIMIT @count",
                "word", sWord.Replace("''", "'"), "count", nCount)
        End Function

        Public Function GetTemplatesByType(ByVal TemplateType As String, ByVal sWord As String) As DataTable
            Return _db.GetDataTable("SELECT TMC_KEYWORD, TMC_DESC FROM EMRTEMPLATE WHERE TMC_TYPE = @type AND TMC_KEYWORD ILIKE @word || '%' ORDER BY TMC_KEYWORD",
                "type", TemplateType, "word", sWord)
        End Function

    End Class

End Namespace
