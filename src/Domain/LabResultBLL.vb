Namespace Cylaza.Mediware.CAS.Domain

    Public Class LabResultBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' The patient's results of the doctor's favourite procedures, by sample collection date.
        ''' </summary>
        Public Function FavouriteProcResult(ByVal DoCode As String, ByVal PtNo As String) As DataTable
            Return _db.GetDataTable("SELECT COALESCE(M.PDC_ALIASNAME, M.PDC_DESC) AS Alias_Name, B.BMD_COLL, R.TSC_RESULT AS Result, M.PD_CODE " &
                "FROM PROCFAVOURITE F JOIN TESTRESULT R ON COALESCE(R.TSC_PDCODESUB, R.PD_CODE) = F.PD_CODE JOIN BILLMAST B ON B.BMC_SLNO = R.BMC_SLNO " &
                "JOIN PROCEDUREMASTER M ON M.PD_CODE = F.PD_CODE " &
                "WHERE F.DO_CODE = @docode AND B.PT_NO = @ptno AND B.BMD_COLL IS NOT NULL AND R.TSC_RESULT IS NOT NULL ORDER BY B.BMD_COLL DESC, 1",
                "docode", DoCode, "ptno", PtNo)
        End Function

    End Class

End Namespace
