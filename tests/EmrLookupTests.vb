Imports NUnit.Framework

''' <summary>The EMR look-ups, favourites and empanelled admissions of AjaxRequest.ImplantsOpNotesInvestigations.vb, AjaxRequest.DiagnosisAndOpConsulting.vb and AjaxRequest.EmpanelledAdmitListAndTemplates.vb.</summary>
<TestFixture>
Public Class EmrLookupTests

    ''' <summary>
    ''' Runs once before the tests. The truncation also empties ICDFAVOURITE, which the favourite
    ''' test counts as a whole.
    ''' </summary>
    <OneTimeSetUp>
    Public Sub Seed()
        ' These rows each serve a case. PT1 has open CN and VL infections plus a released one,
        ' while PT2's only infection is released. E2 is discharged and E3 belongs to D2. Booking
        ' 102 has no patient number and a null first user code, 103 is not cancelled, and 104
        ' holds markup. TESTRESULT mixes pending, unviewed and viewed results across bills B1 to
        ' B3.
        Sql("TRUNCATE HOSPITAL, SALUTATION, NATIONALITY, PATIENT, INFDISEASE, PATINFDISEASE, EXTADMISSION, HOSPITALSETTINGS, DOCTORSETTINGS, USERS, APPBOOKING, OPREFERENCE, " &
            "PROCFAVOURITE, BILLMAST, TESTRESULT, IMPLANT, OTNOTES, MEDCATEGORY, DOSAGESCHEDULE, ICDFAVOURITE, MEDDICTIONARY, EMRTEMPLATE, PHYSIOPROCEDURE, PROCEDUREMASTER, DOCTOR, DEPARTMENT;" &
            "INSERT INTO HOSPITAL VALUES ('H1','Main Hospital');" &
            "INSERT INTO DEPARTMENT VALUES ('GEN','General Surgery','C');" &
            "INSERT INTO DOCTOR VALUES ('D1','DR ANNA','GEN'),('D2','DR BEN','GEN'),('X1','DR OUTSIDER',NULL);" &
            "INSERT INTO SALUTATION VALUES ('MR','Mr.'),('MS','Ms.');" &
            "INSERT INTO NATIONALITY VALUES ('IN','Indian');" &
            "INSERT INTO PATIENT VALUES ('PT1','MR','John Smith','M','1980-05-10','pt1.jpg','IN'),('PT2','MS','Mary Jones','F','2001-01-01',NULL,'IN');" &
            "INSERT INTO INFDISEASE VALUES ('TB','Tuberculosis','CN'),('HIV','HIV','VL');" &
            "INSERT INTO PATINFDISEASE VALUES ('PT1','TB','2026-11-01',NULL,'on treatment'),('PT1','HIV','2026-10-01',NULL,NULL),('PT2','HIV','2026-01-01','2026-02-01','cleared'),('PT1','HIV','2025-01-01','2025-03-01','CD4 <b>low</b>');" &
            "INSERT INTO EXTADMISSION VALUES ('E1','PT1','V1','D1','X1','B-12','A','2026-12-01 08:00','2026-12-01 09:00',NULL),('E2','PT2','V2','D1','X1','B-14','A','2026-12-01 08:00','2026-12-01 10:00','2026-12-02'),('E3','PT2','V3','D2','X1','B-15','A','2026-12-01 08:00',NULL,NULL);" &
            "INSERT INTO HOSPITALSETTINGS VALUES ('/images');" &
            "INSERT INTO DOCTORSETTINGS VALUES ('D1','Y');" &
            "INSERT INTO USERS VALUES ('U1','Reception One'),('U2','Nurse Two');" &
            "INSERT INTO APPBOOKING VALUES (101,'PT1','John Smith','2026-12-14 10:00','Bring old reports','Y','U1','2026-12-10 09:30',NULL,'U2','2026-12-12 08:00','Travelling'),(102,NULL,'Walk In','2026-12-14 11:00',NULL,'Y',NULL,'2026-12-10 09:45','U2','U1','2026-12-13 08:00','Duplicate'),(103,'PT2','Mary Jones','2026-12-15 11:00',NULL,'N','U1','2026-12-10 10:00',NULL,NULL,NULL,NULL),(104,'PT2','Mary Jones','2026-12-16 11:00','Come <b>fasting</b>','Y','U1','2026-12-10 10:30',NULL,'U2','2026-12-13 09:00','Patient <b>unwell</b>');" &
            "INSERT INTO OPREFERENCE VALUES ('PT1','V1','D2','H1','2026-12-01 10:30');" &
            "INSERT INTO PROCEDUREMASTER VALUES ('LFT','LIVER FUNCTION TEST','LAB','B','N',NULL,'N',NULL),('SGOT','SGOT','LAB','B','N',NULL,'N',NULL),('SGPT','SGPT','LAB','B','N',NULL,'N',NULL),('HB','HAEMOGLOBIN','LAB','B','N',NULL,'N','Hb'),('DRS','WOUND DRESSING','NUR','B','N',NULL,'Y',NULL),('INJ','INJECTION','NUR','B','N',NULL,'Y',NULL);" &
            "INSERT INTO PROCFAVOURITE VALUES ('D1','HB'),('D1','SGOT');" &
            "INSERT INTO BILLMAST VALUES ('B1','PT1','D1','V1',NULL,NULL,'O','Billed','2026-12-10 09:00','2026-12-10 09:30','2026-12-10 10:00'),('B2','PT1','D1','V1',NULL,NULL,'O','Billed','2026-12-11 09:00','2026-12-11 09:30','2026-12-11 10:00'),('B3','PT1','D1','V1',NULL,NULL,'O','Billed','2026-12-10 08:00','2026-12-10 08:30','2026-12-10 08:45');" &
            "INSERT INTO TESTRESULT VALUES ('B1','LFT','SGOT','40','N','2026-12-10 15:00','N'),('B1','LFT','SGPT',NULL,'N',NULL,'N'),('B1','HB',NULL,'13.5','N','2026-12-10 14:00','N'),('B2','HB',NULL,NULL,'N',NULL,'N'),('B2','LFT','SGOT','55','A','2026-12-11 15:00','Y'),('B3','HB',NULL,'<b>12.1</b>','N','2026-12-10 12:00','N');" &
            "INSERT INTO IMPLANT VALUES ('IM1','TITANIUM PLATE'),('IM2','KNEE PROSTHESIS');" &
            "INSERT INTO OTNOTES VALUES ('OT1','PT1','D1','I','2026-11-01'),('OT2','PT1','D2','I','2026-11-05'),('OT3','PT1','D1','O','2026-11-07');" &
            "INSERT INTO MEDCATEGORY VALUES ('MC1','ANTIBIOTIC'),('MC2','ANALGESIC'),('MC3','ANTIMALARIAL (CHILDREN''S)');" &
            "INSERT INTO DOSAGESCHEDULE VALUES ('F1','TAB','Once daily'),('F2','TAB','Twice daily'),('F3','SYP','Twice daily 5ml');" &
            "INSERT INTO MEDDICTIONARY VALUES ('fever'),('fatigue'),('O''Brien sign');" &
            "INSERT INTO EMRTEMPLATE VALUES ('HPI','cough','Cough & <b>cold</b>'),('EXAM','cornea','Clear');")
    End Sub

    <Test>
    Public Sub Implants_MatchingTheWord_OrNothing()
        ' The match is highlighted as it appears in the name, and the control id sits between name
        ' and code. No match gives an empty reply.
        StringAssert.Contains("InsertImplants('TITANIUM PLATE','c1','IM1');""><span style='color:red'>TITAN</span>IUM PLATE", Job("EMR_GetImplants&sWord=titan&ctrlId=c1"))
        Assert.AreEqual("", Job("EMR_GetImplants&sWord=zzz"))
    End Sub

    <Test>
    Public Sub PreviousOpNotes_OfTheDoctorForOPOrIP()
        Dim html As String = Job("EMR_GetPreviousOpNotes&Pt_no=PT1&DoCode=D1&opip=I")
        StringAssert.Contains("InsertOPNotes('DR ANNA','OT1');"">01/11/2026 DR ANNA</a>", html)
        StringAssert.DoesNotContain("OT2", html)
        StringAssert.DoesNotContain("OT3", html)
    End Sub

    <Test>
    Public Sub PendingInvestigations_GroupTheirTests_OrGiveNothing()
        ' status=1 lists tests without a result. LFT is a group heading whose pending sub-test
        ' SGPT is numbered (1) and marked Sample Collected. SGOT already has a result.
        Dim html As String = Job("EMR_GetPendingInvestigation&Pt_no=PT1&DoCode=D1&opip=O&status=1&Result=ALL&CallFrom=REPORTS")
        StringAssert.Contains("<h4>Pending Investigations <img", html)
        StringAssert.Contains("class='selectdashBoard'", html)
        StringAssert.Contains("<td style='font-weight:bold;white-space:pre-wrap;'>LIVER FUNCTION TEST</td>", html)
        StringAssert.Contains("<td style='white-space:pre-wrap;'>(1) &nbsp;&nbsp;SGPT</td>" & Environment.NewLine & "<td style='white-space:pre-wrap;'>Sample Collected</td>", html)
        StringAssert.DoesNotContain("SGOT", html)
        ' PT2 has no bills, so the reply is empty.
        Assert.AreEqual("", Job("EMR_GetPendingInvestigation&Pt_no=PT2&DoCode=D1&opip=O&status=1"))
    End Sub

    <Test>
    Public Sub UnviewedResults_BetweenTheDates_WithTheirCompletedDate()
        ' status=2 lists results between FDate and TDate that are not yet marked viewed, so B2's
        ' viewed SGOT (55) is left out. Results are HTML-encoded, and the completed date carries
        ' seconds and AM/PM.
        Dim html As String = Job("EMR_GetPendingInvestigation&Pt_no=PT1&DoCode=D1&opip=O&status=2&FDate=10/12/2026&TDate=11/12/2026")
        StringAssert.Contains("<th style='white-space:pre-wrap;'>Completed Date</th>", html)
        StringAssert.Contains("<td style='white-space:pre-wrap;'>HAEMOGLOBIN</td>" & Environment.NewLine & "<td style='white-space:pre-wrap;'>13.5</td>", html)
        StringAssert.Contains("(1) &nbsp;&nbsp;SGOT</td>" & Environment.NewLine & "<td style='white-space:pre-wrap;'>40</td>" & Environment.NewLine & "<td></td>" & Environment.NewLine & "<td></td>" & Environment.NewLine & "<td style='white-space:pre-wrap;'>10/12/2026 03:00:00 PM</td>", html)
        StringAssert.Contains("<td style='white-space:pre-wrap;'>&lt;b&gt;12.1&lt;/b&gt;</td>", html)
        StringAssert.DoesNotContain(">55<", html)
    End Sub

    <Test>
    Public Sub MedicineCategories_MatchingTheWord()
        Dim html As String = Job("EMR_MedCategoryList&sWord=anti")
        StringAssert.Contains("InsertMedCategory('ANTIBIOTIC','MC1');"">", html)
        StringAssert.Contains("InsertMedCategory('ANTIMALARIAL (CHILDREN\u0027S)','MC3');"">", html)
        StringAssert.DoesNotContain("MC2", html)
    End Sub

    <Test>
    Public Sub FavouriteResults_ChartByCollectionDate_OrNothing()
        ' Columns are D1's favourite procedures, headed by their short name where one exists (Hb
        ' for HB). Each row is one bill with its collection date, and each result cell carries a
        ' hidden input naming its procedure code.
        Dim html As String = Job("EMR_GetFavouriteProcResult&Pt_no=PT1&DoCode=D1")
        StringAssert.Contains("<th>SGOT</th>" & Environment.NewLine & "<th>Hb</th>", html)
        ' The later bill B2 shows SGOT 55 although that result is viewed, so viewing does not hide
        ' it here.
        StringAssert.Contains("<td>11/12/2026 10:00:00 AM</td>" & Environment.NewLine & "<td class='Procedure'>55", html)
        StringAssert.Contains("<td class='Procedure'>13.5" & Environment.NewLine & "<input type='hidden' id='hdnPdcodeHB' value='HB'/>", html)
        ' Results are HTML-encoded in the chart too.
        StringAssert.Contains("<td class='Procedure'>&lt;b&gt;12.1&lt;/b&gt;" & Environment.NewLine, html)
        ' PT2 has no bills, so the reply is empty.
        Assert.AreEqual("", Job("EMR_GetFavouriteProcResult&Pt_no=PT2&DoCode=D1"))
    End Sub

    <Test>
    Public Sub NurseProcedures_MatchingTheWord_OrNoItemFound()
        ' Only procedures with Y in the flag column (DRS and INJ) are searched, so SGOT gives No
        ' item found.
        StringAssert.Contains("InsertNurseProc('WOUND DRESSING','DRS','n1');", Job("GetNurseProcedureList&sWord=dress&ctrlId=n1"))
        StringAssert.Contains("No item found", Job("GetNurseProcedureList&sWord=SGOT"))
    End Sub

    <Test>
    Public Sub DosageDescriptions_OfTheForm_OrNoDataFound()
        ' Only schedules of form TAB are searched, so the SYP line is left out even though it
        ' starts with "Twice".
        Dim html As String = Job("LoadDosageDesc&FMCode=TAB&Filter=twice")
        StringAssert.Contains("InsertDosageDesc('Twice daily','TAB');""><span style='color:red'>Twice</span> daily", html)
        StringAssert.DoesNotContain("5ml", html)
        StringAssert.Contains("No data found", Job("LoadDosageDesc&FMCode=TAB&Filter=zzz"))
    End Sub

    <Test>
    Public Sub InfectiousDiseaseFlag_ContagiousOverVulnerable_NoneOnceReleased()
        ' Only unreleased infections count. PT1's open CN and VL rows give both classes, and PT2's
        ' only row has a release date, so nothing is shown.
        StringAssert.Contains("class='Vulnerable Contagious'", Job("CheckPatientForInfectiousDisease&PtNo=PT1"))
        Assert.AreEqual("", Job("CheckPatientForInfectiousDisease&PtNo=PT2"))
    End Sub

    <Test>
    Public Sub InfectiousDiseaseHistory_ListedWithTypes_OrNotFoundUnlessAnAlert()
        ' All rows, released ones included, are listed. CN gives the Vulnerable Contagious icon
        ' and VL only Vulnerable, and remarks are HTML-encoded.
        Dim html As String = Job("GetPatientInfecDesceaseList&ptno=PT1")
        StringAssert.Contains("Diseases (Patient ID: PT1)", html)
        StringAssert.Contains("Tuberculosis</span><img id='imgalert' class='Vulnerable Contagious'", html)
        StringAssert.Contains("HIV</span><img id='imgalert' class='Vulnerable' title='Vulnerable'", html)
        StringAssert.Contains("word-break: break-word;'>CD4 &lt;b&gt;low&lt;/b&gt;</td>", html)
        ' A patient with no history gets History Not Found, but with sAlert=Y the reply is empty.
        Assert.AreEqual("History Not Found", Job("GetPatientInfecDesceaseList&ptno=PT9"))
        Assert.AreEqual("", Job("GetPatientInfecDesceaseList&ptno=PT9&sAlert=Y"))
    End Sub

    <Test>
    Public Sub ReferenceDetails_OfTheVisit()
        ' The referring doctor's name gets a "Dr. " prefix, followed by the department, the
        ' hospital and the reference time as dd/MM/yyyy hh:mm tt.
        Assert.AreEqual("Reference from Dr. DR BEN ,General Surgery<br />Main Hospital<br />Referred on 01/12/2026 10:30 AM", Job("GetReferenceDetails&ptno=PT1&VisitNo=V1"))
    End Sub

    <Test>
    Public Sub CancelledAppointment_ByPatientIdOrName_OnlyWhenCancelled()
        ' Booking 101 has a patient number, so it is headed by ID. Booked by, cancelled by and the
        ' reason each sit in a span.
        Dim html As String = Job("GetPatientCancelledAppointment&ApBkSlNo=101")
        StringAssert.Contains("Cancelled (Patient ID: PT1)", html)
        StringAssert.Contains("<span >Reception One</span>", html)
        StringAssert.Contains("<span >Nurse Two</span>", html)
        StringAssert.Contains("<span >Travelling</span>", html)
        ' Booking 102 has no patient number, so the name is used. Its first user code is null, and
        ' Booked By shows U2's name instead.
        html = Job("GetPatientCancelledAppointment&ApBkSlNo=102")
        StringAssert.Contains("Cancelled (Patient Name: Walk In)", html)
        StringAssert.Contains("Booked By </th><td style='white-space:normal;'><span >Nurse Two</span>", html)
        ' Booking 103's flag is N, meaning not cancelled, so the reply is empty.
        Assert.AreEqual("", Job("GetPatientCancelledAppointment&ApBkSlNo=103"))
        ' The reason is HTML-encoded.
        StringAssert.Contains("<span >Patient &lt;b&gt;unwell&lt;/b&gt;</span>", Job("GetPatientCancelledAppointment&ApBkSlNo=104"))
    End Sub

    <Test>
    Public Sub AppointmentNotes_OnTheVisitDate()
        ' Notes appear only when VisitDate is the booking's own date, so the same booking a day
        ' later gives nothing.
        StringAssert.Contains("<span >Bring old reports</span>", Job("GetPatientAppointNotes&ptno=PT1&bkslno=101&VisitDate=14/12/2026"))
        Assert.AreEqual("", Job("GetPatientAppointNotes&ptno=PT1&bkslno=101&VisitDate=15/12/2026"))
        StringAssert.Contains("<span >Come &lt;b&gt;fasting&lt;/b&gt;</span>", Job("GetPatientAppointNotes&ptno=PT2&bkslno=104&VisitDate=16/12/2026"))
    End Sub

    <Test>
    Public Sub DiagnosisFavourite_IsStoredAndRemoved()
        ' Mode 0 adds the favourite and Mode 1 removes it, both replying 1. COUNT(*) comes back as
        ' a Long, hence 1L.
        Assert.AreEqual("1", Job("EMR_DiagFav&ICD_CODE=I10&DoCode=D1&Version=10&Mode=0"))
        Assert.AreEqual(1L, Sql("SELECT COUNT(*) FROM ICDFAVOURITE WHERE DO_CODE='D1' AND ICD_CODE='I10' AND ICD_VERSION='10'"))
        Assert.AreEqual("1", Job("EMR_DiagFav&ICD_CODE=I10&DoCode=D1&Version=10&Mode=1"))
        ' Counting the whole table shows the removal left no row.
        Assert.AreEqual(0L, Sql("SELECT COUNT(*) FROM ICDFAVOURITE"))
    End Sub

    <Test>
    Public Sub EmpanelledAdmissions_OfTheDoctorAndDay_WithCounts()
        ' The photo path is the HOSPITALSETTINGS folder plus /PatientPhoto/ and the patient's file
        ' name.
        Dim html As String = Job("EMR_GetEmpanelledAdmitList&DoCode=D1&Screen=EMR&FromDate=01/12/2026")
        StringAssert.Contains("<img src='/images/PatientPhoto/pt1.jpg'", html)
        StringAssert.Contains("<span class='spnPatientName'>Mr. John Smith</span>", html)
        StringAssert.Contains("Y <span style='color:orangered;'>", html)
        ' E1's row shows bed, nationality, external doctor and the status Admitted.
        StringAssert.Contains(" / Male</td>" & Environment.NewLine & "<td>B-12</td>" & Environment.NewLine & "<td>Indian</td>" & Environment.NewLine & "<td>DR OUTSIDER</td>" & Environment.NewLine & "<td>Admitted</td>", html)
        ' E2 has a discharge date, so its status is Discharged.
        StringAssert.Contains("<td>Discharged</td>", html)
        ' PT1's open infections add an alert icon to the row.
        StringAssert.Contains("data-infdisptno='PT1'><img id='imgalert' class='Vulnerable Contagious'", html)
        ' E3 is D2's admission, so it is absent.
        StringAssert.DoesNotContain("B-15", html)
        StringAssert.Contains("<div class='SummaryCount'>1</div>", html)
        ' No admission on the next day gives the not-found message.
        StringAssert.Contains("External Admission Not Found!", Job("EMR_GetEmpanelledAdmitList&DoCode=D1&Screen=EMR&FromDate=02/12/2026"))
    End Sub

    <Test>
    Public Sub DictionaryWords_StartingWithTheWord()
        ' Words starting with "fe" are listed. InsertWord gets the control id, CurPos 3 and the
        ' word length 2.
        StringAssert.Contains("InsertWord('fever','txtNote',3,2);""><span style='color:red'>fe</span>ver", Job("EMR_Dictionary&sWord=fe&sControlId=txtNote&CurPos=3"))
    End Sub

    <Test>
    Public Sub Templates_OfTheType_StartingWithTheWord()
        Dim html As String = Job("EMR_Templates&TemplateType=HPI&sWord=co&sControlId=txtHpi&CurPos=2")
        ' Only templates of type HPI are searched: "cornea" also starts with "co" but is EXAM. The
        ' template text sits HTML-encoded in a hidden div, whose id KeyId1 is the last InsertWord
        ' argument.
        StringAssert.Contains("<div id='KeyId1' style='display:none'>Cough &amp; &lt;b&gt;cold&lt;/b&gt;</div><a href=""javascript:InsertWord('cough','txtHpi',2,2,'KeyId1');"">", html)
        StringAssert.DoesNotContain("cornea", html)
    End Sub

End Class
