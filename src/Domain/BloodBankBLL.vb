Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Blood bank look-ups; a filter matches when each of its space-separated words occurs.
    ''' </summary>
    Public Class BloodBankBLL

        Private ReadOnly _db As New ClassDbFunctions()

        Friend Const AllWordsIn As String = "NOT EXISTS (SELECT 1 FROM unnest(string_to_array(@filter, ' ')) W(w) WHERE W.w <> '' AND {0} NOT ILIKE '%' || W.w || '%')"

        Public Function GetBloodComponents(ByVal sFilter As String) As DataTable
            Return _db.GetDataTable("SELECT BC_CODE, BCC_COMPONENTNAME FROM BLOODCOMPONENT WHERE " & String.Format(AllWordsIn, "BCC_COMPONENTNAME") & " ORDER BY BCC_COMPONENTNAME",
                "filter", sFilter)
        End Function

        ''' <summary>
        ''' Bag numbers of hospital MhCode issued to the patient PtNo (empty: any patient).
        ''' </summary>
        Public Function GetBagNumberListForReactionNotes(ByVal sFilter As String, ByVal PtNo As String, ByVal MhCode As String) As DataTable
            ' DISTINCT lists each bag number once even when several detail rows carry it. The join
            ' to the header is needed because the hospital is filtered on the header's MH_CODE.
            Return _db.GetDataTable("SELECT DISTINCT D.BCSD_FINALBAGNO FROM BCSTOCKDETAIL D JOIN BCSTOCKHEADER H ON H.BCSH_SLNO = D.BCSH_SLNO " &
                "WHERE " & String.Format(AllWordsIn, "D.BCSD_FINALBAGNO") & " AND (@ptno = '' OR D.BCSD_ISSUEPTNO = @ptno) AND H.MH_CODE = @mhcode ORDER BY D.BCSD_FINALBAGNO",
                "filter", sFilter, "ptno", PtNo, "mhcode", MhCode)
        End Function

        Public Function GetDiscardReason(ByVal sWord As String) As DataTable
            ' Unlike AllWordsIn, the whole word is matched as one substring, so "a b" needs that
            ' exact text with its space. An empty word matches every reason.
            Return _db.GetDataTable("SELECT RS_CODE, RSC_DESC FROM DISCARDREASON WHERE RSC_DESC ILIKE '%' || @word || '%' ORDER BY RSC_DESC", "word", sWord)
        End Function

    End Class

End Namespace
