Namespace Cylaza.Mediware.CAS.Domain

    Public Class IncidentReportBLL

        Private ReadOnly _db As New ClassDbFunctions()

        ''' <summary>
        ''' Incident categories whose description holds sWord.
        ''' </summary>
        Public Function LoadIncidentTypes(ByVal sWord As String) As DataTable
            Return _db.GetDataTable("SELECT IM_CODE, IMC_DESC FROM INCIDENTMASTER WHERE IMC_DESC ILIKE '%' || @word || '%' ORDER BY IMC_DESC", "word", sWord)
        End Function

        ''' <summary>
        ''' Incident types of the category Code (empty: any) whose description holds sWord, with their
        ''' category; IdCode picks one type where given.
        ''' </summary>
        Public Function LoadIncidents(ByVal Code As String, ByVal sWord As String, ByVal IdCode As String) As DataTable
            Return _db.GetDataTable("SELECT D.ID_CODE, D.IDC_DESC, M.IM_CODE, M.IMC_DESC FROM INCIDENTTYPE D JOIN INCIDENTMASTER M ON M.IM_CODE = D.IM_CODE " &
                "WHERE (@code = '' OR D.IM_CODE = @code) AND D.IDC_DESC ILIKE '%' || @word || '%' AND (@idcode = '' OR D.ID_CODE = @idcode) ORDER BY D.IDC_DESC",
                "code", Code, "word", sWord, "idcode", IdCode)
        End Function

        ''' <summary>
        ''' Hospital locations whose name holds sWord.
        ''' </summary>
        Public Function LoadIncidLocations(ByVal sWord As String) As DataTable
            Return _db.GetDataTable("SELECT HL_CODE, HLC_LOCATION FROM HOSPLOCATION WHERE HLC_LOCATION ILIKE '%' || @word || '%' ORDER BY HLC_LOCATION", "word", sWord)
        End Function

        ''' <summary>
        ''' Incident reports of the status (empty: any) reported between the two dates (or on any date when
        ''' bAllDates); the report number, category, type and concerned head of department narrow them where given.
        ''' </summary>
        Public Function GetIncidentReport(ByVal IrNo As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal Status As String, ByVal ImCode As String,
                                          ByVal IdCode As String, ByVal HodCode As String, ByVal bAllDates As Boolean) As DataTable
            Return _db.GetDataTable("SELECT IR_NO, IRD_DATE, IM_CODE, ID_CODE, HL_CODE, IRC_CONCERNEDHOD, INDSTATUS FROM INCIDENTREPORT " &
                "WHERE (@irno = '' OR IR_NO = @irno) AND (@alldates OR CAST(IRD_DATE AS date) BETWEEN @fromdate AND @todate) AND (@status = '' OR INDSTATUS = @status) " &
                "AND (@imcode = '' OR IM_CODE = @imcode) AND (@idcode = '' OR ID_CODE = @idcode) AND (@hod = '' OR IRC_CONCERNEDHOD = @hod) ORDER BY IRD_DATE",
                "irno", IrNo, "alldates", bAllDates, "fromdate", FromDate, "todate", ToDate, "status", Status, "imcode", ImCode, "idcode", IdCode, "hod", HodCode)
        End Function

    End Class

End Namespace
