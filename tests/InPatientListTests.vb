Imports System.Globalization
Imports NUnit.Framework

''' <summary>The in-patient, medical-records and empanelled request lists of AjaxRequest.EmrInPatientList.vb, AjaxRequest.MrdInPatientList.vb and AjaxRequest.EmpanelledRequestList.vb.</summary>
<TestFixture>
Public Class InPatientListTests

    ''' <summary>
    ''' Both dates use the invariant culture so their slashes match the dd/MM/yyyy values sent as
    ''' FromDate and ToDate and shown in cells and data-visitdate attributes.
    ''' </summary>
    Private ReadOnly Today As String = Date.Today.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
    Private ReadOnly Yesterday As String = Date.Today.AddDays(-1).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)

    ''' <summary>
    ''' Runs once for the whole fixture. The test that changes HOSPITALSETTINGS restores it in
    ''' Finally, because every test reads the same rows.
    ''' </summary>
    <OneTimeSetUp>
    Public Sub Seed()
        ' D1 owns IP1, which is active, pre-op, insured and has two rounds today. D1 also owns
        ' IP2, discharged two hours ago, and IP5, discharged three days ago. D2 owns IP3, IP4 and
        ' IP6, which reach D1 only through cross-consults CV1 (open) and CV2 (closed) and transfer
        ' TR1. X1, in Orthopaedics at H2, is the referring doctor of external requests V1 to V3
        ' and admissions E1 to E3. Birth dates relative to today give PT1 2Y 3M and PT3 20D.
        Sql("TRUNCATE HOSPITAL, DEPARTMENT, DOCTOR, SALUTATION, NATIONALITY, ROOM, NURSESTATION, SCHEME, PATIENT, INFDISEASE, PATINFDISEASE, INPATIENT, IPCONSULT, " &
            "CROSSCONSULT, IPTRANSFER, HOSPITALSETTINGS, DOCTORSETTINGS, EXTADMREQUEST, EXTADMISSION;" &
            "INSERT INTO HOSPITAL (MH_CODE, MHC_DESC) VALUES ('H2','City Clinic');" &
            "INSERT INTO DEPARTMENT (DP_CODE, DPC_DESC) VALUES ('GEN','General Surgery'),('ORT','Orthopaedics');" &
            "INSERT INTO DOCTOR (DO_CODE, DOC_NAME, DP_CODE, MH_CODE) VALUES ('D1','ANNA','GEN',NULL),('D2','BEN','GEN',NULL),('X1','OUTSIDER','ORT','H2');" &
            "INSERT INTO SALUTATION (SA_CODE, SAC_ALIAS) VALUES ('MR','Mr.'),('MS','Ms');" &
            "INSERT INTO NATIONALITY (NT_CODE, NTC_DESC) VALUES ('IN','Indian');" &
            "INSERT INTO NURSESTATION (NS_CODE, NSC_DESC, OU_CODE) VALUES ('NS1','WARD ONE','O1'),('NS2','WARD TWO','O1');" &
            "INSERT INTO SCHEME VALUES ('SC1','Gold Plan');" &
            "INSERT INTO PATIENT (PT_NO, SA_CODE, PTC_PTNAME, PTC_SEX, PTD_DOB, PTC_PHOTO, NT_CODE, PTC_PTTYPE, PTC_SCANNED) VALUES " &
            "('PT1','MR','John Smith','M',current_date - interval '2 years 3 months','pt1.jpg','IN','VI','Y'),('PT2','MS','Mary Jones','F','2001-01-01',NULL,'IN',NULL,'N')," &
            "('PT3','MS','Baby Lee','F',current_date - 20,NULL,NULL,'VV','N'),('PT4','MR','Tom Hill','M','1990-01-01',NULL,'IN',NULL,'N');" &
            "INSERT INTO INFDISEASE (DS_CODE, DSC_DESC, DSC_TYPE) VALUES ('TB','Tuberculosis','CN'),('HIV','HIV','VL');" &
            "INSERT INTO PATINFDISEASE (PT_NO, DS_CODE, PTD_STARTDATE) VALUES ('PT1','TB','2026-11-01'),('PT2','HIV','2026-11-01');" &
            "INSERT INTO INPATIENT (IP_NO, PT_NO, IPD_DATE, NS_CODE, DO_CODE, BDC_NO, IPC_STATUS, IPD_DISDATE, IPC_DICREQSTATUS, IPC_DISSUMSTATUS, IPC_OPRSTATUS, IPC_DIAGNOSIS, IPC_OTHDIAGNOSIS, INS_SLNO, SC_CODE) VALUES " &
            "('IP1','PT1','2026-12-10 09:00','NS1','D1','B-1',NULL,NULL,'Y','P','PREOP ','Fever','Cough','I1','SC1')," &
            "('IP2','PT2','2026-12-11 09:00','NS2','D1','B-2','D',now() - interval '2 hours','N','A','POSTOP',NULL,'Asthma',NULL,'SC1')," &
            "('IP3','PT3','2026-12-12 09:00','NS1','D2','B-3',NULL,NULL,'N','N',NULL,'Jaundice',NULL,NULL,NULL)," &
            "('IP4','PT4','2026-12-12 10:00','NS2','D2','B-4',NULL,NULL,'N','N',NULL,NULL,NULL,NULL,NULL)," &
            "('IP5','PT4','2026-12-01 09:00','NS2','D1','B-5','D',now() - interval '3 days','N','N',NULL,NULL,NULL,NULL,NULL)," &
            "('IP6','PT2','2026-12-13 09:00','NS1','D2','B-6',NULL,NULL,'N','N',NULL,NULL,NULL,NULL,NULL);" &
            "INSERT INTO CROSSCONSULT VALUES ('CV1','IP3','D1','N'),('CV2','IP6','D1','Y');" &
            "INSERT INTO IPTRANSFER VALUES ('TR1','IP4','D1','2026-12-13 08:00');" &
            "INSERT INTO IPCONSULT (OPN_KEY, IP_NO, DO_CODE, VSD_DATE) VALUES (1,'IP1','D1',now()),(2,'IP1','D1',now()),(3,'IP1','D2',now()),(4,'IP3','D1',now() - interval '1 day');" &
            "INSERT INTO HOSPITALSETTINGS (HSC_WEBIMAGEPATH, HSN_DISCHARGEHOURS, HSC_SHOWNSIPLIST) VALUES ('/images',24,'Y');" &
            "INSERT INTO EXTADMREQUEST VALUES ('V1','PT1','D1','X1',current_date,'2026-12-15 14:30','P','R[IP]','I1',NULL,'Y'),('V2','PT2','D1','X1',current_date - 1,NULL,NULL,'F',NULL,'SC1','N'),('V3','PT4','D2','X1',current_date,NULL,'P','F',NULL,NULL,'N');" &
            "INSERT INTO EXTADMISSION (EAC_SLNO, PT_NO, VSC_SLNO, DO_CODE, EAC_REFDOCODE, EAC_BED, EAD_ENTDATE, EAD_DISC, ED_SLNO) VALUES " &
            "('E1','PT3','V7','D1','X1','B-7',now(),NULL,0),('E2','PT4','V8','D1','X1','B-8',now(),NULL,5),('E3','PT2','V9','D1','X1','B-9',now() - interval '1 day',NULL,0);")
    End Sub

    <Test>
    Public Sub InPatients_OfTheDoctor_WithFlagsRoundsAndSummary()
        ' With no ref parameter, only D1's own admissions are expected.
        Dim html As String = Job("EMR_GetIp_List&DoCode=D1")
        ' The photo path joins HSC_WEBIMAGEPATH with PatientPhoto and PTC_PHOTO. The name is
        ' prefixed with the salutation alias Mr.
        StringAssert.Contains("<img src='/images/PatientPhoto/pt1.jpg' style='width:20px;vertical-align: bottom;' id='imgPatient'/>" & Environment.NewLine & "<span class='spnPatientName'>Mr. John Smith</span></td>", html)
        StringAssert.Contains("<td><span style='color:orangered;'>2</span>Y <span style='color:orangered;'>3</span>M ", html)
        ' WARD ONE is expected as Ward One. The diagnosis cell and its title join IPC_DIAGNOSIS
        ' and IPC_OTHDIAGNOSIS with a space.
        StringAssert.Contains("<td>Ward One</td>" & Environment.NewLine & "<td>B-1</td>" & Environment.NewLine & "<td class='tdIpDiagnosis' title='Fever Cough'>Fever Cough</td>" & Environment.NewLine & "<td>Indian</td>", html)
        ' These are IP1's icons. vip comes from PTC_PTTYPE VI. The umbrella names the scheme
        ' because INS_SLNO and SC_CODE are both set. Pre-OP comes from IPC_OPRSTATUS, whose seeded
        ' value has a trailing space. The discharge request icon comes from IPC_DICREQSTATUS Y.
        StringAssert.Contains("<td><img src='../Img/vip.png' title='VIP patient'/><img src='../Img/umbrella.png' title='Insured : Gold Plan'/><span class='ClsPreop' title='Pre-OP'>PR</span><img id='imgDischargeRequest'", html)
        ' PT1 has PTC_SCANNED set to Y.
        StringAssert.Contains("title='Attached File'", html)
        ' IP1 has IPC_DISSUMSTATUS P, which shows as Prepared; IP2's A is expected as Approved
        ' further down.
        StringAssert.Contains("title='Discharge Summary Prepared'", html)
        StringAssert.Contains("class='InfectionFlag Vulnerable Contagious'", html)
        ' DOC_NAME ANNA is shown as Dr. Anna. The rounds figure (2) counts D1's two IPCONSULT rows
        ' on IP1 dated now; D2's round on the same admission is not counted.
        StringAssert.Contains("<td>Dr. Anna</td>" & Environment.NewLine & "<td><div class='divPatAdmitted'>Admitted</Div></td>" & Environment.NewLine & "<td title='Todays Rounds'>(2)</td>", html)
        ' The admit date is given in dd/MM/yyyy. CvSlno and TrSlno stay empty because this is D1's
        ' own admission.
        StringAssert.Contains("data-visitno='IP1' data-ptno='PT1' data-docode='D1' data-InsSlno='I1' data-Admitdate='10/12/2026' data-CvSlno='' data-TrSlno='' ", html)
        ' IP2 has SC_CODE but no INS_SLNO, so it gets the scheme icon instead of the umbrella.
        StringAssert.Contains("<img src='../Img/scheme.png' title='Scheme : Gold Plan'><span class='ClsPostop' title='Post-OP'>PO</span><img id='imgDSstatus'   title='Discharge Summary Approved'", html)
        StringAssert.Contains("<div class='divPatDischarged'>Discharged</Div>", html)
        ' IP2 has no IPC_DIAGNOSIS, so the joined title begins with the separating space.
        StringAssert.Contains("title=' Asthma'", html)
        ' IP3 belongs to D2 and reaches D1 only as a reference, which this call does not request.
        ' IP5 was discharged three days ago, outside the 24 set in HSN_DISCHARGEHOURS, while IP2,
        ' discharged two hours ago, is listed.
        StringAssert.DoesNotContain("IP3", html)
        StringAssert.DoesNotContain("IP5", html)
        ' One admitted row (IP1) and one discharged row (IP2).
        StringAssert.Contains("<div class='SummaryCount ClassAdmitCount'>1</div>", html)
        StringAssert.Contains("<div class='SummaryCount ClassDischargeCount'>1</div>", html)
        ' Without ref, the reference checkbox is rendered unchecked.
        StringAssert.Contains("<input type='checkbox' id='chkRefPatient' />", html)
    End Sub

    <Test>
    Public Sub InPatients_WithReferencesAndTransfers_ByNursingStation_OrReferenceListOnly()
        ' With ref=REF the list adds D1's cross-consults and transfers to its own admissions.
        Dim html As String = Job("EMR_GetIp_List&DoCode=D1&ref=REF")
        StringAssert.Contains("data-CvSlno='CV1'", html)
        ' CV1 has the flag N and shows as Reference; CV2 has Y and shows as Completed.
        StringAssert.Contains("<div class='RowLegend divPatRefered' style='background-color: RGB(223, 255, 223);' >Reference</Div>", html)
        StringAssert.Contains("<div class='RowLegend divPatClosed' style='background-color: RGB(223, 255, 223);' >Completed</Div>", html)
        StringAssert.Contains("data-TrSlno='TR1'", html)
        StringAssert.Contains(">Transferred</Div>", html)
        ' The transfer count is TR1 alone. The reference count of 2 includes both cross-consults,
        ' open and closed.
        StringAssert.Contains("<div class='SummaryCount ClassTransferCount'>1</div>", html)
        StringAssert.Contains("<div class='SummaryCount ClassReferenceCount'>2</div>", html)
        ' The checked attribute value is matched exactly as the list writes it.
        StringAssert.Contains("<input type='checkbox' id='chkRefPatient' checked='ckecked' />", html)
        ' Filtering on NS1 keeps IP6, while IP2 and IP4, both in NS2, drop out.
        html = Job("EMR_GetIp_List&DoCode=D1&ref=REF&nscode=NS1")
        StringAssert.Contains("data-visitno='IP6'", html)
        StringAssert.DoesNotContain("IP2", html)
        StringAssert.DoesNotContain("IP4", html)
        ' RefList=Y is expected to give a single row, for PT3, whose admission IP3 is reached
        ' through the open cross-consult CV1.
        html = Job("EMR_GetIp_List&DoCode=D1&RefList=Y&ref=REF")
        StringAssert.Contains("<td  id='tdindxid_1'>1</td>" & Environment.NewLine & "<td>PT3</td>", html)
        ' PT3 was born 20 days ago, so only the day part is shown.
        StringAssert.Contains("<td><span style='color:orangered;'>20</span>D / Female</td>", html)
        StringAssert.DoesNotContain("tdindxid_2", html)
        ' No admission is in ward NS9, so only the not-found message is expected.
        StringAssert.Contains("No admission found", Job("EMR_GetIp_List&DoCode=D1&nscode=NS9"))
    End Sub

    <Test>
    Public Sub MedicalRecordsInPatients_AlwaysWithReferencesAndTransfers()
        ' The medical-records list takes no ref parameter, yet it still shows references,
        ' transfers and discharges.
        Dim html As String = Job("MRD_GetIp_List&DoCode=D1")
        ' Unlike the doctor's list, the name is not wrapped in a span.
        StringAssert.Contains("<img src='/images/PatientPhoto/pt1.jpg' style='width:20px;vertical-align: bottom;' id='imgPatient'/>" & Environment.NewLine & "Mr. John Smith</td>", html)
        ' Here the umbrella title is plain Insured, without the scheme name.
        StringAssert.Contains("<td><img src='../Img/vip.png' title='VIP patient'/><img src='../Img/umbrella.png' title='Insured'/><span class='ClsPreop' title='Pre-OP'>PR</span><img  data-infdisptno='PT1'", html)
        StringAssert.Contains("<td title='Todays Rounds'>(2)</td>", html)
        ' The fifth row is expected: IP1, IP2, IP3, IP4 and IP6, with IP5 left out.
        StringAssert.Contains("<td  id='tdindxid_5'>5</td>", html)
        StringAssert.Contains(">Reference</Div>", html)
        StringAssert.Contains(">Completed</Div>", html)
        StringAssert.Contains(">Transferred</Div>", html)
        StringAssert.Contains(">Discharged</Div>", html)
        ' D9 is not a seeded doctor, so the 13-column not-found row is expected.
        StringAssert.Contains("<td colspan='13' style='text-align:center'>No Admission Found</td>", Job("MRD_GetIp_List&DoCode=D9"))
    End Sub

    <Test>
    Public Sub Settings_ShortenTheAge_ShowTheAdmitDate_HideTheNursingStation()
        ' Finally restores all three settings even when an assertion fails, since the other tests
        ' expect the nursing station and the full age.
        Sql("UPDATE HOSPITALSETTINGS SET HSC_HIDEDRHOMEPAGEDATA = 'Y', HSC_SHOWADMITDATEINLIST = 'Y', HSC_SHOWNSIPLIST = 'N'")
        Try
            Dim html As String = Job("EMR_GetIp_List&DoCode=D1")
            StringAssert.Contains("<th style='text-align: left;'>Admit Date</th>", html)
            ' The age is cut to years, with a double space before the gender, and the bed follows
            ' it directly because the nursing-station cell is gone.
            StringAssert.Contains("<td><span style='color:orangered;'>2</span>Y  / Male</td>" & Environment.NewLine & "<td>B-1</td>", html)
            ' IP1's admission on 2026-12-10 appears in the Admit Date column as 10/12/2026.
            StringAssert.Contains("<td>10/12/2026</td>", html)
            StringAssert.DoesNotContain("Nursing Station", html)
            html = Job("MRD_GetIp_List&DoCode=D1")
            ' Under the same settings the medical-records list still has its Nationality column
            ' but no ward.
            StringAssert.Contains("<th style='text-align: left;'>Nationality</th>", html)
            StringAssert.Contains("<td><span style='color:orangered;'>2</span>Y  / Male</td>" & Environment.NewLine & "<td>B-1</td>", html)
            StringAssert.DoesNotContain("Ward One", html)
        Finally
            Sql("UPDATE HOSPITALSETTINGS SET HSC_HIDEDRHOMEPAGEDATA = 'N', HSC_SHOWADMITDATEINLIST = 'N', HSC_SHOWNSIPLIST = 'Y'")
        End Try
    End Sub

    <Test>
    Public Sub EmpanelledRequests_BetweenTheDates_AndTodaysExternalAdmissions()
        ' The range runs from yesterday to today, so requests dated on either day qualify.
        Dim html As String = Job("EMR_GetEmpanelledRequestList&DoCode=D1&Screen=EMPL&FromDate=" & Yesterday & "&ToDate=" & Today)
        ' The first row is V2, PT2's request dated yesterday.
        StringAssert.Contains("<td>1</td>" & Environment.NewLine & "<td>" & Yesterday & "</td>" & Environment.NewLine & "<td>PT2</td>", html)
        ' V2 has SC_CODE set, so it shows the scheme icon. It has no admit date, so its mandatory
        ' field is empty.
        StringAssert.Contains("<td><img src='../Img/scheme.png' title='Scheme'></td>" & Environment.NewLine & "<td><input type='text' id='txtAdmitDate1' class='Admitdate Mandatory'  name='txtAdmitDate' value=''", html)
        ' V1's admit time 2026-12-15 14:30 is shown as 15/12/2026 02:30 PM.
        StringAssert.Contains("name='txtAdmitDate' value='15/12/2026 02:30 PM'", html)
        ' ANNA is D1, General Surgery is D1's department, and City Clinic is the only seeded
        ' hospital, H2.
        StringAssert.Contains("name='txtDoctorName' value='ANNA'", html)
        StringAssert.Contains("name='txtDepartmentName' value='General Surgery'", html)
        StringAssert.Contains("name='txtHospitalName' value='City Clinic'", html)
        ' V1 has status P and shows as data-visitstatus 'P' with cvslno V1, and the missing space
        ' after it is matched as written. V2's attributes lack data-visitstatus.
        StringAssert.Contains("data-visitno='V1' data-ptno='PT1' data-docode='D1' data-refdocode='X1' data-visitdate='" & Today & "' data-visitstatus='P'data-cvslno='V1' ", html)
        StringAssert.Contains("data-visitno='V2' data-ptno='PT2' data-docode='D1' data-refdocode='X1' data-visitdate='" & Yesterday & "' data-cvslno='' ", html)
        ' V3 is dated today but belongs to D2.
        StringAssert.DoesNotContain("V3", html)
        ' This is E1's row: bed B-7, an empty cell, referring doctor OUTSIDER with Orthopaedics
        ' and City Clinic, Admitted, and then the cancel button.
        StringAssert.Contains("<td>B-7</td>" & Environment.NewLine & "<td></td>" & Environment.NewLine & "<td>OUTSIDER</td>" & Environment.NewLine & "<td>Orthopaedics</td>" & Environment.NewLine & "<td>City Clinic</td>" & Environment.NewLine & "<td>Admitted</td>" & Environment.NewLine & "<td><img id='btnAdmitCancelled'", html)
        ' E2 is the only admission with a nonzero ED_SLNO (5). Its row, ending in the hidden link
        ' for V8, is expected without the cancel button that E1 has.
        StringAssert.Contains("<td>Admitted</td>" & Environment.NewLine & "<td></td>" & Environment.NewLine & "<td style='width:1px'></td>" & Environment.NewLine & "<td style='display:none'><img src='../Img/ico-search2.png' class='PLink' data-visitno='V8'", html)
        ' E3 was entered yesterday. Although yesterday is inside the request range, the admissions
        ' table lists only today's entries.
        StringAssert.DoesNotContain("B-9", html)
    End Sub

    <Test>
    Public Sub EmpanelledRequests_BadDateMeansToday_OtherScreenOnlyCloses_NoneFound()
        ' This FromDate is not in dd/MM/yyyy form. V1, dated today, is listed and V2, dated
        ' yesterday, is not, so the list falls back to today.
        Dim html As String = Job("EMR_GetEmpanelledRequestList&DoCode=D1&Screen=EMPL&FromDate=2026-12-13")
        StringAssert.Contains("data-visitno='V1'", html)
        StringAssert.DoesNotContain("data-visitno='V2'", html)
        ' A screen other than EMPL yields only the closing markup and a line break, compared as
        ' the whole string.
        Assert.AreEqual(" </div> " & Environment.NewLine, Job("EMR_GetEmpanelledRequestList&DoCode=D1&Screen=EMR&FromDate=" & Today))
        ' D9 has neither requests nor admissions, so both tables show their not-found rows, 14 and
        ' 13 columns wide.
        html = Job("EMR_GetEmpanelledRequestList&DoCode=D9&Screen=EMPL&FromDate=" & Today)
        StringAssert.Contains("<td colspan='14' style='text-align:center;'>External Admission Request Not Found!</td>", html)
        StringAssert.Contains("<td colspan='13' style='text-align:center'>External Admission Not Found!</td>", html)
    End Sub

End Class
