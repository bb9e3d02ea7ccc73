Namespace Cylaza.Mediware.CAS.Domain

    Public Class InvestigationBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' Procedures of type PdType (ALL: any) whose name holds sWord, for OP or IP (OPIP, B: both),
        ''' with the given inactive flag and department (empty: any); unless bAllProcedures is set,
        ''' only those marked as DoCode's favourites.
        ''' </summary>
        Public Function LoadProcedureForFavourite(ByVal DoCode As String, ByVal PdType As String, ByVal sWord As String, ByVal bAllProcedures As Boolean, ByVal OPIP As String, ByVal Inactive As String, ByVal DpCode As String) As DataTable
            Return _db.GetDataTable("SELECT M.PD_CODE, M.PDC_DESC FROM PROCEDUREMASTER M " &
                "WHERE (@pdtype = 'ALL' OR M.PD_TYPE = @pdtype) AND M.PDC_DESC ILIKE '%' || @word || '%' " &
                "AND M.PD_OPIP IN (@opip, 'B') AND M.PD_INACTIVE = @inactive AND (@dpcode = '' OR M.DP_CODE = @dpcode) " &
                "AND (@all OR EXISTS (SELECT 1 FROM PROCFAVOURITE F WHERE F.PD_CODE = M.PD_CODE AND F.DO_CODE = @docode)) ORDER BY M.PDC_DESC",
                "docode", DoCode, "pdtype", PdType, "word", sWord, "all", bAllProcedures, "opip", OPIP, "inactive", Inactive, "dpcode", DpCode)
        End Function

        ''' <summary>
        ''' Billed procedures with their tests (a group gives a row per test), billed from FromDate
        ''' to ToDate (an unset date leaves that end open). ResultStatus 1 gives those without
        ''' result, 5 the abnormal and 6 the panic results, others the results the doctor has not
        ''' viewed. CallFrom NS gives in-patient bills only. An empty value, and ALL for PdType,
        ''' leaves out its condition.
        ''' </summary>
        Public Function GetResults(ByVal DoCode As String, ByVal PtNo As String, ByVal VisitNo As String, ByVal BillStatus As String, ByVal FromDate As Date, ByVal ToDate As Date,
                                   ByVal ResultStatus As Integer, ByVal NSCode As String, ByVal CallFrom As String, ByVal IpNo As String, ByVal PdCode As String,
                                   ByVal BmcSlno As String, ByVal PdType As String, Optional ByVal OPIP As String = "") As DataTable
            Return _db.GetDataTable("SELECT B.BMC_SLNO, B.PT_NO, R.PD_CODE, M.PDC_DESC, COALESCE(R.TSC_PDCODESUB, R.PD_CODE) AS TSC_PDCODESUB, " &
                "COALESCE(S.PDC_DESC, M.PDC_DESC) AS SUBPDC_DESC, B.PRD_DATE, B.BMD_DATE, R.TSD_CHECKDATE, " &
                "CASE WHEN R.TSD_CHECKDATE IS NOT NULL THEN R.TSC_RESULT WHEN B.BMD_COLL IS NULL THEN 'Sample Pending' ELSE 'Sample Collected' END AS RESULT " &
                "FROM BILLMAST B JOIN TESTRESULT R ON R.BMC_SLNO = B.BMC_SLNO JOIN PROCEDUREMASTER M ON M.PD_CODE = R.PD_CODE " &
                "LEFT JOIN PROCEDUREMASTER S ON S.PD_CODE = R.TSC_PDCODESUB " &
                "WHERE (@docode = '' OR B.DO_CODE = @docode) AND (@ptno = '' OR B.PT_NO = @ptno) AND (@visitno = '' OR B.VSC_SLNO = @visitno) " &
                "AND (@billstatus = '' OR B.BMC_STATUS = @billstatus) " &
                "AND (CAST(@fromdate AS date) = DATE '0001-01-01' OR CAST(B.BMD_DATE AS date) >= CAST(@fromdate AS date)) " &
                "AND (CAST(@todate AS date) = DATE '0001-01-01' OR CAST(B.BMD_DATE AS date) <= CAST(@todate AS date)) " &
                "AND CASE @status WHEN 1 THEN R.TSD_CHECKDATE IS NULL WHEN 5 THEN R.TSC_FLAG = 'A' WHEN 6 THEN R.TSC_FLAG = 'P' " &
                "ELSE R.TSD_CHECKDATE IS NOT NULL AND R.TSC_DOCVIEWED = 'N' END " &
                "AND (@nscode = '' OR B.NS_CODE = @nscode) AND (@callfrom <> 'NS' OR B.BMC_OPIP = 'I') AND (@ipno = '' OR B.IP_NO = @ipno) " &
                "AND (@pdcode = '' OR R.PD_CODE = @pdcode) AND (@bmcslno = '' OR B.BMC_SLNO = @bmcslno) AND (@pdtype = 'ALL' OR M.PD_TYPE = @pdtype) " &
                "AND (@opip = '' OR B.BMC_OPIP = @opip) ORDER BY B.BMC_SLNO, R.PD_CODE, 5",
                "docode", DoCode, "ptno", PtNo, "visitno", VisitNo, "billstatus", BillStatus, "fromdate", FromDate, "todate", ToDate, "status", ResultStatus,
                "nscode", NSCode, "callfrom", CallFrom, "ipno", IpNo, "pdcode", PdCode, "bmcslno", BmcSlno, "pdtype", PdType, "opip", OPIP)
        End Function

        ''' <summary>
        ''' Result lines of tests done outside, of status Status, dated FromDate to ToDate; CallFrom NS
        ''' gives in-patients only. An empty value leaves out its condition.
        ''' </summary>
        Public Function GetOutsideProcedure(ByVal DoCode As String, ByVal PtNo As String, ByVal VisitNo As String, ByVal PdCode As String, ByVal FromDate As Date, ByVal ToDate As Date,
                                            ByVal Status As Integer, ByVal NSCode As String, ByVal CallFrom As String) As DataTable
            Return _db.GetDataTable("SELECT O.BMC_SLNO, O.PT_NO, O.PD_CODE, O.OPC_PARAM, O.OPD_DATE FROM OUTSIDEPROCEDURE O " &
                "WHERE (@docode = '' OR O.DO_CODE = @docode) AND (@ptno = '' OR O.PT_NO = @ptno) AND (@visitno = '' OR O.VSC_SLNO = @visitno) " &
                "AND (@pdcode = '' OR O.PD_CODE = @pdcode) AND CAST(O.OPD_DATE AS date) BETWEEN CAST(@fromdate AS date) AND CAST(@todate AS date) " &
                "AND O.OPN_STATUS = @status AND (@nscode = '' OR O.NS_CODE = @nscode) AND (@callfrom <> 'NS' OR O.OPC_OPIP = 'I') ORDER BY O.BMC_SLNO, O.PD_CODE",
                "docode", DoCode, "ptno", PtNo, "visitno", VisitNo, "pdcode", PdCode, "fromdate", FromDate, "todate", ToDate, "status", Status, "nscode", NSCode, "callfrom", CallFrom)
        End Function

        ''' <summary>
        ''' One row counting the doctor's completed results not yet viewed (Result), and of them the
        ''' abnormal and panic ones; of in-patients for CallFrom NS, else of out-patients.
        ''' </summary>
        Public Function GetResultAlerts(ByVal DoCode As String, ByVal CallFrom As String) As DataTable
            Return _db.GetDataTable("SELECT COUNT(*) FILTER (WHERE R.TSC_FLAG = 'A') AS Abnormal, COUNT(*) FILTER (WHERE R.TSC_FLAG = 'P') AS Panic, COUNT(*) AS Result " &
                "FROM BILLMAST B JOIN TESTRESULT R ON R.BMC_SLNO = B.BMC_SLNO WHERE B.DO_CODE = @docode AND R.TSD_CHECKDATE IS NOT NULL AND R.TSC_DOCVIEWED = 'N' " &
                "AND B.BMC_OPIP = CASE @callfrom WHEN 'NS' THEN 'I' ELSE 'O' END", "docode", DoCode, "callfrom", CallFrom)
        End Function

    End Class

End Namespace
