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
