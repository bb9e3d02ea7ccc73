Imports System.IO
Imports NUnit.Framework

''' <summary>The laboratory results of AjaxRequest_Nursing, by kind.</summary>
<TestFixture>
Public Class LabResultTests

    ''' <summary>
    ''' Runs once before the tests; the RTF file written first is the one the BM result row points
    ''' to through its path and file-name columns.
    ''' </summary>
    <OneTimeSetUp>
    Public Sub Seed()
        File.WriteAllText(Path.Combine(Path.GetTempPath(), "cas-labresult-bm1.rtf"), "{\rtf1\ansi {\fonttbl {\f0 Arial;}} Cellular marrow\par Erythroid hyperplasia\par}")
        ' Each procedure's report-type letter decides how its result is rendered, and the matching
        ' detail rows join TESTRESULT on bill number plus BMC_CNT. SGOT and SGPT have no group and
        ' hang under LFT through TSC_PDCODESUB. Bill B1 lies in the queried range and B2 before
        ' it. HP and HP2 share an order, but only HP has a HISTOPATHOLOGY row. FN has two rows
        ' with the same count. The temp path is stored without its trailing slash.
        Sql("TRUNCATE PROCGROUP, PROCEDUREMASTER, BILLMAST, TESTRESULT, IMMNORMALVALUE, GTTRESULT, DIFFCOUNT, MICRORESULT, MICROSENSITIVITY, HISTOPATHOLOGY, STOOLRESULT, URINEMICRO, SEMENANALYSIS CASCADE;" &
            "INSERT INTO PROCGROUP VALUES ('BIO','BIOCHEMISTRY',1),('PAT','PATHOLOGY',2);" &
            "INSERT INTO PROCEDUREMASTER (PD_CODE, PDC_DESC, PDC_REPTYPE, PG_CODE, PDN_ORDER) VALUES ('GLU','FASTING GLUCOSE','N','BIO',1),('LFT','LIVER FUNCTION TEST','N','BIO',2)," &
            "('SGOT','SGOT','N',NULL,0),('SGPT','SGPT','N',NULL,0),('TSH','TSH','I','BIO',3),('GTT','GLUCOSE TOLERANCE','G','BIO',4),('DC','DIFFERENTIAL COUNT','D','PAT',1)," &
            "('UC','URINE CULTURE','C','PAT',2),('HP','BIOPSY','H','PAT',3),('HP2','SECOND BIOPSY','H','PAT',3),('PS','PERIPHERAL SMEAR','F','PAT',4),('BM','BONE MARROW','R','PAT',5),('CY','CYTOLOGY','R','PAT',6)," &
            "('ST','STOOL ROUTINE','S','PAT',7),('UM','URINE MICROSCOPY','U','PAT',8),('SA','SEMEN ANALYSIS','E','PAT',9),('FN','FNAC','R','PAT',10);" &
            "INSERT INTO BILLMAST (BMC_SLNO, PT_NO, DO_CODE, BMC_OPIP, BMD_DATE, BMD_COLL, BMC_DOCVIEWREMARKS) VALUES ('B1','PT1','D1','O','2026-12-10 09:00','2026-12-10 08:30','Repeat <b>fasting</b> sugar')," &
            "('B2','PT1','D1','O','2026-12-01 09:00','2026-12-01 08:30',NULL);" &
            "INSERT INTO TESTRESULT (BMC_SLNO, PD_CODE, TSC_PDCODESUB, BMC_CNT, TSN_RESULT, TSN_FROM_NORM, TSN_TO_NORM, TSC_UNITS, TSC_CHECKED, TSC_RESULTTEXT, TSC_RESULTINFILE, TSC_RESULTFILEPATH, TSC_RESULTFILENAME) VALUES " &
            "('B1','GLU',NULL,1,92,70,110,'mg/dl','Y',NULL,'N',NULL,NULL),('B1','LFT','SGOT',2,80,0,40,'U/L','Y',NULL,'N',NULL,NULL),('B1','LFT','SGPT',3,30,0,40,'U/L','P',NULL,'N',NULL,NULL)," &
            "('B1','TSH',NULL,4,2.5,NULL,NULL,'mIU/L','Y',NULL,'N',NULL,NULL),('B1','GTT',NULL,5,NULL,NULL,NULL,NULL,'Y',NULL,'N',NULL,NULL),('B1','DC',NULL,6,NULL,NULL,NULL,NULL,'Y',NULL,'N',NULL,NULL)," &
            "('B1','UC',NULL,7,NULL,NULL,NULL,NULL,'Y',NULL,'N',NULL,NULL),('B1','HP',NULL,8,NULL,NULL,NULL,NULL,'Y',NULL,'N',NULL,NULL),('B1','HP2',NULL,15,NULL,NULL,NULL,NULL,'Y',NULL,'N',NULL,NULL)," &
            "('B1','PS',NULL,9,NULL,NULL,NULL,NULL,'Y','{\rtf1\ansi {\fonttbl {\f0 Arial;}}\b Normocytic\b0  normochromic\par No blasts seen\par}','N',NULL,NULL)," &
            "('B1','BM',NULL,10,NULL,NULL,NULL,NULL,'Y',NULL,'Y','" & Path.GetTempPath().TrimEnd("/"c) & "','cas-labresult-bm1.rtf')," &
            "('B1','CY',NULL,11,NULL,NULL,NULL,NULL,'Y','No malignant cells' || chr(10) || 'Inflammatory smear','N',NULL,NULL),('B1','ST',NULL,12,NULL,NULL,NULL,NULL,'Y',NULL,'N',NULL,NULL)," &
            "('B1','UM',NULL,13,NULL,NULL,NULL,NULL,'Y',NULL,'N',NULL,NULL),('B1','SA',NULL,14,NULL,NULL,NULL,NULL,'Y',NULL,'N',NULL,NULL),('B2','GLU',NULL,1,130,70,110,'mg/dl','Y',NULL,'N',NULL,NULL)," &
            "('B1','FN',NULL,16,NULL,NULL,NULL,NULL,'Y','Smear 1: reactive lymphocytes','N',NULL,NULL),('B1','FN','FN',16,NULL,NULL,NULL,NULL,'Y','Smear 2: <b>no</b> malignant cells','N',NULL,NULL);" &
            "INSERT INTO IMMNORMALVALUE VALUES ('TSH',1,'Adult',0.4,4.0),('TSH',2,'Pregnancy',0,2.5);" &
            "INSERT INTO GTTRESULT VALUES ('B1',5,1,'Fasting','90','mg/dl','70-110','Nil',''),('B1',5,2,'1 Hour','165','mg/dl','180','Trace','');" &
            "INSERT INTO DIFFCOUNT (BMC_SLNO, BMC_CNT, DCC_NEUTRO, DCC_LYMPH) VALUES ('B1',6,'60','30');" &
            "INSERT INTO MICRORESULT (BMC_SLNO, BMC_CNT, MIC_DESC, SMC_DESC, ORC_DESC1, GRC_DESC1) VALUES ('B1',7,'Culture','Urine','E. coli','10^5');" &
            "INSERT INTO MICROSENSITIVITY (BMC_SLNO, BMC_CNT, ANC_DESC, MRC_SEN1, ANC_MINIMUM) VALUES ('B1',7,'Amikacin','S','17'),('B1',7,'Ampicillin','R','14');" &
            "INSERT INTO HISTOPATHOLOGY (BMC_SLNO, TSC_MAIN_PDCODESUB, HPC_SPECIMEN, HPD_RECVD, HPD_REPORTON, HPC_SITETAKEN) VALUES ('B1','HP','S-101','2026-12-10','2026-12-12','Skin, left arm');" &
            "INSERT INTO STOOLRESULT (BMC_SLNO, BMC_CNT, SRC_PUS, SRC_OCCULT) VALUES ('B1',12,'2-3','Negative');" &
            "INSERT INTO URINEMICRO (BMC_SLNO, BMC_CNT, URC_PUS, REMARKS) VALUES ('B1',13,'4-6','Clear');" &
            "INSERT INTO SEMENANALYSIS (BMC_SLNO, BMC_CNT, COLOUR, ABS_SPERM_COUNT) VALUES ('B1',14,'Greyish white','60');")
    End Sub

    <Test>
    Public Sub LabResults_OfTheDays_ByGroupAndKind_RedProvisionalRtfAndScanned()
        ' The range covers B1's bill date but not B2's, and the doctor is D1.
        Dim html As String = Job("LoadLabResult&PT_NO=PT1&hidFdte=10/12/2026&hidTdte=14/12/2026&docode=D1")
        StringAssert.StartsWith("<div class='TSDashBoard W98 LGBorder LGShadow' style=' box-shadow: 2px 2px 2px 2px rgb(153, 146, 146);'><h4>Investigation Result - 10/12/2026 ", html)
        ' The doctor-view remarks from BILLMAST are HTML-encoded.
        StringAssert.Contains("<span class='TValue'>Repeat &lt;b&gt;fasting&lt;/b&gt; sugar</span>", html)
        ' A group heading from PROCGROUP comes before the first table of that group.
        StringAssert.Contains("<div  id='DivGroup' class='SubText' >BIOCHEMISTRY</div><br><div id='LabTable' class='InnTable'>", html)
        ' 92 lies within 70-110, so it is not coloured; the trailing spaces and padded units are
        ' part of the expected cells.
        StringAssert.Contains("<tr ><td class='TableData' >10/12/2026</td><td class='TableData' nowrap=''>FASTING GLUCOSE</td><td  class='TableData FB'>92  </td><td class='TableData'>70-110</td><td class='TableData'>mg/dl      </td>", html)
        StringAssert.Contains("<div  id='DivItem' class='Items'>LIVER FUNCTION TEST</div>", html)
        ' TSH has no range of its own, so IMMNORMALVALUE bands are listed and joined by <br/>:
        ' Adult 0.4 to 4.0 shows "Adult 0.4 - 4.0", while Pregnancy starting at 0 shows only its
        ' upper value, 2.5.
        StringAssert.Contains("<td class='TableData'  >Adult 0.4 - 4.0 <br/> Pregnancy 2.5</td>", html)
        ' The GTT report closes the numeric table, repeats the group heading, and prints sample
        ' date and time from BMD_COLL.
        StringAssert.Contains("</tbody></table></div><div  id='DivGroup' class='SubText' >BIOCHEMISTRY</div><br><div class='Items' title='BIOCHEMISTRY'>GLUCOSE TOLERANCE - 10/12/2026</div><div class='ReportHeader'>Sample Date:</div>10/12/2026</br><div class='ReportHeader'>Time:</div>08:30:00 AM</br>", html)
        StringAssert.Contains("<td class='TableData'>1 Hour </td><td class='TableData' align='right'>165</td>", html)
        StringAssert.Contains("<tr><td class='TableData' align='right'>60 </td><td class='TableData' align='right'>30</td>", html)
        StringAssert.Contains("<div class='ReportHeader'>Specimen:</div>Urine</br>", html)
        ' Sensitivity columns with no seeded data become empty cells, and ANC_MINIMUM fills the
        ' last one.
        StringAssert.Contains("<tr><td class='TableData'>Ampicillin </td><td class='TableData'>R</td><td class='TableData'></td><td class='TableData'></td><td class='TableData'></td><td class='TableData'>14</td></tr>", html)
        ' Received and reported dates come from the HISTOPATHOLOGY row.
        StringAssert.Contains("<td class='TableData'>Specimen#:S-101</td><td class='TableData'>Received Date:10/12/2026</td><td class='TableData'>Reported Date:12/12/2026</td>", html)
        ' HP2 has no histopathology row, so its report is not written at all.
        StringAssert.DoesNotContain("SECOND BIOPSY", html)
        StringAssert.Contains("<td width='14%' class='TableData'>2-3</td>", html)
        StringAssert.Contains("<td  class='TableData'>Clear</td>", html)
        StringAssert.Contains("<div class='ReportHeader'>Color:</div>Greyish white</br>", html)
        ' B2's result falls outside the date range.
        StringAssert.DoesNotContain("01/12/2026", html)
        ' 80 exceeds the 0-40 range, so the value is wrapped in red.
        StringAssert.Contains(">SGOT</td><td  class='TableData FB'><span style='color:red'>80  </span></td><td class='TableData'>0-40</td>", html)
        ' TSC_CHECKED 'P' gives the provisional row class and a 'P' badge before the value.
        StringAssert.Contains("<tr class='ProvisionalColor' title='Provisional Result' ><td class='TableData' >10/12/2026</td><td class='TableData' nowrap=''>SGPT</td><td  class='TableData FB'><span class='Provisional' title='Provisional Result'>P</span>30  </td>", html)
        ' Inline RTF becomes plain text: \par turns into <br/> and the bold control words are
        ' dropped.
        StringAssert.Contains("<div class='Items' title='PATHOLOGY'>PERIPHERAL SMEAR - 10/12/2026</div>Normocytic normochromic<br/>No blasts seen<div", html)
        ' RTF read from the file is rendered differently, as <p> paragraphs inside a 12pt div.
        StringAssert.Contains("BONE MARROW - 10/12/2026</div><div style=""font-size:12pt;""><p style=""margin:0;""> Cellular marrow</p><p style=""margin:0;"">Erythroid hyperplasia</p></div>", html)
        ' Line feeds in plain result text become <br/>.
        StringAssert.Contains("CYTOLOGY - 10/12/2026</div>No malignant cells<br/>Inflammatory smear<div", html)
        ' The two FN rows are written back to back with nothing between them, and the markup in
        ' the second comes out encoded.
        StringAssert.Contains("FNAC - 10/12/2026</div>Smear 1: reactive lymphocytesSmear 2: &lt;b&gt;no&lt;/b&gt; malignant cells", html)
    End Sub

    <Test>
    Public Sub AllResults_WithoutTheDateInTheTitle()
        ' Result=ALL drops the date from the heading; this range holds only B2.
        Dim html As String = Job("LoadLabResult&PT_NO=PT1&hidFdte=01/12/2026&hidTdte=01/12/2026&Result=ALL")
        StringAssert.Contains("<h4>Investigation Result <img", html)
    End Sub

    <Test>
    Public Sub NoResultsInTheRange_OrNoFromDate_WriteNothing()
        ' With no bill in the range, the output is the empty string, not an empty frame.
        Assert.AreEqual("", Job("LoadLabResult&PT_NO=PT1&hidFdte=02/12/2026&hidTdte=09/12/2026"))
        ' An empty from date writes nothing even though the to date is set.
        Assert.AreEqual("", Job("LoadLabResult&PT_NO=PT1&hidFdte=&hidTdte=14/12/2026"))
    End Sub

End Class
