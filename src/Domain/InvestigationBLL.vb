Namespace Cylaza.Mediware.CAS.Domain

    Public Class InvestigationBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' Procedures of type PdType (ALL: any) whose name holds sWord, for OP or IP (OPIP, B: both),
        ''' with the given inactive flag and department (empty: any); unless bAllProcedures is set,
        ''' only those marked as DoCode's favourites.
        ''' </summary>
        Public Function LoadProcedureForFavourite(ByVal DoCode As String, ByVal PdType As String, ByVal sWord As String, ByVal bAllProcedures As Boolean, ByVal OPIP As String, ByVal Inactive As String, ByVal DpCode As String) As DataTable
            Return _db.GetDataTable("SELECT M.PD_CODE, M.PDC_DESC FROM PROCEDUREMASTER M " &
                "WHERE (@pdtype = 'ALL' OR M.PD_TYPE = @pdtype) AND M.PDC_DESC ILIKE '%' || @word || '%' " &
                "AND M.PD_OPIP IN (@opip, 'B') AND M.PD_INACTIVE = @inactive AND (@dpcode = '' OR M.DP_CODE = @dpcode) " &
                "AND (@all OR EXISTS (SELECT 1 FROM PROCFAVOURITE F WHERE F.PD_CODE = M.PD_CODE AND F.DO_CODE = @docode)) ORDER BY M.PDC_DESC",
                "docode", DoCode, "pdtype", PdType, "word", sWord, "all", bAllProcedures, "opip", OPIP, "inactive", Inactive, "dpcode", DpCode)
        End Function

    End Class

End Namespace
