Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Antenatal records of a consultation. The SUMMARY mode reads all of the patient's records
    ''' instead of the consultation's; a date bound left unset (Date.MinValue) is not applied.
    ''' </summary>
    Public Class AntenatalBLL

        Private ReadOnly _db As New ClassDbFunctions()

        Private Const DateRange As String = " BETWEEN CAST(@fromdate AS date) AND CASE WHEN CAST(@todate AS date) = DATE '0001-01-01' THEN DATE '9999-12-31' ELSE CAST(@todate AS date) END"

        ''' <summary>
        ''' Previous pregnancies entered in consultation OPNKey (SUMMARY: any of the patient's), with
        ''' the delivery type's description.
        ''' </summary>
        Public Function LoadPrevPregnancyDetails(ByVal OPNKey As Integer, ByVal PtNo As String, ByVal Mode As String, ByVal FromDate As Date, ByVal ToDate As Date) As DataTable
            Return _db.GetDataTable("SELECT P.PP_YEAR, P.PP_GENDER, P.PP_GESTAGE, P.PP_BIRTHWT, COALESCE(T.DTC_DESC, P.DT_CODE) AS PP_DELTYPE, P.PP_BIRTHPLACE, " &
                "P.PP_DURATION, P.PPC_CURRSTATUS, P.PP_COMMENTS FROM ANTPREVPREGNANCY P LEFT JOIN DELIVERYTYPE T ON T.DT_CODE = P.DT_CODE " &
                "WHERE P.PT_NO = @ptno AND (@mode = 'SUMMARY' OR P.OPN_KEY = @opnkey) AND CAST(P.PPD_ENTDATE AS date)" & DateRange & " ORDER BY P.PP_YEAR, P.PPD_ENTDATE",
                "ptno", PtNo, "mode", Mode, "opnkey", OPNKey, "fromdate", FromDate, "todate", ToDate)
        End Function

        ''' <summary>
        ''' The antenatal notes of consultation OPNKey (SUMMARY: of the patient PtNo), the latest first;
        ''' an empty PtNo matches any patient.
        ''' </summary>
        Public Function LoadAntenatalNotes(ByVal OPNKey As Integer, ByVal PtNo As String, ByVal Mode As String, ByVal FromDate As Date, ByVal ToDate As Date) As DataTable
            Return _db.GetDataTable("SELECT * FROM ANTENATALNOTES WHERE (@ptno = '' OR PT_NO = @ptno) AND (@mode = 'SUMMARY' OR OPN_KEY = @opnkey) " &
                "AND CAST(AND_DATE AS date)" & DateRange & " ORDER BY AND_DATE DESC",
                "ptno", PtNo, "mode", Mode, "opnkey", OPNKey, "fromdate", FromDate, "todate", ToDate)
        End Function

        ''' <summary>
        ''' The antenatal course rows of consultation OPNKey (and patient PtNo unless empty) whose
        ''' cancelled flag is Cancelled (Y or N), in their order.
        ''' </summary>
        Public Function LoadAntenatalCourse(ByVal OPNKey As Integer, ByVal PtNo As String, ByVal Cancelled As String) As DataTable
            Return _db.GetDataTable("SELECT * FROM ANTENATALCOURSE WHERE OPN_KEY = @opnkey AND (@ptno = '' OR PT_NO = @ptno) AND ACC_CANCEL = @cancel ORDER BY AC_SLNO",
                "opnkey", OPNKey, "ptno", PtNo, "cancel", Cancelled)
        End Function

    End Class

End Namespace
