Namespace Cylaza.Mediware.CAS.Domain

    Public Class InPatDietBookingBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' Diet types of the diet group and supply time (empty: any) whose description or alias holds Searchval.
        ''' </summary>
        Public Function GetDietGroupCombList(ByVal Searchval As String, ByVal Dg_Code As String, ByVal CsCode As String) As DataTable
            Return _db.GetDataTable("SELECT DISTINCT T.DT_CODE AS DietCode, T.DTC_DESC AS DietDesc, T.DTC_ALIAS AS DietAlias " &
                "FROM DIETTYPE T JOIN DIETGROUPCOMB C ON C.DT_CODE = T.DT_CODE " &
                "WHERE (@dgcode = '' OR C.DG_CODE = @dgcode) AND (@cscode = '' OR C.CS_CODE = @cscode) " &
                "AND (T.DTC_DESC ILIKE '%' || @word || '%' OR T.DTC_ALIAS ILIKE '%' || @word || '%') ORDER BY T.DTC_DESC",
                "word", Searchval, "dgcode", Dg_Code, "cscode", CsCode)
        End Function

    End Class

End Namespace
