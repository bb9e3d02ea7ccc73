Imports NUnit.Framework

''' <summary>The CSSD booking copy and the dialysis and physiotherapy booking cards of AjaxRequest.CssdDialysisPhysioAppointments.vb.</summary>
<TestFixture>
Public Class CssdDialysisPhysioTests

    ''' <summary>Born 28 years ago tomorrow: the birthday is still to come, so the age is 27 years, 11 months and some days.</summary>
    Private Shared ReadOnly BirthdayTomorrow As Date = Date.Today.AddDays(1).AddYears(-28)

    ''' <summary>
    ''' Builds the age text the cards should show for a birth date of BirthdayTomorrow. It is the
    ''' birth date in invariant "dd MMM yyyy" form, then 27 years and 11 months, then the days from
    ''' 27 years 11 months after birth up to today. Example: if today is the 15th and the previous
    ''' month has 30 days, the birth day is the 16th. The 27-year-11-month mark is then the 16th of
    ''' the previous month, so "29 Days " follows. The trailing space matters because the expected
    ''' text continues with ", M".
    ''' </summary>
    Private Shared Function AgeOfBirthdayTomorrow() As String
        Return BirthdayTomorrow.ToString("dd MMM yyyy", System.Globalization.CultureInfo.InvariantCulture) & " - 27 Years 11 Months " & (Date.Today - BirthdayTomorrow.AddYears(27).AddMonths(11)).Days & " Days "
    End Function

    ''' <summary>
    ''' Runs once for the fixture. The TRUNCATE empties every table the cards read, so each run
    ''' starts from the same rows. The copy and move tests write to their own equipment codes, AUTO2
    ''' and AUTO3, so their new rows never appear in each other's Booking result.
    ''' </summary>
    <OneTimeSetUp>
    Public Sub Seed()
        ' Each row feeds one case. PT1's birth date is BirthdayTomorrow and PT2 has none. Visit 7
        ' has two dialysis visits with different doctors on different days. Dialysis booking 2 has
        ' no patient number, a name holding markup and a birth date 12 years before today. Booking
        ' 3 has neither a created nor an edited time. Physio booking 2 has no patient and no
        ' doctor.
        Sql("TRUNCATE USERS, PATIENT, CSSDBOOKING, DIALYSISVISIT, DIALBOOKING, PHYSIOAPPOINTMENT, DOCTOR, DEPARTMENT;" &
            "INSERT INTO DEPARTMENT VALUES ('NEP','Nephrology','C'),('PHY','Physiotherapy','P');" &
            "INSERT INTO DOCTOR (DO_CODE, DOC_NAME, DP_CODE) VALUES ('D1','JOHN SMITH','NEP'),('D5','ANNA LEE','PHY');" &
            "INSERT INTO USERS (US_CODE, USC_NAME) VALUES ('U1','Nurse One'),('U2','Clerk Two');" &
            "INSERT INTO PATIENT (PT_NO, PTC_PTNAME, PTC_SEX, PTD_DOB) VALUES ('PT1','RAVI','M','" & BirthdayTomorrow.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture) & "'),('PT2','SITA','F',NULL);" &
            "INSERT INTO CSSDBOOKING (CBN_SLNO, EQ_CODE, CBD_STARTTIME, CBD_ENDTIME, CBC_REMARKS) VALUES (1,'AUTO1','2026-12-14 08:00','2026-12-14 08:30','Theatre set'),(2,'AUTO1','2026-12-14 09:00','2026-12-14 09:30','Ward set'),(3,'AUTO1','2026-12-14 10:00','2026-12-14 10:30','Spare set');" &
            "INSERT INTO DIALYSISVISIT VALUES (7,'PT1','D1','2026-12-01'),(7,'PT1','D5','2026-12-08');" &
            "INSERT INTO DIALBOOKING VALUES (1,7,'PT1','Ravi Kumar','M',NULL,'12 Main St','Ravi@Mail.com','555','2026-12-15','2026-12-15 07:30','2026-12-15 11:30','Y','N','2026-12-10 14:05','2026-12-11 09:15')," &
            "(2,9,'','Walk In <b>','F',CURRENT_DATE - interval '12 years',NULL,NULL,NULL,'2026-12-16','2026-12-16 08:00','2026-12-16 12:00','N','Y','2026-12-10 14:05',NULL)," &
            "(3,9,'','No Dates','M',NULL,NULL,NULL,NULL,'2026-12-16','2026-12-16 13:00','2026-12-16 14:00','N','N',NULL,NULL);" &
            "INSERT INTO PHYSIOAPPOINTMENT VALUES (1,'PT2','Sita','F','1985-01-01','Lake Road',NULL,'777','D5','2026-12-15','2026-12-15 10:00','2026-12-15 10:45','N','Y','2026-12-12 16:20',NULL,'U2')," &
            "(2,'','Guest','M','" & BirthdayTomorrow.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture) & "',NULL,'G@X.ORG',NULL,'','2026-12-16','2026-12-16 09:00','2026-12-16 09:30','Y','N','2026-12-12 16:20','2026-12-13 18:40','U1');")
    End Sub

    ''' <summary>
    ''' Returns every CSSD booking of one equipment code as "start end remarks cancel-flag", joined
    ''' with commas. With PostgreSQL's || operator, a null part makes the whole row text null and
    ''' string_agg skips it, so an expected trailing "N" also proves the cancel flag was written.
    ''' </summary>
    Private Shared Function Booking(ByVal equipment As String) As Object
        Return Sql("SELECT string_agg(CBD_STARTTIME || ' ' || CBD_ENDTIME || ' ' || CBC_REMARKS || ' ' || CBC_CANCEL, ',') FROM CSSDBOOKING WHERE EQ_CODE = '" & equipment & "'")
    End Function

    <Test>
    Public Sub CopiedBooking_IsSavedAtTheNewTime_AndNeedsADuration()
        ' Copies booking 1 to AUTO2 (sMode C). sNewAppTime decodes to "09:30 - 45", a start time
        ' and a length in minutes, and the reply "1" marks success.
        Assert.AreEqual("1", Job("CopyAppointmentRadio&nAppBlockSlno=1&AppBKLhcode=H1&EquipmentCode=AUTO2&sNewAppDate=20/12/2026&sNewAppTime=09:30%20-%2045&sMode=C"))
        ' The end time is the start plus the length: 09:30 + 45 minutes = 10:15. The remarks carry
        ' over and the new row is not cancelled.
        Assert.AreEqual("2026-12-20 09:30:00 2026-12-20 10:15:00 Theatre set N", Booking("AUTO2"))
        ' A copy leaves its source booking active.
        Assert.AreEqual("N", Sql("SELECT CBC_CANCEL FROM CSSDBOOKING WHERE CBN_SLNO = 1"))
        ' Without the " - minutes" part, the copy is refused with "Cannot Copy Appoinment."
        ' followed by the exception message.
        Assert.AreEqual("Cannot Copy Appoinment. Index was outside the bounds of the array.", Job("CopyAppointmentRadio&nAppBlockSlno=1&AppBKLhcode=H1&EquipmentCode=AUTO4&sNewAppDate=20/12/2026&sNewAppTime=09:30&sMode=C"))
    End Sub

    <Test>
    Public Sub MovedBooking_CancelsTheOld_OnlyWhenTheNewIsSaved()
        ' Moves booking 2 to AUTO3 (sMode X) with "14:00 - 30".
        Assert.AreEqual("1", Job("CopyAppointmentRadio&nAppBlockSlno=2&AppBKLhcode=H1&EquipmentCode=AUTO3&sNewAppDate=21/12/2026&sNewAppTime=14:00%20-%2030&sMode=X"))
        ' 14:00 + 30 minutes = 14:30, and the remarks come along.
        Assert.AreEqual("2026-12-21 14:00:00 2026-12-21 14:30:00 Ward set N", Booking("AUTO3"))
        Assert.AreEqual("Y Cancelled Against Move", Sql("SELECT CBC_CANCEL || ' ' || CBC_CANCELREMARKS FROM CSSDBOOKING WHERE CBN_SLNO = 2"))
        ' A 21-character equipment code makes the save fail, so the reply starts with the move
        ' failure text.
        StringAssert.StartsWith("Cannot Move Appoinment. ", Job("CopyAppointmentRadio&nAppBlockSlno=3&AppBKLhcode=H1&EquipmentCode=" & New String("E"c, 21) & "&sNewAppDate=21/12/2026&sNewAppTime=14:00%20-%2030&sMode=X"))
        ' Booking 3 stays uncancelled, so a source is cancelled only once its new row has been
        ' saved.
        Assert.AreEqual("N", Sql("SELECT CBC_CANCEL FROM CSSDBOOKING WHERE CBN_SLNO = 3"))
    End Sub

    <Test>
    Public Sub DialysisCard_ShowsFirstVisitDoctor_PatientAge_ContactsAndSessionUser()
        Dim html As String = Job("GetAppointmentInfoDialysis&Bkslno=1&lhcode=H1&SlotSerial=1")
        ' Visit 7 has two visits, and the doctor and speciality shown are those of the earlier
        ' one, D1, not D5. Booking 1's second flag is N, so the confirm icon appears instead of
        ' Arrived.
        StringAssert.Contains("<h1 class='tDoctor'>Dr.JOHN SMITH</h1><br/>         <h2 class='tSpeciality'>Nephrology</h2>   <img src='img/confirm.png'", html)
        StringAssert.DoesNotContain("Arrived", html)
        ' The booking has no birth date, so the age is taken from PT1's patient record, as worked
        ' out in AgeOfBirthdayTomorrow.
        StringAssert.Contains("<h1 class='tPatientName'>Ravi Kumar<br/>PT1</h1>                 <h1 class='tAge'>" & AgeOfBirthdayTomorrow() & ", M</h1>", html)
        StringAssert.Contains("<h1 class='tTime'>07:30 To 11:30</h1>", html)
        ' The e-mail is shown in lower case although it is stored mixed-case.
        StringAssert.Contains("<h3 class='tAddress'>12 Main St</h3><br/>                 <h3 class='tAddress'>ravi@mail.com</h3><br/>                    <h3 class='tAddress'>555</h3>", html)
        ' Both times are shown as dd/MM/yyyy hh:mm tt. No DIALBOOKING column holds a user code, so
        ' the editor named here does not come from the booking row.
        StringAssert.Contains("Created On:10/12/2026 02:05 PM</h3><br/>                 <h3 class='tAddress'>Last Edited On:11/12/2026 09:15 AM  By Nurse One</h3>", html)
    End Sub

    <Test>
    Public Sub DialysisCard_WithoutVisitOrPatientNumber_UsesTheBookedBirthDate_AndShowsOnlyTheDatesItHas()
        Dim html As String = Job("GetAppointmentInfoDialysis&Bkslno=2&lhcode=H1&SlotSerial=1")
        ' Visit 9 has no dialysis visits, so the doctor heading holds only "Dr.".
        StringAssert.Contains("<h1 class='tDoctor'>Dr.</h1>", html)
        ' Booking 2's second flag is Y, which gives the Arrived icon.
        StringAssert.Contains("<img src='img/Arrived.png'", html)
        ' The name is HTML-encoded. With no patient number, the age comes from the booking's own
        ' birth date, exactly 12 years back, so only "12 Years " is shown with no months or days.
        StringAssert.Contains("<h1 class='tPatientName'>Walk In &lt;b&gt;</h1>                 <h1 class='tAge'>" & Date.Today.AddYears(-12).ToString("dd MMM yyyy") & " - 12 Years , F</h1>", html)
        StringAssert.Contains("<h1 class='tTime'>08:00 To 12:00</h1>                 <h2 class='tDate'>16/12/2026</h2>", html)
        ' Never edited: no edit line; neither entered nor edited (booking 3): no date line at all.
        StringAssert.Contains("Created On:10/12/2026 02:05 PM</h3><br/>             </div>", html)
        StringAssert.Contains("<hr/><br/>             </div>", Job("GetAppointmentInfoDialysis&Bkslno=3&lhcode=H1&SlotSerial=1"))
    End Sub

    <Test>
    Public Sub PhysioCard_PatientWithoutBirthDate_HasNoAge_AndNamesTheBookingEditor()
        Dim html As String = Job("GetAppointmentInfoPhysio&Bkslno=1&lhcode=H1&SlotSerial=1")
        ' Physio booking 1 shows doctor D5 with its department, and its second flag Y gives the
        ' Arrived icon.
        StringAssert.Contains("<h1 class='tDoctor'>Dr.ANNA LEE</h1><br/>         <h2 class='tSpeciality'>Physiotherapy</h2>  <img src='img/Arrived.png'", html)
        ' PT2 has no birth date, so no tAge element sits between the name and the time.
        StringAssert.Contains("<h1 class='tPatientName'>Sita<br/>PT2</h1>                 <h1 class='tTime'>10:00 To 10:45</h1>                 <h2 class='tDate'>15/12/2026</h2>", html)
        ' The null e-mail leaves no address line between the street and the phone.
        StringAssert.Contains("<h3 class='tAddress'>Lake Road</h3><br/>                 <h3 class='tAddress'>777</h3>", html)
        ' The edit time is null but a user is set, so the line reads "Last Edited By" with no "On"
        ' part.
        StringAssert.Contains("Created On:12/12/2026 04:20 PM</h3><br/>                 <h3 class='tAddress'>Last Edited By Clerk Two</h3>", html)
    End Sub

    <Test>
    Public Sub PhysioCard_WithoutPatientOrDoctor_UsesTheBookedBirthDate_AndEditDate()
        Dim html As String = Job("GetAppointmentInfoPhysio&Bkslno=2&lhcode=H1&SlotSerial=1")
        ' An empty doctor code gives an empty name and speciality, and flags Y, N give the confirm
        ' icon.
        StringAssert.Contains("<h1 class='tDoctor'>Dr.</h1><br/>         <h2 class='tSpeciality'></h2>   <img src='img/confirm.png'", html)
        ' With an empty patient number, no number follows the name and the age comes from the
        ' booked birth date, which equals BirthdayTomorrow.
        StringAssert.Contains("<h1 class='tPatientName'>Guest</h1>                 <h1 class='tAge'>" & AgeOfBirthdayTomorrow() & ", M</h1>", html)
        StringAssert.Contains("<h3 class='tAddress'>g@x.org</h3>", html)
        ' When both an edit time and user U1 are present, the line carries the time and the name.
        StringAssert.Contains("Last Edited On:13/12/2026 06:40 PM  By Nurse One", html)
    End Sub

End Class
