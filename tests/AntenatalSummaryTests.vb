Imports NUnit.Framework

''' <summary>The antenatal summary of AjaxRequest.AntenatalSummary.vb.</summary>
<TestFixture>
Public Class AntenatalSummaryTests

    ''' <summary>
    ''' The expected fragments join output lines with the platform newline, so each of them pins the
    ''' line breaks as well as the markup.
    ''' </summary>
    Private ReadOnly NL As String = Environment.NewLine

    <OneTimeSetUp>
    Public Sub Seed()
        ' Runs once for the whole fixture and truncates the four tables first, so only these rows
        ' exist. PA1 has two previous pregnancies (keys 7 and 5) and three course rows under key
        ' 7, the third ending in 'Y'. PA2 has one pregnancy with a delivery code missing from
        ' DELIVERYTYPE and a notes row holding little more than a menarche age.
        Sql("TRUNCATE DELIVERYTYPE, ANTPREVPREGNANCY, ANTENATALCOURSE, ANTENATALNOTES;" &
            "INSERT INTO DELIVERYTYPE (DT_CODE, DTC_DESC) VALUES ('LS','LSCS'),('NV','Normal vaginal');" &
            "INSERT INTO ANTPREVPREGNANCY VALUES ('PA1',7,'2026-12-01',2019,'F',39,3.2,'LS','City Hospital','10 h','Healthy','Elective <b>CS</b>'),('PA1',5,'2025-01-01',2022,'M',38,0,'NV','Home',NULL,'Healthy',NULL)," &
            "('PA2',9,'2026-12-01',2020,NULL,40,3,'XX',NULL,NULL,NULL,NULL);" &
            "INSERT INTO ANTENATALCOURSE VALUES ('PA1',7,1,'2026-11-01','20w','21w',20,'110/70','Nil/Nil',11.5,'Cephalic','140','Adequate','Nil','2026-11-29','Dr A','No',60,'Fine','N')," &
            "('PA1',7,2,'2026-11-29','24w','25w',24,'120/80',NULL,NULL,NULL,NULL,'Reduced','+','2026-12-20','Dr B','Yes',62,NULL,'N'),('PA1',7,3,'2026-11-30','x','x',1,'cancelled',NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,1,NULL,'Y');" &
            "INSERT INTO ANTENATALNOTES (PT_NO,OPN_KEY,AND_DATE,LMP,EDD,US,EDD_REVISED,ANN_MENARCH,ANN_MARITAL,GRAVIDA,TOT_NEONATAL_DEATH,HEAVY_BIRTH_WEIGHT,IMB,PCB,PE_HEAD,PE_HEAD_REM,PE_ENT,US_GESTAGE,US_AGEDURATION,US_GESTAGEDAYS,DA_ASSESS,DT_SMOKE,DT_SMOKEREM,DT_ALCOHOL,DT_ALCOHOLREM,DT_CIRCUMREM) " &
            "VALUES ('PA1',7,'2026-11-01','2026-06-01','2027-03-08','2027-03-10','2027-03-09',13,2015,3,0,3.2,'Y','N','Y','Goitre','N',21,'Weeks',3,'T','Y','Quit 2020','N','never','Father agrees')," &
            "('PA1',8,'2026-11-02','2026-06-01',NULL,'2027-03-10',NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,'X',NULL,NULL,NULL,NULL,NULL)," &
            "('PA2',9,'2026-11-02',NULL,NULL,NULL,NULL,14,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL,NULL);")
    End Sub

    <Test>
    Public Sub AntenatalSummary_PregnanciesCourseAndNotes_CodesAsText()
        Dim html As String = Job("LoadAntenatalSummary&PatientNo=PA1&OPNKey=7")
        ' The pregnancy stored under key 5 (year 2022) still appears for OPNKey 7, as row 2 after
        ' the 2019 one, so previous pregnancies are expected for the whole patient.
        StringAssert.Contains("<td class='TableData'>2</td>" & NL & "<td class='TableData'>2022</td>", html)
        StringAssert.Contains("<td class='TableData'>2</td>" & NL & "<td class='TableData'>29/11/2026</td>" & NL & "<td class='TableData' style='text-align:center;'>24w</td>" & NL & "<td class='TableData' style='text-align:center;'>25w</td>", html)
        ' The third course row, whose last column is 'Y', holds the text 'cancelled' and must not
        ' be shown at all.
        StringAssert.DoesNotContain("cancelled", html)
        ' Dates come out as dd/MM/yyyy: '2027-03-10' becomes 10/03/2027.
        StringAssert.Contains("<td>US EDD</td>" & NL & "<td>: 10/03/2027</td>" & NL & "<td>Revised EDD</td>" & NL & "<td>: 09/03/2027</td>", html)
        ' Built from US_GESTAGE 21, US_AGEDURATION 'Weeks' and US_GESTAGEDAYS 3.
        StringAssert.Contains("<td>Gest age</td>" & NL & "<td colspan='3'>: 21 Weeks 3 Days</td>", html)
        StringAssert.Contains("<td>Smoking</td>" & NL & "<td colspan='3'>: Quit 2020</td>", html)
        ' Alcohol is 'N', so its remark 'never' must be left out, while the smoking remark, under
        ' 'Y', is shown.
        StringAssert.DoesNotContain("never", html)
        ' The spacing after the colon differs between rows (':Father' here, ': Quit' above), and
        ' each assertion pins it exactly.
        StringAssert.Contains("<td>Circumcision</td>" & NL & "<td colspan='3'>:Father agrees</td>", html)
        ' Free text from the pregnancy row must come out HTML-encoded.
        StringAssert.Contains(">Elective &lt;b&gt;CS&lt;/b&gt;</td>", html)
        ' Sex 'F' reads Female and delivery code 'LS' is replaced by its DELIVERYTYPE description.
        StringAssert.Contains("<td class='TableData'>2019</td>" & NL & "<td class='TableData'>Female</td>" & NL & "<td class='TableData'>39</td>" & NL & "<td class='TableData'>3.2</td>" & NL & "<td class='TableData'>LSCS</td>", html)
        ' A birth weight of 0 gives an empty cell.
        StringAssert.Contains("<td class='TableData'>Male</td>" & NL & "<td class='TableData'>38</td>" & NL & "<td class='TableData'></td>" & NL & "<td class='TableData'>Normal vaginal</td>", html)
        StringAssert.Contains("<td>Inter Menstrual Bleeding</td>" & NL & "<td colspan='3'>: Yes</td>", html)
        StringAssert.Contains("<td>Post Coital Bleeding</td>" & NL & "<td colspan='3'>: No</td>", html)
        ' PE_HEAD 'Y' shows its remark, while PE_ENT 'N' below reads Normal.
        StringAssert.Contains("<td>Head/Neck/Thyroid</td>" & NL & "<td colspan='3'>:Goitre</td>", html)
        StringAssert.Contains("<td>ENT</td>" & NL & "<td colspan='3'>:Normal</td>", html)
        ' DA_ASSESS 'T' is spelled out; key 8's 'X' gives Repeat-CS in EmptySections_AreLeftOut.
        StringAssert.Contains("<td>36-37 weeks delivery assessment</td>" & NL & "<td colspan='3'>: Trial of labour</td>", html)
        ' TOT_NEONATAL_DEATH is 0, so the whole line is expected to be left out.
        StringAssert.DoesNotContain("Total neonatal deaths", html)
    End Sub

    <Test>
    Public Sub HideColumns_LeavesOutDatesGestationLiquorOedemaSignatureAndRisk()
        Dim html As String = Job("LoadAntenatalSummary&PatientNo=PA1&OPNKey=7&Type=HIDECOLUMNS")
        ' Here 24w is followed straight by 24, so the second gestation column (25w) is gone;
        ' likewise 20/12/2026 is followed by 62, with 'Dr B' and 'Yes' removed between them.
        StringAssert.Contains("<td class='TableData' style='text-align:center;'>24w</td>" & NL & "<td class='TableData'>24</td>", html)
        StringAssert.Contains("<td class='TableData'>20/12/2026</td>" & NL & "<td class='TableData'>62</td>", html)
        For Each s As String In {"Gest.age(D)", "Liquor status", "Odema.ft", "Signature", "High Risk", "25w", "Reduced", "Dr B"}
            StringAssert.DoesNotContain(s, html)
        Next
    End Sub

    <Test>
    Public Sub EmptySections_AreLeftOut()
        ' PA2 has a notes row under key 9 with a date and menarche 14, yet the Antenatal Notes
        ' heading is expected to be absent.
        Dim html As String = Job("LoadAntenatalSummary&PatientNo=PA2&OPNKey=9")
        StringAssert.Contains("Previous Pregnancies", html)
        StringAssert.DoesNotContain("Antenatal Courses", html)
        StringAssert.DoesNotContain("Antenatal Notes", html)
        ' A null sex gives an empty cell, and the unknown delivery code 'XX' is shown as stored.
        StringAssert.Contains("<td class='TableData'>2020</td>" & NL & "<td class='TableData'></td>" & NL & "<td class='TableData'>40</td>" & NL & "<td class='TableData'>3</td>" & NL & "<td class='TableData'>XX</td>", html)
        ' Key 8 has no course rows and a notes row where only LMP, US and DA_ASSESS are set.
        html = Job("LoadAntenatalSummary&PatientNo=PA1&OPNKey=8")
        StringAssert.Contains(": Repeat-CS</td>", html)
        ' A null EDD gives ':' with nothing after it, while a null revised EDD below gives ': '
        ' with a space.
        StringAssert.Contains("<td  style='width:16%;'>EDD by date</td>" & NL & "<td>:</td>", html)
        StringAssert.Contains("<td>US EDD</td>" & NL & "<td>: 10/03/2027</td>" & NL & "<td>Revised EDD</td>" & NL & "<td>: </td>", html)
        For Each s As String In {"Antenatal Courses", "Previous cycles", "Ultra Sound", "Discussion Topics", "Gravida"}
            StringAssert.DoesNotContain(s, html)
        Next
        ' A patient with no rows at all gets just the empty outer table.
        Assert.AreEqual("<table class='W100 LGShadow LGBorder' style='width:100%;'>" & NL & "</table>" & NL, Job("LoadAntenatalSummary&PatientNo=PA9&OPNKey=9"))
    End Sub

End Class
