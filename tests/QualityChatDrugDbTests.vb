Imports NUnit.Framework

''' <summary>The medical dictionary, templates, quality incidents, locations, chat and drug database of AjaxRequest.DictionaryQualityChatDrugInfo.vb and AjaxRequest.DrugInteraction.vb.</summary>
<TestFixture>
Public Class QualityChatDrugDbTests

    ''' <summary>
    ''' Runs once before the fixture's tests. The truncated tables then hold only these rows, and
    ''' later tests delete some of them, such as USERMENU.
    ''' </summary>
    <OneTimeSetUp>
    Public Sub Seed()
        ' Incident dates are relative to current_date, so the five-day window gives the same
        ' counts on any run day, and R4 at nine days old is always outside it. DRUGDBMAPPING maps
        ' item and generic codes to drug-database ids: EXT1 is the externally flagged row and IT9
        ' maps to T999. The birth date passed to BornAged(30, 2, 5) is what makes the age print as
        ' 30y 2m 5d.
        Sql("TRUNCATE USERS, MEDDICTIONARY, EMRTEMPLATE, INCIDENTMASTER, INCIDENTTYPE, HOSPLOCATION, INCIDENTREPORT, MENUMASTER, USERMENU, USERCHAT, DRUGDBMAPPING, PATIENT, PATDRUGALLERGY, OPDIAGNOSIS;" &
            "INSERT INTO USERS (US_CODE, USC_NAME, USC_LOGIN) VALUES ('U1','nurse','nurse'),('U2','Dr Ravi',NULL),('U3','Anna',NULL);" &
            "INSERT INTO MEDDICTIONARY (MDC_WORD) VALUES ('fever'),('fervent'),('cough');" &
            "INSERT INTO EMRTEMPLATE (TMC_TYPE, TMC_KEYWORD, TMC_DESC, DO_CODE) VALUES ('HPI','cough','Cough & cold',NULL),('HPI','cold','Cold only','D1'),('EXAM','chest','Chest clear','D2'),('EXAM','cornea','Clear cornea','D1'),('ROS','cns','Normal',NULL);" &
            "INSERT INTO INCIDENTMASTER VALUES ('C1','Medication error'),('C2','Patient fall'),('C3','Equipment failure'),('C4','Visitor''s injury');" &
            "INSERT INTO INCIDENTTYPE VALUES ('T1','Wrong dose','C1'),('T2','Wrong patient','C1'),('T3','Fall from bed','C2'),('T4','Visitor''s fall','C4');" &
            "INSERT INTO HOSPLOCATION VALUES ('L1','Ward A'),('L2','ICU ward'),('L3','Pharmacy');" &
            "INSERT INTO INCIDENTREPORT VALUES ('R1',current_date-1,'C1','T1','L1','U1','E'),('R2',current_date-2,'C2','T3','L2',NULL,'E'),('R3',current_date,'C1','T2','L1',NULL,'E')," &
            "('R4',current_date-9,'C1','T2','L1',NULL,'E'),('R5',current_date,'C1','T2','L1','U1','C'),('R6',current_date,'C1','T2','L1','U2','E');" &
            "INSERT INTO MENUMASTER VALUES ('NEWINCIDENTPOPUP','New incident','QA','S',NULL),('PENDINCIDENTPOPUP','Pending incidents','QA','S',NULL);" &
            "INSERT INTO USERMENU VALUES ('H1','U1','NEWINCIDENTPOPUP'),('H1','U1','PENDINCIDENTPOPUP');" &
            "INSERT INTO USERCHAT VALUES (1,'U2','H1','U1','Hello nurse','N','Y','2026-12-14 09:00'),(2,'U1','H1','U2','Hello doctor','N','N','2026-12-14 09:05'),(3,'U3','H1',NULL,'Meeting at 10','Y','N','2026-12-14 09:10')," &
            "(4,'U2','H1','U3','Private','N','N','2026-12-14 09:15'),(5,'U2','H2','U1','Other hospital','N','N','2026-12-14 09:20');" &
            "INSERT INTO DRUGDBMAPPING VALUES ('item','IT1','N','T100'),('item','EXT1','Y','T400'),('item','IT9','N','T999'),('generic','G1','N','T100'),('generic','G2','N','T200'),('generic','G3','N','T300'),('generic','G4','N','T400');" &
            "INSERT INTO PATIENT (PT_NO, PTC_PTNAME, PTC_SEX, PTD_DOB) VALUES ('PT1','Mary','F','" & BornAged(30, 2, 5, "yyyy-MM-dd") & "');" &
            "INSERT INTO PATDRUGALLERGY VALUES ('PT1','A10',NULL),('PT1','A20','rash');" &
            "INSERT INTO OPDIAGNOSIS (PT_NO, OPN_KEY, DO_CODE, ICD_CODE, ICD_VERSION, ICD_LEVEL, ICD_TYPE) VALUES ('PT1',11,'D1','I10','ICD10',1,0),('PT1',11,'D1','E11','ICD10',2,0),('PT1',11,'D2','J45','ICD10',1,0),('PT1',12,'D1','K21','ICD10',1,0);")
    End Sub

    <Test>
    Public Sub MedicalDictionary_WordsStartingWithTheWord()
        ' The prefix "fe" matches fervent and fever but not cough, and the words come out in
        ' alphabetical order. The ids number the results from 1 in output order; they are not
        ' database keys.
        Assert.AreEqual("{""d"":[{""id"":""1"",""name"":""fervent"",""title"":""fervent"",""description"":""""},{""id"":""2"",""name"":""fever"",""title"":""fever"",""description"":""""}]}",
            PageMethod("MedicalDictionary", "{""paramData"":{""word"":""fe""}}"))
    End Sub

    <Test>
    Public Sub Templates_OfTheTypes_TheDoctorsOwnAndCommon_AfterTheWordsFirstCharacter()
        ' Type is a comma list, and the leading '#' of the word is skipped, so the search is on
        ' 'c'. Chest is left out because it belongs to D2, and cns because its ROS type was not
        ' requested. Common templates with a NULL doctor, such as cough, are still returned.
        Dim json As String = PageMethod("GetEMRTemplate", "{""paramData"":{""Type"":""HPI,EXAM"",""word"":""#c"",""From"":""EMR"",""DoCode"":""D1""}}")
        ' The name field holds the template text, and the title field holds the keyword.
        StringAssert.Contains("{""id"":""1"",""name"":""Cold only"",""title"":""cold"",""description"":""""},{""id"":""2"",""name"":""Clear cornea"",""title"":""cornea""", json)
        StringAssert.Contains("{""id"":""3"",""name"":""Cough & cold"",""title"":""cough""", json)
        StringAssert.DoesNotContain("chest", json)
        StringAssert.DoesNotContain("cns", json)
    End Sub

    <Test>
    Public Sub IncidentCategories_HoldingTheWord()
        ' "er" matches only "Medication error". The matched text is wrapped in a red span in
        ' place, and the call carries the category code and description.
        Assert.AreEqual("<Ul>" & Environment.NewLine & "<li><a href='javascript:void(0)' onclick=""javascript:InsertIncidentcategory('C1','Medication error');"">Medication <span style='color:red'>er</span>ror</a></li>" &
            Environment.NewLine & "</Ul>" & Environment.NewLine, Job("Quality_IncidentCategory&sWord=er"))
        StringAssert.Contains("InsertIncidentcategory('C4','Visitor\u0027s injury');"">Visitor&#39;s <span style='color:red'>injury</span>", Job("Quality_IncidentCategory&sWord=injury"))
    End Sub

    <Test>
    Public Sub IncidentTypes_OfTheCategory_HoldingTheWord()
        Dim html As String = Job("Quality_IncidentType&Code=C1&sWord=wrong")
        StringAssert.Contains("InsertIncidentType('T1','Wrong dose','C1','Medication error');""><span style='color:red'>Wrong</span> dose</a>", html)
        StringAssert.Contains("InsertIncidentType('T2','Wrong patient','C1','Medication error');", html)
        ' T3 is a fall type, but it belongs to C2, so filtering by category C1 excludes it even
        ' though "f" matches it.
        StringAssert.DoesNotContain("T3", Job("Quality_IncidentType&Code=C1&sWord=f"))
        StringAssert.Contains("InsertIncidentType('T4','Visitor\u0027s fall','C4','Visitor\u0027s injury');"">Visitor&#39;s <span style='color:red'>fall</span>", Job("Quality_IncidentType&Code=C4&sWord=fall"))
    End Sub

    <Test>
    Public Sub Notifications_NewAndPendingIncidentsOfTheLastFiveDays_ByTheUsersMenus()
        ' The new-incident count of 2 matches R2 and R3, the 'E' reports within five days that
        ' have no user. The pending count of 1 matches R1, assigned to U1. R4 is too old, R5 is in
        ' status 'C', and R6 belongs to U2.
        Dim html As String = Job("Quality_GetNotifications")
        StringAssert.Contains("<div id ='NewIncident' class='NotificationCard' title='New Incident' data-showtitle='True' data-notifytype='0' data-count='2' data-url='../NS/IncidentPendingList.aspx?PageStatus=E&amp;CallFrom=Popup' >", html)
        StringAssert.Contains("<div id ='PendingIncidents' class='NotificationCard' title='Pending Incidents' data-showtitle='True' data-notifytype='0' data-count='1' data-url='../NS/IncidentPendingList.aspx?PageStatus=E&amp;HOD=U1' ><span><span class='NotifyBubbleLeft'>1</span> Pending Incidents</span></div>", html)
        ' Each card depends on the user holding its menu id, so removing PENDINCIDENTPOPUP drops
        ' only that card.
        Sql("DELETE FROM USERMENU WHERE CMENU_UNIQUEID = 'PENDINCIDENTPOPUP'")
        StringAssert.DoesNotContain("PendingIncidents", Job("Quality_GetNotifications"))
        Sql("DELETE FROM USERMENU")
        ' With no menu rights at all, the job returns an empty string rather than an empty
        ' container.
        Assert.AreEqual("", Job("Quality_GetNotifications"))
    End Sub

    <Test>
    Public Sub Locations_HoldingTheWord_WithTheControlIdWhenGiven()
        ' "ward" matches both locations, and ICU ward is listed before Ward A. When ctrlId is
        ' given, it becomes the middle argument of InsertLocation.
        StringAssert.Contains("<li><a href='javascript:void(0)' onclick=""javascript:InsertLocation('ICU ward','txtLoc','L2');"">ICU <span style='color:red'>ward</span></a></li>" & Environment.NewLine &
            "<li><a href='javascript:void(0)' onclick=""javascript:InsertLocation('Ward A','txtLoc','L1');"">", Job("LoadLocation&sWord=ward&ctrlId=txtLoc"))
        ' Without ctrlId, the call has only two arguments: the name and the code.
        StringAssert.Contains("InsertLocation('Ward A','L1');", Job("LoadLocation&sWord=ward"))
        StringAssert.Contains("InsertLocation('Ward A','input[name=\u0027loc\u0027]','L1');", Job("LoadLocation&sWord=ward&ctrlId=input[name=%27loc%27]"))
    End Sub

    <Test>
    Public Sub ChatHistory_OfTheUserAndGroupInTheHospital_OlderThanTheLastChat()
        ' Messages go to or from U1 in H1, plus H1 group messages. The newest comes first, so
        ' group message 3 leads. Uscode and ToUsCode join the user code and the hospital code, and
        ' a group message's ToUsCode is just the hospital.
        Dim json As String = PageMethod("LoadChatHistory", "{""UserCode"":""U1"",""MhCode"":""H1"",""LastChatId"":""0""}")
        StringAssert.StartsWith("{""d"":[{""msg"":""Meeting at 10"",""Uscode"":""U3H1"",""ToUsCode"":""H1"",""ToUsname"":null,""FromUserName"":""Anna"",""GroupChat"":""Y"",""Viewed"":""N"",""GroupChatUsCode"":""U3"",""ChatTime"":""14/12/2026 09:10:00"",""ChatTimeID"":3}", json)
        ' Message 4 passes between U2 and U3, and message 5 belongs to hospital H2, so neither
        ' appears for U1 in H1.
        StringAssert.DoesNotContain("Private", json)
        StringAssert.DoesNotContain("Other hospital", json)
        ' LastChatId 3 returns only older messages, so the list starts from message 2.
        StringAssert.StartsWith("{""d"":[{""msg"":""Hello doctor"",""Uscode"":""U1H1"",""ToUsCode"":""U2H1""", PageMethod("LoadChatHistory", "{""UserCode"":""U1"",""MhCode"":""H1"",""LastChatId"":""3""}"))
        ' An empty result serialises as an empty array under d.
        Assert.AreEqual("{""d"":[]}", PageMethod("LoadChatHistory", "{""UserCode"":""U2"",""MhCode"":""H1"",""LastChatId"":""0""}"))
    End Sub

    <Test>
    Public Sub DrugInfo_OfTheMappedItem_OrExternalMedicine_FromTheDrugDatabase()
        ' IT1's 'item' mapping has flag N and points to T100. The drug database's HTML comes back
        ' as the data string, wrapped in the page method's d envelope.
        Assert.AreEqual("{""d"":{""data"":""<h3>Warfarin</h3><table><tr><th>class</th><td>Anticoagulant</td></tr><tr><th>uses</th><td>Prevention of thromboembolism</td></tr>" &
            "<tr><th>dose</th><td>2-10 mg once daily by INR</td></tr><tr><th>lactation</th><td>Compatible</td></tr></table>""}}", PageMethod("GetDrugInfo", "{""druginfoRequest"":{""requestType"":""item"",""requestId"":""IT1""}}"))
        ' With externalMedicine Y, the lookup uses the row flagged Y, so EXT1 resolves to T400.
        StringAssert.Contains("<h3>Paracetamol</h3>", PageMethod("GetDrugInfo", "{""druginfoRequest"":{""requestType"":""item"",""requestId"":""EXT1"",""externalMedicine"":""Y""}}"))
    End Sub

    <Test>
    Public Sub DrugInteraction_AmongTheGenerics_WithTheAllergiesDiagnosesAndPatient()
        ' G1 to G4 map to T100 through T400. The patient line comes from sex and age. Diagnoses
        ' are limited to encounter 11 and doctor D1, so J45 (doctor D2) and K21 (encounter 12) are
        ' excluded. Allergies A10 and A20 come from PATDRUGALLERGY. The result sits one level
        ' deeper, under data.html.
        Assert.AreEqual("{""d"":{""data"":{""html"":""<p>Patient: F, 30y 2m 5d</p><p>Diagnosis: I10 (ICD10)</p><p>Diagnosis: E11 (ICD10)</p><table><tr><th>Drugs</th><th>Severity</th><th>Effect</th></tr>" &
            "<tr><td>Warfarin + Aspirin</td><td>Major</td><td>Raised risk of bleeding</td></tr><tr><td>Warfarin + Paracetamol</td><td>Minor</td><td>Regular use may raise the INR</td></tr>" &
            "<tr><td>Amoxicillin + allergy A10</td><td>Allergy</td><td>Penicillin allergy: do not give</td></tr><tr><td>Aspirin + allergy A20</td><td>Allergy</td><td>Salicylate allergy: do not give</td></tr></table>""}}}",
            PageMethod("GetDrugInteraction", "{""druginteractionRequest"":{""genericCodes"":[""G1"",""G2"",""G3"",""G4""],""patientProfile"":{""patientId"":""PT1"",""encounterType"":""OP"",""encounterID"":""11"",""doctorCode"":""D1""}}}"))
        ' A request with no patient profile is accepted, and a lone G3 yields the no-interaction
        ' message.
        StringAssert.Contains("<p>No interactions found.</p>", PageMethod("GetDrugInteraction", "{""druginteractionRequest"":{""genericCodes"":[""G3""]}}"))
    End Sub

    <Test>
    Public Sub DrugDatabase_NotMapped_NoDrugs_ServiceFailing_NotConfigured()
        Dim info As String = "{""druginfoRequest"":{""requestType"":""item"",""requestId"":""IT1""}}"
        ' IT1's only 'item' row has flag N, so asking for it as an external medicine finds no
        ' mapping.
        StringAssert.Contains("<b>This item is not mapped with drug database.</b>", PageMethod("GetDrugInfo", "{""druginfoRequest"":{""requestType"":""item"",""requestId"":""IT1"",""externalMedicine"":""Y""}}"))
        ' An empty generic list is rejected before any lookup.
        StringAssert.Contains("<b>There is no drugs provided to check interaction.</b>", PageMethod("GetDrugInteraction", "{""druginteractionRequest"":{""genericCodes"":[]}}"))
        ' IT9 is mapped, but to T999, and that lookup fails, so the fetch-error message is
        ' returned rather than the not-mapped one.
        StringAssert.Contains("<b>Error occured while fetching information from drug database</b>", PageMethod("GetDrugInfo", "{""druginfoRequest"":{""requestType"":""item"",""requestId"":""IT9""}}"))
        ' G9 has no mapping row, yet the reply is the interaction fetch error.
        StringAssert.Contains("<b>Error occured while fetching drug interaction from drug database</b>", PageMethod("GetDrugInteraction", "{""druginteractionRequest"":{""genericCodes"":[""G9""]}}"))
        ' Web.config of the web project, two directories above the test output directory.
        Dim config As String = IO.Path.Combine(TestContext.CurrentContext.TestDirectory, "..", "..", "src", "Web.config")
        Dim text As String = IO.File.ReadAllText(config)
        Try
            ' Blanks the DrugDatabase.AuthID setting. The application only sees the edited file
            ' once it reloads, so the NUnit delayed constraint polls for up to 20 seconds at 200
            ' ms intervals.
            IO.File.WriteAllText(config, text.Replace("""DrugDatabase.AuthID"" value=""local""", """DrugDatabase.AuthID"" value="""""))
            Assert.That(New Constraints.ActualValueDelegate(Of String)(Function() PageMethod("GetDrugInfo", info)), Does.Contain("<b>Drug database not configured</b>").After(20000, 200))
            ' The interaction method reports the same message, inside its html field.
            StringAssert.Contains("{""html"":""<b>Drug database not configured</b>""}", PageMethod("GetDrugInteraction", "{""druginteractionRequest"":{""genericCodes"":[""G1""]}}"))
        Finally
            ' Writing the original text back in Finally keeps the configuration intact even if an
            ' assertion above fails.
            IO.File.WriteAllText(config, text)
        End Try
        ' Waits for the restored setting to take effect, so later tests again get real drug data.
        Assert.That(New Constraints.ActualValueDelegate(Of String)(Function() PageMethod("GetDrugInfo", info)), Does.Contain("<h3>Warfarin</h3>").After(20000, 200))
    End Sub

End Class
