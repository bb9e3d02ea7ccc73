Imports NUnit.Framework

''' <summary>The verbal orders, radiology counter, laundry outlets, head of department, discard reasons and diet summary of AjaxRequest.VerbalOrderAndRadiology.vb and AjaxRequest.HeadOfDepartmentLaundryDiet.vb.</summary>
<TestFixture>
Public Class VerbalOrderDietTests

    ''' <summary>
    ''' The dates here are fixed and come from no helper, and the expected texts print them as
    ''' dd/MM/yyyy, so 11/12/2026 means 11 December. Verbal order 0 and the doubled quotes in
    ''' O''BRIEN and Donor''s are deliberate edge cases.
    ''' </summary>
    <OneTimeSetUp>
    Public Sub Seed()
        ' ROOM, PHYSIOPROCEDURE, PROCFAVOURITE and DIETGROUPCOMB are truncated but get no rows, so
        ' those lookups run against empty tables.
        Sql("TRUNCATE USERS, NURSESTATION, NURSEPARAM, INPATIENT, VERBALORDER, ITEMMASTER, IPPRESCRIPTION, IPINVESTIGATION, BILLCOUNTER, CSSDREMARKS, DISCARDREASON, OUTLET, " &
            "DIETGROUP, DIETSUPPLYTIME, DIETTYPE, FOODITEM, DIETBOOKING, DIETBOOKINGDTL, STOPDIET, DIETGROUPCOMB, ROOM, PHYSIOPROCEDURE, PROCFAVOURITE, PROCEDUREMASTER, DOCTOR, DEPARTMENT;" &
            "INSERT INTO DEPARTMENT VALUES ('CAR','Cardiology','C'),('ORT','Orthopaedics','C');" &
            "INSERT INTO DOCTOR (DO_CODE, DOC_NAME, DP_CODE, DOC_MOBILE, DOC_EMAIL, DOC_QUAL, DOC_REGNO, DOC_HOD) VALUES ('D1','DR JOHN SMITH','CAR','999','js@h.org','MD','R1','Y'),('D2','DR JOHN DOE','CAR',NULL,NULL,NULL,NULL,'Y'),('D3','DR ANNA SMITH','ORT',NULL,NULL,NULL,NULL,'Y'),('D4','DR JOHN PLAIN','CAR',NULL,NULL,NULL,NULL,'N'),('D5','DR SEAN O''BRIEN','CAR',NULL,NULL,NULL,NULL,'Y');" &
            "INSERT INTO USERS VALUES ('N1','Nurse Mary'),('N2','Nurse Jane');" &
            "INSERT INTO NURSESTATION VALUES ('NS1','Ward A','OU1'),('NS2','Ward B','OU2');" &
            "INSERT INTO NURSEPARAM VALUES ('OU1','Y');" &
            "INSERT INTO INPATIENT VALUES ('IP1','PT1','2026-12-10 09:00','H1','NS1'),('IP2','PT2','2026-12-10 09:00','H1','NS2');" &
            "INSERT INTO VERBALORDER VALUES (1,'IP1','D1','N1','2026-12-11 22:15','PHONE','Give paracetamol & monitor','Y','N2','Y','D2','Agreed'),(2,'IP1','D2','N1','2026-12-09 03:00','PHONE','Check sugar','N',NULL,'N',NULL,NULL),(3,'IP2','D1','N2','2026-12-11 01:00','PHONE','Start IV fluids','Y','N1','N',NULL,NULL),(0,'IP1','D2','N1','2026-12-10 12:00','PHONE','Observe overnight','N',NULL,'N',NULL,NULL);" &
            "INSERT INTO ITEMMASTER VALUES ('IT1','CROCIN 500','PARACETAMOL'),('IT2','PAN 40','PANTOPRAZOLE');" &
            "INSERT INTO IPPRESCRIPTION VALUES (1,'IP1',1,'IT1','1','TDS','ORAL',3,'after food',2,'2026-12-11 22:20','N'),(2,'IP1',1,'IT2','1','OD','ORAL',5,NULL,1,'2026-12-11 22:20','Y');" &
            "INSERT INTO PROCEDUREMASTER (PD_CODE, PDC_DESC, PD_TYPE) VALUES ('CBC','COMPLETE BLOOD COUNT','LAB'),('XR','CHEST X RAY','PROCEDURE');" &
            "INSERT INTO IPINVESTIGATION VALUES ('IP1',1,'CBC','2026-12-11 22:30','urgent'),('IP1',1,'XR','2026-12-11 22:40',NULL);" &
            "INSERT INTO BILLCOUNTER VALUES ('BC1','Radiology Counter','OU9');" &
            "INSERT INTO CSSDREMARKS VALUES ('R1','Instrument damaged'),('R2','Pack incomplete');" &
            "INSERT INTO DISCARDREASON VALUES ('DR1','Expired bag'),('DR2','Clotted'),('DR3','Donor''s bag torn');" &
            "INSERT INTO OUTLET VALUES ('L1','Laundry North','U','H1'),('L2','Laundry South','U','H2'),('L3','Pharmacy','P','H1');" &
            "INSERT INTO DIETGROUP VALUES ('G1','Diabetic'),('G2','Renal');" &
            "INSERT INTO DIETSUPPLYTIME VALUES ('BF','Breakfast',1),('LN','Lunch',2);" &
            "INSERT INTO DIETTYPE VALUES ('DT1','Soft diet','SD'),('DT2','Low salt','LS');" &
            "INSERT INTO FOODITEM VALUES ('F1','Extra fruit');" &
            "INSERT INTO DIETBOOKING VALUES (10,'PT1','IP1','I','2026-12-11 08:00','Regular','N'),(11,'PT1','IP1','I','2026-12-13 08:00','Regular','C');" &
            "INSERT INTO DIETBOOKINGDTL VALUES (10,'2026-12-11','G1','BF','DT1','F1','N','N','Y'),(10,'2026-12-11','G1','LN','DT2',NULL,'Y','N','N'),(11,'2026-12-13','G2','BF','DT1',NULL,'N','C','N');" &
            "INSERT INTO STOPDIET VALUES ('PT1','IP1','I','2026-12-13 07:00','Y','N'),('PT1','IP1','I','2026-12-14 07:00','N','Y');")
    End Sub

    <Test>
    Public Sub VerbalOrderDoctors_MatchingTheWord_OrNoDataFound()
        ' The lower-case word matches the upper-case name, and the highlight keeps the stored
        ' case. D3, ANNA SMITH, lacks the word and is left out.
        Dim html As String = Job("NS_GetDoctorListVerbal&DoCode=D2&sWord=john")
        StringAssert.Contains("InsertDoctor('DR JOHN DOE','D2');"">DR <span style='color:red'>JOHN</span> DOE", html)
        StringAssert.DoesNotContain("D3", html)
        ' A word that matches no doctor yields the No Data Found text rather than an empty answer.
        StringAssert.Contains("No Data Found", Job("NS_GetDoctorListVerbal&DoCode=D2&sWord=zzz"))
    End Sub

    <Test>
    Public Sub BillCounter_IsLookedUp_AndAnUnknownOneFails()
        ' BC1 exists, and the answer for a known counter is an empty body.
        Assert.AreEqual("", Job("RAD_SetBillCounterAndOutLet&BillCounter=BC1"))
        ' An unknown counter makes the server answer with a failure status. GetStringAsync then
        ' faults, and .Result inside Job wraps that fault in an AggregateException.
        Assert.Throws(Of AggregateException)(Sub() Job("RAD_SetBillCounterAndOutLet&BillCounter=NONE"))
    End Sub

    <Test>
    Public Sub VerbalOrders_SinceAdmission_WithMedicinesInvestigationsAndApproval()
        Dim html As String = Job("LoadVerbalOrder&ptno=PT1&IP_No=IP1&docode=&IPdDate=10/12/2026")
        ' The order time 22:15 prints in 12-hour form with seconds.
        StringAssert.Contains("11/12/2026 10:15:00 PM", html)
        ' IP1 lies in NS1, whose outlet OU1 has a NURSEPARAM row of 'Y'. That gives the Eyewitness
        ' title with verifier N2.
        StringAssert.Contains("title='Eyewitness'> Verified By:<span style='font-weight: bold'> Nurse Jane</span>", html)
        ' The ampersand in the order text comes back HTML-encoded.
        StringAssert.Contains("Give paracetamol &amp; monitor", html)
        ' The medicine reads as generic name then brand in parentheses, both title-cased.
        ' Prescription 2 has 'Y' in its last column and does not appear.
        StringAssert.Contains("<td class='TableData'>Paracetamol (Crocin 500)</td>", html)
        StringAssert.DoesNotContain("Pantoprazole", html)
        StringAssert.Contains(">LAB</td>", html)
        ' CBC has PD_TYPE LAB and XR has PROCEDURE, and the second prints as INVESTIGATIVE
        ' PROCEDURE.
        StringAssert.Contains(">INVESTIGATIVE PROCEDURE</td>", html)
        StringAssert.Contains("<td class='TableData' style='text-align:left;'>10:40:00 PM</td><td class='TableData' style='text-align:left;'>Chest X Ray</td>", html)
        ' Order 1 names D2 as approver with remarks Agreed. The stored name already starts with
        ' DR, so the output reads Dr. DR.
        StringAssert.Contains("Dr. DR JOHN DOE </td></tr><tr><td style='width: 4%;'>Remarks </td><td>:</td><td style='word-break:break-word;'>Agreed", html)
        StringAssert.DoesNotContain("Check sugar", html)
        ' Everything from order 0's text onward must be free of Crocin, so order 1's medicine
        ' never spills into order 0's section.
        StringAssert.DoesNotContain("Crocin", html.Substring(html.IndexOf("Observe overnight")))
        ' An unknown inpatient number gives an empty answer, not an error.
        Assert.AreEqual("", Job("LoadVerbalOrder&ptno=PT1&IP_No=IP9&docode=&IPdDate=10/12/2026"))
    End Sub

    <Test>
    Public Sub VerbalOrder_OutsideAnEyewitnessOutlet_IsDoubleVerified()
        ' IP2 lies in NS2, whose outlet OU2 has no NURSEPARAM row, so the order reads Double
        ' Verified with verifier N1.
        StringAssert.Contains("title='Double Verified'> Verified By:<span style='font-weight: bold'> Nurse Mary</span>", Job("LoadVerbalOrder&ptno=PT2&IP_No=IP2&docode=&IPdDate=10/12/2026"))
    End Sub

    <Test>
    Public Sub CssdRemarks_HoldingTheWordIgnoringCase_OrNoDataFound()
        ' The upper-case word matches lower-case text, and the highlight keeps the stored case.
        Dim html As String = Job("RAD_GetRemarks&sWord=DAMAGED")
        StringAssert.Contains("InsertRemarks('Instrument damaged','R1');"">Instrument <span style='color:red'>damaged</span>", html)
        StringAssert.DoesNotContain("R2", html)
        StringAssert.Contains("No Data Found", Job("RAD_GetRemarks&sWord=zzz"))
    End Sub

    <Test>
    Public Sub HeadsOfDepartment_HoldingEveryWord_EachHighlighted()
        ' %20 splits the filter into two words. D1 holds both, and each word gets its own
        ' highlight span, while D2 lacks SMI and drops out. ctrlId returns as the last argument of
        ' the insert call.
        Dim html As String = Job("EMR_GetHeadofDepartment&Spcode=CAR&sFilter=john%20smi&ctrlId=txtHod")
        StringAssert.Contains("InsertHeadOfDepartment('D1','DR JOHN SMITH','999','js@h.org','MD','R1','txtHod');"">DR <span style='color:red'>JOHN</span> <span style='color:red'>SMI</span>TH", html)
        StringAssert.DoesNotContain("D2", html)
        ' D2 is back with the single word, while D4 has DOC_HOD 'N' and stays out.
        html = Job("EMR_GetHeadofDepartment&Spcode=CAR&sFilter=john")
        StringAssert.Contains("'D2'", html)
        StringAssert.DoesNotContain("D4", html)
        StringAssert.Contains("InsertHeadOfDepartment('D5','DR SEAN O\u0027BRIEN','','','','');"">DR SEAN <span style='color:red'>O&#39;B</span>RIEN</a>", Job("EMR_GetHeadofDepartment&Spcode=CAR&sFilter=o'b"))
    End Sub

    <Test>
    Public Sub DiscardReasons_HighlightTheWord()
        Dim html As String = Job("GetDiscardReason&sWord=bag")
        StringAssert.Contains("InsertDiscardReason('Expired bag','DR1');"">Expired <span style='color:red'>bag</span>", html)
        StringAssert.DoesNotContain("DR2", html)
        ' The apostrophe in Donor's is escaped the same two ways as in O'BRIEN.
        StringAssert.Contains("InsertDiscardReason('Donor\u0027s bag torn','DR3');"">Donor&#39;s <span style='color:red'>bag</span> torn", html)
    End Sub

    <Test>
    Public Sub LaundryOutlets_FollowTheHospitalSetBefore()
        ' All fixtures share one signed-in cookie session, whose hospital starts as H1. The outlet
        ' list follows that session hospital, not the mhcode parameter.
        StringAssert.Contains("<Option value=L1>Laundry North</Option>", Job("SetLaundryOutlets&mhcode=H2"))
        ' After this call the session hospital is H2, and the answer echoes it.
        Assert.AreEqual("H2", Job("LD_SetMHCode&MHCode=H2&CNRCode=C1&countername=Counter"))
        Dim html As String = Job("SetLaundryOutlets&mhcode=H1")
        StringAssert.Contains("<Option value=L2>Laundry South</Option>", html)
        StringAssert.DoesNotContain("L1", html)
        ' Puts the session back to H1 so that later tests in the same session see the signed-in
        ' hospital again.
        Job("LD_SetMHCode&MHCode=H1&CNRCode=C1&countername=Counter")
    End Sub

    <Test>
    Public Sub DietSummary_ByDateAndGroup_WithNpoAndStops_OrNothing()
        Dim html As String = Job("DT_LoadDietSummary&sPatientNo=PT1&VisitIpNo=IP1&OPIP=I")
        ' Booking 10's detail dates give the 11/12/2026 heading, and its group G1 gives the
        ' Diabetic sub-heading under it.
        StringAssert.Contains("font-weight:bold;'> 11/12/2026</td>", html)
        StringAssert.Contains("style='font-weight:bold;'>Diabetic</td>", html)
        ' The breakfast row lists supply time, diet type and food item in that order.
        StringAssert.Contains("<td class='TableData'>Breakfast</td>" & Environment.NewLine & "<td class='TableData'>Soft diet</td>" & Environment.NewLine & "<td class='TableData'>Extra fruit</td>", html)
        ' This is the breakfast row of booking 10, whose last detail flag is 'Y'.
        StringAssert.Contains("<td class='TableData' style='text-align: left;'>Stopped</td>" & Environment.NewLine & "<td class='TableData'>No</td>", html)
        ' The STOPDIET row at 13/12 07:00 carries 'Y' in its first flag, and NPO STARTED follows
        ' that date's heading.
        StringAssert.Contains("font-weight:bold;'> 13/12/2026</td>" & Environment.NewLine & "<td colspan='6' >&nbsp; <span style=color:red;font-weight:bold;>NPO  STARTED</span></td>", html)
        ' Booking 11's detail flag 'C' shows as Cancelled.
        StringAssert.Contains("<td class='TableData' style='text-align: left;'>Cancelled</td>", html)
        ' The second STOPDIET row, 14/12 with flags 'N','Y', prints as the stop time in 24-hour
        ' form.
        StringAssert.Contains("NPO STOPPED ON :</b> 14/12/2026 07:00:00", html)
        ' In this lunch row the diet type comes before the supply time, with padding spaces,
        ' unlike the breakfast row.
        StringAssert.Contains("<td class='TableData'> Low salt </td>" & Environment.NewLine & "<td class='TableData'> Lunch </td>", html)
        ' An unknown patient yields an empty answer.
        Assert.AreEqual("", Job("DT_LoadDietSummary&sPatientNo=PT9&VisitIpNo=IP1&OPIP=I"))
    End Sub

End Class
