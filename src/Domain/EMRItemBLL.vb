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


        ''' <summary>
        ''' Templates of the types in TemplateTypes (a quoted list: A','B) whose keyword starts with sWord,
        ''' or is sKeyword where given; the doctor's own, and the common ones (no doctor) when bWithCommon.
        ''' </summary>
        Public Function GetTemplates(ByVal TemplateTypes As String, ByVal sWord As String, ByVal sKeyword As String, ByVal DoCode As String, ByVal bWithCommon As Boolean) As DataTable
            Return _db.GetDataTable("SELECT TMC_KEYWORD, TMC_DESC FROM EMRTEMPLATE WHERE TMC_TYPE = ANY(@types) AND TMC_KEYWORD ILIKE @word || '%' " &
                "AND (@keyword = '' OR TMC_KEYWORD = @keyword) AND (DO_CODE = @docode OR (@common AND DO_CODE IS NULL)) ORDER BY TMC_KEYWORD",
                "types", TemplateTypes.Replace("''", "'").Split(New String() {"','"}, StringSplitOptions.None), "word", sWord.Replace("''", "'"),
                "keyword", sKeyword, "docode", DoCode.Replace("''", "'"), "common", bWithCommon)
        End Function

    End Class

End Namespace
