Imports NUnit.Framework

''' <summary>The module notification cards of AjaxRequest.Notifications.vb.</summary>
<TestFixture>
Public Class NotificationTests

    ''' <summary>
    ''' Runs once; bill and result times are set relative to now(), so the counts do not depend on
    ''' the day of the run, and B3 at 100 days old falls outside the three-month window.
    ''' </summary>
    <OneTimeSetUp>
    Public Sub Seed()
        ' TESTRESULT mixes flags 'A', 'P' and 'N' with viewed and unviewed rows, and outside
        ' procedure X1 has two rows. Stop-consult row 4 is from yesterday. Visit requisition 2 has
        ' status 'D', procedure requisition 3 is from yesterday, and two washing lists have status
        ' 'S'.
        Sql("TRUNCATE HOSPITALSETTINGS, USERS, BILLMAST, TESTRESULT, PROCFAVOURITE, PHYSIOPROCEDURE, PROCEDUREMASTER, DOCTOR, DEPARTMENT, OUTSIDEPROCEDURE, MEDAPPROVAL, INSQUERY, STOPCONSULTREQ, " &
            "VISITREQUISITION, PROCREQUISITION, MENUMASTER, USERMENU, WASHINGLIST;" &
            "INSERT INTO DEPARTMENT VALUES ('PHY','Physiotherapy','P'),('CAR','Cardiology','C');" &
            "INSERT INTO DOCTOR (DO_CODE, DOC_NAME, DP_CODE) VALUES ('D1','ANNA LEE','PHY'),('D2','BEN','CAR');" &
            "INSERT INTO USERS (US_CODE, USC_NAME, USC_LOGIN) VALUES ('U1','Nurse One','nurse');" &
            "INSERT INTO PROCEDUREMASTER (PD_CODE, PDC_DESC, PD_TYPE) VALUES ('CBC','COMPLETE BLOOD COUNT','LAB'),('LFT','LIVER FUNCTION','LAB');" &
            "INSERT INTO BILLMAST (BMC_SLNO, PT_NO, DO_CODE, NS_CODE, BMC_OPIP, BMD_DATE) VALUES ('B1','PT1','D1','NS1','I',now() - interval '2 days'),('B2','PT2','D1',NULL,'O',now() - interval '1 day'),('B3','PT3','D1','NS1','I',now() - interval '100 days');" &
            "INSERT INTO TESTRESULT (BMC_SLNO, PD_CODE, TSC_FLAG, TSD_CHECKDATE, TSC_DOCVIEWED) VALUES ('B1','CBC','A',now(),'N'),('B1','LFT','A',now(),'N'),('B1','CBC','P',now(),'N'),('B3','CBC','P',now(),'N')," &
            "('B2','CBC','A',now(),'N'),('B2','LFT','P',now(),'N'),('B2','LFT','N',now(),'N'),('B2','CBC','A',now(),'Y');" &
            "INSERT INTO OUTSIDEPROCEDURE VALUES ('X1','PT1','CBC','Hb','D1',NULL,'NS1','I',now(),1),('X1','PT1','CBC','WBC','D1',NULL,'NS1','I',now(),1),('X2','PT2','LFT','ALT','D1',NULL,NULL,'O',now(),1),('X3','PT2','CBC','Hb','D1',NULL,NULL,'O',now(),0);" &
            "INSERT INTO MEDAPPROVAL VALUES (1,'PT1','D1','IT1','P'),(2,'PT2','D1','IT2','P'),(3,'PT2','D1','IT3','A');" &
            "INSERT INTO INSQUERY VALUES (1,'PT1','D1','CD','Why MRI?','N'),(2,'PT2','D1','CD','Stay?','N'),(3,'PT2','D1','CD','Old','Y');" &
            "INSERT INTO STOPCONSULTREQ VALUES (1,'H1','D1',CURRENT_DATE,'P'),(2,'H1','D2',CURRENT_DATE,'P'),(3,'H2','D1',CURRENT_DATE,'P'),(4,'H1','D1',CURRENT_DATE - 1,'P');" &
            "INSERT INTO VISITREQUISITION VALUES (1,'PT1','H1','V','OP',now(),'P'),(2,'PT2','H1','V','OP',now(),'D');" &
            "INSERT INTO PROCREQUISITION VALUES (1,'PT1','H1','CBC',now(),'P'),(2,'PT2','H1','LFT',now(),'P'),(3,'PT3','H1','LFT',now() - interval '1 day','P');" &
            "INSERT INTO MENUMASTER VALUES ('WASHINGSENDAPPROVAL','Washing approval','LD','S',NULL),('WASHINGLIST','Washing list','LD','S',NULL);" &
            "INSERT INTO USERMENU VALUES ('H1','U1','WASHINGSENDAPPROVAL'),('H1','U1','WASHINGLIST');" &
            "INSERT INTO WASHINGLIST VALUES (1,'H1',now(),'S'),(2,'H1',now(),'S'),(3,'H1',now(),'A');")
    End Sub

    <Test>
    Public Sub NurseStation_CountsAbnormalPanicAndOutsideResultsOfThreeMonths()
        ' NS1 has B1 and B3; B1's two 'A' rows give 2 abnormal, its one 'P' row gives 1 panic
        ' (B3's is too old), and X1's two NS1 rows give 2 outside tests.
        Dim html As String = Job("NS_GetNotifications&From=NS&NSCode=NS1")
        StringAssert.Contains("NSCODE=NS1&Type=ABNORMAL' ><img src='../Img/EMRAbnormal.png' class='NewButton' style='padding:0px !important;vertical-align:bottom;height:28px;width:28px;margin-top: 1px;' title='Abnormal Results'/><span style='position:absolute;margin-top:-7px;'><span class='Datacount'>2</span></span></div>" & Environment.NewLine, html)
        StringAssert.Contains("title='Panic Results'/><span style='position:absolute;margin-top:-7px;'><span class='Datacount'>1</span>", html)
        StringAssert.Contains("From=NSIP&OPIP=IP&NSCODE=NS1&Type=OUTSIDEPRO' ><img src='../Img/OutsideProcedure.png' class='NewButton' style='padding:0px !important;vertical-align:bottom;height:28px;width:28px;margin-top: 1px;' title='Outside Test'/><span style='position:absolute;margin-top:-7px;'><span class='Datacount'>2</span>", html)
    End Sub

    <Test>
    Public Sub OutPatient_CountsTodaysStopConsultationAndVisitRequests()
        ' For D1 today, stop-consult rows 1 and 3 count (row 2 belongs to D2, row 4 is from
        ' yesterday), giving 2; only the visit requisition with status 'P' counts, giving 1. The
        ' whole output is exactly these two cards.
        Assert.AreEqual("<div id ='DivOPStopConsult' class='NotificationCard' title='Stop Consultation Request' data-showtitle='False' data-notifytype='0' data-count='2' data-url='../OP/OPStopconsultationRequest.aspx?DO_CODE=D1&amp;Module=OP' ><span><span class='NotifyBubbleLeft'>2</span> Stop Consultation Request</span></div>" & Environment.NewLine &
            "<div id ='DivOPVisitReq' class='NotificationCard' title='Visit Request' data-showtitle='False' data-notifytype='0' data-count='1' data-url='../OP/PendingVisitRequisition.aspx?DO_CODE=D1&amp;Module=OP' ><span><span class='NotifyBubbleLeft'>1</span> Visit Request</span></div>" & Environment.NewLine,
            Job("OP_GetNotifications&DoCode=D1&VsdDate="))
    End Sub

    <Test>
    Public Sub CareDesk_CountsResultAlerts_DistinctOutsideResults_ApprovalsAndQueries()
        ' These counts fit only the outpatient bill B2: one unviewed 'A', one 'P', and three
        ' unviewed rows in total for Ready to View.
        Dim html As String = Job("CD_GetNotifications&DoCode=D1&VsdDate=14/12/2026&From=CD")
        StringAssert.Contains("title='Abnormal Results' data-showtitle='False' data-notifytype='1' data-count='1'", html)
        StringAssert.Contains("title='Panic Results' data-showtitle='False' data-notifytype='1' data-count='1'", html)
        StringAssert.Contains("title='Outside Results Ready' data-showtitle='False' data-notifytype='0' data-count='2'", html)
        StringAssert.Contains("data-count='3' data-url='../EMR/InvestigationStatusView.aspx?From=CD&amp;DoCode=D1&amp;VisitDate=14/12/2026' ><span><span class='NotifyBubbleLeft'>3</span> Ready to View Results", html)
        ' The two MEDAPPROVAL rows for D1 with status 'P' give 2; the 'A' row is left out.
        StringAssert.Contains("data-count='2' data-url='../EMR/PendingApproval.aspx?DoCode=D1&amp;VisitDate=14/12/2026'", html)
        ' A zero count still writes this card, with data-showtitle True.
        StringAssert.Contains("title='Pending Procedure Requisition' data-showtitle='True' data-notifytype='0' data-count='0'", html)
        StringAssert.Contains("<div id ='PhysioResultView'", html)
        ' The two unanswered 'N' queries count; the 'Y' one does not.
        StringAssert.Contains("data-count='2' data-url='../EMR/InsuranceQueries.aspx?CallFrom=CD&amp;DoCode=D1'", html)
    End Sub

    <Test>
    Public Sub Cas_CountsTodaysPendingRequisitions()
        ' Procedure requisitions with status 'P' dated today are rows 1 and 2; row 3 is from
        ' yesterday.
        StringAssert.Contains("title='Pending Requisition' data-showtitle='True' data-notifytype='0' data-count='2' data-url='PendingList.aspx?AppDt=14/12/2026'", Job("CAS_GetNotifications&AppDate=14/12/2026"))
    End Sub

    <Test>
    Public Sub PatientAssessment_WritesItsThreeCards()
        ' The three assessment cards are written even with zero counts.
        Dim html As String = Job("PA_GetNotifications&DoCode=D1&VsdDate=14/12/2026&From=PA")
        StringAssert.Contains("title='Credit Limit Increase' data-showtitle='False' data-notifytype='0' data-count='0' data-url='../PAssessment/CustomerLimitIncreaseList.aspx'", html)
        StringAssert.Contains("<div id ='PendingMedicineApproval' class='NotificationCard' title='Limit Increase'", html)
        StringAssert.Contains("<div id ='InvestigationResultView' class='NotificationCard' title='Stay Increase'", html)
    End Sub

    <Test>
    Public Sub Laundry_CountsWashingListsSentForApproval()
        ' The card needs the user's menu right, and the two 'S' washing lists give the count of 2.
        StringAssert.Contains("<div id ='Div_IDWashingRequests' class='NotificationCard' title='Washing Requests' data-showtitle='False' data-notifytype='0' data-count='2' data-url='../Laundry/WashingRequestView.aspx' >", Job("LD_GetNotifications&DoCode=D1&VsdDate=&From=LD"))
    End Sub

    <Test>
    Public Sub Dialysis_WritesItsRequestCard()
        StringAssert.Contains("<div id ='DialysisRequestView1' class='NotificationCard' title='Dialysis Requests' data-showtitle='False' data-notifytype='0' data-count='0' data-url='../Dialysis/DialysisRequestView.aspx' >", Job("DL_GetNotifications&DoCode=D1&VsdDate=&From=DL"))
    End Sub

    <Test>
    Public Sub WithoutTheMenuRightOrAnythingWaiting_OnlyTheFixedCardsAreWritten()
        ' Without the WASHINGSENDAPPROVAL right, laundry writes nothing; the row is put back at
        ' once so the fixture's other tests keep it.
        Sql("DELETE FROM USERMENU WHERE CMENU_UNIQUEID = 'WASHINGSENDAPPROVAL'")
        Assert.AreEqual("", Job("LD_GetNotifications&DoCode=D1&VsdDate=&From=LD"))
        Sql("INSERT INTO USERMENU VALUES ('H1','U1','WASHINGSENDAPPROVAL')")
        ' An unknown nurse station writes nothing, so zero-count nurse cards are dropped.
        Assert.AreEqual("", Job("NS_GetNotifications&From=NS&NSCode=NS9"))
        ' The PA and DL cards are written only when From names their own module.
        Assert.AreEqual("", Job("PA_GetNotifications&DoCode=D1&VsdDate=14/12/2026&From=CD"))
        Assert.AreEqual("", Job("DL_GetNotifications&DoCode=D1&VsdDate=&From=LD"))
        ' A VsdDate not in day/month/year form reaches the URL as the minimum date.
        Dim html As String = Job("CD_GetNotifications&DoCode=D2&VsdDate=2026-12-14&From=CD")
        StringAssert.StartsWith("<div id ='InvestigationResultView' class='NotificationCard' title='Ready to View Results' data-showtitle='False' data-notifytype='0' data-count='0' data-url='../EMR/InvestigationStatusView.aspx?From=CD&amp;DoCode=D2&amp;VisitDate=01/01/0001' >", html)
        StringAssert.Contains(Environment.NewLine & "<div id ='DivNurseProcedure'", html)
        ' Counting the "<div id" openings proves that exactly two cards are written for D2.
        Assert.AreEqual(2, html.Split(New String() {"<div id"}, StringSplitOptions.None).Length - 1)
    End Sub

End Class
