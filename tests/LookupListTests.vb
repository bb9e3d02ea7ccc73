Imports NUnit.Framework

''' <summary>The look-up lists of AjaxRequest.DietPhysioDeliveryLookups.vb.</summary>
<TestFixture>
Public Class LookupListTests

    <OneTimeSetUp>
    Public Sub Seed()
        Sql("TRUNCATE DIETGROUPCOMB, DIETTYPE, ROOM, NURSESTATION, PHYSIOPROCEDURE, PHYSIOTHERAPY, PROCFAVOURITE, PROCEDUREMASTER, PHYSIOEQUIPMENT, ANESTHESIATYPE, DELIVERYTYPE, UNITS, DOCTOR, DEPARTMENT;" &
            "INSERT INTO DEPARTMENT VALUES ('PHY','Physiotherapy','P'),('GEN','General Medicine',NULL);" &
            "INSERT INTO DOCTOR VALUES ('D1','DR ANNA','PHY'),('D2','DR BEN O''NEIL','PHY'),('D3','DR CARL','GEN');" &
            "INSERT INTO DIETTYPE VALUES ('DT1','Soft & Light','SL'),('DT2','Diabetic','DB'),('DT3','Liquid','LQ');" &
            "INSERT INTO DIETGROUPCOMB VALUES ('G1','BF','DT1'),('G1','BF','DT2'),('G2','LN','DT3');" &
            "INSERT INTO NURSESTATION VALUES ('NS1','Ward North','OU1'),('NS2','Ward South','OU1'),('NS3','Ward East','OU2');" &
            "INSERT INTO ROOM VALUES ('R1','NS1','ICU'),('R2','NS2','GEN');" &
            "INSERT INTO PROCEDUREMASTER VALUES ('P1','Ultrasound','PHY','B','N',NULL),('P2','TENS','PHY','O','N',NULL),('P3','Traction','PHY','I','N',NULL),('P4','Taping','PHY','O','N',NULL);" &
            "INSERT INTO PROCFAVOURITE VALUES ('D1','P1');" &
            "INSERT INTO PHYSIOTHERAPY VALUES ('PH1','PT1','O','2026-12-01','2026-12-20');" &
            "INSERT INTO PHYSIOPROCEDURE VALUES ('PH1',1,'P1','10 min'),('PH1',1,'P2',NULL),('PH1',2,'P3',NULL);" &
            "INSERT INTO PHYSIOEQUIPMENT VALUES ('E1','  TENS unit '),('E2','hot pack');" &
            "INSERT INTO ANESTHESIATYPE VALUES ('A1','General'),('A2','Spinal');" &
            "INSERT INTO DELIVERYTYPE VALUES ('V1','Normal'),('V2','Caesarean');" &
            "INSERT INTO UNITS VALUES ('U1','kg'),('U2','gram');")
    End Sub

    <Test>
    Public Sub DietList_GivesTheGroupsDietTypes_HighlightingTheEncodedWord()
        ' Searchval is a URL-encoded '&'; the match is highlighted inside the encoded name, so the
        ' red span wraps '&amp;'. DT2 has no '&' and is excluded.
        Dim html As String = Job("NS_GetDietGroupCombList&Searchval=%26&Dg_Code=G1&CsCode=BF")
        StringAssert.Contains("InsertDietTypeList('Soft &amp; Light','DT1');"">Soft <span style='color:red'>&amp;</span> Light", html)
        StringAssert.DoesNotContain("DT2", html)
        ' With no search word, every diet of group G1 is listed.
        StringAssert.Contains("InsertDietTypeList('Diabetic','DT2')", Job("NS_GetDietGroupCombList&Dg_Code=G1"))
    End Sub

    <Test>
    Public Sub DietList_WithNoMatch_GivesNoDataFoundInAnAnchor()
        ' When nothing matches, the diet list still writes its <Ul> with a red No Data Found
        ' inside an anchor.
        Assert.AreEqual("<Ul>" & Environment.NewLine & "<li><a><span style='color:red'>No Data Found</span></a></li>" & Environment.NewLine & "</Ul>" & Environment.NewLine, Job("NS_GetDietGroupCombList&Searchval=zzz"))
    End Sub

    <Test>
    Public Sub DietList_OnAFailure_WritesTheMessage()
        ' Renaming the table makes the query fail, and the written message names the missing
        ' table; Finally restores it so the other tests still find DIETTYPE.
        Sql("ALTER TABLE DIETTYPE RENAME TO DIETTYPE_OFF")
        Try
            StringAssert.Contains("diettype", Job("NS_GetDietGroupCombList&Searchval=a"))
        Finally
            Sql("ALTER TABLE DIETTYPE_OFF RENAME TO DIETTYPE")
        End Try
    End Sub

    <Test>
    Public Sub NursingStations_OfTheOutletAndRoomType_OrNothing()
        ' Outlet OU1 owns NS1 and NS2; the lower-case word matches case-insensitively, and the
        ' highlight keeps the original 'Ward'.
        Dim html As String = Job("NS_NursingstationList&sWord=ward&ou_code=OU1")
        StringAssert.Contains("InsertNSList('Ward North','NS1');""><span style='color:red'>Ward</span> North", html)
        StringAssert.Contains("'NS2'", html)
        StringAssert.DoesNotContain("NS3", html)
        ' Room type ICU restricts the list to stations with an ICU room, which here is NS1 alone.
        StringAssert.DoesNotContain("NS2", Job("NS_NursingstationList&sWord=ward&ou_code=OU1&rtCode=ICU"))
        ' Unlike the diet list, no match writes the empty string.
        Assert.AreEqual("", Job("NS_NursingstationList&sWord=zzz&ou_code=OU1"))
    End Sub

    <Test>
    Public Sub PhysioProcedures_OfTheSessionOnTheResultDate()
        ' The result date falls inside PH1's range, so session 1's procedures are listed; P3
        ' belongs to session 2.
        Dim html As String = Job("PhysioTherapyProcedures&PhysioCode=PH1&PsnNo=1&Resultdate=05/12/2026&sWord=&Pt_No=PT1&OPIP=O")
        StringAssert.Contains("InsertProcedure('TENS','P2')", html)
        StringAssert.Contains("InsertProcedure('Ultrasound','P1')", html)
        StringAssert.DoesNotContain("P3", html)
        ' A date after the therapy's end date gives empty output.
        Assert.AreEqual("", Job("PhysioTherapyProcedures&PhysioCode=PH1&PsnNo=1&Resultdate=21/12/2026&sWord=&Pt_No=PT1&OPIP=O"))
    End Sub

    <Test>
    Public Sub PhysioProcedures_AllProcedure_ComesFromTheProcedureListForOP()
        ' AllProcedure=Y lists from the procedure master instead of the session; 't' matches TENS
        ' case-insensitively, with the original 'T' highlighted.
        Dim html As String = Job("PhysioTherapyProcedures&AllProcedure=Y&DoCode=D1&sWord=t")
        StringAssert.Contains("InsertProcedure('TENS','P2');""><span style='color:red'>T</span>ENS", html)
        StringAssert.Contains("'P4'", html)
        ' P3, the only procedure with type 'I', is left out, while 'O' rows such as P4 appear.
        StringAssert.DoesNotContain("P3", html)
    End Sub

    <Test>
    Public Sub PhysioProcedures_WithABadSessionNumber_WritesNothingAndLogs()
        ' A non-numeric session number writes nothing, and the failure is logged under the
        ' method's name in the day's log file.
        Assert.AreEqual("", Job("PhysioTherapyProcedures&PhysioCode=PH1&PsnNo=abc"))
        Dim log As String = IO.File.ReadAllText(IO.Path.Combine(TestContext.CurrentContext.TestDirectory, "..", "..", "src", "Log", "Log_" & Date.Today.ToString("yyyyMMdd") & ".txt"))
        StringAssert.Contains("Method : PhysioTherapyProcedures", log)
    End Sub

    <Test>
    Public Sub PhysioDoctors_AreThePhysiotherapyDepartmentsDoctors_Encoded()
        ' Only doctors of the PHY department are listed, and the apostrophe is encoded as &#39;.
        Dim html As String = Job("PhysioTherapyDoctors")
        StringAssert.Contains("<li data-docode='D2' data-docname='DR BEN O&#39;NEIL'>", html)
        StringAssert.Contains("data-docode='D1'", html)
        StringAssert.DoesNotContain("D3", html)
    End Sub

    <Test>
    Public Sub AnesthesiaTypes_MatchingTheWord()
        ' 'gen' matches General but not Spinal.
        Dim html As String = Job("NS_GetAnesthesiaType&Word=gen")
        StringAssert.Contains("InsertAnestesiaType('General','A1');""><span style='color:red'>Gen</span>eral", html)
        StringAssert.DoesNotContain("A2", html)
    End Sub

    <Test>
    Public Sub DeliveryTypes_MatchingTheWord_OrNoDataFoundWithoutAnchor()
        StringAssert.Contains("InsertDeliveryType('Caesarean','V2');""><span style='color:red'>Ca</span>esarean", Job("NS_GetDeliveryType&Word=ca"))
        ' The no-data item here has no anchor, unlike the diet list.
        Assert.AreEqual("<Ul>" & Environment.NewLine & "<li><span style='color:red'>No Data Found</span></li>" & Environment.NewLine & "</Ul>" & Environment.NewLine, Job("NS_GetDeliveryType&Word=zzz"))
    End Sub

    <Test>
    Public Sub Units_HighlightEveryMatchIgnoringCase()
        ' Every 'g' is highlighted regardless of case, keeping the letter as stored.
        Dim html As String = Job("NS_GetUnits&Word=G")
        StringAssert.Contains("k<span style='color:red'>g</span>", html)
        StringAssert.Contains("<span style='color:red'>g</span>ram", html)
    End Sub

    <Test>
    Public Sub Equipments_TrimmedInProperCase()
        ' E1's padded, lower-case name is trimmed and written in proper case in both the attribute
        ' and the text.
        StringAssert.Contains("<li data-eqcode='E1' data-eqname='Tens Unit'><a href='#'  class='Doctor'  checked='checked'  >Tens Unit<input", Job("PhysioTherapyEquipments"))
    End Sub

End Class
