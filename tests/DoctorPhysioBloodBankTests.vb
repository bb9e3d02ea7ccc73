Imports NUnit.Framework

''' <summary>The doctor, call-status, physiotherapy and blood-bank look-ups of AjaxRequest.DoctorLookups.vb, AjaxRequest.vb and AjaxRequest.PhysioResultMedicationBloodBank.vb.</summary>
<TestFixture>
Public Class DoctorPhysioBloodBankTests

    ''' <summary>
    ''' Runs once before the tests. Every table the look-ups read is emptied first, so only these
    ''' rows can match.
    ''' </summary>
    <OneTimeSetUp>
    Public Sub Seed()
        ' These rows drive the filters. D1's weekday column holds SUN, and D3 has one leave day.
        ' PATIENTMEDICATION lists IT1, IT2 and IT4 but not IT3. Stock header 2 belongs to hospital
        ' H2. BAG-1002 has no patient and BAG-1003 points to admission IP9.
        Sql("TRUNCATE DOCLEAVE, REFDOCTOR, PHYSIOSESSION, DOCTORCALLSTATUS, HOSPITAL, SALUTATION, PATIENT, INPATIENT, IPCONSULT, DIAGNOSIS, PHYSIODIAGNOSIS, " &
            "IMMNREMARKS, ITEMMASTER, PATIENTMEDICATION, BLOODCOMPONENT, BCSTOCKHEADER, BCSTOCKDETAIL, PHYSIOPROCEDURE, PHYSIOTHERAPY, PROCFAVOURITE, PROCEDUREMASTER, DOCTOR, DEPARTMENT;" &
            "INSERT INTO HOSPITAL VALUES ('H1','Main Hospital');" &
            "INSERT INTO DEPARTMENT VALUES ('CAR','Cardiology','C'),('ORT','Orthopaedics','C'),('PHY','Physiotherapy','P'),('WOM','Women''s Health','C');" &
            "INSERT INTO DOCTOR VALUES ('D1','DR ANNA','CAR','H1','SUN'),('D2','DR BEN ANTONY','ORT','H1',NULL),('D3','DR CARL ANAND','CAR','H1',NULL),('D4','DR DEV','PHY','H1',NULL),('D5','DR EVA','WOM','H1',NULL);" &
            "INSERT INTO DOCLEAVE VALUES ('D3','2026-12-16');" &
            "INSERT INTO REFDOCTOR VALUES ('R1','DR EXTERNAL'),('R2','DR OUTSIDE');" &
            "INSERT INTO PHYSIOSESSION VALUES (1,'Morning session'),(2,'Evening session');" &
            "INSERT INTO DOCTORCALLSTATUS VALUES ('C1','Called'),('C2','Not reachable');" &
            "INSERT INTO SALUTATION VALUES ('MR','Mr.');" &
            "INSERT INTO PATIENT VALUES ('PT1','MR','John Smith','M','1980-05-10');" &
            "INSERT INTO PROCEDUREMASTER VALUES ('P1','Ultrasound','PHY','B','N',NULL),('P2','TENS','PHY','O','N',NULL);" &
            "INSERT INTO PHYSIOTHERAPY VALUES ('PH1','PT1','O','2026-12-01','2026-12-20','D4','V1','Rest & ice');" &
            "INSERT INTO PHYSIOPROCEDURE VALUES ('PH1',1,'P1','10 min'),('PH1',2,'P2',NULL);" &
            "INSERT INTO DIAGNOSIS VALUES ('G1','Low back pain'),('G2','Sciatica');" &
            "INSERT INTO PHYSIODIAGNOSIS VALUES ('PH1','G1','acute'),('PH1','G2',NULL);" &
            "INSERT INTO INPATIENT VALUES ('IP1','PT1','2026-12-10 09:00','H1');" &
            "INSERT INTO IPCONSULT VALUES (1,'IP1','D1','2026-12-10 10:00'),(2,'IP1','D2','2026-12-11 11:00');" &
            "INSERT INTO IMMNREMARKS VALUES ('I1','Mild fever'),('I1','Swelling & redness'),('I2','Rash & itch');" &
            "INSERT INTO ITEMMASTER VALUES ('IT1','Paracetamol'),('IT2','Pantoprazole'),('IT3','Papaverine'),('IT4','Children''s Panadol');" &
            "INSERT INTO PATIENTMEDICATION VALUES ('PT1','IT1',now()),('PT1','IT2',now()),('PT1','IT4',now());" &
            "INSERT INTO BLOODCOMPONENT VALUES ('B1','Packed Red Cells'),('B2','Fresh Frozen Plasma'),('B3','Platelet Rich Plasma');" &
            "INSERT INTO BCSTOCKHEADER VALUES (1,'B1','2026-12-01','2027-01-10','O+','H1'),(2,'B2','2026-12-02','2027-01-11','A+','H2');" &
            "INSERT INTO BCSTOCKDETAIL VALUES (1,'BAG-1001','PT1','IP1'),(1,'BAG-1002',NULL,NULL),(2,'BAG-2001','PT1','IP1'),(1,'BAG-1003','PT1','IP9'),(1,'BAG-1004','PT1','IP1');")
    End Sub

    <Test>
    Public Sub DeptWiseDoctors_OfTheDepartment_LeavingOutLeaveDaysAndNonConsultingWeekdays()
        ' The word "an" within department CAR matches D1 and D3, while D2 of Orthopaedics is
        ' filtered out. The first match in each name is wrapped in a red span, keeping the name's
        ' own case.
        Dim html As String = Job("EMR_DeptWiseDoctorList&sWord=an&dpcode=CAR&ctrlId=txtDoc")
        StringAssert.Contains("InsertDoctor('DR ANNA','txtDoc','D1');"">DR <span style='color:red'>AN</span>NA", html)
        StringAssert.Contains("'D3'", html)
        StringAssert.DoesNotContain("D2", html)
        ' On D3's leave day, D3 is left out.
        StringAssert.DoesNotContain("D3", Job("EMR_DeptWiseDoctorList&sWord=an&reqdate=16/12/2026"))
        ' The later date is a Sunday, the day in D1's weekday column, so D1 drops out. With dptype
        ' C and no department code, D2 from Orthopaedics is listed.
        html = Job("EMR_DeptWiseDoctorList&sWord=an&reqdate=20/12/2026&dptype=C")
        StringAssert.DoesNotContain("D1", html)
        StringAssert.Contains("'D2'", html)
        ' A word matching no doctor gives the No Data Found item.
        StringAssert.Contains("No Data Found", Job("EMR_DeptWiseDoctorList&sWord=zzz"))
        StringAssert.Contains("InsertDoctor('DR ANNA','input[name=\u0027doc\u0027]','D1');", Job("EMR_DeptWiseDoctorList&sWord=anna&ctrlId=input[name=%27doc%27]"))
    End Sub

    <Test>
    Public Sub DeptWiseDoctorsRefReq_ShowTheNextConsultDateOfADoctorAway()
        ' With CheckConsultday=Y, a doctor on leave on the asked date is still listed with the
        ' next date they consult. The leave covers one day, so that is the following day.
        Dim html As String = Job("EMR_DeptWiseDoctorListRefReq&sWord=an&MhCode=H1&reqdate=16/12/2026&CheckConsultday=Y")
        StringAssert.Contains("InsertDoctor('DR CARL ANAND','D3','17/12/2026');", html)
        StringAssert.Contains("[Cardiology]</span><span style='color:red;'>Next Consult date : 17/12/2026</span>", html)
        ' A doctor not on leave gets an empty date argument.
        StringAssert.Contains("InsertDoctor('DR BEN ANTONY','D2','');", html)
        ' Without CheckConsultday, the doctor on leave is left out.
        StringAssert.DoesNotContain("D3", Job("EMR_DeptWiseDoctorListRefReq&sWord=an&MhCode=H1&reqdate=16/12/2026&ctrlId=x"))
        StringAssert.Contains("InsertDoctor('DR ANNA','input[name=\u0027doc\u0027]','D1');", Job("EMR_DeptWiseDoctorListRefReq&sWord=anna&MhCode=H1&ctrlId=input[name=%27doc%27]"))
    End Sub

    <Test>
    Public Sub ExternalDoctors_MatchingTheWord()
        ' Only external doctors whose name contains the word are listed: "out" matches R2 but not
        ' R1.
        Dim html As String = Job("EMR_ExternalDoctorList&sWord=out")
        StringAssert.Contains("'R2'", html)
        StringAssert.DoesNotContain("R1", html)
        StringAssert.Contains("InsertDoctor('DR OUTSIDE','input[name=\u0027doc\u0027]','R2');", Job("EMR_ExternalDoctorList&sWord=out&ctrlId=input[name=%27doc%27]"))
    End Sub

    <Test>
    Public Sub PhysioSessions_MatchingTheWord()
        ' Without ctrlId, InsertSession takes the name and session number. With ctrlId, the
        ' control id sits between them.
        StringAssert.Contains("InsertSession('Evening session','2');", Job("EMR_Physession&sWord=even"))
        StringAssert.Contains("InsertSession('Evening session','input[name=\u0027doc\u0027]','2');", Job("EMR_Physession&sWord=even&ctrlId=input[name=%27doc%27]"))
    End Sub

    <Test>
    Public Sub CallStatuses_MatchingTheWord()
        ' Status serves as the control id argument, as the second request shows. "call" matches
        ' Called but not Not reachable.
        Dim html As String = Job("NS_GetCallStatus&sWord=call&Status=S1")
        StringAssert.Contains("Called", html)
        StringAssert.DoesNotContain("Not reachable", html)
        StringAssert.Contains("InsertStatus('Called','input[name=\u0027doc\u0027]');", Job("NS_GetCallStatus&sWord=call&Status=input[name=%27doc%27]"))
    End Sub

    <Test>
    Public Sub DoctorsWithDepartments_MatchingTheWord()
        StringAssert.Contains("InsertDoctor('DR BEN ANTONY','D2','Orthopaedics','ORT');", Job("EMR_GetDoctorAndDepartmentList&sWord=ant"))
        StringAssert.Contains("InsertDoctor('DR EVA','D5','Women\u0027s Health','WOM');", Job("EMR_GetDoctorAndDepartmentList&sWord=eva"))
        ' A ctrlId adds a fifth argument.
        StringAssert.Contains("InsertDoctor('DR EVA','D5','Women\u0027s Health','WOM','input[name=\u0027doc\u0027]');", Job("EMR_GetDoctorAndDepartmentList&sWord=eva&ctrlId=input[name=%27doc%27]"))
    End Sub

    <Test>
    Public Sub PhysioTherapyDetail_ShowsThePatientAndFillsTheFields_OrClearsThem()
        ' Salutation and name come from the patient record, and sex M is written as Male. The
        ' treatment is HTML-encoded, and diagnoses are joined with commas with any remark in
        ' brackets. For session 1 only Ultrasound is listed, followed by a comma.
        Dim html As String = Job("EMR_PhysioTherapyDet&PhysioCode=PH1&Resultdate=05/12/2026&SessionNo=1&Pt_No=PT1&OPIP=O")
        StringAssert.Contains("<b>Mr. John Smith</b>", html)
        StringAssert.Contains("<b>Male</b>", html)
        StringAssert.Contains("$('#txtTreatment').html('Rest &amp; ice');", html)
        StringAssert.Contains("$('#txtDiagnosis').text('Low back pain(acute),Sciatica');", html)
        StringAssert.Contains("$('#txtProcedures').html('Ultrasound(10 min),');", html)
        ' An unknown physio code gives no patient table and clears the fields with empty strings.
        html = Job("EMR_PhysioTherapyDet&PhysioCode=NONE&Resultdate=05/12/2026&SessionNo=1&Pt_No=PT1&OPIP=O")
        StringAssert.DoesNotContain("tblpatient", html)
        StringAssert.Contains("$('#txtProcedures').html('');", html)
    End Sub

    <Test>
    Public Sub IPAdmissionList_LatestVisitFirstAndActive_OrNoData()
        ' The admission's consults are listed latest first. Consult 2, with D2 on the later day,
        ' leads and is marked MenuActive, and the hospital name comes from HOSPITAL.
        Dim html As String = Job("EMR_IPAdmissionList&IP_NO=IP1")
        StringAssert.Contains("<li class='MenuActive'  data-visitdate='11/12/2026' data-opnkey='2' data-docode='D2' data-ptno='PT1' data-ipno='IP1'>", html)
        StringAssert.Contains("<span class='MHClass'>Main Hospital</span>", html)
        StringAssert.Contains("data-opnkey='1'", html)
        ' An admission with no consults gives a single No data Found item.
        StringAssert.Contains("<li>No data Found", Job("EMR_IPAdmissionList&IP_NO=NONE"))
    End Sub

    <Test>
    Public Sub ImmunizationRemarks_OfTheDose_HighlightingTheEncodedWord()
        ' "%26" decodes to "&", so only I1 remarks holding it are listed. Both the label and the
        ' highlighted match are HTML-encoded, and InsertWord gets the control id, CurPos 4 and the
        ' word length 1.
        Dim html As String = Job("EMR_GetImmnRemarks&ImmnSlno=I1&sWord=%26&sControlId=txtR&CurPos=4")
        StringAssert.Contains("InsertWord('Swelling &amp; redness','txtR',4,1);"">Swelling <span style='color:red'>&amp;</span> redness", html)
        ' Remarks of I2 are not listed even though they also hold "&".
        StringAssert.DoesNotContain("Rash", html)
    End Sub

    <Test>
    Public Sub PhysioResultOfPatient_OnTheVisitDate_OrNothingForABadDate()
        ' The visit date falls inside PH1's from-to period, so PH1 is loaded with its doctor,
        ' treatment, both procedures and the procedure count 2.
        Dim html As String = Job("LoadPhysioresultofPatient&PT_NO=PT1&VisitDate=05/12/2026&DoCode=D4")
        StringAssert.Contains("Dr.DR DEV", html)
        StringAssert.Contains("$('#txtTreatment').html('Rest &amp; ice');", html)
        ' Here diagnoses are separated by a space and a line break written as the escape \r\n
        ' inside the script text.
        StringAssert.Contains("$('#txtDiagnosis').text('Low back pain(acute) \r\nSciatica \r\n');", html)
        StringAssert.Contains("$('#txtProcedures').html('Ultrasound(10 min),TENS,');", html)
        StringAssert.Contains("$('#hidPhysioCode').val('PH1');", html)
        StringAssert.Contains("$('#hidphysiocnt').val('2');", html)
        ' A visit date not in dd/MM/yyyy form gives an empty reply.
        Assert.AreEqual("", Job("LoadPhysioresultofPatient&PT_NO=PT1&VisitDate=2026-12-05&DoCode=D4"))
    End Sub

    <Test>
    Public Sub Medication_OfThePatient_OrAllWithoutOne()
        ' With ptno set, only items on the patient's medication list are searched. IT3 matches
        ' "pa" but is not on the list.
        Dim html As String = Job("LoadMedication&ptno=PT1&sWord=pa")
        StringAssert.Contains("InsertMedication('Paracetamol','IT1');", html)
        StringAssert.Contains("InsertMedication('Children\u0027s Panadol','IT4');"">Children&#39;s <span style='color:red'>Pa</span>nadol", html)
        StringAssert.DoesNotContain("IT3", html)
        ' An empty ptno searches the whole item master, so IT3 appears.
        StringAssert.Contains("IT3", Job("LoadMedication&ptno=&sWord=pa"))
    End Sub

    <Test>
    Public Sub BloodComponents_HoldingEveryWord_EachHighlighted()
        ' "pla fr" is split at the space. A component must contain every word, and every
        ' occurrence of each word is highlighted, so "Fr" is marked twice. B3 holds "pla" but no
        ' "fr".
        Dim html As String = Job("NS_LoadBloodComponents&sFilter=pla%20fr&ctrlId=c1")
        StringAssert.Contains("InsertBloodComponents('B2','Fresh Frozen Plasma','c1');""><span style='color:red'>Fr</span>esh <span style='color:red'>Fr</span>ozen <span style='color:red'>Pla</span>sma", html)
        StringAssert.DoesNotContain("B3", html)
    End Sub

    <Test>
    Public Sub BagDetails_OfTheAdmission_InTheSignedInHospital_HoldingEveryWord()
        ' Only bags of PT1 on admission IP1 under a stock header of H1 are listed: BAG-1003 is on
        ' IP9 and BAG-2001's header is H2. Each entry passes the header's two dates as dd/MM/yyyy,
        ' the blood group and the control id.
        Dim html As String = Job("NS_LoadBagDetails&sFilter=bag%2010&Pt_No=PT1&IpNo=IP1&ctrlId=z")
        StringAssert.Contains("<li><a href=""javascript:InsertBagDetails('BAG-1001','01/12/2026','10/01/2027','O+','z');""><span style='color:red'>BAG</span>-<span style='color:red'>10</span>01</a></li>", html)
        StringAssert.Contains("InsertBagDetails('BAG-1004',", html)
        StringAssert.DoesNotContain("BAG-1003", html)
        StringAssert.DoesNotContain("BAG-2001", html)
        ' A word matching no bag gives an empty reply rather than a no-data item.
        Assert.AreEqual("", Job("NS_LoadBagDetails&sFilter=bag%20zz&Pt_No=PT1&IpNo=IP1"))
    End Sub

    <Test>
    Public Sub BagNumbers_OfTheSignedInHospital_ForThePatientOrAny()
        ' An empty Pt_No lists any bag of H1, including BAG-1002 with no patient, but not the H2
        ' bag.
        Dim html As String = Job("NS_LoadBagNo&sFilter=bag&Pt_No=&IpNo=")
        StringAssert.Contains("InsertBagDetails('BAG-1002');", html)
        StringAssert.DoesNotContain("BAG-2001", html)
        ' With Pt_No set, only that patient's bags appear, and the ctrlId becomes the second
        ' argument.
        html = Job("NS_LoadBagNo&sFilter=bag&Pt_No=PT1&IpNo=&ctrlId=z")
        StringAssert.Contains("InsertBagDetails('BAG-1001','z');""><span style='color:red'>BAG</span>-1001", html)
        StringAssert.DoesNotContain("BAG-1002", html)
    End Sub

End Class
