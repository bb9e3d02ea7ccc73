Namespace Cylaza.Mediware.CAS.Domain

    Public Class PhysiotherapyBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' The physiotherapy PhysioCode with its patient and requesting doctor.
        ''' </summary>
        Public Function Physiotherapy(ByVal PhysioCode As String) As DataTable
            ' The LEFT JOINs keep the physiotherapy row even when its patient, salutation or
            ' doctor is missing, and those columns then come back null. age() with one argument
            ' measures from today, so a birth date of 10 March 2000 read on 15 May 2024 gives 24,
            ' 2 and 5. The sex codes M and F are spelled out, and any other value passes through
            ' as stored.
            Return _db.GetDataTable("SELECT H.PHY_CODE, H.PT_NO, S.SAC_ALIAS, P.PTC_PTNAME, " &
                "date_part('year', age(P.PTD_DOB)) AS PTN_YEARAGE, date_part('month', age(P.PTD_DOB)) AS PTN_MONTHAGE, date_part('day', age(P.PTD_DOB)) AS PTN_DAYAGE, " &
                "CASE P.PTC_SEX WHEN 'M' THEN 'Male' WHEN 'F' THEN 'Female' ELSE P.PTC_SEX END AS SEX, " &
                "H.DO_CODE, D.DOC_NAME, H.PHY_STARTDATE, H.PHY_ENDDATE, H.TREATMENT, H.VSC_SLNO " &
                "FROM PHYSIOTHERAPY H LEFT JOIN PATIENT P ON P.PT_NO = H.PT_NO LEFT JOIN SALUTATION S ON S.SA_CODE = P.SA_CODE " &
                "LEFT JOIN DOCTOR D ON D.DO_CODE = H.DO_CODE WHERE H.PHY_CODE = @code", "code", PhysioCode)
        End Function

        Public Function GetPhysioTherapyDiagnosis(ByVal PhysioCode As String) As DataTable
            ' The LEFT JOIN keeps a diagnosis row whose code is not found in DIAGNOSIS, with a
            ' null description, and PostgreSQL sorts that null last in this ascending order.
            Return _db.GetDataTable("SELECT G.DIAG_DESC, X.PDC_REMARKS FROM PHYSIODIAGNOSIS X LEFT JOIN DIAGNOSIS G ON G.DIAG_CODE = X.DIAG_CODE " &
                "WHERE X.PHY_CODE = @code ORDER BY G.DIAG_DESC", "code", PhysioCode)
        End Function

        ''' <summary>
        ''' The patient's physiotherapies running on VisitDate (requested by DoCode; empty: any
        ''' doctor), the latest first, with PHYCNT their number of sessions.
        ''' </summary>
        Public Function GetPhysiodetailsofpatient(ByVal PtNo As String, ByVal VisitDate As Date, ByVal DoCode As String) As DataTable
            ' Both sides are cast to date, so the time of day is dropped: a therapy running 1 to
            ' 10 June matches a visit at any hour of 10 June. PHYCNT counts distinct session
            ' numbers, so several procedures in one session count once.
            Return _db.GetDataTable("SELECT H.PHY_CODE AS PHYSIOCODE, (SELECT COUNT(DISTINCT P.PSN_NO) FROM PHYSIOPROCEDURE P WHERE P.PHY_CODE = H.PHY_CODE) AS PHYCNT " &
                "FROM PHYSIOTHERAPY H WHERE H.PT_NO = @ptno AND CAST(@date AS date) BETWEEN CAST(H.PHY_STARTDATE AS date) AND CAST(H.PHY_ENDDATE AS date) " &
                "AND (@docode = '' OR H.DO_CODE = @docode) ORDER BY H.PHY_STARTDATE DESC, H.PHY_CODE DESC",
                "ptno", PtNo, "date", VisitDate, "docode", DoCode)
        End Function

        ''' <summary>
        ''' Procedures of the physiotherapy PhysioCode whose period holds dDate; PsnNo 0 and empty
        ''' sWord, PtNo and OPIP leave out their condition.
        ''' </summary>
        Public Function GetPhysioTherapyProcedures(ByVal PhysioCode As String, ByVal dDate As Date, ByVal PsnNo As Integer, ByVal sWord As String, ByVal PtNo As String, ByVal OPIP As String) As DataTable
            ' The inner JOINs drop procedures that have no therapy or master entry. An empty sWord
            ' makes the pattern '%%', which matches every non-null description. Rows are sorted by
            ' session number, then by description.
            Return _db.GetDataTable("SELECT P.PD_CODE, M.PDC_DESC, P.PHY_REMARKS FROM PHYSIOPROCEDURE P " &
                "JOIN PHYSIOTHERAPY H ON H.PHY_CODE = P.PHY_CODE JOIN PROCEDUREMASTER M ON M.PD_CODE = P.PD_CODE " &
                "WHERE P.PHY_CODE = @code AND CAST(@date AS date) BETWEEN CAST(H.PHY_STARTDATE AS date) AND CAST(H.PHY_ENDDATE AS date) " &
                "AND (@psnno = 0 OR P.PSN_NO = @psnno) AND M.PDC_DESC ILIKE '%' || @word || '%' " &
                "AND (@ptno = '' OR H.PT_NO = @ptno) AND (@opip = '' OR H.OPIP = @opip) ORDER BY P.PSN_NO, M.PDC_DESC",
                "code", PhysioCode, "date", dDate, "psnno", PsnNo, "word", sWord, "ptno", PtNo, "opip", OPIP)
        End Function

        ''' <summary>
        ''' Doctors of the physiotherapy departments whose name holds sWord; DoCode picks one doctor.
        ''' </summary>
        Public Function PhysioTherapyDoctors(ByVal sWord As String, ByVal DoCode As String) As DataTable
            ' An empty sWord makes the pattern '%%', which matches every non-null name. With
            ' DoCode also empty, all doctors of type-P departments are listed.
            Return _db.GetDataTable("SELECT D.DO_CODE, D.DOC_NAME FROM DOCTOR D JOIN DEPARTMENT P ON P.DP_CODE = D.DP_CODE " &
                "WHERE P.DPC_DPTYPE = 'P' AND D.DOC_NAME ILIKE '%' || @word || '%' AND (@docode = '' OR D.DO_CODE = @docode) ORDER BY D.DOC_NAME",
                "word", sWord, "docode", DoCode)
        End Function

        Public Function GetPhysioTherapyEquipments() As DataTable
            ' It takes no filter, so every equipment row comes back, sorted by name.
            Return _db.GetDataTable("SELECT EQ_CODE, EQ_NAME FROM PHYSIOEQUIPMENT ORDER BY EQ_NAME")
        End Function

    End Class

End Namespace
