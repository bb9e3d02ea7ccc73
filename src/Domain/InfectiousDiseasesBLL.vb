Namespace Cylaza.Mediware.CAS.Domain

    Public Class InfectiousDiseasesBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' The types (CN, VL) of the diseases the patient has not been released from.
        ''' </summary>
        Public Function GetPatientInfectedDiseaseTypes(ByVal PtNo As String) As DataTable
            Return _db.GetDataTable("SELECT DISTINCT I.DSC_TYPE AS DisType FROM PATINFDISEASE F JOIN INFDISEASE I ON I.DS_CODE = F.DS_CODE " &
                "WHERE F.PT_NO = @ptno AND (F.PTD_RELEASEDATE IS NULL OR F.PTD_RELEASEDATE > now())", "ptno", PtNo)
        End Function

        ''' <summary>
        ''' The patient's infectious diseases, of type DsType and disease DsCode (empty: any), the latest first.
        ''' </summary>
        Public Function GetPatInfectiousDiseaseList(ByVal PtNo As String, ByVal DsType As String, ByVal DsCode As String) As DataTable
            Return _db.GetDataTable("SELECT F.PT_NO AS PTNO, I.DSC_DESC AS DsDesc, I.DSC_TYPE AS DsType, F.PTD_STARTDATE AS PtdStartDate, " &
                "F.PTD_RELEASEDATE AS PtdReleaseDate, F.PTC_REMARKS AS Remarks FROM PATINFDISEASE F JOIN INFDISEASE I ON I.DS_CODE = F.DS_CODE " &
                "WHERE F.PT_NO = @ptno AND (@dstype = '' OR I.DSC_TYPE = @dstype) AND (@dscode = '' OR F.DS_CODE = @dscode) ORDER BY F.PTD_STARTDATE DESC",
                "ptno", PtNo, "dstype", DsType, "dscode", DsCode)
        End Function

    End Class

End Namespace
