Namespace Cylaza.Mediware.CAS.Domain

    Public Class LabResultBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' The patient's results of the doctor's favourite procedures, by sample collection date.
        ''' </summary>
        Public Function FavouriteProcResult(ByVal DoCode As String, ByVal PtNo As String) As DataTable
            Return _db.GetDataTable("SELECT COALESCE(M.PDC_ALIASNAME, M.PDC_DESC) AS Alias_Name, B.BMD_COLL, R.TSC_RESULT AS Result, M.PD_CODE " &
                "FROM PROCFAVOURITE F JOIN TESTRESULT R ON COALESCE(R.TSC_PDCODESUB, R.PD_CODE) = F.PD_CODE JOIN BILLMAST B ON B.BMC_SLNO = R.BMC_SLNO " &
                "JOIN PROCEDUREMASTER M ON M.PD_CODE = F.PD_CODE " &
                "WHERE F.DO_CODE = @docode AND B.PT_NO = @ptno AND B.BMD_COLL IS NOT NULL AND R.TSC_RESULT IS NOT NULL ORDER BY B.BMD_COLL DESC, 1",
                "docode", DoCode, "ptno", PtNo)
        End Function

        ''' <summary>
        ''' How many special rights sRight of module sModule and type sType the user holds in hospital
        ''' MhCode; a right is granted to a user code or to a user name.
        ''' </summary>
        Public Function GetUserRightsCount(ByVal MhCode As String, ByVal UserCode As String, ByVal UserName As String, ByVal sModule As String, ByVal sType As String, ByVal sRight As String) As Integer
            Return _db.GetDataTable("SELECT COUNT(*) FROM USERSPECIALRIGHTS WHERE MH_CODE = @mhcode AND USR_USER IN (@uscode, @usname) " &
                "AND USR_MODULE = @module AND USR_TYPE = @type AND USR_RIGHT = @right",
                "mhcode", MhCode, "uscode", UserCode, "usname", UserName, "module", sModule, "type", sType, "right", sRight).Rows(0)(0)
        End Function

        ''' <summary>
        ''' The patient's test results billed from FromDate to ToDate (whole days), with each test's
        ''' group, report type and normal range. Each further filter is skipped when empty (0):
        ''' billed procedure, bill, O/I, visit or IP number, procedure group, Y for flagged (abnormal)
        ''' results only, line of the bill, nursing station, at most Top rows, ordering doctor.
        ''' </summary>
        Public Function GetLabResults(ByVal PtNo As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal PdCode As String, ByVal BmcSlNo As String, ByVal OPIP As String,
                                      ByVal VisitNo As String, ByVal PgCode As String, ByVal AbnormalOnly As String, ByVal BmcCnt As Integer, ByVal NsCode As String, ByVal Top As Integer, ByVal DoCode As String) As DataTable
            Return _db.GetDataTable("SELECT B.BMC_SLNO, R.BMC_CNT, R.PD_CODE, COALESCE(R.TSC_PDCODESUB, R.PD_CODE) AS TSC_PDCODESUB, COALESCE(B.DO_CODE, '') AS DO_CODE, B.BMD_DATE, " &
                "B.BMC_DOCVIEWREMARKS AS DoctorViewRemarks, B.BMC_PTINFORMREMARKS AS PatientInformRemarks, G.PG_CODE, G.PGC_DESC, G.PGN_ORDER, P.PDN_ORDER, " &
                "P.PDC_DESC AS TESTGROUPDESC, T.PDC_DESC AS PDC_PRINT, T.PDC_REPTYPE, R.TSC_RESULT, R.TSN_RESULT, R.TSN_FROM_NORM, R.TSN_TO_NORM, R.TSC_NORMAL, " &
                "R.TSC_UNITS, R.TSC_RESULTSYMBOL, R.TSC_REMARKS AS TESTREMARKS, R.TSC_ADVICE, R.TSC_CHECKED, R.TSC_RESULTHIDE " &
                "FROM BILLMAST B JOIN TESTRESULT R ON R.BMC_SLNO = B.BMC_SLNO JOIN PROCEDUREMASTER P ON P.PD_CODE = R.PD_CODE " &
                "JOIN PROCEDUREMASTER T ON T.PD_CODE = COALESCE(R.TSC_PDCODESUB, R.PD_CODE) LEFT JOIN PROCGROUP G ON G.PG_CODE = P.PG_CODE " &
                "WHERE B.PT_NO = @ptno AND B.BMD_DATE >= @fromdate AND B.BMD_DATE < @todate + INTERVAL '1 day' AND (@pdcode = '' OR R.PD_CODE = @pdcode) " &
                "AND (@slno = '' OR B.BMC_SLNO = @slno) AND (@opip = '' OR B.BMC_OPIP = @opip) AND (@visit = '' OR @visit IN (B.VSC_SLNO, B.IP_NO)) " &
                "AND (@pgcode = '' OR P.PG_CODE = @pgcode) AND (@abnormal <> 'Y' OR R.TSC_FLAG <> 'N') AND (@cnt = 0 OR R.BMC_CNT = @cnt) " &
                "AND (@nscode = '' OR B.NS_CODE = @nscode) AND (@docode = '' OR B.DO_CODE = @docode) ORDER BY B.BMD_DATE DESC, R.BMC_CNT LIMIT NULLIF(@top, 0)",
                "ptno", PtNo, "fromdate", FromDate, "todate", ToDate, "pdcode", PdCode, "slno", BmcSlNo, "opip", OPIP, "visit", VisitNo, "pgcode", PgCode,
                "abnormal", AbnormalOnly, "cnt", BmcCnt, "nscode", NsCode, "top", Top, "docode", DoCode)
        End Function

        ''' <summary>
        ''' The normal values of the bill's tests, by line of the bill, for the test PdCode (empty: all).
        ''' </summary>
        Public Function GetNormalValue(ByVal BmcSlNo As String, ByVal PdCode As String) As DataTable
            Return _db.GetDataTable("SELECT R.BMC_CNT, T.PDC_REPTYPE, N.IMM_NORMVAL_DESC, N.IMM_NORMVAL_FROM, N.IMM_NORMVAL_TO FROM TESTRESULT R " &
                "JOIN PROCEDUREMASTER T ON T.PD_CODE = COALESCE(R.TSC_PDCODESUB, R.PD_CODE) JOIN IMMNORMALVALUE N ON N.PD_CODE = T.PD_CODE " &
                "WHERE R.BMC_SLNO = @slno AND (@pdcode = '' OR T.PD_CODE = @pdcode) ORDER BY R.BMC_CNT, N.IMN_ORDER", "slno", BmcSlNo, "pdcode", PdCode)
        End Function

        ''' <summary>The glucose tolerance readings of a line of the bill, with the sample's collection time.</summary>
        Public Function GetGlucoseToleranceTest(ByVal BmcSlNo As String, ByVal BmcCnt As Integer) As DataTable
            Return _db.GetDataTable("SELECT B.BMD_COLL, G.GTC_DESC, G.GTC_FAST, G.GTC_UNIT, G.GTC_NORMAL, G.GTC_URINE, G.GTC_URUNIT FROM GTTRESULT G " &
                "JOIN BILLMAST B ON B.BMC_SLNO = G.BMC_SLNO WHERE G.BMC_SLNO = @slno AND G.BMC_CNT = @cnt ORDER BY G.GTN_ORDER", "slno", BmcSlNo, "cnt", BmcCnt)
        End Function

        Public Function GetDifferentialCountResult(ByVal BmcSlNo As String, ByVal BmcCnt As Integer) As DataTable
            Return _db.GetDataTable("SELECT * FROM DIFFCOUNT WHERE BMC_SLNO = @slno AND BMC_CNT = @cnt", "slno", BmcSlNo, "cnt", BmcCnt)
        End Function

        ''' <summary>
        ''' The culture of a line of the bill (investigation, specimen, organisms), a row for each
        ''' antibiotic tested (one row without antibiotics when none is).
        ''' </summary>
        Public Function GetMicrobiology(ByVal BmcSlNo As String, ByVal BmcCnt As Integer) As DataTable
            Return _db.GetDataTable("SELECT M.*, A.ANC_DESC, A.MRC_SEN1, A.MRC_SEN2, A.MRC_SEN3, A.MRC_SEN4, A.ANC_MINIMUM, A.MRC_OPINION, A.MRC_ANTITAKEN, A.DOZE, A.DURATION " &
                "FROM MICRORESULT M LEFT JOIN MICROSENSITIVITY A ON A.BMC_SLNO = M.BMC_SLNO AND A.BMC_CNT = M.BMC_CNT " &
                "WHERE M.BMC_SLNO = @slno AND M.BMC_CNT = @cnt ORDER BY A.ANC_DESC", "slno", BmcSlNo, "cnt", BmcCnt)
        End Function

        ''' <summary>
        ''' The scanned (formatted) result of the test PdCodeSub of the procedure PdCode on a line of
        ''' the bill: its text, or the file it is kept in.
        ''' </summary>
        Public Function GetFormatedFormResult(ByVal BmcSlNo As String, ByVal BmcCnt As Integer, ByVal PdCode As String, ByVal PdCodeSub As String) As DataTable
            Return _db.GetDataTable("SELECT TSC_RESULTINFILE, TSC_RESULTFILENAME, TSC_RESULTFILEPATH, TSC_RESULTTEXT AS SCANDATA FROM TESTRESULT " &
                "WHERE BMC_SLNO = @slno AND BMC_CNT = @cnt AND PD_CODE = @pdcode AND COALESCE(TSC_PDCODESUB, PD_CODE) = @pdcodesub",
                "slno", BmcSlNo, "cnt", BmcCnt, "pdcode", PdCode, "pdcodesub", PdCodeSub)
        End Function

        Public Function GetFreeFormResult(ByVal BmcSlNo As String, ByVal BmcCnt As Integer) As DataTable
            Return _db.GetDataTable("SELECT TSC_RESULTTEXT AS FREEFORMRESULT FROM TESTRESULT WHERE BMC_SLNO = @slno AND BMC_CNT = @cnt", "slno", BmcSlNo, "cnt", BmcCnt)
        End Function

        ''' <summary>The histopathology reports of the bill, of the specimen SpecimenNo (empty: all).</summary>
        Public Function GetHistopathology(ByVal BmcSlNo As String, ByVal SpecimenNo As String) As DataTable
            Return _db.GetDataTable("SELECT * FROM HISTOPATHOLOGY WHERE BMC_SLNO = @slno AND (@specimen = '' OR HPC_SPECIMEN = @specimen) ORDER BY HPC_SPECIMEN",
                "slno", BmcSlNo, "specimen", SpecimenNo)
        End Function

        Public Function GetSemenAnalysis(ByVal BmcSlNo As String, ByVal BmcCnt As Integer) As DataTable
            Return _db.GetDataTable("SELECT * FROM SEMENANALYSIS WHERE BMC_SLNO = @slno AND BMC_CNT = @cnt", "slno", BmcSlNo, "cnt", BmcCnt)
        End Function

        Public Function GetStoolTestResult(ByVal BmcSlNo As String, ByVal BmcCnt As Integer) As DataTable
            Return _db.GetDataTable("SELECT * FROM STOOLRESULT WHERE BMC_SLNO = @slno AND BMC_CNT = @cnt", "slno", BmcSlNo, "cnt", BmcCnt)
        End Function

        Public Function GetUrineMicroResult(ByVal BmcSlNo As String, ByVal BmcCnt As Integer) As DataTable
            Return _db.GetDataTable("SELECT * FROM URINEMICRO WHERE BMC_SLNO = @slno AND BMC_CNT = @cnt", "slno", BmcSlNo, "cnt", BmcCnt)
        End Function

    End Class

End Namespace
