Namespace Cylaza.Mediware.CAS.Domain

    Public Class OutPatientBLL

        ''' <summary>
        ''' Every query below goes through this one helper, with its parameters passed as name and
        ''' value pairs after the SQL text.
        ''' </summary>
        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' External admissions of the doctor (empty: any) entered from FromDate to ToDate, for the
        ''' patient PtNo and status EacStatus (empty: any), with the patient's details and the external
        ''' doctor's department and hospital.
        ''' </summary>
        Public Function GetEmpanelledAdmitList(ByVal DoCode As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal PtNo As String, ByVal EacStatus As String) As DataTable
            ' Both ends of the range are compared as whole days, so an entry made on FromDate or
            ' ToDate counts whatever its time, and EAD_ENTDATE is returned cut to midnight. The
            ' patient join is inner, so an admission without a PATIENT row is dropped, while a
            ' missing referring doctor only leaves DOC_NAME, DPC_DESC and RHC_DESC null. age()
            ' splits the age into parts, e.g. 4 years 2 months 14 days gives 4, 2 and 14 in the
            ' three columns. INFECTSTATUS is the lowest DSC_TYPE among the patient's diseases not
            ' yet released, or null if there are none.
            Return _db.GetDataTable("SELECT E.EAC_SLNO, E.VSC_SLNO, E.PT_NO, E.DO_CODE, E.EAC_REFDOCODE, E.EAC_BED, E.EAC_STATUS, " &
                "date_trunc('day', E.EAD_ENTDATE) AS EAD_ENTDATE, E.EAD_ADMDATE, E.EAD_DISC, E.ED_SLNO, P.PTC_PTNAME AS PATIENTNAME, P.PTC_PHOTO AS PATIENTPHOTO, " &
                "COALESCE(P.PTC_SEX, '') AS PTC_SEX, date_part('year', age(P.PTD_DOB)) AS PTN_YEARAGE, date_part('month', age(P.PTD_DOB)) AS MONTHAGE, " &
                "date_part('day', age(P.PTD_DOB)) AS DAYAGE, S.SAC_ALIAS, N.NTC_DESC AS NATIONALITY, X.DOC_NAME, DP.DPC_DESC, H.MHC_DESC AS RHC_DESC, " &
                "(SELECT MIN(I.DSC_TYPE) FROM PATINFDISEASE F JOIN INFDISEASE I ON I.DS_CODE = F.DS_CODE " &
                "WHERE F.PT_NO = E.PT_NO AND (F.PTD_RELEASEDATE IS NULL OR F.PTD_RELEASEDATE > now())) AS INFECTSTATUS " &
                "FROM EXTADMISSION E JOIN PATIENT P ON P.PT_NO = E.PT_NO LEFT JOIN SALUTATION S ON S.SA_CODE = P.SA_CODE " &
                "LEFT JOIN NATIONALITY N ON N.NT_CODE = P.NT_CODE LEFT JOIN DOCTOR X ON X.DO_CODE = E.EAC_REFDOCODE " &
                "LEFT JOIN DEPARTMENT DP ON DP.DP_CODE = X.DP_CODE LEFT JOIN HOSPITAL H ON H.MH_CODE = X.MH_CODE " &
                "WHERE (@docode = '' OR E.DO_CODE = @docode) AND CAST(E.EAD_ENTDATE AS date) BETWEEN CAST(@fromdate AS date) AND CAST(@todate AS date) " &
                "AND (@ptno = '' OR E.PT_NO = @ptno) AND (@status = '' OR E.EAC_STATUS = @status) ORDER BY E.EAD_ADMDATE",
                "docode", DoCode, "fromdate", FromDate, "todate", ToDate, "ptno", PtNo, "status", EacStatus)
        End Function

        ''' <summary>
        ''' External doctors' admission requests to the doctor (empty: any) made from FromDate to ToDate,
        ''' for the patient PtNo and status VscStatus (empty: any), with the patient's details, the
        ''' doctor's department and the external doctor's hospital.
        ''' </summary>
        Public Function GetEmpanelledRequestList(ByVal DoCode As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal PtNo As String, ByVal VscStatus As String) As DataTable
            ' Filters and age columns work as in GetEmpanelledAdmitList, with VSD_DATE as the
            ' whole-day range. Here DPC_DESC is the department of the requested doctor (D), while
            ' RHC_DESC is the hospital of the external doctor (X); either is null when its doctor
            ' row is missing. Rows are ordered by the request date, not by VSD_EXTADMREQDATE.
            Return _db.GetDataTable("SELECT R.VSC_SLNO, R.PT_NO, R.DO_CODE, R.VSC_EXTREFDOCODE, R.VSD_DATE, R.VSD_EXTADMREQDATE, R.VSC_STATUS, R.VSC_FIRST, " &
                "R.INS_SLNO, R.SC_CODE AS SCHEMECODE, R.EMERGENCY, P.PTC_PTNAME AS PATIENTNAME, P.PTC_PHOTO AS PATIENTPHOTO, COALESCE(P.PTC_SEX, '') AS PTC_SEX, " &
                "date_part('year', age(P.PTD_DOB)) AS PTN_YEARAGE, date_part('month', age(P.PTD_DOB)) AS MONTHAGE, date_part('day', age(P.PTD_DOB)) AS DAYAGE, " &
                "S.SAC_ALIAS, D.DOC_NAME, DP.DPC_DESC, H.MHC_DESC AS RHC_DESC, (SELECT MIN(I.DSC_TYPE) FROM PATINFDISEASE F JOIN INFDISEASE I ON I.DS_CODE = F.DS_CODE " &
                "WHERE F.PT_NO = R.PT_NO AND (F.PTD_RELEASEDATE IS NULL OR F.PTD_RELEASEDATE > now())) AS INFECTSTATUS " &
                "FROM EXTADMREQUEST R JOIN PATIENT P ON P.PT_NO = R.PT_NO LEFT JOIN SALUTATION S ON S.SA_CODE = P.SA_CODE " &
                "LEFT JOIN DOCTOR D ON D.DO_CODE = R.DO_CODE LEFT JOIN DEPARTMENT DP ON DP.DP_CODE = D.DP_CODE " &
                "LEFT JOIN DOCTOR X ON X.DO_CODE = R.VSC_EXTREFDOCODE LEFT JOIN HOSPITAL H ON H.MH_CODE = X.MH_CODE " &
                "WHERE (@docode = '' OR R.DO_CODE = @docode) AND CAST(R.VSD_DATE AS date) BETWEEN CAST(@fromdate AS date) AND CAST(@todate AS date) " &
                "AND (@ptno = '' OR R.PT_NO = @ptno) AND (@status = '' OR R.VSC_STATUS = @status) ORDER BY R.VSD_DATE",
                "docode", DoCode, "fromdate", FromDate, "todate", ToDate, "ptno", PtNo, "status", VscStatus)
        End Function

        ''' <summary>Pending stop-consultation requests of hospital HoCode for the day sDate (dd/MM/yyyy).</summary>
        Public Function GetStopConsultationDet(ByVal HoCode As String, ByVal sDate As String) As DataTable
            ' sDate must be written day first, then month, then four-digit year; TO_DATE reads it
            ' by that pattern, not by the server's locale. Only rows still in status P come back,
            ' and no order is given.
            Return _db.GetDataTable("SELECT SC_SLNO, DO_CODE, SCD_DATE FROM STOPCONSULTREQ WHERE MH_CODE = @hocode AND SCD_DATE = TO_DATE(@date, 'dd/MM/yyyy') AND SCC_STATUS = 'P'",
                "hocode", HoCode, "date", sDate)
        End Function

        ''' <summary>Insurance queries to the doctor from module CallFrom not yet replied to.</summary>
        Public Function GetInsuranceQuery(ByVal CallFrom As String, ByVal DoCode As String) As DataTable
            ' Both values are matched exactly, with no empty-string wildcard as in the list
            ' methods, so an empty DoCode returns only queries whose DO_CODE is itself empty.
            ' Queries whose IQC_REPLIED is anything but N, null included, are left out.
            Return _db.GetDataTable("SELECT IQ_SLNO, PT_NO, IQC_QUERY FROM INSQUERY WHERE IQC_MODULE = @callfrom AND DO_CODE = @docode AND IQC_REPLIED = 'N'",
                "callfrom", CallFrom, "docode", DoCode)
        End Function

        ''' <summary>
        ''' Out-patient visits of the doctor (All or empty: any) that arrived from FromDate to ToDate, with
        ''' the patient's details. The care desk (CallFrom CD) lists those UserCode registered (empty:
        ''' any user). ListType Y gives casualty doctors' visits, of TriageCat (empty: any); OB gives
        ''' visits given an observation bed.
        ''' </summary>
        Public Function GetOutPatientList(ByVal DoCode As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal UserCode As String, ByVal CallFrom As String, ByVal ListType As String, ByVal TriageCat As String) As DataTable
            ' DoCode All or empty drops the doctor filter. The UserCode filter applies only when
            ' CallFrom is CD and UserCode is set; ListType Y keeps casualty doctors only, OB keeps
            ' visits with a bed, and any other ListType adds neither. PatientType is Observation
            ' when VSC_OBSERVATION is Y or D, otherwise In-Patient if the patient has any
            ' INPATIENT row, otherwise null. VSC_EXTADMN is the lowest status of the visit's
            ' external admissions, or empty; BookingNo is 0 without a booking; DrRemarksCnt counts
            ' all DOCREMARKS of this patient with the visit's doctor.
            Return _db.GetDataTable("SELECT V.VSC_SLNO, V.PT_NO, V.DO_CODE, X.DOC_NAME, V.VSD_DATE, to_char(V.VSD_DATE, 'HH12:MI:SS AM') AS VISIT, V.VSC_STATUS, V.VSC_FIRST, V.VSC_ENT, " &
                "COALESCE(DS.DSC_CONSULTTYPE, 'N') AS consultType, V.VSN_TOKEN, to_char(V.VSD_APPTIME, 'HH12:MI AM') AS VSD_APPTIME, V.VSD_CONSULTSTART AS ConsultStartTime, " &
                "V.VSC_RESULTREADY, V.VSC_REOPENSTATUS, V.VSC_OBSERVATION, V.VSC_ROOM AS Room, V.VSC_BED AS BedDesc, V.VSC_TRIAGE, V.INS_SLNO, V.SC_CODE AS SchemeCode, " &
                "V.VSC_EMERGENCY AS EMERGENCY, V.VSC_MLC, V.VSC_FOLLOWUP, V.VSC_TELECONSULT, V.VSC_RECONSULT, V.VSN_SERIALNO, V.CS_CODE, C.CSC_DESC, C.CSC_ALIAS, " &
                "COALESCE(V.APBK_SLNO, 0) AS BookingNo, V.VSD_APPTIME AS AppointmentTime, V.VSC_OBSERVATION AS Observation, SC.SCC_DESC AS SchemeName, R.CRC_DESC, P.PTC_SCANNED, " &
                "CASE WHEN V.VSC_OBSERVATION IN ('Y', 'D') THEN 'Observation' WHEN EXISTS (SELECT 1 FROM INPATIENT I WHERE I.PT_NO = V.PT_NO) THEN 'In-Patient' END AS PatientType, " &
                "COALESCE((SELECT MIN(E.EAC_STATUS) FROM EXTADMISSION E WHERE E.VSC_SLNO = V.VSC_SLNO), '') AS VSC_EXTADMN, " &
                "(SELECT COUNT(*) FROM DOCREMARKS K WHERE K.PT_NO = V.PT_NO AND K.DO_CODE = V.DO_CODE) AS DrRemarksCnt, P.PTC_PTNAME AS PATIENTNAME, P.PTC_PHOTO AS PATIENTPHOTO, P.PTC_SEX, " &
                "P.PTC_MOBILE, P.PTC_PTTYPE AS PTTYPE, S.SAC_ALIAS, N.NTC_DESC AS NATIONALITY, date_part('year', age(P.PTD_DOB)) AS PTN_YEARAGE, " &
                "date_part('month', age(P.PTD_DOB)) AS MONTHAGE, date_part('day', age(P.PTD_DOB)) AS DAYAGE, " &
                "(SELECT MIN(I.DSC_TYPE) FROM PATINFDISEASE F JOIN INFDISEASE I ON I.DS_CODE = F.DS_CODE " &
                "WHERE F.PT_NO = V.PT_NO AND (F.PTD_RELEASEDATE IS NULL OR F.PTD_RELEASEDATE > now())) AS INFECTSTATUS " &
                "FROM VISIT V JOIN PATIENT P ON P.PT_NO = V.PT_NO JOIN DOCTOR X ON X.DO_CODE = V.DO_CODE LEFT JOIN DOCTORSETTINGS DS ON DS.DO_CODE = V.DO_CODE " &
                "LEFT JOIN SALUTATION S ON S.SA_CODE = P.SA_CODE LEFT JOIN NATIONALITY N ON N.NT_CODE = P.NT_CODE LEFT JOIN CONSULTSESSION C ON C.CS_CODE = V.CS_CODE " &
                "LEFT JOIN SCHEME SC ON SC.SC_CODE = V.SC_CODE LEFT JOIN CONSULTROOM R ON R.CR_CODE = V.CR_CODE " &
                "WHERE (@docode IN ('', 'All') OR V.DO_CODE = @docode) AND CAST(V.VSD_DATE AS date) BETWEEN CAST(@fromdate AS date) AND CAST(@todate AS date) " &
                "AND (@callfrom <> 'CD' OR @usercode = '' OR V.VSC_USER = @usercode) AND (@listtype <> 'Y' OR X.DOC_CASUALTY = 'Y') " &
                "AND (@listtype <> 'OB' OR V.VSC_BED IS NOT NULL) AND (@triagecat = '' OR V.VSC_TRIAGE = @triagecat) ORDER BY V.VSD_DATE",
                "docode", DoCode, "fromdate", FromDate, "todate", ToDate, "usercode", UserCode, "callfrom", CallFrom, "listtype", ListType, "triagecat", TriageCat)
        End Function

    End Class

End Namespace
