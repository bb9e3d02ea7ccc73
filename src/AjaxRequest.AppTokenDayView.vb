' Builds the HTML for one day's token appointment board and writes it to the response of the
' AjaxRequest page, with one column for each consulting doctor. AppToken_DayView first reads the
' user's rights. It then loads token settings, slot blocks, appointments, non-consulting days,
' leave and holidays for the chosen doctors and date, and renders everything into one
' StringBuilder. On a hospital holiday a banner replaces every column. Otherwise each doctor on
' the current page gets a column, and each of that doctor's sessions gets a run of tokens, each
' drawn as a block, a booked appointment or a free slot. CSS classes such as EditEvent, NewEvent
' and UnBlockEvent, together with data- attributes, pass the date, doctor, session and token to
' client script, and hidden paging inputs are added before the single write.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
Imports System.Web.Script.Serialization
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Text
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Globalization
Imports System.Data.SqlClient
Imports System.Configuration
Imports Cylaza.Mediware.Security

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Renders the day view for sDate (dd/MM/yyyy) and the doctor filter sDoctors, where "-1" is
    ''' treated as the all-doctors filter further down. nCurrentPage is zero-based, and
    ''' nDisplayCount is both the page size in doctors and the switch for showing addresses. The
    ''' method writes nothing until it has finished, so the caller receives either the whole board
    ''' or the failure text from the Catch block.
    ''' </summary>
    Private Sub AppToken_DayView(Hospital As String, sDate As String, sDoctors As String, Optional ByVal nCurrentPage As Integer = 0, Optional ByVal nDisplayCount As Integer = 7, Optional ByVal bShowScheduledDoctors As Boolean = True)
        ' objGen handles date parsing and formatting and error logging for the whole method, so
        ' every date string below passes through its ConvertToDate and GetDateString.
        Dim objGen As New GenFunction
        Dim objSchedule As New ScheduleBLL
        Dim objApp As New AppointmentBLL
        Dim dt As New DataTable
        Dim dtReason As New DataTable
        Dim dtHoliday As New DataTable
        Dim dDate As Date
        Dim dateForCAS As Date
        Dim holidayDate As Date
        Dim tokenstart As Date
        Dim dtCurrent As Date
        Dim dtTocurrent As Date
        Dim dblDuration As Double
        Dim dtDocs As New List(Of DoctorDto)
        Dim objDoctorBLL As New DoctorBLL
        Dim objAppBlock As New AppBlockBLL
        Dim dtAppBlock As New DataTable
        Dim dtTokenSettings As New DataTable
        Dim dtDoctorLeave As New DataTable
        Dim strRights As String = ""
        Dim sbContent As New System.Text.StringBuilder
        Dim nDoctorCount As Integer = 0
        Dim nTotalDoctorCount As Integer = 0
        Dim nTokenDisplayCount As Integer = 1
        Dim nTokenStartingPoint As Integer = 0
        Dim nTokenGap As Integer = 0
        ' nTokenTotalHeight counts how many token rows a block spans, and nTokenHeight is the
        ' pixel height of one row. Their product gives the height of a block div.
        Dim nTokenTotalHeight As Integer = 25
        Dim nTokenHeight As Integer = 25
        Dim bNoTokenSettings As Boolean = False
        Dim bShowDoc As Boolean = False
        Dim bIsHoliday As Boolean = False
        Dim sDesc As String = ""
        Dim bDoctorHasLeave As Boolean = False
        Dim sDocRemarks As String = ""
        Dim sHolidayDate As String = ""
        Dim tokenstartingtime As Long = 0
        Dim tokenendingtime As Long = 0
        Dim tempSession As String = ""
        Dim ActiveTokenSlot As Integer = 0
        ' Numbers the rows drawn within one session. It is reset to 1 for each session, grows by
        ' the span of each block and by one for each appointment or free slot, and is shown on
        ' free slots and sent as data-SerialNo.
        Dim tokenSerialCount As Integer = 0
        Dim tokenAppClass As String = ""
        Dim userrightforappentry As New UserRightsDto
        Dim ObjUserProfile As New UserProfileBLL
        Dim UserrightforSlotBlocking As New UserRightsDto
        Dim UserrightforRegistration As New UserRightsDto
        Dim Userrightforvisitentry As New UserRightsDto
        Dim nColumnsOnPage As Integer = 0
        Dim IsApproxDurationON As Integer = 0
        Dim GraceTimeforEditAppCAS As Integer = 0
        Dim sUserCode As String = ""
        Dim sMenuCode As String = ""
        Dim sApplicationCode As String = ""
        Dim sProgramCode As String = ""
        Dim CancelvisitRightsCount As Integer
        Dim UserRightCancelVisit As Integer = 0
        Dim IsCancelVisitAllowed As Boolean = False

        ' The grace value moves the edit cutoff used throughout the view: booking, editing and
        ' unblocking classes are added only when the view date is on or after today plus this many
        ' days.
        GraceTimeforEditAppCAS = System.Configuration.ConfigurationManager.AppSettings("AppointmentGraceTimeforCAS")

        If IsNothing(GraceTimeforEditAppCAS) Then
            GraceTimeforEditAppCAS = 0
        End If

        ' Negative values are clamped to zero, so the cutoff is never earlier than today. With a
        ' value of 2 and today the 10th, a view of the 12th is editable and a view of the 11th is
        ' not.
        If GraceTimeforEditAppCAS < 0 Then
            GraceTimeforEditAppCAS = 0
        End If

        Try
            Dim schedulabledoctorcode As String = ""
            Dim scheduleStartTimeCAS As String
            Dim scheduleEndingTimeCAS As String

            ' The four rights objects are fetched with the Hospital argument as passed in.
            ' Hospital is overwritten with the session value only afterwards, so these lookups and
            ' the data queries below can use different hospital codes.
            userrightforappentry = ObjUserProfile.GetUserRights(Session("UserCode"), "WP", "APPOINTMENT ENTRY", Hospital)
            UserrightforSlotBlocking = ObjUserProfile.GetUserRights(Session("UserCode"), "WP", "APPOINTMENT SLOT BLOCKING", Hospital)
            UserrightforRegistration = ObjUserProfile.GetUserRights(Session("UserCode"), "WP", "NEW REGISTRATION", Hospital)
            Userrightforvisitentry = ObjUserProfile.GetUserRights(Session("UserCode"), "WP", "VISIT ENTRY", Hospital)


            Dim isUserHaveCancelRights As Boolean = False
            ' Any count above zero grants the cancel-visit right. That right is used only for
            ' arrived appointments that have a patient number, where it adds the CancelVisit
            ' class.
            CancelvisitRightsCount = (New LabResultBLL).GetUserRightsCount(Hospital, Session("UserCode"), Session("UserName"), "OP", "S", "ALLOW_CANCEL_VISIT")
            If CancelvisitRightsCount > 0 Then
                isUserHaveCancelRights = True
            End If

            ' The page size in doctors. It drives both the paging window and the column width
            ' below.
            nTokenDisplayCount = nDisplayCount
            ' An empty date string, or one that ConvertToDate reports it cannot parse, falls back
            ' to today.
            If sDate = "" Then dDate = Date.Today Else If Not objGen.ConvertToDate(sDate, dDate, "dd/MM/yyyy") Then dDate = Date.Today
            ' From here on every query uses the hospital code held in the session.
            Hospital = Session("HoCode")
            ' Loads the token settings rows. Each row is one session of one doctor and carries the
            ' token count (SSN_ADVBOOK), the priority bound (SSN_ADVSTART), the duration and the
            ' start time read below.
            dtTokenSettings = objApp.GetDocTokenSettings(sDoctors, Hospital, "")
            ' Slot blocks and appointments are fetched for the single day dDate, because both the
            ' from and to dates are dDate.
            dtAppBlock = objAppBlock.GetAppSlotBlockingForDoctor(Hospital, sDoctors, dDate, dDate)
            dt = objApp.GetAppointmentAsDt(sDoctors, dDate, dDate, Session("HoCode"))
            ' The non-consulting days loaded here are passed to DoctorHaveConsultation, both for
            ' the total count and again in the render loop, so both decide consultation for a
            ' doctor in the same way.
            dtReason = objApp.GetNonConsultingDays(sDoctors, Hospital)
            nColumnsOnPage = 0

            ' Only the value 1 turns on the approximate consulting times; any other number leaves
            ' them out.
            IsApproxDurationON = System.Configuration.ConfigurationManager.AppSettings("ShowApproximateDurationInCAS")
            If IsNothing(IsApproxDurationON) Then IsApproxDurationON = 0
            dtDocs = objDoctorBLL.GetDoctorHaveAppCession(sDoctors)
            ' Leave rows are keyed by doctor and session, so a doctor can be on leave for one
            ' session and consulting in another.
            dtDoctorLeave = objApp.GetDoctorsLeaveFortheDay(sDoctors, dDate, Session("HoCode"))
            ' The total counts only the doctors who consult on this date. Column widths and the
            ' page count use this total.
            nTotalDoctorCount = dtDocs.Where(Function(d) DoctorHaveConsultation(d.DoCode, dDate, Hospital, dtReason)).Count()
            ' Hospital holidays are loaded without a date filter, and the loop below picks the one
            ' matching dDate.
            dtHoliday = objApp.GetHospitalHolidays(Hospital)


            ' This outer wrapper is closed only after the summary and the hidden inputs, so they
            ' sit inside the same scrolling div.
            sbContent.Append("<div style='width:100%; overflow:auto'>")

            If Not IsNothing(dtHoliday) AndAlso dtHoliday.Rows.Count > 0 Then
                For Each dr As DataRow In dtHoliday.Rows
                    ' Each holiday date goes through a dd/MM/yyyy string and back, which drops any
                    ' time part. Without this, a time on the stored value would stop the exact
                    ' comparison with dDate from matching.
                    sHolidayDate = objGen.GetDateString(dr("HOD_DATE"), "dd/MM/yyyy")
                    objGen.ConvertToDate(sHolidayDate, holidayDate, "dd/MM/yyyy")
                    ' The first matching holiday wins and the loop stops, so sDesc holds that
                    ' holiday's description for the banner.
                    If DateTime.Compare(dDate, holidayDate) = 0 Then
                        bIsHoliday = True
                        sDesc = If(Not IsDBNull(dr("HOC_DESC")), dr("HOC_DESC"), "")
                        Exit For
                    End If
                Next
            End If

            ' On a holiday only the banner is rendered: no doctor columns or slots at all. The
            ' summary and paging inputs are still added afterwards.
            If bIsHoliday = True And bIsHoliday <> False Then
                sbContent.Append("<div class='divDocOuter' style='width:100%'>")
                sbContent.AppendLine("    <div class='DocDiv' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:98%' id='Doc01Div'>")
                sbContent.AppendLine(" <div style='background-color: #CA0505;color: #FFF;padding: 12px;border-radius: 6px;margin-top: 10px;margin-left: 10px;font-size: 2em;'> Hospital Holiday </div>")
                sbContent.AppendLine(" <div style='background-color: #F8AC00; color:white;padding: 3px;border-radius: 6px;margin-top: 10px;margin-left: 10px;font-size: 3em;'> " & HttpUtility.HtmlEncode(sDesc) & " </div>")
                sbContent.AppendLine("    </div>")
                sbContent.AppendLine("    </div>")
            Else
                Dim checkapp As String = ""
                ' When CheckAppointment is "Y", a doctor on leave still has the session's slots
                ' drawn below the leave banner. Otherwise the leave banner replaces the slots.
                checkapp = ConfigurationManager.AppSettings("CheckAppointment")
                ' nDoctorCount is the position of a consulting doctor in dtDocs order. Doctors
                ' without consultation on this date are skipped before counting, so they never
                ' take a place on a page.
                nDoctorCount = 0
                For Each dr In dtDocs
                    If DoctorHaveConsultation(dr.DoCode, dDate, Hospital, dtReason) Then
                        nDoctorCount = nDoctorCount + 1
                        ' Page p with size n shows positions p*n+1 to p*n+n. For example, page 1
                        ' with size 7 shows the 8th to the 14th consulting doctor.
                        If nDoctorCount >= (nCurrentPage * nTokenDisplayCount) + 1 And nDoctorCount < (nCurrentPage * nTokenDisplayCount) + 1 + nTokenDisplayCount Then
                            nColumnsOnPage = IIf((nTotalDoctorCount < nTokenDisplayCount), nTotalDoctorCount, nTokenDisplayCount)
                            ' With fewer consulting doctors than the page size, columns share the
                            ' width by the total count, otherwise by the page size. For example, 3
                            ' doctors with size 7 gives Int(100/3) = 33%, and 10 doctors with size
                            ' 7 gives 14%.
                            sbContent.Append("<div class='divDocOuter' style='width:" & IIf((nTotalDoctorCount < nTokenDisplayCount), Int(100 / nTotalDoctorCount), Int(100 / nTokenDisplayCount)) & "%'>")
                            ' The title and the visible header both show the name and speciality
                            ' in proper case, HTML-encoded. The closing parenthesis is added
                            ' outside the encoding.
                            sbContent.AppendLine("<div title='Dr. " & HttpUtility.HtmlEncode(StrConv((dr.DocName.Trim + " (" + dr.Speciality.Trim), vbProperCase)) & ")' class='DoctorHead' data-doc='" & HttpUtility.HtmlEncode(dr.DoCode) & "'>" & "Dr. " & HttpUtility.HtmlEncode(StrConv((dr.DocName.Trim + " (" + dr.Speciality.Trim), vbProperCase)) & ")" & "</div>")
                            sbContent.AppendLine("    <div class='DocDiv' id='DocDiv" & nDoctorCount & "'>")
                            bShowDoc = False
                            ActiveTokenSlot = 0
                            ' Each token settings row for this doctor is one session, sorted by
                            ' DOC_NAME. Finding at least one sets bShowDoc, which decides whether
                            ' the "No Token Settings" notice appears for this doctor.
                            For Each drSession As DataRow In dtTokenSettings.Select("[DO_CODE]='" & dr.DoCode & "'", "[DOC_NAME]")
                                bShowDoc = True
                                ActiveTokenSlot = ActiveTokenSlot + 1
                                nTokenStartingPoint = 0
                                sbContent.AppendLine("<div class='WCPer green' style='float:left;' title='" & HttpUtility.HtmlEncode(drSession("CSC_DESC").ToString()) & "'>" & HttpUtility.HtmlEncode(drSession("CSC_DESC").ToString()) & "</div>")
                                ' Serial numbering restarts for each session.
                                tokenSerialCount = 1

                                If dtDoctorLeave.Rows.Count > 0 Then
                                    ' Leave is matched on both doctor and session code. Only the
                                    ' first matching row's remarks are kept.
                                    Dim filteredRow = dtDoctorLeave.Select("[DO_CODE]='" & dr.DoCode & "' AND [CS_CODE]='" & drSession("CS_CODE") & "'")
                                    If filteredRow.Count > 0 Then
                                        bDoctorHasLeave = True
                                        sDocRemarks = filteredRow(0)("DOC_REMARKS").ToString()
                                    End If
                                End If

                                ' The leave banner uses a fixed 35px height and no DocDiv class
                                ' when slots are still drawn under it ("Y"). Without the slots, it
                                ' keeps the DocDiv class.
                                If bDoctorHasLeave Then
                                    If checkapp = "Y" Then
                                        sbContent.AppendLine("    <div class='AppNewSlot leavediv WCPer' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:100%;color:Red;font-size:15px;font-weight:bold;height:35px;' id='Doc01Div'>")
                                    Else
                                        sbContent.AppendLine("    <div class='DocDiv AppNewSlot leavediv WCPer' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:100%;color:Red;font-size:15px;font-weight:bold;' id='Doc01Div'>")
                                    End If
                                    sbContent.AppendLine("Doctor on Leave")
                                    sbContent.AppendLine("    </div>")
                                End If

                                ' With CheckAppointment "Y", slots are drawn for a doctor on
                                ' leave. The leave flag still withholds the NewEvent and EditEvent
                                ' classes further down, so those slots cannot be booked or edited
                                ' from this view.
                                If bDoctorHasLeave = False Or checkapp = "Y" Then
                                    ' nTokenStartingPoint is raised before use, so tokens run from
                                    ' 1 to SSN_ADVBOOK inclusive. An SSN_ADVBOOK of 0 draws no
                                    ' slots for the session.
                                    While nTokenStartingPoint < drSession("SSN_ADVBOOK")
                                        nTokenStartingPoint = nTokenStartingPoint + 1
                                        sDesc = ""
                                        ' sDesc is reused here as a DataTable filter. It selects
                                        ' block ranges of this doctor and session whose
                                        ' APN_FROMTOKEN to APN_TOTOKEN range contains the current
                                        ' token.
                                        sDesc = "[AB_DoctorCode]='" & dr.DoCode & "' and "
                                        sDesc = sDesc & " " & nTokenStartingPoint & " >=  [APN_FROMTOKEN] and "
                                        sDesc = sDesc & " " & nTokenStartingPoint & " <= [APN_TOTOKEN] and [AB_SessionCode]='" & drSession("cs_code") & "'"
                                        Dim blockRows = dtAppBlock.Select(sDesc)
                                        ' Only the first matching block row is used. Tokens inside
                                        ' a block are never looked up as appointments or free
                                        ' slots.
                                        If blockRows.Count > 0 Then
                                            ' A block is drawn once, at its last token. Earlier
                                            ' tokens in the range produce no output, which lets
                                            ' the single div stand in for the whole range.
                                            If nTokenStartingPoint = Val((blockRows(0)("APN_TOTOKEN") & "")) Then
                                                ' The span is inclusive. A block from token 3 to 5
                                                ' gives a gap of 2 and a height of 3, so the div is
                                                ' 3 × 25 = 75px tall.
                                                nTokenGap = Val((blockRows(0)("APN_TOTOKEN") & "")) - Val((blockRows(0)("APN_FROMTOKEN") & ""))
                                                nTokenTotalHeight = nTokenGap + 1
                                                tokenAppClass = " data-date='" & dDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'"
                                                tokenAppClass = tokenAppClass + " data-slot='" & nTokenStartingPoint & "'"
                                                tokenAppClass = tokenAppClass + " data-mode='B'"
                                                tokenAppClass = tokenAppClass + " data-app='" & blockRows(0)("APBLK_NO") & "'"
                                                ' The block id combines the date, the token and the
                                                ' doctor's position on the page, without the session
                                                ' code that appointment and free-slot ids include.
                                                tokenAppClass = tokenAppClass + " id='divSlot" + dDate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & nTokenStartingPoint & nDoctorCount & "'"
                                                tokenAppClass = tokenAppClass + " data-token='" & Val((blockRows(0)("APN_FROMTOKEN") & "")) & "'"
                                                tokenAppClass = tokenAppClass + " data-totoken='" & Val((blockRows(0)("APN_TOTOKEN") & "")) & "'"
                                                tokenAppClass = tokenAppClass + " data-session='" & drSession("cs_code") & "'"
                                                tokenAppClass = tokenAppClass + " style='height:" & (nTokenHeight * nTokenTotalHeight) & "px;text-align:center;white-space: normal;word-break: break-word;'"
                                                Dim UnBlockRightAndDate As String
                                                UnBlockRightAndDate = "appblock WCPer "
                                                ' UnBlockEvent, which client script can use for
                                                ' unblocking, needs the Delete right on slot
                                                ' blocking and a date on or after today plus the
                                                ' grace days.
                                                If UserrightforSlotBlocking.Delete Then
                                                    If DateTime.Compare(dDate, DateTime.Today.AddDays(GraceTimeforEditAppCAS)) >= 0 Then
                                                        UnBlockRightAndDate = UnBlockRightAndDate + " UnBlockEvent"
                                                    End If
                                                End If
                                                ' The block text shows the token range and the
                                                ' encoded block remarks, for example "3 - 5 -
                                                ' remarks".
                                                sbContent.AppendLine("<div " + tokenAppClass + " class='" + UnBlockRightAndDate + "'>" + "<span class='AppTime'>" + CStr(Val((blockRows(0)("APN_FROMTOKEN") & ""))) + " - " + CStr(Val((blockRows(0)("APN_TOTOKEN") & ""))) + "</span>" + " - " & HttpUtility.HtmlEncode(blockRows(0)("AB_BlockRemarks").ToString()))
                                                sbContent.AppendLine("</div>")
                                                ' Serial numbering skips the block's full span, so
                                                ' the next row continues after the blocked tokens.
                                                tokenSerialCount = tokenSerialCount + nTokenTotalHeight
                                            End If
                                            tokenAppClass = ""
                                        Else
                                            ' The appointment filter skips cancelled bookings and
                                            ' matches this doctor, session and token. Only the
                                            ' first match is drawn.
                                            sDesc = "[ApBk_DoctorCode]='" & dr.DoCode & "' and  [ApBk_AppCancel]='N' and "
                                            sDesc = sDesc & " [APBK_SESSIONCODE]='" & drSession("cs_code") & "' and "
                                            sDesc = sDesc & " [APBK_APPTOKEN]=" & nTokenStartingPoint & ""
                                            Dim filteredRow = dt.Select(sDesc)
                                            If filteredRow.Count > 0 Then
                                                ' For a booked slot, tokenAppClass first collects
                                                ' the data- attributes. It is reused as the class
                                                ' list after sDesc has taken the attributes at the
                                                ' title line.
                                                tokenAppClass = "data-date='" & dDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'"
                                                tokenAppClass = tokenAppClass + " data-doc='" & drSession("DO_CODE") & "'"
                                                tokenAppClass = tokenAppClass + " data-mode='A'"
                                                tokenAppClass = tokenAppClass + " data-session='" & drSession("cs_code") & "'"
                                                tokenAppClass = tokenAppClass + " id='divSlot" + dDate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & drSession("cs_code") & nTokenStartingPoint & nDoctorCount & "'"
                                                tokenAppClass = tokenAppClass + " data-token='" & nTokenStartingPoint & "'"
                                                tokenAppClass = tokenAppClass + " data-app='" & filteredRow(0)("ApBk_SLNO") & "'"
                                                tokenAppClass = tokenAppClass + " data-tooltip='" & filteredRow(0)("ApBk_SLNO") & "'"
                                                tokenAppClass = tokenAppClass + " data-Lh='" & filteredRow(0)("ApBk_LocalHospitalCode") & "'"
                                                tokenAppClass = tokenAppClass + " id='divSlot" + dDate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & drSession("cs_code") & nTokenStartingPoint & nDoctorCount & "'"
                                                tokenAppClass = tokenAppClass + " data-token='" & nTokenStartingPoint & "'"
                                                ' data-Remarks and data-ptno are written only when
                                                ' the column is not DBNull. A value made only of
                                                ' spaces gives an empty attribute.
                                                If Not IsDBNull(filteredRow(0)("ApBk_AppRemarks")) Then
                                                    If (Len(Trim(filteredRow(0)("ApBk_AppRemarks"))) > 0) Then
                                                        tokenAppClass = tokenAppClass + " data-Remarks='" & HttpUtility.HtmlEncode(filteredRow(0)("ApBk_AppRemarks").ToString()) & "'"
                                                    Else
                                                        tokenAppClass = tokenAppClass + " data-Remarks=''"
                                                    End If
                                                End If
                                                If Not IsDBNull(filteredRow(0)("ApBk_PtNo")) Then
                                                    If (Len(Trim(filteredRow(0)("ApBk_PtNo"))) > 0) Then
                                                        tokenAppClass = tokenAppClass + " data-ptno='" & HttpUtility.HtmlEncode(filteredRow(0)("ApBk_PtNo").ToString()) & "'"
                                                    Else
                                                        tokenAppClass = tokenAppClass + " data-ptno=''"
                                                    End If
                                                End If
                                                ' sDesc becomes the attribute string plus a title
                                                ' attribute that is left open here. The address, the
                                                ' optional approximate time and the remarks are
                                                ' added to it, and the closing quote is added at the
                                                ' sDesc line further down.
                                                sDesc = tokenAppClass + " title='" & nTokenStartingPoint & " - " & HttpUtility.HtmlEncode(filteredRow(0)("ApBk_PtNo").ToString()) & " - " & HttpUtility.HtmlEncode(StrConv((filteredRow(0)("ApBk_PtName") & ""), vbProperCase))
                                                sDesc = sDesc + " " + HttpUtility.HtmlEncode(StrConv(filteredRow(0)("APBK_PTADDRESS").ToString(), vbProperCase)) + ""
                                                ' The approximate time is computed three times for a
                                                ' booked slot, each time from the same session
                                                ' columns: once for the tooltip, once for the
                                                ' visible text and once for data-approxtime.
                                                If IsApproxDurationON = 1 Then
                                                    Dim sessionAvgConsultingTime As Integer = 0
                                                    Dim SessionstartingTime As String = ""
                                                    If Not IsDBNull(drSession("SSN_DURATION")) Then
                                                        sessionAvgConsultingTime = drSession("SSN_DURATION")
                                                    Else
                                                        sessionAvgConsultingTime = 0
                                                    End If
                                                    ' The session start comes from DOD_CON_STARTDT when
                                                    ' present, else from CSN_STIME, and is formatted to
                                                    ' a dd/MM/yyyy hh:mm tt string before being parsed
                                                    ' again.
                                                    If Not IsDBNull(drSession("DOD_CON_STARTDT")) Then
                                                        SessionstartingTime = objGen.GetDateString(drSession("DOD_CON_STARTDT"), "dd/MM/yyyy hh:mm tt")
                                                    ElseIf Not IsDBNull(drSession("CSN_STIME")) Then
                                                        SessionstartingTime = objGen.GetDateString(drSession("CSN_STIME"), "dd/MM/yyyy hh:mm tt")
                                                    End If

                                                    objGen.ConvertToDate(SessionstartingTime, tokenstart, "dd/MM/yyyy hh:mm tt")
                                                    If sessionAvgConsultingTime <> 0 Then
                                                        ' Token k is expected (k-1) durations after the
                                                        ' start. With a start of 09:00, SSN_DURATION 10 and
                                                        ' token 4, the tooltip shows 09:30 AM. A duration of
                                                        ' zero or DBNull adds no time.
                                                        tokenstart = tokenstart.AddMinutes((nTokenStartingPoint - 1) * sessionAvgConsultingTime)
                                                        sDesc = sDesc + "(" + objGen.GetDateString(tokenstart, "hh:mm tt") & ")"
                                                    End If
                                                End If
                                                ' From here tokenAppClass holds the CSS classes of
                                                ' the appointment div, and the data- attributes now
                                                ' live in sDesc.
                                                tokenAppClass = "AppEditSlot app WCPer"
                                                ' ADC_TELECONSULT "Y" marks a tele-consultation
                                                ' twice: with the AppTeleConsult class here and with
                                                ' an icon below.
                                                If (filteredRow(0)("ADC_TELECONSULT") = "Y") Then
                                                    tokenAppClass = tokenAppClass + " AppTeleConsult"
                                                End If
                                                If Not IsDBNull(filteredRow(0)("ApBk_AppRemarks")) Then
                                                    If (Len(Trim(filteredRow(0)("ApBk_AppRemarks"))) > 0) Then
                                                        sDesc = sDesc + " [ " & HttpUtility.HtmlEncode(filteredRow(0)("ApBk_AppRemarks").ToString()) & " ]"
                                                        ' NoButtons is added only for AppType "D"
                                                        ' appointments whose remarks are not blank.
                                                        If (filteredRow(0)("AppType") = "D") Then
                                                            tokenAppClass = tokenAppClass + " NoButtons"
                                                        End If
                                                    End If
                                                End If
                                                ' Closes the title attribute opened above, and
                                                ' leaves a space before the attributes that follow.
                                                sDesc = sDesc + "' "
                                                Dim sbArrival As String = ""
                                                ' Arrival takes precedence over confirmation. An
                                                ' arrived appointment shows only the arrival image,
                                                ' even when it is also confirmed.
                                                If (filteredRow(0)("ApBk_AppArrivalMark") = "Y") Then
                                                    sbArrival = "<img src='img/Arrived.png' border='0'  class='Arrived' />"
                                                    ' An arrived appointment without a patient number
                                                    ' gets NoCancel only. One with a number gets
                                                    ' NoCancel CancelVisit when the user has cancel
                                                    ' rights and the AppType is not "D".
                                                    If IsDBNull(filteredRow(0)("ApBk_PtNo")) Or filteredRow(0)("ApBk_PtNo").ToString().Trim() = "" Then
                                                        tokenAppClass = tokenAppClass + " NoCancel "
                                                    ElseIf (isUserHaveCancelRights = True AndAlso Not filteredRow(0)("AppType") = "D") Then
                                                        tokenAppClass = tokenAppClass + " NoCancel CancelVisit "
                                                    End If
                                                ElseIf (filteredRow(0)("ApBk_AppConfirm") = "Y") Then
                                                    sbArrival = "<img src='img/confirm.png' border='0'  class='Confirmed' />"
                                                End If

                                                ' The follow-up, tele-consult, fee and new-patient
                                                ' icons are independent, so several can appear on
                                                ' one slot.
                                                If (filteredRow(0)("VSC_FOLLOWUP") = "Y") Then
                                                    sbArrival = sbArrival & "<img src='Img/followup.png' border='0'  class='FollowUP'  />"
                                                End If
                                                If (filteredRow(0)("ADC_TELECONSULT") = "Y") Then
                                                    sbArrival = sbArrival & "<img src='Img/Tele-medicine.png' border='0'   class='Teleconsult' />"
                                                End If
                                                'FullRefund.Png 
                                                If (filteredRow(0)("ADC_CONSULTFEE") = "Y") Then
                                                    sbArrival = sbArrival & "<img src='Img/FullRefund.png' border='0'  class='FeeCollected' style='margin-top: 5px;float:left;' />"
                                                End If
                                                ' A missing or blank patient number marks the
                                                ' booking as a new patient, and the add image is
                                                ' shown.
                                                If IsDBNull(filteredRow(0)("ApBk_PtNo")) Or filteredRow(0)("ApBk_PtNo").ToString().Trim() = "" Then
                                                    sbArrival = sbArrival & "<img src='img/add_fd.png' border='0'  class='NewPatient' />"
                                                End If
                                                ' pttype "VI" and "VV" choose different badge
                                                ' images. Other values add no badge.
                                                If Not IsDBNull(filteredRow(0)("pttype")) Then
                                                    If filteredRow(0)("pttype") = "VI" Then
                                                        sbArrival = sbArrival + "<img src='img/vip.png' border='0' style='' class='ImgVIP' />"
                                                    ElseIf filteredRow(0)("pttype") = "VV" Then
                                                        sbArrival = sbArrival + "<img src='img/vvip.png' border='0' style='' class='ImgVVIP' />"
                                                    End If
                                                End If
                                                ' The booking module "WP" adds no badge, "PP" and
                                                ' "MM" each add a labelled badge, and other values
                                                ' add nothing.
                                                If Not IsDBNull(filteredRow(0)("APBK_APPFROMMODULE")) Then
                                                    If filteredRow(0)("APBK_APPFROMMODULE") = "WP" Then
                                                    ElseIf filteredRow(0)("APBK_APPFROMMODULE") = "PP" Then
                                                        sbArrival = sbArrival + " <div title='Appointment from Patient Portal' style='width: 19px;background-color: rgb(253, 108, 5);color: white; float: left; margin-right: 4px;text-shadow:none;'>PP</div>"
                                                    ElseIf filteredRow(0)("APBK_APPFROMMODULE") = "MM" Then
                                                        sbArrival = sbArrival + " <div title='Appointment from Manorama' class='LGShadow' style='width: 19px;background-color:rgb(253, 108, 5);padding: 2px;border-radius: 5px;color: white; float: left; margin-right: 4px;'>MM</div>"
                                                    End If
                                                End If
                                                ' The visible line reads token, then patient number
                                                ' when present, then the proper-cased name. For
                                                ' example: "12 - 1234 : Name".
                                                sbArrival = sbArrival & "<span class='AppTime'>" & nTokenStartingPoint & "</span> - "
                                                If filteredRow(0)("ApBk_PtNo").ToString() <> "" Then
                                                    sbArrival = sbArrival & "<span class='Apptno' style='font-weight:bold;'> " & HttpUtility.HtmlEncode(filteredRow(0)("ApBk_PtNo").ToString()) & "</span> : "
                                                End If
                                                sbArrival = sbArrival & HttpUtility.HtmlEncode(StrConv((filteredRow(0)("ApBk_PtName") & ""), vbProperCase))

                                                ' The address is shown only when fewer than four
                                                ' columns fit on a page, so narrow columns keep to
                                                ' one line of text.
                                                If nDisplayCount < 4 Then
                                                    sbArrival = sbArrival & "<span class='ApAddress'>, " & HttpUtility.HtmlEncode(StrConv(filteredRow(0)("APBK_PTADDRESS").ToString(), vbProperCase)) & "</span>"
                                                End If
                                                ' The same start-plus-duration rule as the tooltip,
                                                ' appended to the visible text when the duration is
                                                ' not zero.
                                                If IsApproxDurationON = 1 Then
                                                    Dim sessionAvgConsultingTime As Integer = 0
                                                    Dim SessionstartingTime As String = ""
                                                    If Not IsDBNull(drSession("SSN_DURATION")) Then
                                                        sessionAvgConsultingTime = drSession("SSN_DURATION")
                                                    Else
                                                        sessionAvgConsultingTime = 0
                                                    End If
                                                    If Not IsDBNull(drSession("DOD_CON_STARTDT")) Then
                                                        SessionstartingTime = objGen.GetDateString(drSession("DOD_CON_STARTDT"), "dd/MM/yyyy hh:mm tt")
                                                    ElseIf Not IsDBNull(drSession("CSN_STIME")) Then
                                                        SessionstartingTime = objGen.GetDateString(drSession("CSN_STIME"), "dd/MM/yyyy hh:mm tt")
                                                    End If

                                                    objGen.ConvertToDate(SessionstartingTime, dtCurrent, "dd/MM/yyyy hh:mm tt")
                                                    If sessionAvgConsultingTime <> 0 Then
                                                        dtCurrent = dtCurrent.AddMinutes((nTokenStartingPoint - 1) * sessionAvgConsultingTime)
                                                        sbArrival = sbArrival + "(" + objGen.GetDateString(dtCurrent, "hh:mm tt") & ")"
                                                    End If
                                                End If
                                                If Not IsDBNull(filteredRow(0)("ApBk_AppRemarks")) Then
                                                    If (Len(Trim(filteredRow(0)("ApBk_AppRemarks"))) > 0) Then
                                                        sbArrival = sbArrival + " [ " & HttpUtility.HtmlEncode(filteredRow(0)("ApBk_AppRemarks").ToString()) & " ]"
                                                    End If
                                                End If

                                                ' Editing needs an arrival mark of exactly "N", the
                                                ' Edit right on appointment entry, no leave for the
                                                ' session, and a date on or after today plus the
                                                ' grace days.
                                                If filteredRow(0)("ApBk_AppArrivalMark") = "N" AndAlso userrightforappentry.Edit And Not bDoctorHasLeave Then
                                                    If DateTime.Compare(dDate, DateTime.Today.AddDays(GraceTimeforEditAppCAS)) >= 0 Then
                                                        tokenAppClass = tokenAppClass + " EditEvent"

                                                        'for editing visit also
                                                        If Not IsDBNull(filteredRow(0)("APBK_PTNO")) Then
                                                            ' NewVisitEdit and NewRegistration are added only
                                                            ' when the date is exactly today plus the grace
                                                            ' days. With zero grace days, that is today. The
                                                            ' choice depends on whether APBK_PTNO is DBNull.
                                                            If Userrightforvisitentry.Edit Then
                                                                If DateTime.Compare(dDate.Date, DateTime.Now.Date.AddDays(GraceTimeforEditAppCAS)) = 0 Then
                                                                    tokenAppClass = tokenAppClass + " NewVisitEdit"
                                                                End If
                                                            End If

                                                        Else
                                                            ' A booking whose patient number is DBNull can lead
                                                            ' to registration, but only for a user with the Add
                                                            ' right on registration.
                                                            If UserrightforRegistration.Add() Then
                                                                If DateTime.Compare(dDate.Date, DateTime.Now.Date.AddDays(GraceTimeforEditAppCAS)) = 0 Then
                                                                    tokenAppClass = tokenAppClass + " NewRegistration"
                                                                End If
                                                            End If
                                                        End If
                                                    End If

                                                End If

                                                ' data-approxtime is written only when both the flag
                                                ' and a non-zero duration are present. Otherwise the
                                                ' div is drawn without it.
                                                If IsApproxDurationON = 1 Then
                                                    Dim sessionAvgConsultingTime As Integer = 0
                                                    Dim SessionstartingTime As String = ""
                                                    If Not IsDBNull(drSession("SSN_DURATION")) Then
                                                        sessionAvgConsultingTime = drSession("SSN_DURATION")
                                                    Else
                                                        sessionAvgConsultingTime = 0
                                                    End If
                                                    If Not IsDBNull(drSession("DOD_CON_STARTDT")) Then
                                                        SessionstartingTime = objGen.GetDateString(drSession("DOD_CON_STARTDT"), "dd/MM/yyyy hh:mm tt")
                                                    ElseIf Not IsDBNull(drSession("CSN_STIME")) Then
                                                        SessionstartingTime = objGen.GetDateString(drSession("CSN_STIME"), "dd/MM/yyyy hh:mm tt")
                                                    End If

                                                    objGen.ConvertToDate(SessionstartingTime, dtTocurrent, "dd/MM/yyyy hh:mm tt")
                                                    If sessionAvgConsultingTime <> 0 Then
                                                        dtTocurrent = dtTocurrent.AddMinutes((nTokenStartingPoint - 1) * sessionAvgConsultingTime)
                                                        ' Tokens below SSN_ADVSTART get the "P" priority
                                                        ' marker inside the div. With SSN_ADVSTART 5, tokens
                                                        ' 1 to 4 are marked.
                                                        If (nTokenStartingPoint < drSession("SSN_ADVSTART")) Then
                                                            sbContent.AppendLine("<div class='" + tokenAppClass + "'  " + sDesc + " data-approxtime='" + objGen.GetDateString(dtTocurrent, "hh:mm tt") & "'>" + sbArrival + "")
                                                            sbContent.AppendLine("<div class='Priority '>P</div>")
                                                            sbContent.AppendLine("</div>")
                                                        Else
                                                            sbContent.AppendLine("<div class='" + tokenAppClass + "'  " + sDesc + " data-approxtime='" + objGen.GetDateString(dtTocurrent, "hh:mm tt") & "'>" + sbArrival + "")
                                                            sbContent.AppendLine("</div>")
                                                        End If
                                                    Else
                                                        ' Zero duration: the same priority rule applies,
                                                        ' without data-approxtime.
                                                        If (nTokenStartingPoint < drSession("SSN_ADVSTART")) Then
                                                            sbContent.AppendLine("<div class='" + tokenAppClass + "'  " + sDesc + ">" + sbArrival + "")
                                                            sbContent.AppendLine("<div class='Priority '>P</div>")
                                                            sbContent.AppendLine("</div>")
                                                        Else
                                                            sbContent.AppendLine("<div class='" + tokenAppClass + "'  " + sDesc + ">" + sbArrival + "")
                                                            sbContent.AppendLine("</div>")
                                                        End If
                                                    End If
                                                Else
                                                    ' Approximate times turned off: the same priority
                                                    ' rule applies.
                                                    If (nTokenStartingPoint < drSession("SSN_ADVSTART")) Then
                                                        sbContent.AppendLine("<div class='" + tokenAppClass + "'  " + sDesc + ">" + sbArrival + "")
                                                        sbContent.AppendLine("<div class='Priority '>P</div>")
                                                        sbContent.AppendLine("</div>")
                                                    Else
                                                        sbContent.AppendLine("<div class='" + tokenAppClass + "'  " + sDesc + ">" + sbArrival + "")
                                                        sbContent.AppendLine("</div>")
                                                    End If
                                                End If

                                                ' A booked slot takes one serial number.
                                                tokenSerialCount = tokenSerialCount + 1
                                            Else
                                                ''add events
                                                tokenAppClass = "data-date='" & dDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + "'"
                                                ' A free slot carries data-mode F, the doctor, the
                                                ' session, the token and its serial number, for
                                                ' client script to use when booking.
                                                tokenAppClass = tokenAppClass + " data-doc='" & drSession("DO_CODE") & "'"
                                                tokenAppClass = tokenAppClass + " data-mode='F'"
                                                tokenAppClass = tokenAppClass + " data-session='" & drSession("cs_code") & "'"
                                                tokenAppClass = tokenAppClass + " id='divSlot" + dDate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & drSession("cs_code") & nTokenStartingPoint & nDoctorCount & "'"

                                                tokenAppClass = tokenAppClass + " data-token='" & nTokenStartingPoint & "'"
                                                ' The serial number follows blocks and bookings. For
                                                ' example, after a block over tokens 1 to 3, the
                                                ' free token 4 gets serial 4.
                                                tokenAppClass = tokenAppClass + " data-SerialNo='" & tokenSerialCount & "'"
                                                Dim AddSlotClass As String = "AppNewSlot gray WCPer "
                                                ' NewEvent needs the Add right on appointment entry,
                                                ' no leave for the session, and a date on or after
                                                ' today plus the grace days.
                                                If userrightforappentry.Add() And bDoctorHasLeave = False Then
                                                    If DateTime.Compare(dDate, DateTime.Today.AddDays(GraceTimeforEditAppCAS)) >= 0 Then
                                                        AddSlotClass = AddSlotClass + " NewEvent"
                                                        ' NewRegistration is added to a free slot only on
                                                        ' the exact date of today plus the grace days, as
                                                        ' with booked slots.
                                                        If UserrightforRegistration.Add Then
                                                            If DateTime.Compare(dDate.Date, DateTime.Now.Date.AddDays(GraceTimeforEditAppCAS)) = 0 Then
                                                                AddSlotClass = AddSlotClass + " NewRegistration"
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                ' For free slots, dateForCAS stays at the session
                                                ' start when the duration is zero, so
                                                ' data-approxtime then shows the start time. The
                                                ' visible span is left out in that case.
                                                If IsApproxDurationON = 1 Then
                                                    Dim sessionAvgConsultingTime As Integer = 0
                                                    Dim SessionstartingTime As String = ""
                                                    If Not IsDBNull(drSession("SSN_DURATION")) Then
                                                        sessionAvgConsultingTime = drSession("SSN_DURATION")
                                                    Else
                                                        sessionAvgConsultingTime = 0
                                                    End If
                                                    If Not IsDBNull(drSession("DOD_CON_STARTDT")) Then
                                                        SessionstartingTime = objGen.GetDateString(drSession("DOD_CON_STARTDT"), "dd/MM/yyyy hh:mm tt")
                                                    ElseIf Not IsDBNull(drSession("CSN_STIME")) Then
                                                        SessionstartingTime = objGen.GetDateString(drSession("CSN_STIME"), "dd/MM/yyyy hh:mm tt")
                                                    End If

                                                    objGen.ConvertToDate(SessionstartingTime, dateForCAS, "dd/MM/yyyy hh:mm tt")
                                                    ' Token 1 gets the session start itself, because the
                                                    ' offset is (1-1) × duration.
                                                    If sessionAvgConsultingTime <> 0 Then
                                                        dateForCAS = dateForCAS.AddMinutes((nTokenStartingPoint - 1) * sessionAvgConsultingTime)
                                                    End If
                                                    ' The same priority marker rule as for booked slots:
                                                    ' tokens below SSN_ADVSTART get "P".
                                                    If (nTokenStartingPoint < drSession("SSN_ADVSTART")) Then
                                                        sbContent.AppendLine("<div class='" + AddSlotClass + "'  " + tokenAppClass + " data-approxtime='" + objGen.GetDateString(dateForCAS, "hh:mm tt") & "'>" & nTokenStartingPoint & "")
                                                        sbContent.AppendLine("<div class='Priority '>P</div>")
                                                    Else
                                                        sbContent.AppendLine("<div class='" + AddSlotClass + "'  " + tokenAppClass + " data-approxtime='" + objGen.GetDateString(dateForCAS, "hh:mm tt") & "'>" & nTokenStartingPoint & "")
                                                    End If
                                                    ' The grey approximate time is shown inside the slot
                                                    ' only when the duration is not zero.
                                                    If sessionAvgConsultingTime <> 0 Then
                                                        sbContent.AppendLine("<span class='spnApproxTimeCAS' style='color:#DCD2D2;'>(" + objGen.GetDateString(dateForCAS, "hh:mm tt") + ")</span>")
                                                    End If
                                                Else
                                                    ' Approximate times turned off: the div shows only
                                                    ' the token number and the priority marker.
                                                    If (nTokenStartingPoint < drSession("SSN_ADVSTART")) Then
                                                        sbContent.AppendLine("<div class='" + AddSlotClass + "'  " + tokenAppClass + ">" & nTokenStartingPoint & "")
                                                        sbContent.AppendLine("<div class='Priority '>P</div>")
                                                    Else
                                                        sbContent.AppendLine("<div class='" + AddSlotClass + "'  " + tokenAppClass + ">" & nTokenStartingPoint & "")
                                                    End If
                                                End If
                                                ' The serial number is drawn at the left of the free
                                                ' slot, and the token number sits beside it.
                                                sbContent.AppendLine("<span style='float:left;color:#DCD2D2;'>" & tokenSerialCount & "</span>")
                                                sbContent.AppendLine("</div>")
                                                ' A free slot takes one serial number, like a
                                                ' booking.
                                                tokenSerialCount = tokenSerialCount + 1
                                            End If
                                        End If
                                    End While
                                End If
                                ' The leave flag is only ever set to True above, so it is cleared
                                ' after each session. Without this reset, a leave in one session
                                ' would hide or lock the slots of every later session and doctor.
                                bDoctorHasLeave = False
                            Next
                            ' A fixed 35px spacer ends the doctor's column after the last session.
                            sbContent.AppendLine("<div class='WCPer' style='height:35px;float:left;'>&nbsp;</div>")
                            ' A doctor with no token settings rows gets a notice in place of
                            ' sessions.
                            If bShowDoc = False Then
                                sbContent.AppendLine("    <div class='DocDiv' style='text-align: center;width: 100%;height: 467px;background-color: rgba(250, 248, 207, 0.619608);white-space: normal;padding: 8px;' id='Doc01Div'>")
                                sbContent.AppendLine("No Token Settings found for this Doctor.")
                                sbContent.AppendLine("    </div>")
                            End If
                            ' Cleared after each doctor, so bShowDoc is always False once the loop
                            ' ends.
                            bShowDoc = False
                            sbContent.AppendLine("    </div>")
                            sbContent.AppendLine("</div>")
                        End If
                    End If
                Next
                ' With a specific doctor filter, an empty doctor list gets the "No Token Settings"
                ' notice. Because bShowDoc is already False here, the test depends only on the
                ' list count.
                If sDoctors <> "-1" Then 'if all doctor filter is selected , only the condition for not having a doctor will be changed as given below
                    If dtDocs.Count = 0 AndAlso bShowDoc = False Then
                        sbContent.AppendLine("    <div class='DocDiv' style='text-align: center;width: 100%;height: 467px;background-color: rgba(250, 248, 207, 0.619608);white-space: normal;padding: 8px;' id='Doc01Div'>")
                        sbContent.AppendLine("No Token Settings found for this Doctor.")
                        sbContent.AppendLine("    </div>")
                    End If
                End If

            End If
            ' The appointment summary is built from the same day's appointment table and is added
            ' even on a holiday.
            sbContent.AppendLine(FillAppSummary(dt, dDate, dDate, sDoctors))
            ' The hidden inputs give client script the zero-based current page, the last page
            ' index and the view date, which it needs for paging and later requests.
            sbContent.AppendLine("<input type='hidden' id='txtCurPage' value='" & nCurrentPage & "'/>")
            ' The stored value is the last zero-based page index, Ceiling(total / page size) - 1.
            ' For example, 10 doctors with size 7 gives Ceiling(1.43) - 1 = 1, and no consulting
            ' doctors gives -1.
            sbContent.AppendLine("<input type='hidden' id='txtPageCount' value='" & ((Math.Ceiling(nTotalDoctorCount / nDisplayCount)) - 1) & "'/>")
            ' The date is formatted with the invariant culture, so client script always receives
            ' dd/MM/yyyy whatever the server's culture.
            sbContent.AppendLine("<input type='hidden' id='txtCurDate' value='" & (dDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)) & "'/>")
            sbContent.AppendLine("</div>")
            ' The page is written only at the end. A failure part way through therefore writes
            ' none of it, and the Catch logs it and writes a failure text.
            Response.Write(sbContent.ToString())

        Catch ex As Exception
            ' Errors are logged, and the caller receives a failure text in place of the view.
            objGen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " & ex.Message + " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Response.Write("Failed to Display Appointment Slots.")

        End Try
    End Sub


End Class
