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


        ''' <summary>
        ''' The drug database codes (DrugDbCode, also as DDB_TSIC) of the codes in sCodes (comma separated)
        ''' of the kind sType (generic, item, ...); bExternal picks the mapping of external medicines.
        ''' </summary>
        Public Function GetDrugDbCode(ByVal sType As String, ByVal sCodes As String, ByVal bExternal As Boolean) As DataTable
            Return _db.GetDataTable("SELECT DDB_TSIC AS DrugDbCode, DDB_TSIC FROM DRUGDBMAPPING WHERE DDB_TYPE = @type AND DDB_CODE = ANY(string_to_array(@codes, ',')) " &
                "AND DDB_EXTERNAL = @external ORDER BY DDB_CODE", "type", sType, "codes", sCodes, "external", If(bExternal, "Y", "N"))
        End Function

    End Class

End Namespace
