Namespace Cylaza.Mediware.CAS.Domain

    Public Class PhysiotherapyBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' Procedures of the physiotherapy PhysioCode whose period holds dDate; PsnNo 0 and empty
        ''' sWord, PtNo and OPIP leave out their condition.
        ''' </summary>
        Public Function GetPhysioTherapyProcedures(ByVal PhysioCode As String, ByVal dDate As Date, ByVal PsnNo As Integer, ByVal sWord As String, ByVal PtNo As String, ByVal OPIP As String) As DataTable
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
            Return _db.GetDataTable("SELECT D.DO_CODE, D.DOC_NAME FROM DOCTOR D JOIN DEPARTMENT P ON P.DP_CODE = D.DP_CODE " &
                "WHERE P.DP_TYPE = 'P' AND D.DOC_NAME ILIKE '%' || @word || '%' AND (@docode = '' OR D.DO_CODE = @docode) ORDER BY D.DOC_NAME",
                "word", sWord, "docode", DoCode)
        End Function

        Public Function GetPhysioTherapyEquipments() As DataTable
            Return _db.GetDataTable("SELECT EQ_CODE, EQ_NAME FROM PHYSIOEQUIPMENT ORDER BY EQ_NAME")
        End Function

    End Class

End Namespace
