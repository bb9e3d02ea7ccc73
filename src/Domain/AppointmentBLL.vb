Namespace Cylaza.Mediware.CAS.Domain

    Public Class AppointmentBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' The cancelled appointment ApBkSlNo, with the names of the users who booked, edited and cancelled it.
        ''' </summary>
        Public Function GetCancelledAppointment(ByVal ApBkSlNo As String) As DataTable
            Return _db.GetDataTable("SELECT B.APBK_PTNO, B.APBK_PTNAME, C.USC_NAME AS CreatedUser, E.USC_NAME AS EditedUser, B.APBK_APPCREATEDON, " &
                "X.USC_NAME AS CancelledUser, B.APBK_CANCELLEDDATE, B.APBK_APPCANCELREMARK FROM APPBOOKING B " &
                "LEFT JOIN USERS C ON C.US_CODE = B.APBK_CREATEDBY LEFT JOIN USERS E ON E.US_CODE = B.APBK_EDITEDBY " &
                "LEFT JOIN USERS X ON X.US_CODE = B.APBK_CANCELLEDBY WHERE CAST(B.APBK_SLNO AS varchar) = @slno AND B.APBK_APPCANCEL = 'Y'",
                "slno", ApBkSlNo)
        End Function

        ''' <summary>
        ''' The hospital's time format, its type and whether standby appointments show in the scheduler (Y or N).
        ''' </summary>
        Public Function getHospitalTimeFormatType() As String()
            Dim dt As DataTable = _db.GetDataTable("SELECT HSC_TIMEFORMAT, HSC_TIMEFORMATTYPE, HSC_STANDBYCAS FROM HOSPITALSETTINGS")
            If dt.Rows.Count = 0 Then Return New String() {"", "", ""}
            Return New String() {dt.Rows(0)(0).ToString(), dt.Rows(0)(1).ToString(), dt.Rows(0)(2).ToString()}
        End Function

        ''' <summary>
        ''' Appointments in hospital MhCode of the doctors sDoctors (codes separated by commas, -1 for all)
        ''' from FromDate to ToDate, cancelled ones too, with their times as HHmm numbers and their date as dd/MM/yyyy.
        ''' </summary>
        Public Function GetAppointmentAsDt(ByVal sDoctors As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal MhCode As String) As DataTable
            Return _db.GetDataTable("SELECT B.APBK_SLNO, B.APBK_DOCTORCODE, B.APBK_APPCANCEL, B.APBK_APPSTANDBY, B.APBK_APPFROM, B.APBK_APPTO, " &
                "CAST(to_char(B.APBK_APPFROM, 'HH24MI') AS integer) AS APBK_APPNFROM, CAST(to_char(B.APBK_APPTO, 'HH24MI') AS integer) AS APBK_APPNTO, " &
                "to_char(B.APBK_APPDATE, 'DD/MM/YYYY') AS APBK_CAPPDATE, B.APBK_LOCALHOSPITALCODE, B.APBK_APPREMARKS, B.APBK_PTNO, B.APBK_PTNAME, B.APBK_PTADDRESS, " &
                "N.NSC_ALIAS, B.ADC_TELECONSULT, B.ADC_CONSULTFEE, B.APBK_APPARRIVALMARK, B.APBK_APPCONFIRM, B.APPTYPE, B.VSC_FOLLOWUP, P.PTC_PTTYPE AS PTTYPE, " &
                "B.APBK_APPFROMMODULE, B.APBK_APPTOKEN, B.APBK_SESSIONCODE, B.OPDC_CODE FROM APPBOOKING B " &
                "LEFT JOIN NURSESTATION N ON N.NS_CODE = B.NS_CODE LEFT JOIN PATIENT P ON P.PT_NO = B.APBK_PTNO " &
                "WHERE B.MH_CODE = @mhcode AND (@doctors = '-1' OR B.APBK_DOCTORCODE = ANY(string_to_array(@doctors, ','))) " &
                "AND CAST(B.APBK_APPDATE AS date) BETWEEN CAST(@fromdate AS date) AND CAST(@todate AS date) ORDER BY B.APBK_APPFROM, B.APBK_SLNO",
                "mhcode", MhCode, "doctors", sDoctors, "fromdate", FromDate, "todate", ToDate)
        End Function

        ''' <summary>
        ''' Leave on LeaveDate of the doctors sDoctors of hospital MhCode, one row a session on leave (every
        ''' session for a leave without one), with the session times as HHmm numbers ST_TIME and EN_TIME.
        ''' </summary>
        Public Function GetDoctorsLeaveFortheDay(ByVal sDoctors As String, ByVal LeaveDate As Date, ByVal MhCode As String) As DataTable
            Return _db.GetDataTable("SELECT L.DO_CODE, C.CS_CODE, L.DOC_REMARKS, C.CSN_STIME, C.CSN_ETIME, CAST(to_char(C.CSN_STIME, 'HH24MI') AS integer) AS ST_TIME, " &
                "CAST(to_char(C.CSN_ETIME, 'HH24MI') AS integer) AS EN_TIME FROM DOCLEAVE L JOIN DOCTOR D ON D.DO_CODE = L.DO_CODE " &
                "JOIN CONSULTSESSION C ON L.CS_CODE IS NULL OR C.CS_CODE = L.CS_CODE " &
                "WHERE L.DO_DATE = CAST(@leavedate AS date) AND D.MH_CODE = @mhcode AND (@doctors = '-1' OR L.DO_CODE = ANY(string_to_array(@doctors, ',')))",
                "leavedate", LeaveDate, "mhcode", MhCode, "doctors", sDoctors)
        End Function

        ''' <summary>
        ''' Whether the doctor's scheduler shows standby appointments (DOC_SHOWSTANDBYAPP), for a doctor of hospital MhCode.
        ''' </summary>
        Public Function GetDrStandByappParam(ByVal DoCode As String, ByVal MhCode As String) As DataTable
            Return _db.GetDataTable("SELECT DOC_SHOWSTANDBYAPP FROM DOCTOR WHERE DO_CODE = @docode AND MH_CODE = @mhcode", "docode", DoCode, "mhcode", MhCode)
        End Function

        Public Function GetHospitalHolidays(ByVal MhCode As String) As DataTable
            Return _db.GetDataTable("SELECT HOD_DATE, HOC_DESC FROM HOSPHOLIDAY WHERE MH_CODE = @mhcode ORDER BY HOD_DATE", "mhcode", MhCode)
        End Function

        ''' <summary>
        ''' The non-consulting weekdays (DOC_NONCON, e.g. SAT,SUN) of the doctors sDoctors of hospital MhCode.
        ''' </summary>
        Public Function GetNonConsultingDays(ByVal sDoctors As String, ByVal MhCode As String) As DataTable
            Return _db.GetDataTable("SELECT DO_CODE, MH_CODE, DOC_NONCON FROM VW_DOCTOR WHERE MH_CODE = @mhcode AND (@doctors = '-1' OR DO_CODE = ANY(string_to_array(@doctors, ',')))",
                "mhcode", MhCode, "doctors", sDoctors)
        End Function

        ''' <summary>
        ''' The token sessions in hospital MhCode of the doctors sDoctors (codes separated by commas, -1 for
        ''' all), of the session CsCode only unless it is empty: tokens (SSN_ADVBOOK), first non-priority
        ''' token (SSN_ADVSTART), minutes a token (SSN_DURATION) and start, in session order.
        ''' </summary>
        Public Function GetDocTokenSettings(ByVal sDoctors As String, ByVal MhCode As String, ByVal CsCode As String) As DataTable
            Return _db.GetDataTable("SELECT T.DO_CODE, D.DOC_NAME, T.CS_CODE, C.CSC_DESC, C.CSN_STIME, T.SSN_ADVBOOK, T.SSN_ADVSTART, T.SSN_DURATION, T.DOD_CON_STARTDT " &
                "FROM DOCTOKENSETTINGS T JOIN DOCTOR D ON D.DO_CODE = T.DO_CODE JOIN CONSULTSESSION C ON C.CS_CODE = T.CS_CODE " &
                "WHERE T.MH_CODE = @mhcode AND (@cscode = '' OR T.CS_CODE = @cscode) AND (@doctors = '-1' OR T.DO_CODE = ANY(string_to_array(@doctors, ','))) " &
                "ORDER BY D.DOC_NAME, CAST(C.CSN_STIME AS time)",
                "mhcode", MhCode, "cscode", CsCode, "doctors", sDoctors)
        End Function

        ''' <summary>Pending procedure requisitions of hospital HoCode for the day AppDate.</summary>
        Public Function GetPendingProcedures(ByVal AppDate As Date, ByVal HoCode As String) As DataTable
            Return _db.GetDataTable("SELECT PR_SLNO, PT_NO, PD_CODE FROM PROCREQUISITION WHERE CAST(PRD_DATE AS date) = CAST(@date AS date) AND MH_CODE = @hocode AND PRC_STATUS = 'P'",
                "date", AppDate, "hocode", HoCode)
        End Function

        ''' <summary>
        ''' Appointments in hospital HoCode with the doctor (All or empty: any) from FromDate to ToDate,
        ''' with the patient's details and the state of the visit each led to (empty when none).
        ''' SERIALNO numbers a doctor's bookings of a day.
        ''' </summary>
        Public Function GetAppointmentDetails(ByVal HoCode As String, ByVal DoCode As String, ByVal FromDate As Date, ByVal ToDate As Date) As DataTable
            Return _db.GetDataTable("SELECT B.APBK_SLNO, B.APBK_PTNO, B.APBK_PTNAME, B.APBK_APPDATE, B.APBK_APPFROM, B.APBK_APPFROM AS AppointmentTime, B.APBK_APPTOKEN, " &
                "B.APBK_DOCTORCODE, B.APBK_APPCONFIRM, B.APBK_APPCANCEL, B.APBK_APPARRIVALMARK, B.APBK_PTMOBILE, B.APBK_NOTES AS ApBk_AppRemarks, B.ADC_TELECONSULT, " &
                "row_number() OVER (PARTITION BY B.APBK_DOCTORCODE, CAST(B.APBK_APPDATE AS date) ORDER BY B.APBK_SLNO) AS SERIALNO, C.CSC_DESC AS Session, " &
                "P.PTC_LOPHONE, P.PTC_PTTYPE AS PTTYPE, N.NTC_DESC AS NATIONALITY, date_part('year', age(P.PTD_DOB)) AS YEARAGE, date_part('month', age(P.PTD_DOB)) AS MONTHAGE, " &
                "date_part('day', age(P.PTD_DOB)) AS DAYAGE, CASE P.PTC_SEX WHEN 'M' THEN 'Male' WHEN 'F' THEN 'Female' ELSE P.PTC_SEX END AS SEX, " &
                "COALESCE(V.VSC_STATUS, '') AS VSC_STATUS, COALESCE(V.VSC_RESULTREADY, 'N') AS VSC_RESULTREADY, COALESCE(V.VSC_RECONSULT, 'N') AS VSC_RECONSULT, " &
                "(SELECT MIN(I.DSC_TYPE) FROM PATINFDISEASE F JOIN INFDISEASE I ON I.DS_CODE = F.DS_CODE " &
                "WHERE F.PT_NO = B.APBK_PTNO AND (F.PTD_RELEASEDATE IS NULL OR F.PTD_RELEASEDATE > now())) AS INFECTSTATUS " &
                "FROM APPBOOKING B LEFT JOIN PATIENT P ON P.PT_NO = B.APBK_PTNO LEFT JOIN NATIONALITY N ON N.NT_CODE = P.NT_CODE " &
                "LEFT JOIN CONSULTSESSION C ON C.CS_CODE = B.APBK_SESSIONCODE LEFT JOIN VISIT V ON V.APBK_SLNO = B.APBK_SLNO " &
                "WHERE B.MH_CODE = @hocode AND (@docode IN ('', 'All') OR B.APBK_DOCTORCODE = @docode) " &
                "AND CAST(B.APBK_APPDATE AS date) BETWEEN CAST(@fromdate AS date) AND CAST(@todate AS date) ORDER BY B.APBK_APPDATE",
                "hocode", HoCode, "docode", DoCode, "fromdate", FromDate, "todate", ToDate)
        End Function

    End Class

End Namespace
