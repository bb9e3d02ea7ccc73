Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The gender written out for a patient's sex code (M, F); another code is shown as it is,
    ''' a missing one as an empty string.
    ''' </summary>
    Private Function GetGender(ByVal sex As Object) As String
        Select Case Convert.ToString(sex)
            Case "M"
                Return "Male"
            Case "F"
                Return "Female"
            Case Else
                Return HttpUtility.HtmlEncode(Convert.ToString(sex))
        End Select
    End Function

    ''' <summary>
    ''' The summary under the scheduler: the appointments of dtApp from dFrom to dTo of the doctors
    ''' sDoctors (codes separated by commas, -1 for all) that are not cancelled, counted as booked,
    ''' arrived, confirmed and standby.
    ''' </summary>
    Private Function FillAppSummary(ByVal dtApp As DataTable, ByVal dFrom As Date, ByVal dTo As Date, ByVal sDoctors As String) As String
        Dim nBooked, nArrived, nConfirmed, nStandBy As Integer
        Dim arrDoctors() As String = sDoctors.Split(","c)
        For Each dr As DataRow In dtApp.Rows
            Dim dApp As Date = CDate(dr("ApBk_AppFrom")).Date
            If dr("ApBk_AppCancel") = "N" AndAlso dApp >= dFrom.Date AndAlso dApp <= dTo.Date AndAlso (sDoctors = "-1" OrElse Array.IndexOf(arrDoctors, dr("ApBk_DoctorCode").ToString()) >= 0) Then
                nBooked += 1
                If dr("ApBk_AppArrivalMark") = "Y" Then nArrived += 1
                If dr("ApBk_AppConfirm") = "Y" Then nConfirmed += 1
                If dr("ApBk_AppStandBy") = "Y" Then nStandBy += 1
            End If
        Next
        Return "<div class='AppSummary' data-from='" & dFrom.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "' data-to='" & dTo.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "'>" &
            "Booked: <span id='spnAppBooked'>" & nBooked & "</span> Arrived: <span id='spnAppArrived'>" & nArrived & "</span> " &
            "Confirmed: <span id='spnAppConfirmed'>" & nConfirmed & "</span> Standby: <span id='spnAppStandBy'>" & nStandBy & "</span></div>"
    End Function

    ''' <summary>
    ''' Whether the doctor consults on dDate in the hospital: not when its weekday (MON, TUE…) is
    ''' among the doctor's non-consulting days in dtNonConsulting (rows of GetNonConsultingDays).
    ''' </summary>
    Private Function DoctorHaveConsultation(ByVal DoCode As String, ByVal dDate As Date, ByVal Hospital As String, ByVal dtNonConsulting As DataTable) As Boolean
        Dim sDay As String = dDate.ToString("ddd", System.Globalization.CultureInfo.InvariantCulture).ToUpper()
        For Each dr As DataRow In dtNonConsulting.Select("[DO_CODE]='" & DoCode.Replace("'", "''") & "' AND [MH_CODE]='" & Hospital.Replace("'", "''") & "'")
            If dr("DOC_NONCON").ToString().ToUpper().Contains(sDay) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Closes the results table (div, table, tbody) that rows of value results (report types N, I, X)
    ''' were written into, if any (iRow rows); iRow goes back to 0 so that the next such row opens one.
    ''' </summary>
    Private Function NIXString(ByRef iRow As Integer) As String
        If iRow = 0 Then Return ""
        iRow = 0
        Return "</tbody></table></div>"
    End Function

    ''' <summary>
    ''' The title of a result written as a report: the test's name and date, its group as the tooltip;
    ''' written once for a procedure (sPdHeader keeps the procedure last titled).
    ''' </summary>
    Private Function Categorize(ByRef sPdHeader As String, ByVal sPdCode As String, ByVal sGroup As Object, ByVal dDate As Object, ByVal sTestName As Object) As String
        If sPdHeader = sPdCode Then Return ""
        sPdHeader = sPdCode
        Return "<div class='Items' title='" & HttpUtility.HtmlAttributeEncode(Convert.ToString(sGroup)) & "'>" & Convert.ToString(sTestName) & " - " &
            CDate(dDate).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "</div>"
    End Function

    ''' <summary>
    ''' Line breaks (CR LF, CR or LF) as HTML line breaks.
    ''' </summary>
    Private Function NL2BR(ByVal sText As String) As String
        Return sText.Replace(vbCrLf, "<br/>").Replace(vbCr, "<br/>").Replace(vbLf, "<br/>")
    End Function

    ''' <summary>
    ''' An RTF result as HTML (bHtml; as a whole page with bFullDocument) or as text, a line for each
    ''' paragraph; the conversion is RtfPipe's. Anything that is not RTF is returned as it is.
    ''' </summary>
    Private Function ConvertRtfToText(ByVal sRtf As String, ByVal bHtml As Boolean, ByVal bFullDocument As Boolean) As String
        If Not sRtf.TrimStart().StartsWith("{\rtf") Then Return sRtf
        Dim settings As New RtfPipe.RtfHtmlSettings()
        If bFullDocument Then settings = settings.WithFullDocument()
        If bHtml Then Return RtfPipe.Rtf.ToHtml(sRtf, settings)
        Dim doc As New System.Xml.Linq.XDocument()
        Using writer As System.Xml.XmlWriter = doc.CreateWriter()
            RtfPipe.Rtf.ToHtml(sRtf, writer, settings)
        End Using
        For Each br As System.Xml.Linq.XElement In doc.Descendants().Where(Function(e) e.Name.LocalName = "br").ToList()
            br.ReplaceWith(vbCrLf)
        Next
        Return String.Join(vbCrLf, doc.Descendants().Where(Function(e) e.Name.LocalName = "p").Select(Function(e) e.Value))
    End Function

    ''' <summary>
    ''' The medicines given in the ER on the consultation OpnKey as a table (empty when there are none); EditTime and
    ''' OrderedBy get the entry time of the first one and the doctor who ordered it.
    ''' </summary>
    Private Function GetERMedicationsTable(ByVal OpnKey As Integer, ByRef EditTime As DateTime, ByRef OrderedBy As String) As String
        Dim dt As DataTable = New Cylaza.Mediware.CAS.Domain.PrescriptionBLL().LoadERMedications(OpnKey)
        If dt.Rows.Count = 0 Then Return String.Empty
        EditTime = dt.Rows(0)("EditTime")
        OrderedBy = HttpUtility.HtmlEncode(StrConv(dt.Rows(0)("OrderedDoc").ToString(), VbStrConv.ProperCase))
        Return ERTable(dt, "Medication,Dose,Unit,Route,Time given", "FullMedicineName,Dosage,UOM,Route,GivenTime")
    End Function

    ''' <summary>
    ''' The infusions given in the ER on the consultation OpnKey as a table (empty when there are none); OrderedOn and
    ''' OrderedBy get the order time of the first one and the doctor who ordered it.
    ''' </summary>
    Private Function GetERInfusionTable(ByVal OpnKey As Integer, ByRef OrderedOn As DateTime, ByRef OrderedBy As String) As String
        Dim dt As DataTable = New Cylaza.Mediware.CAS.Domain.PrescriptionBLL().LoadERInfusions(OpnKey)
        If dt.Rows.Count = 0 Then Return String.Empty
        OrderedOn = dt.Rows(0)("OrderedOn")
        OrderedBy = HttpUtility.HtmlEncode(dt.Rows(0)("OrderedDRName").ToString())
        Return ERTable(dt, "Date,Time,Fluid Type,INF. Time,Additives,Doctor,Start Time,End Time", "OrderDate,OrderTime,FluidName,InfTime,Additives,OrderedDRName,StartTime,EndTime")
    End Function

    ''' <summary>
    ''' The rows of dt as a table: the headings given, then the columns named, each value encoded.
    ''' </summary>
    Private Function ERTable(ByVal dt As DataTable, ByVal sHeads As String, ByVal sColumns As String) As String
        Dim sb As New System.Text.StringBuilder("<table class='TableData FS11' style='width:100%;'><tr>")
        For Each sHead As String In sHeads.Split(","c)
            sb.Append("<td class='TableHead'>" & sHead & "</td>")
        Next
        For Each dr As DataRow In dt.Rows
            sb.Append("</tr><tr>")
            For Each sCol As String In sColumns.Split(","c)
                sb.Append("<td class='TableData'>" & HttpUtility.HtmlEncode(dr(sCol).ToString()) & "</td>")
            Next
        Next
        Return sb.Append("</tr></table>").ToString()
    End Function

End Class
