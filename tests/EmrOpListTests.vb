Imports NUnit.Framework

''' <summary>The doctor's out-patient and appointment list of AjaxRequest.OutPatientList.vb.</summary>
<TestFixture>
Public Class EmrOpListTests

    ''' <summary>
    ''' Formatted with the invariant culture so the separators stay slashes on any machine. The same
    ''' string is sent as FromDate and compared with the data-appdate and data-visitdate attributes
    ''' in the expected markup.
    ''' </summary>
    Private ReadOnly Today As String = Date.Today.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)

    ''' <summary>
    ''' Runs once for the whole fixture, so every test reads the same seeded rows. The tests that
    ''' depend on HSC_APPOINTMENTMODE set it themselves first rather than relying on what another
    ''' test left.
    ''' </summary>
    <OneTimeSetUp>
    Public Sub Seed()
        ' D1 is not a casualty doctor and has no DOCTORSETTINGS row; it gets bookings 101 to 104
        ' and visits V1 to V7. D2 is a casualty doctor with settings and a 10-minute MOR token
        ' slot; it gets booking 105 and visits V8 and V9. Booking 102 has no patient number, 103
        ' is cancelled and 104 is on hospital H2. V1 links to 101 and V9 to 105 through APBK_SLNO.
        ' BornAged sets birth dates relative to today, which the assertions read as 40Y 2M 5D for
        ' PT1 and 2M 5D for PT2. PT3 has no birth date.
        Sql("TRUNCATE DEPARTMENT, DOCTOR, DOCTORSETTINGS, HOSPITALSETTINGS, USERS, SALUTATION, NATIONALITY, PATIENT, INFDISEASE, PATINFDISEASE, INPATIENT, EXTADMISSION, " &
            "APPBOOKING, SCHEME, TRIAGEMASTER, VISIT, CONSULTSESSION, CONSULTROOM, DOCTOKENSETTINGS, DOCREMARKS;" &
            "INSERT INTO DOCTOR (DO_CODE, DOC_NAME, DOC_CASUALTY) VALUES ('D1','DR ANNA KING','N'),('D2','DR BEN CASE','Y');" &
            "INSERT INTO DOCTORSETTINGS (DO_CODE, DSC_CONSULTTYPE, DSC_DISPTOKEN, DSC_EXTERNALREFERRENCE, DSC_ORDERBYTOKEN, DSC_SHOWAPPTIMEINPATLIST, DSC_TOKENDISPTV, " &
            "DSC_WITHPTNAME, DSC_WITHPTNO, DSC_BEINGSEENOPT) VALUES ('D2','Y','Y','Y','Y','Y','Y','Y','N','Y');" &
            "INSERT INTO HOSPITALSETTINGS (HSC_WEBIMAGEPATH, HSC_DOCWISEPATREMARKS, HSC_SHOWPATIENTTYPEINLIST) VALUES ('/img','Y','Y');" &
            "INSERT INTO USERS (US_CODE, USC_NAME, DO_CODE) VALUES ('U1','Nurse','D1');" &
            "INSERT INTO SALUTATION (SA_CODE, SAC_ALIAS) VALUES ('MR','Mr.');" &
            "INSERT INTO NATIONALITY (NT_CODE, NTC_DESC) VALUES ('IN','Indian');" &
            "INSERT INTO PATIENT (PT_NO, SA_CODE, PTC_PTNAME, PTC_SEX, PTD_DOB, NT_CODE, PTC_MOBILE, PTC_LOPHONE, PTC_SCANNED) VALUES " &
            "('PT1','MR','John Smith','M','" & BornAged(40, 2, 5, "yyyy-MM-dd") & "','IN','999','0471','Y'),('PT2',NULL,'Mary Jones','F','" & BornAged(0, 2, 5, "yyyy-MM-dd") & "',NULL,'888',NULL,'N')," &
            "('PT3',NULL,'Baby','F',NULL,NULL,NULL,NULL,'N');" &
            "INSERT INTO CONSULTSESSION (CS_CODE, CSC_DESC, CSC_ALIAS, CSN_STIME, CSN_ETIME) VALUES ('MOR','MORNING','AM','2026-01-01 09:00','2026-01-01 12:00');" &
            "INSERT INTO CONSULTROOM VALUES ('CR1','Room 1');" &
            "INSERT INTO DOCTOKENSETTINGS (DO_CODE, MH_CODE, CS_CODE, SSN_ADVBOOK, SSN_DURATION) VALUES ('D2','H1','MOR',20,10);" &
            "INSERT INTO DOCREMARKS VALUES ('PT2','D2','watch');" &
            "INSERT INTO EXTADMISSION (EAC_SLNO, PT_NO, VSC_SLNO, EAC_STATUS, EAD_ENTDATE) VALUES ('E1','PT2','V8','R',now());" &
            "INSERT INTO APPBOOKING (APBK_SLNO, APBK_PTNO, APBK_PTNAME, APBK_APPDATE, APBK_NOTES, APBK_APPCANCEL, APBK_DOCTORCODE, MH_CODE, APBK_SESSIONCODE, APBK_APPFROM, APBK_APPTOKEN, " &
            "APBK_PTMOBILE, APBK_APPCONFIRM, APBK_APPARRIVALMARK) VALUES " &
            "(101,'PT1','John Smith',current_date,'Bring reports','N','D1','H1','MOR',current_date + time '09:00',1,'999','Y','Y')," &
            "(102,NULL,'Walk In',current_date,NULL,'N','D1','H1','MOR',current_date + time '10:00',2,'777','N','N')," &
            "(103,'PT2','Mary Jones',current_date,NULL,'Y','D1','H1','MOR',current_date + time '11:00',3,'888','N','N')," &
            "(104,'PT2','Mary Jones',current_date,NULL,'N','D1','H2','MOR',current_date + time '11:00',3,'888','N','N')," &
            "(105,'PT1','John Smith',current_date,NULL,'N','D2','H1','MOR',NULL,2,'999','N','Y');" &
            "INSERT INTO VISIT (VSC_SLNO, PT_NO, DO_CODE, VSD_DATE, VSC_STATUS, VSC_FIRST, VSC_ENT, VSN_TOKEN, VSN_SERIALNO, CS_CODE, APBK_SLNO, VSD_APPTIME, VSD_CONSULTSTART, " &
            "VSC_RESULTREADY, VSC_RECONSULT, VSC_REOPENSTATUS, VSC_OBSERVATION, VSC_TRIAGE, CR_CODE) VALUES " &
            "('V1','PT1','D1',current_date + time '09:05','P','N','N',1,1,'MOR',101,current_date + time '09:00',NULL,'N','N','N',NULL,NULL,NULL)," &
            "('V2','PT2','D1',current_date + time '09:30','C',NULL,'R',2,2,'MOR',NULL,NULL,current_date + time '14:05:09','N','N','N',NULL,NULL,NULL)," &
            "('V3','PT3','D1',current_date + time '09:31','S',NULL,'R',3,3,'MOR',NULL,NULL,NULL,'N','N','N',NULL,NULL,NULL)," &
            "('V4','PT3','D1',current_date + time '09:32','Q','R','R',4,4,'MOR',NULL,NULL,NULL,'N','N','N',NULL,NULL,NULL)," &
            "('V5','PT2','D1',current_date + time '09:33','O','R','R',5,5,'MOR',NULL,NULL,NULL,'N','N','R',NULL,NULL,NULL)," &
            "('V6','PT1','D1',current_date + time '09:34','A','R','R',6,6,'MOR',NULL,NULL,NULL,'Y','N','N',NULL,NULL,NULL)," &
            "('V7','PT1','D1',current_date + time '09:35','P','R','R',7,7,'MOR',NULL,NULL,NULL,'N','Y','N',NULL,NULL,NULL)," &
            "('V8','PT2','D2',current_date + time '09:40','A','R','R',3,1,'MOR',NULL,NULL,NULL,'N','N','N','Y','I','CR1')," &
            "('V9','PT1','D2',current_date + time '09:50','B','F','R',2,2,'MOR',105,NULL,NULL,'N','N','N',NULL,'W',NULL);")
    End Sub

    ''' <summary>
    ''' Every call sends today as FromDate and no ToDate. Extra is appended as it stands, so it must
    ''' begin with an ampersand, as in "&amp;CallFrom=Dietary".
    ''' </summary>
    Private Function OpList(ByVal DoCode As String, ByVal Screen As String, Optional ByVal Extra As String = "") As String
        Return Job("EMR_GetOp_App_List&DoCode=" & DoCode & "&Screen=" & Screen & "&FromDate=" & Today & Extra)
    End Function

    <Test>
    Public Sub Appointments_BySlot_WithStatusesSaveVisitAndSummary()
        ' Mode 0 is the slot mode. Setting it here keeps this test independent of the token-mode
        ' test, which leaves the mode at 1.
        Sql("UPDATE HOSPITALSETTINGS SET HSC_APPOINTMENTMODE = 0")
        Dim html As String = OpList("D1", "App")
        ' Booking 101 holds the first token at 09:00 for PT1, so its row starts with 1, the slot
        ' time in hours and minutes, and the patient number.
        StringAssert.Contains("<td>1</td>" & Environment.NewLine & "<td>09:00 AM</td>" & Environment.NewLine & "<td>PT1</td>", html)
        ' PT1's booking is expected as Revisit. The age spans and the /Male suffix are matched
        ' with their exact spacing.
        StringAssert.Contains("<span style='color:orangered;'>40</span>Y <span style='color:orangered;'>2</span>M <span style='color:orangered;'>5</span>D/Male</td>" & Environment.NewLine & "<td>Revisit</td>", html)
        ' Booking 101 has both APBK_APPCONFIRM and APBK_APPARRIVALMARK set to Y, which the list
        ' shows as the Confirmed icon followed by the Arrived legend.
        StringAssert.Contains("<td><img src='../Img/Confirm.png' class='Confirmed' title='Confirmed'></td>" & Environment.NewLine & "<td><div class='Arrived RowLegend'>Arrived</div></td>", html)
        ' Walk-in booking 102, which has no patient number, is expected as New.
        StringAssert.Contains("<td>New</td>" & Environment.NewLine & "<td class='PInfoTd'", html)
        ' Booking 102 is neither confirmed nor arrived, so it gets a Save Visit button. The button
        ' carries an empty data-ptno, serial 2 and today's date.
        StringAssert.Contains("<td><input type='button' id='btnArrived'  value='Save Visit' data-apbkslno='102' data-ptno='' data-docode='D1' data-SerialNo='2' data-appdate='" & Today & "'  class='NewButton'", html)
        ' Booking 103 has APBK_APPCANCEL set to Y. Its cancelled cell keeps the booking number in
        ' data-Capbkslno.
        StringAssert.Contains("<td><div data-Capbkslno='103' data-ptno='PT2' data-docode='D1'  class='Cancelled RowLegend CancelledAppointNotes'>Cancelled</div></td>", html)
        ' Booking 104 matches 103 except that it is on hospital H2 and is not cancelled. With 104
        ' left out, D1 has three rows, so no cell reads 4.
        StringAssert.DoesNotContain("<td>4</td>", html)
        ' Today's Appointments counts only 101 and 102, because 103 is cancelled and 104 is not
        ' listed. Confirmed counts 101 alone. The cancelled line has a space before its line
        ' break, and that whitespace is matched exactly.
        StringAssert.Contains("<div class='SummaryCount'>2</div>" & Environment.NewLine & "         <div class='SummaryNote'>Today's Appointments</div>", html)
        StringAssert.Contains("<div class='SummaryCount'>1</div>" & Environment.NewLine & "         <div class='SummaryNote'>Confirmed Appointments</div>", html)
        StringAssert.Contains("<div class='SummaryCount'>1</div> " & Environment.NewLine & "         <div class='SummaryNote'>Cancelled Appointments</div>", html)
        ' An arrived booking whose visit is a re-consult gets one status cell, so Mobile stays under its header.
        Sql("UPDATE VISIT SET VSC_RECONSULT = 'Y' WHERE VSC_SLNO = 'V9'")
        ' Finally puts V9 back to N even when the assertion fails, so the D2 lists in the token
        ' and triage tests still see a plain visit.
        Try
            ' V9 is D2's visit for booking 105, linked by APBK_SLNO, so the flag set on the visit
            ' shows up on the booking row.
            StringAssert.Contains("<td><div class='RowLegend' style='background-color: #F97777; color:#000000'>Re-Consult</div></td>" & Environment.NewLine & "<td></td>" & Environment.NewLine & "<td>999</td>", OpList("D2", "App"))
        Finally
            Sql("UPDATE VISIT SET VSC_RECONSULT = 'N' WHERE VSC_SLNO = 'V9'")
        End Try
    End Sub

    <Test>
    Public Sub SlotMode_WaitingStatusesInPrecedence_AndTheConsultedList()
        Sql("UPDATE HOSPITALSETTINGS SET HSC_APPOINTMENTMODE = 0")
        Dim html As String = OpList("D1", "Op")
        ' V1 came from booking 101. Its waiting row shows the mobile number, token 1, the booked
        ' time from VSD_APPTIME and the 09:05 visit time, both times with seconds.
        StringAssert.Contains("<td>999</td>" & Environment.NewLine & "<td>1</td>" & Environment.NewLine & "<td>09:00:00 AM</td>" & Environment.NewLine & "<td>09:05:00 AM</td>", html)
        ' The appointment icon carries both the patient number and booking 101.
        StringAssert.Contains("data-infdisptno='PT1' data-bkslno='101'><img src='../Img/Appointment.png'", html)
        StringAssert.Contains("<td><div class='Arrived RowLegend'>Arrived</div></td>" & Environment.NewLine & "<td class='ClsBeingSeen'>", html)
        ' V6 has status A and V7 has status P, yet they also have VSC_RESULTREADY and
        ' VSC_RECONSULT set to Y. The expected legends show these flags winning over the plain
        ' status. The Re-Consult row has an empty cell where other rows have the being-seen cell.
        StringAssert.Contains("<td><div class='RowLegend' style='background-color: #990099; color:#FFFFFF'>Result Ready</div></td>" & Environment.NewLine & "<td class='ClsBeingSeen'>", html)
        StringAssert.Contains("<td><div class='RowLegend' style='background-color: #F97777; color:#000000'>Re-Consult</div></td>" & Environment.NewLine & "<td></td>", html)
        ' The two Completed rows differ in the marker after the legend, (C) or (R), and in the
        ' order of their class and style attributes, which is matched literally. V5 is the visit
        ' with VSC_REOPENSTATUS R.
        StringAssert.Contains("<div class='Completed RowLegend'>Completed</div><div class='VisitReopen' style='width: 86px;'>(C)</div>", html)
        StringAssert.Contains("<div class='Completed RowLegend'>Completed</div><div style='width: 86px;' class='VisitReopen'>(R)</div>", html)
        StringAssert.Contains("<td><div class='BeingSeen RowLegend'>BeingSeen</div></td>", html)
        ' V3 (waiting) and V2 (consulted) have no first-visit code.
        StringAssert.Contains("data-status='S' data-visitdate='" & Today & "' data-beingseen = N data-cvslno='' ", html)
        StringAssert.Contains("data-visitno='V2' data-ptno='PT2' data-docode='D1' data-visitdate='" & Today & "' data-cvslno='' ", html)
        ' V2 started consultation at 14:05:09, which the list shows on the 12-hour clock as
        ' 02:05:09 PM, after the 09:30 visit time.
        StringAssert.Contains("<td>09:30:00 AM</td>" & Environment.NewLine & "<td>02:05:09 PM</td>" & Environment.NewLine & "<td></td>" & Environment.NewLine & "<td><div class='Consulted RowLegend'>Consulted</div></td>", html)
        ' 40Y 2M 5D gets the gender span; 2M 5D, with year 0, the plain gender.
        StringAssert.Contains("<span style='color:orangered;'>5</span>D / <span style='width: auto;", html)
        StringAssert.Contains("<span style='color:orangered;'>2</span>M <span style='color:orangered;'>5</span>D / Female</td>", html)
        ' No D1 visit has VSC_TRIAGE set, so no triage markup may appear anywhere in the list.
        StringAssert.DoesNotContain("Triage", html)
        ' Consulted 2 and Waiting 5 together cover D1's seven visits, V1 to V7. New Patients 1
        ' matches V1, the only visit with VSC_FIRST N; V2 and V3 have no code and the rest have R.
        StringAssert.Contains("<div class='SummaryCount'>2</div>" & Environment.NewLine & "         <div class='SummaryNote'>Consulted Patients</div>", html)
        StringAssert.Contains("<div class='SummaryCount'>5</div>" & Environment.NewLine & "         <div class='SummaryNote'>Waiting Out-Patients</div>", html)
        StringAssert.Contains("<div class='SummaryCount'>1</div> " & Environment.NewLine & "         <div class='SummaryNote'>New Patients</div>", html)
    End Sub

    <Test>
    Public Sub TokenMode_CasualtyDoctorSettings_DriveTheColumns()
        ' This switches to token mode and shows the app time for every visit. It also gives user
        ' U1 the default doctor D1, which differs from the listed doctor D2.
        Sql("UPDATE HOSPITALSETTINGS SET HSC_APPOINTMENTMODE = 1; UPDATE DOCTORSETTINGS SET DSC_SHOWAPPTIMEINPATLIST = 'Y'; UPDATE USERS SET DO_CODE = 'D1'")
        Dim html As String = OpList("D2", "Op")
        ' Ordered by token: V9 (token 2) before V8 (token 3); the App Time is 09:00 plus a 10-minute slot per token ahead.
        StringAssert.Contains("<td>1</td>" & Environment.NewLine & "<td>PT1</td>", html)
        ' V8 holds token 3. With the 10-minute MOR slot, 09:00 + (3 - 1) × 10 gives 09:20 AM. That
        ' time sits between the session alias AM, titled with its description MORNING, and the
        ' 09:40:00 AM visit time. The TV Display button comes before the token.
        StringAssert.Contains("title='TV Display' class='NewButton' style='padding: 0px; cursor: pointer; width: 21px; height: 19px; margin-top: 1px;' /><span style='text-align:right;display:inline-block;width: 18px;' >3</span></td>" & Environment.NewLine &
                              "<td title='MORNING'>AM</td>" & Environment.NewLine & "<td>09:20 AM</td>" & Environment.NewLine & "<td>09:40:00 AM</td>", html)
        ' V8 has VSC_OBSERVATION set to Y.
        StringAssert.Contains("<td>Observation</td>", html)
        ' V8's CR_CODE CR1 is shown by its CONSULTROOM name.
        StringAssert.Contains("'>Room 1</span></td>", html)
        ' The Doctor Remarks icon matches the DOCREMARKS row for PT2 under D2, with
        ' HSC_DOCWISEPATREMARKS set to Y.
        StringAssert.Contains("<img src='../Img/Observation.png' title='Observation' data-observation='Y'/><img src='../Img/Remarks.png' title='Doctor Remarks'/></td>", html)
        ' D2's DSC_EXTERNALREFERRENCE is Y. Both referral buttons are expected, and the double
        ' space inside each class attribute is matched literally.
        StringAssert.Contains("class='Reffered  NewButton'", html)
        StringAssert.Contains("class='OpReferr  NewButton'", html)
        ' Splitting on the title gives one more piece than there are occurrences, so Length - 1
        ' counts the Change Doctor controls: one each for V8 and V9.
        Assert.AreEqual(2, html.Split({"title='Change Doctor'"}, StringSplitOptions.None).Length - 1)
        ' No TRIAGEMASTER row exists yet for code I, so V8's triage cell gets class TriageI and no
        ' colour. Dispptno N and Dispptname Y follow DSC_WITHPTNO and DSC_WITHPTNAME. The missing
        ' spaces between attributes are part of the expected text.
        StringAssert.Contains("<td><div id='divTriage' class='TriageI'data-visitno='V8' data-ptno='PT2' data-ptname='. Mary Jones' data-docode='D2' data-status='A' data-visitdate='" & Today & "' data-beingseen = Y data-Observation='Y' data-cvslno='' data-token='3' data-Dispptno= 'N 'data-Dispptname= 'Y'></div> </td>", html)
        ' V9's row for PT1 packs the gender and the year age into one attribute.
        StringAssert.Contains("data-Dispptname= 'Y' data-GenderAge='Male40 Y'", html)
        ' V9's VSC_FIRST is F, which the list shows as New.
        StringAssert.Contains("<td>New</td>", html)
        ' With A only booked visits get a time; the user's own default doctor may not be changed.
        Sql("UPDATE DOCTORSETTINGS SET DSC_SHOWAPPTIMEINPATLIST = 'A'; UPDATE USERS SET DO_CODE = 'D2'")
        html = OpList("D2", "Op")
        ' V9 is the only visit linked to a booking (105). Its token 2 gives 09:00 + (2 - 1) × 10 =
        ' 09:10 AM.
        StringAssert.Contains("<td>09:10 AM</td>", html)
        ' V8 has no booking, so with A its time cell is empty between the session alias and the
        ' visit time.
        StringAssert.Contains("<td title='MORNING'>AM</td>" & Environment.NewLine & "<td></td>" & Environment.NewLine & "<td>09:40:00 AM</td>", html)
        ' U1's default doctor is now D2, the doctor being listed, so no row offers Change Doctor.
        StringAssert.DoesNotContain("Change Doctor", html)
    End Sub

    <Test>
    Public Sub TriageMaster_GivesColours_AndAnUnknownDateIsToday()
        ' This gives triage code I, the code V8 uses, a name and a colour.
        Sql("INSERT INTO TRIAGEMASTER VALUES ('I','Immediate','#ff0000')")
        ' The request is spelled out because neither date is valid. The expected V8 row, dated
        ' today, shows the list falling back to today.
        Dim html As String = Job("EMR_GetOp_App_List&DoCode=D2&Screen=Op&FromDate=99/99/9999&ToDate=x")
        ' The table is emptied straight after the call and before any assertion, so a failing
        ' assertion cannot leave the row behind for other tests.
        Sql("TRUNCATE TRIAGEMASTER")
        ' With a master row present, class TriageSet replaces TriageI.
        StringAssert.Contains("<td><div id='divTriage' class='TriageSet'data-visitno='V8'", html)
        StringAssert.Contains("data-token='3' data-Dispptno= 'N 'data-Dispptname= 'Y'style='background-color:#ff0000;'></div> </td>", html)
        ' V9's triage code W has no master row. Its row is expected to show an empty cell just
        ' before the hidden search link.
        StringAssert.Contains("<td></td>" & Environment.NewLine & "<td style='display:none;'><img src='../Img/ico-search2.png' class='PLink' data-visitno='V9'", html)
    End Sub

    <Test>
    Public Sub Dietary_HidesConsultControls_AndAppointmentCounts()
        Sql("UPDATE HOSPITALSETTINGS SET HSC_APPOINTMENTMODE = 0")
        ' This is the slot-mode Op list for D1 as called from the dietary screen.
        Dim html As String = OpList("D1", "Op", "&CallFrom=Dietary")
        ' Together, these three checks exclude the being-seen controls, every appointment summary
        ' line and the New Patients count.
        StringAssert.DoesNotContain("BeingSeen", html)
        StringAssert.DoesNotContain("Appointments", html)
        StringAssert.DoesNotContain("New Patients", html)
        ' V3 has no consult start. After its 09:31 visit time come two empty cells, then the
        ' hidden cell, with no status legend in between.
        StringAssert.Contains("<td>09:31:00 AM</td>" & Environment.NewLine & "<td></td>" & Environment.NewLine & "<td></td>" & Environment.NewLine & "<td style='display:none;'>", html)
        ' The Summary screen in dietary mode counts all seven D1 visits as a single figure.
        StringAssert.Contains("<div class='SummaryCount'>7</div>", OpList("D1", "Summary", "&CallFrom=Dietary"))
    End Sub

End Class
