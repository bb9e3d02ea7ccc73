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
                "LEFT JOIN CONSULTSESSION C ON C.CS_CODE = B.CS_CODE LEFT JOIN VISIT V ON V.APBK_SLNO = B.APBK_SLNO " &
                "WHERE B.MH_CODE = @hocode AND (@docode IN ('', 'All') OR B.APBK_DOCTORCODE = @docode) " &
                "AND CAST(B.APBK_APPDATE AS date) BETWEEN CAST(@fromdate AS date) AND CAST(@todate AS date) ORDER BY B.APBK_APPDATE",
                "hocode", HoCode, "docode", DoCode, "fromdate", FromDate, "todate", ToDate)
        End Function

        ''' <summary>
        ''' The doctor's token settings for session CsCode in hospital HoCode: the minutes a token
        ''' (SSN_DURATION), the doctor's start (DOD_CON_STARTDT) and the session's (CSN_STIME).
        ''' </summary>
        Public Function GetDocTokenSettings(ByVal DoCode As String, ByVal HoCode As String, ByVal CsCode As String) As DataTable
            Return _db.GetDataTable("SELECT T.SSN_DURATION, T.DOD_CON_STARTDT, C.CSN_STIME FROM DOCTOKENSETTINGS T LEFT JOIN CONSULTSESSION C ON C.CS_CODE = T.CS_CODE " &
                "WHERE T.DO_CODE = @docode AND T.MH_CODE = @hocode AND T.CS_CODE = @cscode", "docode", DoCode, "hocode", HoCode, "cscode", CsCode)
        End Function

    End Class

End Namespace
