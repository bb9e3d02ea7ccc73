Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Infertility visits of a patient with a doctor (an empty DoCode: any doctor), and the
    ''' obstetric history and semen analyses entered at a visit.
    ''' </summary>
    Public Class InfertilityBLL

        Private ReadOnly _db As New ClassDbFunctions()

        Private Const VisitKeys As String = " WHERE PT_NO = @ptno AND VSC_SLNO = @visitno AND CAST(OPN_KEY AS varchar) = @opnkey AND (@docode = '' OR DO_CODE = @docode)"

        Public Function GetInfertilityData(ByVal PtNo As String, ByVal VisitNo As String, ByVal OpnKey As String, ByVal DoCode As String) As DataTable
            Return _db.GetDataTable("SELECT * FROM INFERTILITY" & VisitKeys, "ptno", PtNo, "visitno", VisitNo, "opnkey", OpnKey, "docode", DoCode)
        End Function

        ''' <summary>
        ''' The patient's visits from FromDate to ToDate, the latest first; a bound left unset
        ''' (Date.MinValue) is not applied.
        ''' </summary>
        Public Function GetInfertilityDatabyDate(ByVal PtNo As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal DoCode As String) As DataTable
            Return _db.GetDataTable("SELECT * FROM INFERTILITY WHERE PT_NO = @ptno AND (@docode = '' OR DO_CODE = @docode) " &
                "AND CAST(VSD_DATE AS date) BETWEEN CAST(@fromdate AS date) AND CAST(@todate AS date) ORDER BY VSD_DATE DESC",
                "ptno", PtNo, "docode", DoCode, "fromdate", FromDate, "todate", If(ToDate = Date.MinValue, Date.MaxValue, ToDate))
        End Function

        Public Function GetObst_Data(ByVal PtNo As String, ByVal VisitNo As String, ByVal OpnKey As String, ByVal DoCode As String) As DataTable
            Return _db.GetDataTable("SELECT * FROM INFOBSTETRIC" & VisitKeys & " ORDER BY OBST_SLNO", "ptno", PtNo, "visitno", VisitNo, "opnkey", OpnKey, "docode", DoCode)
        End Function

        Public Function GetSemen_Data(ByVal PtNo As String, ByVal VisitNo As String, ByVal OpnKey As String, ByVal DoCode As String) As DataTable
            Return _db.GetDataTable("SELECT * FROM INFSEMEN" & VisitKeys & " ORDER BY ISN_SLNO", "ptno", PtNo, "visitno", VisitNo, "opnkey", OpnKey, "docode", DoCode)
        End Function

    End Class

End Namespace
