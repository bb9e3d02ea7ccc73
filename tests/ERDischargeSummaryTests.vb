Imports NUnit.Framework

''' <summary>The ER discharge summary of a visit, AjaxRequest.ERDischargeSummary.vb.</summary>
<TestFixture>
Public Class ERDischargeSummaryTests

    ''' <summary>
    ''' The shared start of every summary request. The tests show pt_no choosing the discharge row
    ''' and ptno the consultation: with ptno=PTX the discharge text stays but the consult-based
    ''' sections go.
    ''' </summary>
    Private Const Summary As String = "EMR_ERDischargeSummary&sDoctor=D1&DoCode=D1&"

    <OneTimeSetUp>
    Public Sub Seed()
        ' Visit V1 has two ER assessments, and only the first has an arrival time. The three
        ' discharge rows differ in flag values (Y, N, null, X) and transport codes 1, 4 and 2. The
        ' last OPDIAGNOSIS row belongs to consult 101, not the visit's consult 100.
        Sql("TRUNCATE USERS, DOCTOR, ITEMMASTER, NURSEASSESSMENT, OPDISCHARGE, OPCONSULT, OPDIAGNOSIS, ERMEDICATION, ERINFUSION;" &
            "INSERT INTO USERS (US_CODE, USC_NAME) VALUES ('N1','Nurse Mary'),('N2','Nurse Jane');" &
            "INSERT INTO DOCTOR (DO_CODE, DOC_NAME) VALUES ('D1','DR ANNA');" &
            "INSERT INTO ITEMMASTER (IT_CODE, ITC_DESC) VALUES ('IT1','PARACETAMOL SYRUP'),('IT2','NS 500ML');" &
            "INSERT INTO NURSEASSESSMENT (NA_SLNO, NA_CODE, PT_NO, VSC_SLNO, DO_CODE, MH_CODE, US_CODE, ENT_DATE, NAD_ARRIVALTIME) VALUES (1,'ERASSESSMENT','PT1','V1','D1','H1','N1','2026-12-12 09:30:15.4','2026-12-12 09:05:00'),(2,'ERASSESSMENT','PT1','V1','D1','H1','N1','2026-12-12 11:00',NULL),(3,'ERASSESSMENT','PT3','V3','D1','H1','N1','2026-12-12 11:00',NULL);" &
            "INSERT INTO OPDISCHARGE VALUES ('PT1','V1','D1','H1','2026-12-12 15:20:00','Chest pain & sweating','Diabetes','ECG normal','Stable','Y','N',NULL,'X','1','Own car','Rest'), ('PT2','V2','D1','H1',NULL,NULL,NULL,NULL,NULL,'N',NULL,'Y','N','4',NULL,NULL),('PT3','V3','D1','H1',NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,'2','Taxi',NULL);" &
            "INSERT INTO OPCONSULT VALUES (100,'PT1','V1','D1','H1','N');" &
            "INSERT INTO OPDIAGNOSIS VALUES ('PT1',100,'D1','E11','Type 2 diabetes','10',2,2),('PT1',100,'D1','I20.0','Unstable angina','10',1,1),('PT1',100,'D1','E78','Hyperlipidaemia','10',2,2),('PT1',100,'D1','I10','Hypertension','10',1,2),('PT1',101,'D1','Z00','Other visit','10',1,2);" &
            "INSERT INTO ERMEDICATION VALUES (100,'IT1','500','MG','ORAL','D1','2026-12-12 09:50:00','2026-12-12 10:00','N1','N9'),(100,'IT2','1','BOTTLE','IV',NULL,'2026-12-12 09:55:00',NULL,NULL,NULL);" &
            "INSERT INTO ERINFUSION VALUES (100,'IT2','2026-12-12 10:05','4 hrs','KCl 10mEq','D1','2026-12-12 10:10','2026-12-12 14:10','N1','N2');")
    End Sub

    <Test>
    Public Sub ERDischargeSummary_OfAVisit()
        ' The arrival time comes from the assessment that has one, and the discharge time from
        ' OPDISCHARGE. Both use dd/MM/yyyy HH:mm:ss with Environment.NewLine line ends.
        Dim html As String = Job(Summary & "sPatientNo=PT1&visitno=V1&pt_no=PT1&ptno=PT1&visitdate=12/12/2026")
        StringAssert.StartsWith("<h3 class='SubText' > ER Arrival Date and Time 12/12/2026 09:05:00" & Environment.NewLine & "&nbsp;&nbsp;&nbsp; Discharge Date and Time 12/12/2026 15:20:00" & Environment.NewLine & "</h3>", html)
        ' The reason text is HTML-encoded.
        StringAssert.Contains("<span  class='SubText'>Reason for Admission</span></td></tr>" & Environment.NewLine & "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >Chest pain &amp; sweating</td></tr>", html)
        ' Diagnoses whose second-last column is 1 go under Principal, and those with 2 go under
        ' Secondary. I20.0 (1, 1) shows a bold leading "? ", while I10 (1, 2) does not.
        StringAssert.Contains("<div class='SubText'> Principal Diagnosis </div><br /><article><b>? I20.0</b> - Unstable angina </article>", html)
        StringAssert.Contains("<div class='SubText'> Principal Diagnosis </div><br /><article>I10</b> - Hypertension </article>", html)
        StringAssert.Contains("<div class='SubText'> Secondary Diagnosis </div><br /><article>E", html)
        ' The Secondary heading appears once, although E11 and E78 are both secondary.
        Assert.AreEqual(1, html.Split({"Secondary Diagnosis"}, StringSplitOptions.None).Length - 1)
        StringAssert.Contains("<article>E78</b> - Hyperlipidaemia </article>", html)
        ' Consult 101's diagnosis is not part of the visit.
        StringAssert.DoesNotContain("Other visit", html)
        ' In the infusion row, the doctor and both nurses are named by code lookup, and times are
        ' HH:mm.
        StringAssert.Contains("<td style='text-align: left;'>KCl 10mEq</td><td style='text-align: left;'>DR ANNA</td><td style='text-align: left;'>10:10</td><td style='text-align: left;'>14:10</td><td style='text-align: left;'>Nurse Mary</td><td style='text-align: left;'>Nurse Jane</td></tr>", html)
        ' In the medication table, item and doctor names are title case, while the infusion table
        ' keeps them upper case. Nurse N9 has no USERS row, so that cell is &nbsp;.
        StringAssert.Contains("<tr><td style='text-align: left;'>12/12/2026 09:50:00</td><td style='text-align: left;'>Paracetamol Syrup</td><td style='text-align: left;'>500</td><td style='text-align: left;'>MG</td><td style='text-align: left;'>ORAL</td><td style='text-align: left;'>Dr Anna</td><td style='text-align: left;'>12/12/2026 10:00</td><td style='text-align: left;'>Nurse Mary</td><td>&nbsp;</td></tr>", html)
        ' A null doctor, time and nurses each become &nbsp;.
        StringAssert.Contains("<td style='text-align: left;'>IV</td><td>&nbsp;</td><td>&nbsp;</td><td>&nbsp;</td><td>&nbsp;</td></tr>", html)
        ' Flags map Y to Yes and N to No, while null or any other value (X) gives NA. Transport
        ' code 1 is Own Transport, and the stored transport text follows on an Others line.
        StringAssert.Contains("<tr><td><b>Follow-up appointment required : </b></td><td><b>Yes</b></td></tr><tr><td colspan='2'  style='text-transform: capitalize !important;'><span class='SubText'>Discharge Instructions</span></td></tr>" &
            "<tr><td>Instructions on medication  </td><td><b>No</b></td></tr><tr><td>Instruction on Diet  </td><td><b>NA</b></td></tr><tr><td>Home care instructions given  </td><td><b>NA</b></td></tr>" &
            "<tr><td>Mode of Transportation  </td><td><b>Own Transport</b></td></tr><tr><td></td><td><b>Others:Own car</b></td></tr></table></div>", html)
        StringAssert.EndsWith("<span class='SubText'>Other Instructions</span></td></tr>" & Environment.NewLine & "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >Rest</td></tr>" & Environment.NewLine, html)
    End Sub

    <Test>
    Public Sub WithoutArrivalTime_TheVisitDateHeads_AndTheCodesAreNamed()
        ' PT2 has no assessment, so the header uses the visitdate parameter as sent, HTML-encoded.
        ' With no discharge time, there is no discharge line.
        Dim html As String = Job(Summary & "sPatientNo=PT2&visitno=V2&pt_no=PT2&ptno=PT2&visitdate=13/12/2026%20%26%20x")
        StringAssert.StartsWith("<h3 class='SubText' > ER Arrival Date and Time 13/12/2026 &amp; x ", html)
        StringAssert.DoesNotContain("Discharge Date and Time", html)
        ' Follow-up N gives No.
        StringAssert.Contains("<td><b>No</b></td></tr><tr><td colspan='2'", html)
        ' Diet Y, home care N and transport code 4 (Ambulance) show here. PT2 has no transport
        ' text, so no Others line follows.
        StringAssert.Contains("<tr><td>Instructions on medication  </td><td><b>NA</b></td></tr><tr><td>Instruction on Diet  </td><td><b>Yes</b></td></tr><tr><td>Home care instructions given  </td><td><b>No</b></td></tr>" &
            "<tr><td>Mode of Transportation  </td><td><b>Ambulance</b></td></tr></table>", html)
        ' PT3's assessment has no arrival time, so the visit date heads the summary. Transport
        ' code 2 is Others, and its text follows.
        html = Job(Summary & "sPatientNo=PT3&visitno=V3&pt_no=PT3&ptno=PT3&visitdate=12/12/2026")
        StringAssert.StartsWith("<h3 class='SubText' > ER Arrival Date and Time 12/12/2026 ", html)
        StringAssert.Contains("<tr><td>Mode of Transportation  </td><td><b>Others</b></td></tr><tr><td></td><td><b>Others:Taxi</b></td></tr>", html)
        ' A null reason leaves out the Reason for Admission section.
        StringAssert.DoesNotContain("SubText'>Reason for Admission", html)
    End Sub

    <Test>
    Public Sub WithoutConsultation_NoDiagnosisOrTreatment_AndWithoutDischarge_NoSummary()
        ' ptno=PTX finds no consultation, so only the discharge parts remain.
        Dim html As String = Job(Summary & "sPatientNo=PT1&visitno=V1&pt_no=PT1&ptno=PTX&visitdate=12/12/2026")
        StringAssert.Contains("Chest pain &amp; sweating", html)
        StringAssert.DoesNotContain("Diagnosis", html)
        StringAssert.DoesNotContain("Summary of procedure and Treatment", html)
        StringAssert.DoesNotContain("Infusion Details", html)
        StringAssert.DoesNotContain("Medication Details", html)
        ' Without a discharge row, the reply is only the no-content message.
        Assert.AreEqual("<div class='cssNoContent'>There is no ER Discharge Summary available.</div>", Job(Summary & "sPatientNo=PT9&visitno=V9&pt_no=PT9&ptno=PT9&visitdate=12/12/2026"))
    End Sub

End Class
