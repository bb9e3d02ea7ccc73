Imports NUnit.Framework

''' <summary>The nurses' assessment of a visit, AjaxRequest.NursesAssessment.vb.</summary>
<TestFixture>
Public Class NursesAssessmentTests

    ''' <summary>
    ''' Every test appends patient number, patient key and entry date to this prefix, so it ends
    ''' with '&amp;'. Consult key 100 ties the run to the seeded OPCONSULT, ERMEDICATION and
    ''' ERINFUSION rows, and visit V1 with hospital H1 ties it to the assessment, next-of-kin and
    ''' care-desk rows.
    ''' </summary>
    Private Const Visit As String = "EMR_NursesAssessment&sDoctor=D1&sOpnKey=100&Mhcode=H1&VisitNo=V1&DoCode=D1&EntryFrom=CD&"

    ''' <summary>
    ''' Runs once before the fixture's tests. Truncating every table the job reads first means the
    ''' seeded rows are the only data, so counts and "does not contain" checks hold however earlier
    ''' fixtures left the database.
    ''' </summary>
    <OneTimeSetUp>
    Public Sub Seed()
        ' Rows are shaped for branches. C1 has two entries of type 'O' and C2 one of type 'I'.
        ' Allergies cover a drug row, type X rows grouped by allergy type, an empty-type 'nka'
        ' row, and PT3 rows holding markup. Assessment 1 fills nearly every column, assessment 2
        ' is a NURSENOTE that is almost all NULL, and assessment 3 for PT3 names nurse ids 7 and
        ' 8, which NURSE lacks.
        Sql("TRUNCATE USERS, HOSPITALSETTINGS, CAREDESKSETTINGS, CHECKLIST, DYNFORMENTRY, ALLERGYTYPE, ITEMMASTER, PATIENTALLERGY, PATIENTKIN, VACCINE, PATIMMUNIZATION, DOCTOR, NURSE, " &
            "NURSEASSESSMENT, PAINCHARACTER, NURSEPAIN, NURSECATEGORY, NURSEFUNCTIONAL, NURSEREPORT, PROCFAVOURITE, PHYSIOPROCEDURE, PROCEDUREMASTER, NURSEPROC, OPCONSULT, ERMEDICATION, ERINFUSION, TRIAGEMASTER;" &
            "INSERT INTO USERS (US_CODE, USC_NAME) VALUES ('N1','Nurse Mary'),('N2','Nurse Jane');" &
            "INSERT INTO HOSPITALSETTINGS (HSC_WEBIMAGEPATH, HSC_DEFAULTUNITOFTEMP) VALUES ('/img','F');" &
            "INSERT INTO CAREDESKSETTINGS VALUES ('H1','Drug History','Old Drugs','W');" &
            "INSERT INTO CHECKLIST VALUES ('C1','FALL RISK'),('C2','BRADEN SCALE');" &
            "INSERT INTO DYNFORMENTRY VALUES ('PT1','C1','O','2026-12-12 09:00'),('PT1','C1','O','2026-12-12 10:00'),('PT1','C2','I','2026-12-12 10:00');" &
            "INSERT INTO ALLERGYTYPE VALUES ('E','Environmental'),('F','Food');" &
            "INSERT INTO ITEMMASTER (IT_CODE, ITC_DESC, ITC_GENERICNAME) VALUES ('IT1','CROCIN 500','PARACETAMOL'),('IT2','NS 500ML','SODIUM CHLORIDE');" &
            "INSERT INTO PATIENTALLERGY VALUES (1,'PT1','D','IT1',NULL,NULL,'rash'),(2,'PT1','X',NULL,'F','peanuts',NULL),(3,'PT1','X',NULL,'E','house dust',NULL),(4,'PT1','',NULL,NULL,'nka',NULL),(5,'PT3','D','IT1',NULL,NULL,'rash on <b>arms</b>');" &
            "INSERT INTO PATIENTKIN VALUES ('PT1','V1','JOHN DOE','555-1234'),('PT3','V1','<b>ANN</b> ROE','555-9876');" &
            "INSERT INTO VACCINE VALUES ('BCG','BCG'),('OPV','Polio');" &
            "INSERT INTO PATIMMUNIZATION VALUES ('PT1','BCG','D1','2026-01-01','2026-01-31','2026-01-10','left arm'),('PT1','OPV','D1','2026-02-01',NULL,NULL,NULL),('PT1','OPV','D2','2026-03-01',NULL,'2026-03-02','by D2');" &
            "INSERT INTO DOCTOR (DO_CODE, DOC_NAME, DOC_MODULES) VALUES ('D1','DR ANNA','CD,OP'),('D2','DR BEN','OP');" &
            "INSERT INTO NURSE VALUES (1,'Sister Rose'),(2,'Brother Tom');" &
            "INSERT INTO NURSEASSESSMENT (NA_SLNO, NA_CODE, PT_NO, VSC_SLNO, DO_CODE, MH_CODE, US_CODE, ENT_DATE, NURSE_NOTES, NAC_COMPLAINT, MODE_ARRIVAL, ACCOMPANIED, OPC_ACCOMPANIED, TEMPERATURE, OPN_PULSE, OPN_SBP, OPN_DBP, ANGRY, CRYING, SMOKING, NO_SIG, JOB, PAIN, PAIN_SCORE, NORMAL_DIET, SELF_CARE, FEEDING, ASSIST_USE, NUTRI_SCREEN, NUTRI_SPECIFY, MEDICATION, NAC_PASTMEDICATION, TETANUS, TETANUS_DATE, SOCIAL_SMILE, TRIAGE_DATE, TRIAGE, RESP_TYPE, NEURO_ALERT, NAN_EYEOPENING, NEURO_GCS, NAD_ATTENDDATETIME, NAC_ATTENDDOCODE, NAC_TRIAGENURSE, NAC_ERNURSERECEIVED, FILE_REQUEST, NAC_LOCATION, NAN_GRAVIDA, NAN_PARA, NAC_LAB, NAC_DISCHARGETO, NAC_ERDISCHARGEBY, NAC_SICKLEAVE, NAC_INSTRUCTIONGIVEN, NAC_INSTRUCTIONS) VALUES (1,'ERASSESSMENT','PT1','V1','D1','H1','N1','2026-12-12 09:30:15','Calm, oriented','Chest pain','W','O','Neighbour', 98.6, 72, 120, 80, 'Y', 'Y', 'Y', 10, 'N', 'Y', '4', 'Y', 'Y', 'Y', 'Y', 'Y', 'weight loss', 'Aspirin', 'Metformin', 'Y', '2025-06-01', '2', '2026-12-12 09:10', 'U', 'L', 'Y', 4, 15, '2026-12-12 09:40', 'D1', 1, 2, 'Y', 'Bay 3', 2, 1, 'CBC', 'H', 'R', 'Y', 'Y', 'W'), (2,'NURSENOTE','PT1','V1','D1','H1','N2','2026-12-12 11:00:00',NULL,NULL,NULL,NULL,NULL, NULL, 80, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL, NULL);" &
            "INSERT INTO NURSEASSESSMENT (NA_SLNO, NA_CODE, PT_NO, VSC_SLNO, DO_CODE, MH_CODE, US_CODE, ENT_DATE, NURSE_NOTES, NAN_VERBALRESPONSE, NAC_ATTENDDOCODE, NAC_TRIAGENURSE, NAC_ERNURSERECEIVED) VALUES (3,'ERASSESSMENT','PT3','V1','D1','H1','N1','2026-12-12 09:30:15','Calm, <b>oriented</b>',4,'D2',7,8);" &
            "INSERT INTO PAINCHARACTER VALUES ('SH','Sharp'),('DU','Dull'),('BU','Burning');" &
            "INSERT INTO NURSEPAIN VALUES ('ERASSESSMENT',1,1,'Chest','Severe','SH,DU','Constant','2 hours','Left arm');" &
            "INSERT INTO NURSECATEGORY VALUES ('MOB','Mobility');" &
            "INSERT INTO NURSEFUNCTIONAL VALUES ('ERASSESSMENT',1,1,'MOB',2,'Needs help');" &
            "INSERT INTO NURSEREPORT VALUES ('ERASSESSMENT',1,'2026-12-12 09:45','ECG done','N2'),('NURSENOTE',1,'2026-12-12 09:50','Other form','N2');" &
            "INSERT INTO PROCEDUREMASTER (PD_CODE, PDC_DESC) VALUES ('P1','IV CANNULATION'),('P2','ECG RECORDING');" &
            "INSERT INTO NURSEPROC VALUES (1,'P1'),(1,'P2');" &
            "INSERT INTO OPCONSULT VALUES (100,'PT1','V1','D1','H1','N');" &
            "INSERT INTO ERMEDICATION VALUES (100,'IT1','500','MG','ORAL','D1','2026-12-12 09:50:00','2026-12-12 10:00','N1','N2'),(100,'IT2','1','BOTTLE','IV','D1','2026-12-12 09:55:00',NULL,NULL,NULL);" &
            "INSERT INTO ERINFUSION VALUES (100,'IT2','2026-12-12 10:05','4 hrs','KCl 10mEq','D1','2026-12-12 10:10','2026-12-12 14:10','N1','N9');")
    End Sub

    <Test>
    Public Sub NursesAssessment_OfAFullVisit()
        ' EntryDate is in dd/MM/yyyy form and matches the day of assessments 1 and 2.
        Dim html As String = Job(Visit & "sPatientNo=PT1&pt_no=PT1&EntryDate=12/12/2026")
        ' Only C1, whose entries are both type 'O', is listed, and its title is rendered in title
        ' case. C2's single 'I' entry produces nothing.
        StringAssert.Contains("Ck_Code=C1&amp;Page=CD' style='float: left;padding-right: 10px;cursor:pointer;padding-left: 10px;'>Fall Risk", html)
        StringAssert.DoesNotContain("Braden", html)
        ' A drug allergy shows the item's generic name first and its description in brackets, both
        ' title-cased, numbered from 1, followed by the remarks.
        StringAssert.Contains(">1.Paracetamol (Crocin 500) <br /><label style='color:Black;word-break: break-word;'> Remarks :rash</label>", html)
        ' Type X rows are grouped under the ALLERGYTYPE description as a subtitle, and each group
        ' numbers its own items from 1.
        StringAssert.Contains("<tr><td  class='PrintSubTitle'>Environmental</td></tr>" & Environment.NewLine & "<tr><td class='TableData' >1. House Dust</td></tr>", html)
        ' The row with an empty type and 'nka' is what renders the No Known Allergies line.
        StringAssert.Contains("<tr><td class='TableData' >No Known Allergies</td></tr>", html)
        StringAssert.Contains("<tr><td >JOHN DOE</td></tr>", html)
        StringAssert.Contains("<td class='TableData'>" & Environment.NewLine & "BCG" & Environment.NewLine & "</td>", html)
        ' PT1 has two OPV rows, yet the vaccine description from VACCINE never appears in the
        ' output.
        StringAssert.DoesNotContain("Polio", html)
        ' The entry time is shown on a 12-hour clock with seconds, and the author is looked up
        ' from USERS by the assessment's US_CODE N1.
        StringAssert.Contains("> 12/12/2026 09:30:15 AM<label style='float:right;'> By :Nurse Mary</label>", html)
        StringAssert.Contains("<tr><td>Accompanied By:</td><td><b>Neighbour</b></td></tr>", html)
        ' The unit letter after the temperature comes from HSC_DEFAULTUNITOFTEMP ('F' here). The
        ' settings test switches it to 'C'.
        StringAssert.Contains(" 98.6</b><sup>o</sup>F</td>", html)
        ' The stored characters 'SH,DU' are resolved through PAINCHARACTER and printed in
        ' alphabetical order as "Dull, Sharp", not in the stored order.
        StringAssert.Contains("<td class='TableData' >Chest</td><td class='TableData' >Severe</td><td class='TableData' >Dull, Sharp</td>", html)
        ' Pain score '4' ticks a checkbox placed at 36% across the scale image, whose path is
        ' built from the /img web image path. The settings test shows the other image and offset.
        StringAssert.Contains("src=../img/PainScore.jpg style='max-width:98%;' /></div></td></tr><tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:36%'", html)
        ' Both section headings come from the CAREDESKSETTINGS row for H1. When that table is
        ' empty, default headings are used instead.
        StringAssert.Contains("<td class='PrintSubTitle'>Drug History</td>", html)
        StringAssert.Contains("<td class='PrintSubTitle'>Old Drugs</td>", html)
        ' NURSEPROC holds P1 and P2 for assessment 1. IV CANNULATION is numbered 2, after ECG
        ' RECORDING, which matches ordering by procedure description.
        StringAssert.Contains("<td style='width:2%'>2.</td><td style='word-wrap:break-word;width:98%;'>IV CANNULATION</td>", html)
        ' TRIAGE 'U' prints "Urgent" while TRIAGEMASTER is empty. The settings test seeds
        ' TRIAGEMASTER, and the label then comes from there.
        StringAssert.Contains("<td>Triage Category</td><td>:<b>Urgent</b>", html)
        ' The attending doctor code is resolved to a name through DOCTOR, and nurse ids 1 and 2
        ' are resolved through NURSE.
        StringAssert.Contains("<tr><td>Doctor</td><td>:<b>DR ANNA</b></td></tr><tr><td>Triage Nurse</td><td>:<b>Sister Rose</b></td></tr><tr><td>ER Nurse Received</td><td>:<b>Brother Tom</b>", html)
        ' The DISCHARGETO code 'H' and the ERDISCHARGEBY code 'R' are combined into one
        ' comma-separated value.
        StringAssert.Contains("<td>Discharge To:</td><td><b>Home, Relative</b>", html)
        ' The report time drops its seconds, and the reporting user N2 is resolved to a name.
        StringAssert.Contains("<td class='TableData' >12/12/2026 09:45</td><td class='TableData' >ECG done</td><td class='TableData' >Nurse Jane</td>", html)
        ' The NURSENOTE report row shares serial 1 with the ERASSESSMENT row, so its absence shows
        ' that reports are matched on form code as well as serial.
        StringAssert.DoesNotContain("Other form", html)
        ' The mostly NULL NURSENOTE assessment is still listed, under its own header that uses a
        ' lower-case "by".
        StringAssert.Contains("> 12/12/2026 11:00:00 AM<label style='float:right;'> by :Nurse Jane</label>", html)
        ' The medication header shows the order time and the ordering doctor's name in title case.
        StringAssert.Contains("<h3 class='SubText'>12/12/2026 09:50:00 AM<label> By:Dr Anna </label></h3>", html)
        ' IT2's medication has no given time or nurses, so those trailing cells come out empty.
        StringAssert.Contains("<td class='TableData'>NS 500ML</td><td class='TableData'>1</td><td class='TableData'>BOTTLE</td><td class='TableData'>IV</td><td class='TableData'></td>", html)
        ' The infusion's start and end print as time only, and the doctor's name is in upper case
        ' here, unlike the medication header.
        StringAssert.Contains("<td class='TableData'>4 hrs</td><td class='TableData'>KCl 10mEq</td><td class='TableData'>DR ANNA</td><td class='TableData'>10:10</td>", html)
        ' PT3's rows carry markup in allergy remarks, next-of-kin name and notes, so this run
        ' checks that free text is HTML-encoded.
        html = Job(Visit & "sPatientNo=PT3&pt_no=PT3&EntryDate=12/12/2026")
        StringAssert.Contains("> Remarks :rash on &lt;b&gt;arms&lt;/b&gt;</label>", html)
        StringAssert.Contains("<tr><td >&lt;b&gt;ANN&lt;/b&gt; ROE</td></tr>", html)
        StringAssert.Contains("break-word;' >Calm, &lt;b&gt;oriented&lt;/b&gt;</td></tr>", html)
        ' A verbal response score of 4 is rendered with the label Confused next to the number.
        StringAssert.Contains("<tr><td>Verbal Response</td><td>:<b>Confused</b></td><td><b>-</b></td><td><b>4</b></td></tr>", html)
        ' Nurse ids 7 and 8 have no NURSE row, so the Triage Nurse line is omitted rather than
        ' printed blank.
        StringAssert.DoesNotContain("Triage Nurse", html)
    End Sub

    <Test>
    Public Sub WithoutEntries_OnlyThePatientsSectionsAndNoAssessment_OrTheFailure()
        ' The job appends this message, with a trailing newline, whenever no assessment is found.
        Dim noData As String = "<div id='divNoData'>There is no Nurses Assessment available.</div>" & Environment.NewLine
        ' PT1 has no assessment on this day, so the allergy, kin and immunization sections still
        ' render and the no-data message follows them.
        Dim html As String = Job(Visit & "sPatientNo=PT1&pt_no=PT1&EntryDate=13/12/2026")
        StringAssert.Contains("No Known Allergies", html)
        StringAssert.EndsWith("</table>" & Environment.NewLine & "</div>" & Environment.NewLine & "</div>" & Environment.NewLine & noData, html)
        ' With a day number of 32, PT1's output stops after the empty chart container and has no
        ' no-data message.
        StringAssert.EndsWith("<div class='DashContent' ID='divChart' style='width:auto;'>" & Environment.NewLine & "<br /><br /><br />" & Environment.NewLine, Job(Visit & "sPatientNo=PT1&pt_no=PT1&EntryDate=32/12/2026"))
        ' PT2 has no allergy, kin or immunization rows, so with the same unreadable date the
        ' output is only the no-data message.
        Assert.AreEqual(noData, Job(Visit & "sPatientNo=PT2&pt_no=PT2&EntryDate=32/12/2026"))
        ' An empty EntryDate still renders the page frame, but with no patient sections and an
        ' empty article element.
        html = Job(Visit & "sPatientNo=PT2&pt_no=PT2&EntryDate=")
        StringAssert.DoesNotContain("Allergies", html)
        StringAssert.DoesNotContain("Next of Kin", html)
        StringAssert.DoesNotContain("Immunization", html)
        StringAssert.EndsWith("<article>" & Environment.NewLine & "</article>" & Environment.NewLine & "</div>" & Environment.NewLine & "</div>" & Environment.NewLine & noData, html)
        ' When the EntryDate parameter is left out entirely, the job returns this failure text
        ' instead of HTML.
        Assert.AreEqual("Failed to load EMR_NursesAssessment .", Job(Visit & "sPatientNo=PT1&pt_no=PT1"))
    End Sub

    <Test>
    Public Sub Settings_NameTheTemperatureUnitPainScaleHeadingsAndTriage()
        ' Changes shared seed data for this test only. Switching the unit to 'C', removing the
        ' care-desk headings and seeding TRIAGEMASTER each moves one output to its alternate form.
        Sql("UPDATE HOSPITALSETTINGS SET HSC_DEFAULTUNITOFTEMP = 'C'; DELETE FROM CAREDESKSETTINGS; INSERT INTO TRIAGEMASTER VALUES ('U','Priority 2',NULL),('L','Priority 3',NULL)")
        ' The Finally restores the seed even when an assertion fails, because test order is not
        ' fixed and the full-visit test depends on the original rows.
        Try
            Dim html As String = Job(Visit & "sPatientNo=PT1&pt_no=PT1&EntryDate=12/12/2026")
            StringAssert.Contains(" 98.6</b><sup>o</sup>C</td>", html)
            ' With 'C', the image name gains a U prefix and the score-4 checkbox moves to 44%.
            StringAssert.Contains("src=../img/UPainScore.jpg style='max-width:98%;' /></div></td></tr><tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:44%'", html)
            ' With no CAREDESKSETTINGS row, the headings fall back to these defaults.
            StringAssert.Contains("<td class='PrintSubTitle'>Medicine History</td>", html)
            StringAssert.Contains("<td class='PrintSubTitle'>Past Medicine History</td>", html)
            ' Once TRIAGEMASTER holds 'U', its description replaces the built-in label.
            StringAssert.Contains("<td>Triage Category</td><td>:<b>Priority 2</b>", html)
        Finally
            ' This restores exactly the three changes made above. TRUNCATE empties TRIAGEMASTER
            ' again, because the seed leaves that table empty.
            Sql("UPDATE HOSPITALSETTINGS SET HSC_DEFAULTUNITOFTEMP = 'F'; INSERT INTO CAREDESKSETTINGS VALUES ('H1','Drug History','Old Drugs','W'); TRUNCATE TRIAGEMASTER")
        End Try
    End Sub

End Class
