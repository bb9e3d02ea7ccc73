Imports NUnit.Framework

''' <summary>The care desk patient list of AjaxRequest.CareDeskPatients.vb.</summary>
<TestFixture>
Public Class CareDeskTests

    ''' <summary>
    ''' The start date is the day that holds every visit except V3, which falls on the next day.
    ''' </summary>
    Private Const Job1 As String = "CD_GetCareDeskpatients&Screen=Op&FromDate=01/12/2026"

    <OneTimeSetUp>
    Public Sub Seed()
        ' Runs once for the fixture after truncating every table the list reads. D2 is the only
        ' casualty doctor and the only one with a consult-type setting. PT1's birth date is
        ' counted back from today, so the age asserted later does not depend on the run date. PT3
        ' has no salutation, birth date or photo.
        Sql("TRUNCATE DEPARTMENT, DOCTOR, DOCTORSETTINGS, HOSPITALSETTINGS, SALUTATION, NATIONALITY, PATIENT, INFDISEASE, PATINFDISEASE, SCHEME, TRIAGEMASTER, VISIT;" &
            "INSERT INTO DOCTOR (DO_CODE, DOC_NAME, DOC_CASUALTY) VALUES ('D1','DR ANNA KING','N'),('D2','DR BEN CASE','Y'),('D3','DR CARL WEST','N');" &
            "INSERT INTO DOCTORSETTINGS (DO_CODE, DSC_CONSULTTYPE) VALUES ('D2','Y');" &
            "INSERT INTO HOSPITALSETTINGS (HSC_WEBIMAGEPATH, HSC_APPOINTMENTMODE) VALUES ('/img', 1);" &
            "INSERT INTO SALUTATION (SA_CODE, SAC_ALIAS) VALUES ('MR','Mr.'),('MS','Ms');" &
            "INSERT INTO NATIONALITY (NT_CODE, NTC_DESC) VALUES ('IN','Indian');" &
            "INSERT INTO PATIENT (PT_NO, SA_CODE, PTC_PTNAME, PTC_SEX, PTD_DOB, PTC_PHOTO, NT_CODE, PTC_MOBILE) VALUES " &
            "('PT1','MR','John Smith','M',current_date - interval '40 years 5 days','pt1.jpg','IN','999'),('PT2','MS','Mary Jones','F','" & BornAged(0, 2, 5, "yyyy-MM-dd") & "',NULL,'IN','888')," &
            "('PT3',NULL,'Baby','F',NULL,NULL,NULL,NULL);" &
            "INSERT INTO INFDISEASE (DS_CODE, DSC_DESC, DSC_TYPE) VALUES ('TB','Tuberculosis','CN');" &
            "INSERT INTO PATINFDISEASE (PT_NO, DS_CODE, PTD_STARTDATE) VALUES ('PT2','TB','2026-11-01');" &
            "INSERT INTO SCHEME VALUES ('SC1','Staff');" &
            "INSERT INTO TRIAGEMASTER VALUES ('I','Immediate','#ff0000'),('W','Wait','#00ff00');" &
            "INSERT INTO VISIT (VSC_SLNO, PT_NO, DO_CODE, VSD_DATE, VSC_STATUS, VSC_FIRST, VSC_ENT, VSC_USER, VSN_TOKEN, VSD_APPTIME, VSD_CONSULTSTART, VSC_RESULTREADY, " &
            "VSC_REOPENSTATUS, VSC_OBSERVATION, VSC_ROOM, VSC_BED, VSC_TRIAGE, INS_SLNO, SC_CODE) VALUES " &
            "('V1','PT1','D1','2026-12-01 09:05','P','N','N','U1',3,'2026-12-01 09:00',NULL,'N','N',NULL,NULL,NULL,NULL,'INS1','SC1')," &
            "('V2','PT2','D1','2026-12-01 09:30','C','R','C','U2',4,NULL,'2026-12-01 14:05:09','N','C',NULL,NULL,NULL,NULL,NULL,'SC1')," &
            "('V3','PT3','D1','2026-12-02 10:00','O','R',NULL,'U1',5,NULL,'2026-12-02 10:30','N','R',NULL,NULL,NULL,NULL,NULL,NULL)," &
            "('V4','PT1','D2','2026-12-01 11:00','S','F','N','U1',1,NULL,NULL,'N','N','Y','R1','B1','I',NULL,NULL)," &
            "('V5','PT2','D2','2026-12-01 11:30','A','R','N','U1',2,NULL,NULL,'Y','N','D','R1','B2','W',NULL,NULL)," &
            "('V6','PT3','D2','2026-12-01 12:00','O',NULL,'N','U1',6,NULL,'2026-12-01 12:30','N','N',NULL,NULL,NULL,'E',NULL,NULL)," &
            "('V7','PT3','D3','2026-12-01 13:00','P',NULL,'N','U1',7,NULL,NULL,'N','N',NULL,'R2','B3',NULL,NULL,NULL);")
    End Sub

    <Test>
    Public Sub DefaultLayout_WaitingAndConsultedPatients_WithSummary()
        ' D1 over two days gives V1, V2 and V3: V1 is still pending while V2 and V3 have been
        ' seen, which the summary below counts as 1 pending, 2 visited, 1 new and 3 in all.
        Dim html As String = Job(Job1 & "&DoCode=D1&ToDate=02/12/2026")
        ' V1 has both an insurance number and scheme SC1 and shows only the insured icon; V2, with
        ' the scheme alone, shows the scheme icon followed by PT2's infection flag.
        StringAssert.Contains("<td><img src='../Img/umbrella.png' title='Insured'/></td>", html)
        StringAssert.Contains("<td><img src='../Img/scheme.png' title='Scheme'><div class='InfectionFlag' data-infdisptno='PT2'", html)
        StringAssert.Contains("value='Manage Appointments'", html)
        StringAssert.Contains("<td class='PendingPnt NewPnt'>PT1</td>", html)
        ' The photo path joins HSC_WEBIMAGEPATH '/img', the PatientPhoto folder and PTC_PHOTO, and
        ' the name is led by the salutation alias.
        StringAssert.Contains("<img src='/img/PatientPhoto/pt1.jpg' style='width:20px;vertical-align: middle;' id='imgPatient'/>" & Environment.NewLine & "<span class='spnPatientName'>Mr. John Smith</span>", html)
        ' Mobile, token 3, appointment time and visit time follow in that order, with times in
        ' 12-hour form and AM/PM.
        StringAssert.Contains("<td>999" & Environment.NewLine & "<td>3</td>" & Environment.NewLine & "<td>09:00 AM</td>" & Environment.NewLine & "<td>09:05:00 AM</td>", html)
        StringAssert.Contains("<td><div class='Arrived RowLegend'>Arrived</div></td>", html)
        ' V3 has status O and reopen code R, so it reads Completed with (R); V2, with status C and
        ' reopen code C, reads Consulted with (C) below.
        StringAssert.Contains("<td><div class='Completed RowLegend'>Completed</div><div class='VisitReopen' style='width: 86px;'>(R)</div></td>", html)
        ' V2's consult start of 14:05:09 prints as 02:05:09 PM.
        StringAssert.Contains("<td>09:30:00 AM</td>" & Environment.NewLine & "<td>02:05:09 PM</td>", html)
        StringAssert.Contains("<td><div class='Consulted RowLegend'>Consulted</div><div class='VisitReopen' style='width: 86px;'>(C)</div></td>", html)
        StringAssert.Contains("PendingPnts'>1</div>", html)
        StringAssert.Contains("VistedPnts'>2</div>", html)
        StringAssert.Contains("NewPnts'>1</div>", html)
        StringAssert.Contains("<div class='SummaryCount'>3</div>", html)
    End Sub

    <Test>
    Public Sub ErList_CasualtyVisitsWithTriageColours_AndTheDoctorColumnForAll()
        ' With DoCode All, the ER list takes only visits of casualty doctors, so D2's V4, V5 and
        ' V6 remain and D1's V1 does not.
        Dim html As String = Job(Job1 & "&DoCode=All&PageCode=ERLIST")
        StringAssert.DoesNotContain("V1", html)
        StringAssert.Contains("data-visitstatus='S'style='background-color:#ff0000;Width:21px;Height:10px;'></div> </td>", html)
        StringAssert.Contains("data-visitno='V5' data-ptno='PT2' data-docode='D2' data-visitdate='01/12/2026' data-visitstatus='A'>OM</div>", html)
        ' V5 is the only visit here with VSC_RESULTREADY 'Y'.
        StringAssert.Contains("<td><div class='RowLegend' style='background-color: #990099; color:#FFFFFF'>Result Ready</div></td>", html)
        ' DoCode All adds the Doctor column to the waiting table only; E has no colour, so V6's cell stays empty.
        Assert.AreEqual(2, html.Split({"Dr.Dr Ben Case'>Dr.Dr Ben Case"}, StringSplitOptions.None).Length - 1)
        ' V6 has status O but reopen code N, so Completed appears without the reopen marker.
        StringAssert.Contains("<td><div class='Completed RowLegend'>Completed</div></td>" & Environment.NewLine, html)
        StringAssert.Contains("<td></td>" & Environment.NewLine & "<td class='ExtAdmin' style=''><div id='OutPatient' style='width:20px;' class='OpReferr RowLegend' data-visitno='V6'", html)
        Assert.AreEqual(1, html.Split({"<th>Doctor</th>"}, StringSplitOptions.None).Length - 1)
        ' Widening the range to two days and filtering on triage W leaves only V5.
        StringAssert.Contains("<div class='SummaryCount'>1</div>", Job(Job1 & "&DoCode=All&PageCode=ERLIST&ToDate=02/12/2026&TriageCat=W"))
    End Sub

    <Test>
    Public Sub ObList_RoomsAndBeds_ObservationCounts_AnyScreen()
        ' PageCode picks the observation list even on the App screen. D2's bed visits V4
        ' (observation Y) and V5 (observation D) fill the observation and discharge columns, and
        ' the total of 2 leaves out V6, which has no room or bed.
        Dim html As String = Job("CD_GetCareDeskpatients&Screen=App&FromDate=01/12/2026&DoCode=D2&PageCode=OBLIST")
        StringAssert.Contains("<h1>Observations <img", html)
        StringAssert.Contains("<td class='ObservPnts'></td>", html)
        ' Only PT2 has an infectious disease, so V5's discharge cell carries the flag and V4's
        ' observation cell above stays empty.
        StringAssert.Contains("<td class='DischPnts'><div class='InfectionFlag' data-infdisptno='PT2' style='display: inline-block;'><img id='imgalert' class='Vulnerable Contagious'", html)
        ' The bed number is also written into a hidden input.
        StringAssert.Contains("<td>R1</td>" & Environment.NewLine & "<td>B1" & Environment.NewLine & "<input type='hidden' id='hiddata_Bed' runat='server' value='B1' />", html)
        StringAssert.Contains("No patients consulted yet from observation !", html)
        StringAssert.Contains("OBPnts'>1</div>", html)
        StringAssert.Contains("DisPnts'>1</div>", html)
        StringAssert.Contains("<div class='SummaryCount'>2</div>", html)
        ' A bed visit with neither a first-visit code nor an observation state is a plain waiting row.
        html = Job("CD_GetCareDeskpatients&Screen=Op&FromDate=01/12/2026&DoCode=D3&PageCode=OBLIST")
        ' V7 has status P, so PT3 gets PendingPnt without NewPnt, and an empty cell comes before
        ' Arrived.
        StringAssert.Contains("<td class='PendingPnt'>PT3</td>", html)
        StringAssert.Contains("<td></td>" & Environment.NewLine & "<td><div class='Arrived RowLegend'>Arrived</div></td>", html)
    End Sub

    <Test>
    Public Sub NewOrOld_AgeText_AndInsuranceOverScheme()
        ' D2 schedules consults: F gives New, R Old, null a blank cell; D1 reads vsc_ent.
        Dim html As String = Job(Job1 & "&DoCode=D2")
        ' PT1 is 40 years 5 days old, so the zero months are left out of the age text, and V4's
        ' first-visit code F reads New.
        StringAssert.Contains("<span style='color:orangered;'>40</span>Y <span style='color:orangered;'>5</span>D / Male</span></td>" & Environment.NewLine & "<td>New</td>", html)
        ' PT2 has no full years, so the years part is dropped and the age reads 2M 5D; V5's code R
        ' reads Old.
        StringAssert.Contains("<span style='color:orangered;'>2</span>M <span style='color:orangered;'>5</span>D / Female</span></td>" & Environment.NewLine & "<td>Old</td>", html)
        ' PT3 has no birth date, so no age numbers come before the sex, and V6's null first-visit
        ' code gives the empty cell.
        StringAssert.Contains("max-width: 122px;overflow: hidden;vertical-align: middle;'> / Female</span></td>" & Environment.NewLine & "<td></td>", html)
        ' With no salutation, the name is still led by a dot.
        StringAssert.Contains("<span class='spnPatientName'>. Baby</span>", html)
    End Sub

    <Test>
    Public Sub Dates_FallBack_UserFilters_AndOtherScreensGiveTheSummaryOnly()
        ' An unparsable FromDate is today (no visits); an unparsable ToDate makes it one day.
        StringAssert.Contains("<td colspan='14' style='text-align:center'>No patient waiting for visit !</td>", Job("CD_GetCareDeskpatients&Screen=Op&FromDate=31/31/2026&DoCode=D1"))
        ' ToDate x limits the range to one day, which drops V3. The user filter 'U1' with an
        ' encoded trailing space is still expected to match V1 and to leave out V2 (user U2),
        ' which gives 1 pending and 0 visited.
        Dim html As String = Job("CD_GetCareDeskpatients&Screen=Summary&FromDate=01/12/2026&ToDate=x&DoCode=D1&UserCode=U1%20")
        ' The Summary screen gives the counts without any patient table.
        StringAssert.DoesNotContain("<table", html)
        StringAssert.Contains("PendingPnts'>1</div>", html)
        StringAssert.Contains("VistedPnts'>0</div>", html)
        StringAssert.Contains("<div class='SummaryCount'>1</div>", html)
    End Sub

End Class
