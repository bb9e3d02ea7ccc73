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

        ''' <summary>
        ''' How many special rights sRight of module sModule and type sType the user holds in hospital
        ''' MhCode; a right is granted to a user code or to a user name.
        ''' </summary>
        Public Function GetUserRightsCount(ByVal MhCode As String, ByVal UserCode As String, ByVal UserName As String, ByVal sModule As String, ByVal sType As String, ByVal sRight As String) As Integer
            Return _db.GetDataTable("SELECT COUNT(*) FROM USERSPECIALRIGHTS WHERE MH_CODE = @mhcode AND USR_USER IN (@uscode, @usname) " &
                "AND USR_MODULE = @module AND USR_TYPE = @type AND USR_RIGHT = @right",
                "mhcode", MhCode, "uscode", UserCode, "usname", UserName, "module", sModule, "type", sType, "right", sRight).Rows(0)(0)
        End Function

    End Class

End Namespace
