' Builds HTML notification cards for a page's toolbar, one routine per module code (NS, OP, CD,
' CAS, PA, LD, DL), and writes them straight to the response of this AJAX page. Each routine
' queries business-layer objects for counts, appends a card to a StringBuilder only where its
' condition holds, and writes the collected markup in one Response.Write at the end. Most routines
' use MakeNotificationCard, which encodes the values and puts id, count, type and target URL in
' data attributes for client script. Session values such as HoCode must be set before these run.
' Every routine logs its own exceptions and ends normally.
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web
Imports System.IO
Imports DataTable = System.Data.DataTable
Imports DataRow = System.Data.DataRow
Imports FileInfo = System.IO.FileInfo
Imports System.Text

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Writes up to three icon badges for a nursing station: abnormal results, panic results and
    ''' outside procedures, each counted over the last 90 days up to today. The two result queries
    ''' differ only in the numeric argument (5 or 6) and the markup they produce. The badge markup
    ''' is written inline here rather than through MakeNotificationCard.
    ''' </summary>
    Private Sub NS_GetNotifications(ByVal From As String, Optional ByVal NSCode As String = "")
        Dim objGen As New GenFunction
        Dim ds As New DataTable
        Dim objSBcards As New StringBuilder
        Dim objset As New SettingsBLL

        Dim objinvbll As New InvestigationBLL     'Lab
        Dim objPostponeSurgeryScheduleBLL = New PostponeSurgeryScheduleBLL(objset.BLLAuthString)
        Try
            Dim dtVisitDate As Date

            Dim Fromdate As Date
            Dim TillDate As Date
            Dim dtdata As New DataTable
            ' Formatting the dates as dd/MM/yyyy and parsing them back drops the time part. "And"
            ' does not short-circuit, so both conversions always run, and the query runs only if
            ' both succeed.
            If objGen.ConvertToDate(Date.Today.AddDays(-90).ToString("dd/MM/yyyy"), Fromdate, "dd/MM/yyyy") And objGen.ConvertToDate(Date.Today.ToString("dd/MM/yyyy"), TillDate, "dd/MM/yyyy") Then
                dtdata = objinvbll.GetResults("", "", "", "Billed", Fromdate, TillDate, 5, NSCode, "NS", Nothing, "", Nothing, "ALL")
                Dim dv As DataView = New DataView(dtdata)

                If dtdata.Rows.Count > 0 Then

                    ' The count is the raw number of rows returned. NSCode is attribute-encoded
                    ' because it is placed inside the single-quoted data-url.
                    objSBcards.AppendLine("<div id ='DivEMRAbnormal' style='padding: 3px 7px 7px 7px;float:right;cursor:pointer' " & _
"data-url='../NS/ProcedureRequestStatus.aspx?From=NSAB&OPIP=IP&NSCODE=" & HttpUtility.HtmlAttributeEncode(NSCode) & "&Type=ABNORMAL' >" & _
"<img src='../Img/EMRAbnormal.png' class='NewButton' style='padding:0px !important;vertical-align:bottom;height:28px;width:28px;margin-top: 1px;' title='Abnormal Results'/>" & _
"<span style='position:absolute;margin-top:-7px;'>" & _
"<span class='Datacount'>" & dtdata.Rows.Count.ToString & "</span>" & _
      "</span></div>")

                End If
            End If
            dtdata.Clear()
            If objGen.ConvertToDate(Date.Today.AddDays(-90).ToString("dd/MM/yyyy"), Fromdate, "dd/MM/yyyy") And objGen.ConvertToDate(Date.Today.ToString("dd/MM/yyyy"), TillDate, "dd/MM/yyyy") Then
                ' The same 90-day window is rebuilt, and the query differs from the abnormal one
                ' only in the value 6 passed where the first call passed 5.
                dtdata = objinvbll.GetResults("", "", "", "Billed", Fromdate, TillDate, 6, NSCode, "NS", Nothing, "", Nothing, "ALL")
                Dim dv As DataView = New DataView(dtdata)

                If dtdata.Rows.Count > 0 Then

                    objSBcards.AppendLine("<div id ='DivEMRPanic' style='padding: 3px 7px 7px 7px;float:right;cursor:pointer' " & _
"data-url='../NS/ProcedureRequestStatus.aspx?From=NSPANIC&OPIP=IP&NSCODE=" & HttpUtility.HtmlAttributeEncode(NSCode) & "'' >" & _
"<img src='../Img/EMRpanic.png' class='NewButton' style='padding:0px !important;vertical-align:bottom;height:28px;width:28px;margin-top: 1px;' title='Panic Results'/>" & _
"<span style='position:absolute;margin-top:-7px;'>" & _
"<span class='Datacount'>" & dtdata.Rows.Count.ToString & "</span>" & _
      "</span></div>")

                End If
            End If

            If objGen.ConvertToDate(Date.Today.AddDays(-90).ToString("dd/MM/yyyy"), Fromdate, "dd/MM/yyyy") And objGen.ConvertToDate(Date.Today.ToString("dd/MM/yyyy"), TillDate, "dd/MM/yyyy") Then
                ' Outside procedures are counted as all returned rows. The CD routine counts only
                ' distinct procedure/patient/slot combinations.
                Dim dtprocres As DataTable = objinvbll.GetOutsideProcedure("", "", "", "", Fromdate, TillDate, 1, NSCode, "NS")
                Dim dvres As DataView = New DataView(dtprocres)
                If dtprocres.Rows.Count > 0 Then
                    objSBcards.AppendLine("<div id ='DivEMROutside' style='padding: 3px 7px 7px 7px;float:right;cursor:pointer' " & _
        "data-url='../EMR/OutsideProcedureList.aspx?From=NSIP&OPIP=IP&NSCODE=" & HttpUtility.HtmlAttributeEncode(NSCode) & "&Type=OUTSIDEPRO' >" & _
        "<img src='../Img/OutsideProcedure.png' class='NewButton' style='padding:0px !important;vertical-align:bottom;height:28px;width:28px;margin-top: 1px;' title='Outside Test'/>" & _
        "<span style='position:absolute;margin-top:-7px;'>" & _
        "<span class='Datacount'>" & dtprocres.Rows.Count.ToString & "</span>" & _
              "</span></div>")

                End If
            End If

            ' Markup is buffered, so an exception in any query above means nothing at all is
            ' written, not a partial set of badges.
            Response.Write(objSBcards.ToString)

        Catch ex As Exception
            ' Logs the method name, message and raw request URL. The exception is swallowed, so
            ' the client receives an empty response.
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Shows outpatient cards for stop-consultation requests and pending visit requisitions, scoped
    ''' to the hospital code held in session. VsdDate is not read.
    ''' </summary>
    Private Sub OP_GetNotifications(ByVal DoCode As String, ByVal VsdDate As String)
        Dim objGen As New GenFunction
        Dim ds As New DataTable
        Dim objSBcards As New StringBuilder
        Try
            Dim objOPBLL As New OutPatientBLL
            ' Today's date is formatted with the invariant culture, so the string is always
            ' dd/MM/yyyy whatever the server culture is.
            ds = objOPBLL.GetStopConsultationDet(Session("HoCode"), Date.Today.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture))

            If ds.Rows.Count > 0 Then
                objSBcards.AppendLine(MakeNotificationCard("DivOPStopConsult", "Stop Consultation Request", 0, ds.Rows.Count, "../OP/OPStopconsultationRequest.aspx?DO_CODE=" + DoCode + "&Module=OP"))
            End If
            Dim objRegBLL As New RegistrationBLL
            ' Reset also removes the columns, which leaves the table empty before the reference is
            ' replaced by the next query's result.
            ds.Clear()
            ds.Reset()
            ' Only pending requisitions of type "V" for "OP" are counted. Each returned row adds
            ' one to the card count.
            ds = objRegBLL.GetPendingVisitRequisitionDetails("", Session("HoCode"), "V", "OP")

            If ds.Rows.Count > 0 Then
                objSBcards.AppendLine(MakeNotificationCard("DivOPVisitReq", "Visit Request", 0, ds.Rows.Count, "../OP/PendingVisitRequisition.aspx?DO_CODE=" + DoCode + "&Module=OP"))
            End If
            Response.Write(objSBcards.ToString)
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Produces one card div whose data attributes (showtitle, notifytype, count, url) are read by
    ''' client script. Callers pass 0 or 1 as the type, and a count of 0 still yields a card.
    ''' </summary>
    Private Function MakeNotificationCard(ByVal NotifyId As String, ByVal DisplayCaption As String, ByVal NotificationType As Integer, ByVal NotificationCount As Integer, ByVal RedirectUrl As String, Optional ByVal RequireTitleOnPopup As Boolean = False) As String
        Dim cardString As String

        ' The id, caption and URL are attribute-encoded, so a URL like "a.aspx?x=1&y=2" is emitted
        ' as "a.aspx?x=1&amp;y=2". The Boolean becomes "True" or "False" through string
        ' concatenation. The caption is HTML-encoded again for the visible text next to the count
        ' bubble.
        cardString = "<div id ='" & HttpUtility.HtmlAttributeEncode(NotifyId) & "' class='NotificationCard' title='" & HttpUtility.HtmlAttributeEncode(DisplayCaption) & "' data-showtitle='" & RequireTitleOnPopup & "' data-notifytype='" & NotificationType & "' data-count='" & NotificationCount & "' data-url='" & HttpUtility.HtmlAttributeEncode(RedirectUrl) & "' ><span><span class='NotifyBubbleLeft'>" & NotificationCount & "</span> " & HttpUtility.HtmlEncode(DisplayCaption) & "</span></div>"
        Return cardString
    End Function

    ''' <summary>
    ''' Builds the doctor's (care desk) cards: result alerts, outside results, results ready,
    ''' medicine approvals, procedure requisitions, physiotherapy, and insurance queries. The date
    ''' shown in several links comes from VsdDate, or today if it is empty.
    ''' </summary>
    Private Sub CD_GetNotifications(ByVal DoCode As String, ByVal VsdDate As String, ByVal From As String)
        Dim objGen As New GenFunction
        Dim objset As New SettingsBLL
        Dim ds As New DataTable
        Dim objSBcards As New StringBuilder
        Dim ObjInvProcedureBLL As New InvestigationBLL
        Dim objPostponeSurgeryScheduleBLL = New PostponeSurgeryScheduleBLL(objset.BLLAuthString)
        Dim DrPrescriptionData As New DataTable
        Try
            Dim dtVisitDate As Date
            ' If VsdDate is non-empty and fails to convert, the value left in dtVisitDate depends
            ' on ConvertToDate, and it is used in the links below.
            If VsdDate = "" Then
                dtVisitDate = Date.Today
            Else
                objGen.ConvertToDate(VsdDate, dtVisitDate)
            End If
            Dim CurDate As Date = dtVisitDate

            Dim dtOutProcEMR As New DataTable

            ' The alert counts come from the first row only, in the Abnormal, Panic and Result
            ' columns.
            dtOutProcEMR = ObjInvProcedureBLL.GetResultAlerts(DoCode, "CD")


            If Not IsNothing(dtOutProcEMR) AndAlso dtOutProcEMR.Rows.Count > 0 Then
                ' Item returns Object, so this comparison and the count argument depend on late
                ' binding. A DBNull here raises an exception and ends the routine, and the catch
                ' logs it.
                If dtOutProcEMR.Rows(0).Item("Abnormal") > 0 Then
                    objSBcards.AppendLine(MakeNotificationCard("DivEMRAbnormal", "Abnormal Results", 1, dtOutProcEMR.Rows(0).Item("Abnormal"), "../EMR/InvestigationStatusView.aspx?From=CD&DoCode=" & DoCode & "&OPIP=OP&Type=ABNORMAL"))
                End If

                If dtOutProcEMR.Rows(0).Item("Panic") > 0 Then
                    objSBcards.AppendLine(MakeNotificationCard("DivEMRPanic", "Panic Results", 1, dtOutProcEMR.Rows(0).Item("Panic"), "../EMR/InvestigationStatusView.aspx?From=CD&DoCode=" & DoCode & "&OPIP=OP&Type=PANIC"))
                End If
            End If

            Dim dtOutside As New DataTable
            dtOutside.Clear()

            ' Unlike the NS query, the doctor code goes in the first argument and the
            ' nursing-station code is empty.
            dtOutside = ObjInvProcedureBLL.GetOutsideProcedure(DoCode, "", "", "", Date.Today.AddDays(-90), Date.Today, 1, "", "CD")

            Dim dvOutSide As DataView = New DataView(dtOutside)

            ' ToTable with distinct=True keeps one row per pd_code/pt_no/bmc_slno combination. For
            ' example, three rows where two share all three values give a count of 2.
            dtOutside = dvOutSide.ToTable(True, "pd_code", "pt_no", "bmc_slno")

            If dtOutside.Rows.Count > 0 Then
                objSBcards.AppendLine(MakeNotificationCard("DivEMROutside", "Outside Results Ready", 0, dtOutside.Rows.Count, "../EMR/OutsideProcedureList.aspx?From=CD&Type=OUTSIDEPRO&Docode=" & DoCode & ""))
            End If

            Dim resultAlertCount = 0
            If Not IsNothing(dtOutProcEMR) AndAlso dtOutProcEMR.Rows.Count > 0 Then
                resultAlertCount = dtOutProcEMR.Rows(0).Item("Result")
            End If
            ' This card is appended on every successful pass, even when resultAlertCount stays 0
            ' because no alert row came back.
            objSBcards.AppendLine(MakeNotificationCard("InvestigationResultView", "Ready to View Results", 0, resultAlertCount, "../EMR/InvestigationStatusView.aspx?From=CD&DoCode=" & DoCode & "&VisitDate=" + CurDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)))

            Dim objRefBLL As New ReferenceBLL
            Dim approvalCount As Integer = 0
            ' The approval card appears only for a positive count.
            approvalCount = objRefBLL.CheckMedicineApprovalPendingCount(DoCode)
            If approvalCount > 0 Then
                objSBcards.AppendLine(MakeNotificationCard("PendingMedicineApproval", "Pending Medicine Approval", 0, approvalCount, "../EMR/PendingApproval.aspx?DoCode=" & DoCode & "&VisitDate=" + CurDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)))


            End If

            ' The count is fixed at 0 and the title is flagged for the popup (True), so the card
            ' always appears as a link with no number.
            objSBcards.AppendLine(MakeNotificationCard("DivNurseProcedure", "Pending Procedure Requisition", 0, 0, "../CareDesk/PendingProcedure.aspx?DoCode=" & DoCode & "&VisitDate=" + CurDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture), True))

            Dim DoctorBll As New DoctorBLL
            Dim IsPhysio As String = "N"

            Dim DocCount As Integer = 0

            Dim dtMarkCountDoc As New DataTable
            ' The speciality code is trimmed first, so "P " with trailing spaces still matches.
            If DoctorBll.GetDoctorSpeciality(DoCode).Trim() = "P" Then
                objSBcards.AppendLine(MakeNotificationCard("PhysioResultView", "Physiotherapy List", 0, 0, "../EMR/PhysiotherapyListView.aspx?DoCode=" & DoCode & "&VisitDate=" + CurDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)))
            End If

            Dim InsQueryCnt As Integer = 0
            Dim dtInsQuery As New DataTable
            Dim OPBll As New OutPatientBLL()
            ' The number of insurance queries shown is the number of returned rows.
            dtInsQuery = OPBll.GetInsuranceQuery("CD", DoCode)
            If dtInsQuery.Rows.Count > 0 Then
                objSBcards.AppendLine(MakeNotificationCard("InsQuery", "Insurance Queries", 0, dtInsQuery.Rows.Count, "../EMR/InsuranceQueries.aspx?CallFrom=CD&DoCode=" + DoCode))
            End If
            ' As in the other routines, the buffered cards are written only after every query has
            ' succeeded.
            Response.Write(objSBcards.ToString)

        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Shows one appointment-side card for pending procedure requisitions of the session's
    ''' hospital.
    ''' </summary>
    Private Sub CAS_GetNotifications(ByVal AppDate As String)
        Dim objGen As New GenFunction
        Dim ds As New DataTable
        Dim objSBcards As New StringBuilder
        Try
            Dim dtAppDate As Date
            If AppDate = "" Then
                dtAppDate = Date.Today
            Else
                objGen.ConvertToDate(AppDate, dtAppDate)
            End If

            Dim objappBLL As New AppointmentBLL
            ' The query always uses today's date. AppDate affects only the link, where it is
            ' appended as given, so an empty AppDate produces "AppDt=" with no value.
            ds = objappBLL.GetPendingProcedures(DateTime.Now.Date, HttpContext.Current.Session("HoCode").ToString)
            If ds.Rows.Count > 0 Then
                objSBcards.AppendLine(MakeNotificationCard("DivPendingRequest", "Pending Requisition", 0, ds.Rows.Count, "PendingList.aspx?AppDt=" + AppDate, True))
            End If

            Response.Write(objSBcards.ToString)
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' For the PA module, emits three fixed link cards with count 0. The date conversion result is
    ''' not used afterwards.
    ''' </summary>
    Private Sub PA_GetNotifications(ByVal DoCode As String, ByVal VsdDate As String, ByVal From As String)
        Dim objGen As New GenFunction
        Dim ds As New DataTable
        Dim objPAbll As New PAssessmentBLL
        Dim objSBcards As New StringBuilder
        Try
            Dim dtVisitDate As Date
            objGen.ConvertToDate(VsdDate, dtVisitDate)
            ' Any other From value writes an empty string.
            If From = "PA" Then

                objSBcards.AppendLine(MakeNotificationCard("PendingVerbalApproval", "Credit Limit Increase", 0, 0, "../PAssessment/CustomerLimitIncreaseList.aspx"))

                objSBcards.AppendLine(MakeNotificationCard("PendingMedicineApproval", "Limit Increase", 0, 0, "../PAssessment/AssessmentRateIncreaseList.aspx"))

                objSBcards.AppendLine(MakeNotificationCard("InvestigationResultView", "Stay Increase", 0, 0, "../PAssessment/AssessmentStayIncreaseList.aspx"))

            End If

            Response.Write(objSBcards.ToString)
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the laundry washing-request card, but only to users whose menu includes the
    ''' WASHINGSENDAPPROVAL entry.
    ''' </summary>
    Private Sub LD_GetNotifications(ByVal DoCode As String, ByVal VsdDate As String, ByVal From As String)
        Dim objGen As New GenFunction
        Dim ds As New DataTable
        Dim objSBcards As New StringBuilder

        Try
            Dim dtWashmove As New DataTable
            Dim objMenubll As New MenuBLL
            ' Menu rows are fetched for the session's hospital, user code and user name within the
            ' LD module.
            dtWashmove = objMenubll.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), "LD", "S", "")
            If dtWashmove.Rows.Count > 0 Then
                ' DataTable.Select filters rows by the expression, and Count on the resulting
                ' array says whether the entry exists.
                If dtWashmove.Select("CMENU_UNIQUEID='WASHINGSENDAPPROVAL'").Count > 0 Then
                    Dim objLaundaryBLL As New LaundryBLL
                    ds = objLaundaryBLL.GetWahingListforAcceptReject(Trim(Session("HoCode")))
                    If ds.Rows.Count > 0 Then
                        objSBcards.AppendLine(MakeNotificationCard("Div_IDWashingRequests", "Washing Requests", 0, ds.Rows.Count, "../Laundry/WashingRequestView.aspx", False))
                    End If
                    ' The write sits inside the menu check, so users without the entry get no
                    ' output at all.
                    Response.Write(objSBcards.ToString)
                End If
            End If
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' For the DL module, emits one fixed Dialysis Requests card with count 0.
    ''' </summary>
    Private Sub DL_GetNotifications(ByVal DoCode As String, ByVal VsdDate As String, ByVal From As String)
        Dim objGen As New GenFunction
        Dim ds As New DataTable
        Dim objPAbll As New PAssessmentBLL
        Dim objSBcards As New StringBuilder
        Try
            Dim dtVisitDate As Date
            objGen.ConvertToDate(VsdDate, dtVisitDate)
            ' Any other From value leaves the builder empty, so an empty string is written.
            If From = "DL" Then
                objSBcards.AppendLine(MakeNotificationCard("DialysisRequestView1", "Dialysis Requests", 0, 0, "../Dialysis/DialysisRequestView.aspx"))
            End If
            Response.Write(objSBcards.ToString)
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
