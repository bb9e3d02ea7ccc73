Namespace Cylaza.Mediware.CAS.Domain

    Public Class MedicineBLL

        Private ReadOnly _db As New ClassDbFunctions()

        Public Function GetMedCategory(ByVal sWord As String) As DataTable
            Return _db.GetDataTable("SELECT MEDCATCODE, MEDCATDESC FROM MEDCATEGORY WHERE UPPER(MEDCATDESC) LIKE '%' || @word || '%' ORDER BY MEDCATDESC", "word", sWord)
        End Function

        ''' <summary>
        ''' Dosage descriptions of the dosage form FMCode holding Filter; FsCode picks one (empty: any).
        ''' </summary>
        Public Function GetDosageDesc(ByVal FMCode As String, ByVal Filter As String, ByVal FsCode As String) As DataTable
            Return _db.GetDataTable("SELECT FS_CODE, FSC_DESC FROM DOSAGESCHEDULE WHERE FM_CODE = @fmcode AND FSC_DESC ILIKE '%' || @filter || '%' " &
                "AND (@fscode = '' OR FS_CODE = @fscode) ORDER BY FSC_DESC", "fmcode", FMCode, "filter", Filter, "fscode", FsCode)
        End Function

    End Class

End Namespace
