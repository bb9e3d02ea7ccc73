Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Gynaecology visits of a patient with a doctor (an empty DoCode: any doctor).
    ''' </summary>
    Public Class GynecologyBLL

        Private ReadOnly _db As New ClassDbFunctions()

        Public Function GetGynacData(ByVal PtNo As String, ByVal VisitNo As String, ByVal OpnKey As String, ByVal DoCode As String) As DataTable
            Return _db.GetDataTable("SELECT * FROM GYNECOLOGY WHERE PT_NO = @ptno AND VSC_SLNO = @visitno AND CAST(OPN_KEY AS varchar) = @opnkey AND (@docode = '' OR DO_CODE = @docode)",
                "ptno", PtNo, "visitno", VisitNo, "opnkey", OpnKey, "docode", DoCode)
        End Function

        ''' <summary>
        ''' The patient's visits from FromDate to ToDate, the latest first; a bound left unset
        ''' (Date.MinValue) is not applied.
        ''' </summary>
        Public Function GetGynacDataByDate(ByVal PtNo As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal DoCode As String) As DataTable
            Return _db.GetDataTable("SELECT * FROM GYNECOLOGY WHERE PT_NO = @ptno AND (@docode = '' OR DO_CODE = @docode) " &
                "AND CAST(VSD_DATE AS date) BETWEEN CAST(@fromdate AS date) AND CAST(@todate AS date) ORDER BY VSD_DATE DESC",
                "ptno", PtNo, "docode", DoCode, "fromdate", FromDate, "todate", If(ToDate = Date.MinValue, Date.MaxValue, ToDate))
        End Function

        ''' <summary>
        ''' The description of the marital status code MsCode; DBNull when there is none.
        ''' </summary>
        Public Function GetMarritalstatus(ByVal MsCode As String) As Object
            Dim dt As DataTable = _db.GetDataTable("SELECT MSC_DESC FROM MARITALSTATUS WHERE MS_CODE = @mscode", "mscode", MsCode)
            Return If(dt.Rows.Count > 0, dt.Rows(0)("MSC_DESC"), DBNull.Value)
        End Function

    End Class

End Namespace
