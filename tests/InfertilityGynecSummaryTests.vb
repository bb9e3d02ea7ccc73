Imports NUnit.Framework

''' <summary>The infertility and gynaecology summaries of AjaxRequest.InfertilitySummary.vb and AjaxRequest.GynecSummary.vb.</summary>
<TestFixture>
Public Class InfertilityGynecSummaryTests

    <OneTimeSetUp>
    Public Sub Seed()
        Sql("TRUNCATE INFERTILITY, INFOBSTETRIC, INFSEMEN, MARITALSTATUS, GYNECOLOGY;" &
            "INSERT INTO INFERTILITY (PT_NO,VSC_SLNO,OPN_KEY,DO_CODE,VSD_DATE,IN_PAIN,IN_CLOT,INFERTILITY,IN_MYEAR,IN_TYEAR,IN_TMONTH,IN_PRESS,IN_PRESSDATA,IN_DB,IN_ILLNESS,IN_LAP_DATE,IN_LAP_UTRUS,IN_LAP_UTRUSDATA,IN_LAP_LOD,IN_HYS_CAVITY,IN_MORPHOLOGY,IN_MORPHOLOGYDATA,IFD_FSDATE,IFN_FSENDOM,IFC_FSUNIT) " &
            "VALUES ('PI1','V1',11,'D1','2026-11-01 10:00','N','N','P',3,2,6,'Y','on meds <b>','N','Y','2026-09-01','Bulky','fibroid','N','Normal','Normal','4%','2026-11-05',8,'mm')," &
            "('PI1','V2',12,'D1','2026-12-01 10:00','S','H','S',NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL)," &
            "('PI1','V3',13,'D2','2026-12-05 10:00','C',NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL)," &
            "('PI1','V4',14,'D2','2026-12-06 10:00',NULL,'L',NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL);" &
            "INSERT INTO INFOBSTETRIC VALUES ('PI1','V1',11,'D1',1,'Yes','No','+','Yes','No','Yes','M','3y'),('PI1','V1',11,'D1',2,'No','Yes','-','No','Yes','No',NULL,NULL);" &
            "INSERT INTO INFSEMEN VALUES ('PI1','V1',11,'D1',1,'2026-10-30','2 ml','Normal','40 mill',50,10,5,'1-2','Nil','45%','abc'),('PI1','V1',11,'D1',2,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL);" &
            "INSERT INTO MARITALSTATUS VALUES ('M','Married'),('S','Single');" &
            "INSERT INTO GYNECOLOGY (PT_NO,VSC_SLNO,OPN_KEY,DO_CODE,VSD_DATE,OPC_COMPLAINT,OPC_OUTSIDEINV,G_VALUE,P_VALUE,MS_CODE,LMP,DM,BLOOD_GROUP) " &
            "VALUES ('PG1','G1',21,'D1','2026-11-02 09:00','Pain <abdomen>','2 weeks','2','1','M','2026-10-25','Mother','B')," &
            "('PG1','G2',22,'D1','2026-12-02 09:00',NULL,NULL,NULL,NULL,'X',NULL,NULL,NULL),('PG1','G3',23,'D2','2026-12-03 09:00','Other doctor',NULL,NULL,NULL,NULL,NULL,NULL,NULL);")
    End Sub

    <Test>
    Public Sub InfertilitySummary_OfOneVisit()
        Dim html As String = Job("EMR_InfertilitySummary&ptno=PI1&VisitNo=V1&opnkey=11&docode=D1")
        StringAssert.Contains(">P2 </td>", html)
        StringAssert.Contains("Married for </td><td>:</td><td>3 Years </td></tr>", html)
        StringAssert.Contains("<td>Trying for </td><td>:</td><td>2 Years 6 Months</td></tr>", html)
        ' The pressure detail holds '<b>', so the expected '&lt;b&gt;' shows free text is
        ' HTML-encoded before it is written; it follows "Yes - " for IN_PRESS 'Y'.
        StringAssert.Contains(">Yes - on meds &lt;b&gt;</td></tr>", html)
        ' A value and its detail column are joined with " - ", here IN_LAP_UTRUS and
        ' IN_LAP_UTRUSDATA.
        StringAssert.Contains("<tr><td>Uterus</td><td>:</td><td>Bulky - fibroid</td></tr>", html)
        ' A value with no detail keeps the " - " separator with nothing after it, so the expected
        ' text ends in "Normal - ".
        StringAssert.Contains("<tr><td colspan='3'>Normal - </td></tr>", html)
        ' The semen sample date is written day/month/year with a trailing space.
        StringAssert.Contains(">30/10/2026 </td>", html)
        ' The long inline style is repeated on every semen cell, so any change to that markup
        ' breaks this and the next match.
        StringAssert.Contains(">45 </td>" & Environment.NewLine & "<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>0 </td>", html)
        Dim semenCell As String = "<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>"
        ' The second semen row is all NULL, yet it still writes its cells, each holding only a
        ' space, before closing the row.
        StringAssert.Contains(semenCell & " </td>" & Environment.NewLine & semenCell & " </td>" & Environment.NewLine & "</tr>", html)
        ' Morphology joins value and detail with " - " like the uterus row, then closes the nested
        ' divs of its block.
        StringAssert.Contains("<div class='PrintSubTitle'>Morphology</div>Normal - 4%" & Environment.NewLine & "</div></div></td></tr>", html)
        ' The endometrium value and its unit column are joined by a space.
        StringAssert.Contains("<tr><td>Endometrium</td><td>:</td><td>8 mm</td></tr>", html)
        StringAssert.DoesNotContain("SubText", html)
        StringAssert.Contains("<div class='PrintSubTitle'>Pain</div>++" & Environment.NewLine & "<br/><div class='PrintSubTitle'>Clot</div>+" & Environment.NewLine, html)
        StringAssert.Contains(">Infertility</td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>Primary</td>", html)
        ' IN_LAP_LOD 'N' is written as the word No.
        StringAssert.Contains("<tr><td>L O D</td><td>:</td><td>No</td></tr>", html)
        ' No seeded column feeds a "T B" row, so that row must not appear at all.
        StringAssert.DoesNotContain("T B", html)
    End Sub

    <Test>
    Public Sub GynecSummary_OfOneVisit()
        ' G1's row matches patient, visit, operation key and doctor.
        Dim html As String = Job("EMR_GynecSummary&ptno=PG1&VisitNo=G1&opnkey=21&docode=D1")
        ' The complaint holds angle brackets, which come out encoded.
        StringAssert.Contains(">Pain &lt;abdomen&gt;</td></tr>", html)
        ' OPC_OUTSIDEINV is the column shown under History of Present Complaints.
        StringAssert.Contains(">History of Present Complaints </td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>2 weeks</td></tr>", html)
        StringAssert.Contains("<tr><td style='width:25%;'>P</td><td>:</td><td>1</td></tr>", html)
        StringAssert.Contains("<tr><td style='width:25%;'>Marital Status</td><td>:</td><td>Married</td></tr>", html)
        ' LMP is written day/month/year without a trailing space.
        StringAssert.Contains("<tr><td>L M P </td><td>:</td><td>25/10/2026</td></tr>", html)
        ' The two spaces inside the third td are part of the expected markup and must be kept.
        StringAssert.Contains(">Diabetes Mellitus</td><td>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>Mother</td></tr>", html)
        StringAssert.Contains(">Blood Group</td><td style='vertical-align:top;'>:</td><td>B</td></tr>", html)
        ' A single gynecology visit also writes no visit headings.
        StringAssert.DoesNotContain("SubText", html)
    End Sub

    <Test>
    Public Sub EntryModes_ViewAllAndDateSearch_ListTheDoctorsVisitsByDate()
        ' VIEWALL, with empty visit and operation key, lists the doctor's visits: D1 owns V1 and
        ' V2, so V3 (doctor D2) must be missing.
        Dim html As String = Job("EMR_InfertilitySummary&ptno=PI1&VisitNo=&opnkey=&docode=D1&EntryFrom=VIEWALL")
        StringAssert.Contains("<div class='SubText'>01/12/2026</div></td></tr>", html)
        ' Visits come newest first: V2's date appears before V1's heading.
        Assert.Less(html.IndexOf("01/12/2026"), html.IndexOf("<div class='SubText'>01/11/2026</div>"))
        StringAssert.Contains(">P1 </td>", html)
        StringAssert.DoesNotContain("05/12/2026", html)
        ' DSEARCH filters on the day/month/year range instead of the doctor; the empty doctor code
        ' still lets D2's V3 in, and V1 falls before the range.
        html = Job("EMR_InfertilitySummary&ptno=PI1&VisitNo=&opnkey=&docode=&EntryFrom=DSEARCH&FromD=15/11/2026&ToD=31/12/2026")
        StringAssert.Contains("<div class='SubText'>05/12/2026</div>", html)
        StringAssert.DoesNotContain("01/11/2026", html)
        ' Gynecology lists D1's visits G1 and G2, leaving out G3, the only D2 visit.
        html = Job("EMR_GynecSummary&ptno=PG1&VisitNo=&opnkey=&docode=D1&EntryFrom=VIEWALL")
        StringAssert.Contains("<div class='SubText'>02/12/2026</div>", html)
        StringAssert.Contains("<div class='SubText'>02/11/2026</div>", html)
        StringAssert.DoesNotContain("Other doctor", html)
        ' The range ends before G3's visit and starts after G1's, so only G2 remains.
        html = Job("EMR_GynecSummary&ptno=PG1&VisitNo=&opnkey=&docode=&EntryFrom=DSEARCH&FromD=01/12/2026&ToD=02/12/2026")
        StringAssert.Contains("<div class='SubText'>02/12/2026</div>", html)
        StringAssert.DoesNotContain("Other doctor", html)
        StringAssert.DoesNotContain("02/11/2026", html)
        ' Operation key 12 belongs to V2, not V1, so nothing matches and the whole output is the
        ' no-data div plus a newline.
        Assert.AreEqual("<div id='divNoData'>There is no Infertility Summary available.</div>" & Environment.NewLine, Job("EMR_InfertilitySummary&ptno=PI1&VisitNo=V1&opnkey=12&docode=D1"))
        ' A doctor mismatch on its own also gives the no-data message.
        Assert.AreEqual("<div id='divNoData'>There is no Gynecology Summary available.</div>" & Environment.NewLine, Job("EMR_GynecSummary&ptno=PG1&VisitNo=G1&opnkey=21&docode=D2"))
    End Sub

    <Test>
    Public Sub CongestivePainCode_IsWrittenAsText()
        ' V3's pain 'C' is written as Congestive; V4 has pain NULL and clot 'L', yet its block
        ' still opens and shows clot as '--', so a missing pain value does not drop the clot.
        StringAssert.Contains("<div class='PrintSubTitle'>Pain</div>Congestive" & Environment.NewLine & "</div></div></td></tr>", Job("EMR_InfertilitySummary&ptno=PI1&VisitNo=V3&opnkey=13&docode=D2"))
        StringAssert.Contains("<div class='DashContent' style='margin-bottom: 0px;'>" & Environment.NewLine & "<br/><div class='PrintSubTitle'>Clot</div>--", Job("EMR_InfertilitySummary&ptno=PI1&VisitNo=V4&opnkey=14&docode=D2"))
    End Sub

    <Test>
    Public Sub EmptySections_AreLeftOut()
        ' V2 fills only pain, clot and infertility type.
        Dim html As String = Job("EMR_InfertilitySummary&ptno=PI1&VisitNo=V2&opnkey=12&docode=D1")
        StringAssert.Contains("<div class='PrintSubTitle'>Pain</div>Spasmodic" & Environment.NewLine & "<br/><div class='PrintSubTitle'>Clot</div>++", html)
        StringAssert.Contains(">Secondary</td>", html)
        ' Sections whose columns are all NULL are left out entirely, headings included.
        StringAssert.DoesNotContain("Medical History", html)
        For Each s As String In {"Obst H/O", "Semen Analysis", "Laparoscopy", "Follicular Study", "Married for"}
            StringAssert.DoesNotContain(s, html)
        Next
        ' G2 fills only an unknown marital code.
        html = Job("EMR_GynecSummary&ptno=PG1&VisitNo=G2&opnkey=22&docode=D1")
        ' The history heading and the marital row are written even when their values are empty,
        ' unlike the sections checked below.
        StringAssert.Contains("Gynecology History</div>", html)
        StringAssert.Contains("<tr><td style='width:25%;'>Marital Status</td><td>:</td><td></td></tr>", html)
        For Each s As String In {"Complaint", "Obst History", "Remarks", "History & Findings", "Family History", "Social History", "L M P"}
            StringAssert.DoesNotContain(s, html)
        Next
    End Sub

End Class
