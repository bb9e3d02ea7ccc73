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

End Class
