#Region "Imports"

Imports System
Imports System.Data
Imports System.Security
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.IO
Imports System.Configuration
Imports System.Runtime.CompilerServices
Imports System.Math
Imports System.Globalization
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.Services
Imports System.Web.Script
Imports System.Web.Script.Serialization
Imports System.Text
Imports System.Net.Mail
Imports System.Collections.Generic
Imports System.Web.SessionState

#End Region

#Region "Class Declarations"

Partial Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#End Region

#Region "  Dates "

    ''' <summary>
    ''' Builds and writes to the response the HTML for a seven-day token grid for the given doctor
    ''' code. It starts from a parsed start date shifted by the page number, and renders one column
    ''' per day. Each doctor session row in the token settings becomes a run of numbered token
    ''' slots. The method first loads the user's rights and the whole week's holidays,
    ''' non-consulting days, token settings, appointments and slot blocks. For each day and token it
    ''' then classifies the slot as blocked, booked or free, and picks CSS classes that the client
    ''' script uses for editing. It closes the grid with the summary from FillAppSummary and hidden
    ''' paging inputs. The HTML builds up in a StringBuilder and is written only after every step
    ''' succeeds, so a failure writes only a short message.
    ''' </summary>
    Private Sub AppToken_WeekView(ByVal Hospital As String, ByVal sDate As String, ByVal sDoctors As String, Optional ByVal nCurrentPage As Integer = 0)
        Dim objGen As New GenFunction
        Dim sContent As New Text.StringBuilder
        Dim bDocConsult As Boolean
        Dim objSchedule As New Cylaza.Mediware.CAS.Domain.ScheduleBLL
        Dim objAppointmentBLL As AppointmentBLL
        Dim dtAppointment As New DataTable
        Dim objAppBlkBLL As AppBlockBLL
        Dim dtAppBlocking As DataTable
        Dim dtNonConsultingDays As DataTable
        Dim dtHospitalHolidays As DataTable
        Dim dtTokenSettings As New DataTable
        ' The day loop runs from 0 to nDays inclusive, so 6 here gives seven day columns, and the
        ' week range for data queries is dCurrDate to dCurrDate plus 6.
        Dim nDays As Integer = 6 ' Number of days to be displayed
        Dim lstDoctors As List(Of DoctorDto)
        Dim sCurrentTime As String
        Dim dCurrDate As Date
        Dim dCurrTime As Date
        Dim dAppDate As Date
        Dim nTokenGrandTotal As Integer = 0
        Dim sAppData As String = ""
        Dim nTotalSession As Integer = 0
        Dim nAppRowSpan As Integer
        ' Pixel height of one token row, multiplied by the number of tokens a block covers so that
        ' a merged block div lines up with the single-token divs beside it.
        Dim nTokenHeight As Integer = 25
        Dim nCurrentHour As Long = 0
        Dim nRowSpan As Long = 0
        Dim sAppContent As String = ""
        Dim sAppBlkContent As String = ""
        Dim sDivClass As String
        Dim sImages As String
        Dim sAppText As String = ""
        Dim nPCount As Integer = 0
        Dim bLeaveavailable As Boolean = False
        Dim bHospHoliday As Boolean = False
        Dim sLeaveText As String = ""
        Dim sAppNo As String = ""
        Dim objRightsBLL As UserProfileBLL
        Dim objEdit As New Cylaza.Mediware.CAS.Core.UserRightsDto
        Dim objSlotBlock As New Cylaza.Mediware.CAS.Core.UserRightsDto()
        Dim objRegClk As New Cylaza.Mediware.CAS.Core.UserRightsDto()
        Dim objVisitEntryClk As New Cylaza.Mediware.CAS.Core.UserRightsDto()
        Dim nDocApCounter As Integer = 0
        Dim nAppDuration As Integer
        Dim nGrace As Integer

        Dim nDocId As Integer = 0
        Dim nGraceConfig As Integer = 0

        ' Grace days taken from app settings decide how many days ahead of today editing, booking
        ' and unblocking begin. Grace 0 allows today, and grace 1 allows tomorrow onward.
        nGraceConfig = ConfigurationManager.AppSettings("AppointmentGraceTimeforCAS")
        If IsNothing(nGraceConfig) Then nGraceConfig = 0
        ' A negative setting is clamped to 0, so actions are never allowed on past days.
        If nGraceConfig < 0 Then nGraceConfig = 0
        nGrace = nGraceConfig

        Try
            objEdit = New UserRightsDto()
            objRightsBLL = New UserProfileBLL()
            ' Each rights object exposes Add, Edit and Delete flags. Later class choices read
            ' them: entry Add and Edit for booking and editing, slot-blocking Delete for
            ' unblocking, registration Add, and visit-entry Edit.
            objEdit = objRightsBLL.GetUserRights(Session("UserCode"), "WP", "APPOINTMENT ENTRY", Hospital)
            objSlotBlock = objRightsBLL.GetUserRights(Session("UserCode"), "WP", "APPOINTMENT SLOT BLOCKING", Hospital)
            objRegClk = objRightsBLL.GetUserRights(Session("UserCode"), "WP", "NEW REGISTRATION", Hospital)
            objVisitEntryClk = objRightsBLL.GetUserRights(Session("UserCode"), "WP", "VISIT ENTRY", Hospital)
            Dim CancelVisit As Boolean = False

            ' Any positive count of the cancel-visit permission turns on the CancelVisit class for
            ' arrived appointments that have a patient number.
            Dim cancelrights As Integer = New LabResultBLL().GetUserRightsCount(Hospital, Session("UserCode"), Session("UserName"), "OP", "S", "ALLOW_CANCEL_VISIT")
            If cancelrights > 0 Then
                CancelVisit = True
            End If

            ' An empty date, or one that does not parse as dd/MM/yyyy, falls back to today, so the
            ' grid always has a valid starting day.
            If sDate = "" Then
                dCurrDate = Date.Today
            Else
                If objGen.ConvertToDate(sDate, dCurrDate, "dd/MM/yyyy") = False Then
                    dCurrDate = Date.Today
                End If
            End If

            Dim bShowDuration As Integer = 0
            ' A value of 1 turns on the approximate-time display for booked and free slots. Any
            ' other number leaves it off.
            bShowDuration = ConfigurationManager.AppSettings("ShowApproximateDurationInCAS")

            If IsNothing(bShowDuration) Then
                bShowDuration = 0
            End If

            ' Each page moves the start by nDays + 1 days, which is one full week. For example,
            ' page 2 starts 14 days after the parsed date and page -1 starts 7 days before it.
            dCurrDate = dCurrDate.AddDays(nCurrentPage * (nDays + 1))

            ' From here the session hospital code replaces the argument, so every data query below
            ' uses the session value. The rights lookups above used the value that was passed in.
            Hospital = Session("HoCode")
            objAppointmentBLL = New AppointmentBLL()

            Dim Blocktext As String = ""

            ' Holidays, non-consulting days, token settings, appointments and blocks are each
            ' fetched once for the whole week and then filtered in memory per day and token with
            ' DataTable.Select.
            dtHospitalHolidays = objAppointmentBLL.GetHospitalHolidays(Hospital)
            dtNonConsultingDays = objAppointmentBLL.GetNonConsultingDays(sDoctors, Hospital)
            dtTokenSettings = objAppointmentBLL.GetDocTokenSettings(sDoctors, Hospital, "")

            dtAppointment = objAppointmentBLL.GetAppointmentAsDt(sDoctors, dCurrDate, dCurrDate.AddDays(nDays), Session("HoCode"))

            objAppBlkBLL = New AppBlockBLL()
            dtAppBlocking = objAppBlkBLL.GetAppSlotBlockingForDoctor(Hospital, sDoctors, dCurrDate, dCurrDate.AddDays(nDays))

            sContent.Append("<div style='width:100%; overflow:auto'>")

            Dim bAvailable As Boolean = False
            Dim dtDoctorLeave As DataTable
            For nDCount As Integer = 0 To nDays
                nTotalSession = 1
                bDocConsult = False
                ' Doctor leave is fetched per day inside the loop, unlike the other tables, and is
                ' matched below against each session code.
                dtDoctorLeave = New AppointmentBLL().GetDoctorsLeaveFortheDay(sDoctors, dCurrDate.AddDays(nDCount), Session("HoCode"))

                ' Each day column gets an equal integer share of the width. With seven days that
                ' is Int(100 / 7), which gives 14%.
                sContent.Append("<div class='divDocOuter' style='width:" & Int(100 / (nDays + 1)) & "%'>")
                sContent.AppendLine("<div  class='DoctorHead'>" & dCurrDate.AddDays(nDCount).ToString("dddd, dd MMM yyyy", CultureInfo.InvariantCulture) & "</div>")

                If Not IsNothing(dtHospitalHolidays) Then
                    If dtHospitalHolidays.Rows.Count > 0 Then
                        ' A holiday row for the day sets the flag and keeps its description. When
                        ' the holiday table is empty or Nothing, the flag keeps its value from
                        ' earlier days.
                        Dim dr As DataRow() = dtHospitalHolidays.Select("[HOD_DATE]='" & dCurrDate.AddDays(nDCount) & "'")
                        If dr.Count > 0 Then
                            bHospHoliday = True
                            sLeaveText = If(Not IsDBNull(dr(0)("HOC_DESC")), dr(0)("HOC_DESC"), "")
                        Else
                            bHospHoliday = False
                        End If
                    End If
                End If

                ' A holiday day shows only the holiday banner with no token slots. Its two closing
                ' divs close both DocDiv and the outer day column before Continue For moves to the
                ' next day.
                If bHospHoliday = True Then
                    sContent.AppendLine("    <div class='DocDiv' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:87%;' id='Doc01Div'>")
                    sContent.AppendLine(" <div style='background-color: #CA0505;color: #FFF;padding: 12px;border-radius: 6px;margin-top: 10px;margin-left: 10px;font-size: 1.4em;padding-left: 7px;'> Hospital Holiday </div>")
                    sContent.AppendLine(" <div style='background-color: #F8AC00; color:white;padding: 3px;border-radius: 6px;margin-top: 10px;margin-left: 10px;font-size: 1.4em;'> " & HttpUtility.HtmlEncode(sLeaveText) & " </div>")
                    sContent.AppendLine("    </div>")
                    sContent.AppendLine("    </div>")
                    Continue For
                Else

                    sContent.AppendLine("    <div class='DocDiv' id='DocDiv" & nDCount + 1 & "'>")

                    ' Every token settings row is treated as one consulting session. The
                    ' consultation check takes the same arguments for every row, so on a given day
                    ' it either admits all sessions or none.
                    For Each dr As DataRow In dtTokenSettings.Select()
                        If DoctorHaveConsultation(sDoctors, dCurrDate.AddDays(nDCount), Hospital, dtNonConsultingDays) = True Then
                            ' Once any session renders, the "No Token Settings found" message at
                            ' the end of the day is suppressed.
                            bDocConsult = True
                            Dim sCheckAppontment As String = ""

                            sCheckAppontment = System.Configuration.ConfigurationManager.AppSettings("CheckAppointment")

                            nPCount = 0
                            ' The session header is emitted before the leave check, so a session
                            ' on leave still shows its name above the leave banner.
                            sContent.AppendLine("<div class='WCPer green' style='float:left;' title='" & HttpUtility.HtmlEncode(dr("CSC_DESC") & "") & "'>" & HttpUtility.HtmlEncode(dr("CSC_DESC") & "") & "</div>")
                            nTotalSession = 1
                            If dtDoctorLeave.Rows.Count > 0 Then
                                ' Leave applies per session: a leave row must match both the
                                ' doctor code and this session's CS_CODE to mark the session as on
                                ' leave.
                                Dim dr1 As DataRow() = dtDoctorLeave.Select("[DO_CODE]='" & sDoctors & "' AND [CS_CODE]='" & dr("CS_CODE") & "'")
                                If dr1.Count > 0 Then
                                    bLeaveavailable = True
                                    sLeaveText = dr1(0)("DOC_REMARKS").ToString
                                End If
                            End If
                            If bLeaveavailable = True Then
                                ' With CheckAppointment set to "Y", the leave banner is drawn
                                ' without the DocDiv class and the slots still render underneath.
                                ' Otherwise the banner replaces the session's slots.
                                If sCheckAppontment = "Y" Then
                                    sContent.AppendLine("    <div class='AppNewSlot leavediv WCPer' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:97%;color:red;font-size:15px;font-weight:bold;' id='Doc01Div'>")
                                Else
                                    sContent.AppendLine("    <div class='DocDiv AppNewSlot leavediv WCPer' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:97%;color:black;font-size:15px;font-weight:bold;height:35px;' id='Doc01Div'>")
                                End If
                                sContent.AppendLine("Doctor on Leave")
                                sContent.AppendLine("    </div>")
                            End If
                            ' Slots render when there is no leave or when CheckAppointment is "Y".
                            ' In the latter case the leave flag still keeps booking and editing
                            ' classes off the slots.
                            If bLeaveavailable = False Or sCheckAppontment = "Y" Then
                                ' Tokens run from 1 to SSN_ADVBOOK because the counter is
                                ' increased before use. For example, SSN_ADVBOOK 20 yields tokens
                                ' 1 through 20 for this session.
                                While nPCount < dr("SSN_ADVBOOK")
                                    sAppContent = ""
                                    nPCount += 1
                                    ' The block filter matches the day's date string, the doctor,
                                    ' the session, and a token range with APN_FROMTOKEN ≤ token ≤
                                    ' APN_TOTOKEN. Any token inside a block therefore never
                                    ' reaches the appointment lookup.
                                    sAppContent = "[DATESTRING]='" & dCurrDate.AddDays(nDCount).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "' and [AB_DoctorCode]='" & dr("DO_CODE") & "' and "
                                    sAppContent += " " & nPCount & " >=  [APN_FROMTOKEN] and "
                                    sAppContent += " " & nPCount & " <= [APN_TOTOKEN] and [AB_SessionCode]='" & dr("cs_code") & "'"

                                    Dim drAppBlkData() As DataRow
                                    drAppBlkData = dtAppBlocking.Select(sAppContent)
                                    If drAppBlkData.Count > 0 Then
                                        ' A block is drawn once, at its last token. For a block
                                        ' covering tokens 3 to 5, tokens 3 and 4 emit nothing, and
                                        ' token 5 emits one div with a span of 3 and a height of
                                        ' 75px.
                                        If nPCount = Val(drAppBlkData(0)("APN_TOTOKEN") & "") Then

                                            Dim nSpan As Integer = Val(drAppBlkData(0)("APN_TOTOKEN") & "") - Val(drAppBlkData(0)("APN_FROMTOKEN") & "")
                                            nAppRowSpan = nSpan + 1
                                            sAppBlkContent = " data-date='" & dCurrDate.AddDays(nDCount).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'"
                                            sAppBlkContent &= " data-slot='" & nPCount & "'"
                                            ' Mode B, together with the block number and the from
                                            ' and to tokens, gives the client what it needs to
                                            ' identify the block when unblocking.
                                            sAppBlkContent = sAppBlkContent & " data-mode='B'"
                                            sAppBlkContent = sAppBlkContent & " data-app='" & drAppBlkData(0)("APBLK_NO") & "'"
                                            sAppBlkContent = sAppBlkContent & " id='divSlot" & dCurrDate.AddDays(nDCount).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & nPCount & "'"
                                            sAppBlkContent = sAppBlkContent & " data-token='" & Val(drAppBlkData(0)("APN_FROMTOKEN") & "") & "'"
                                            sAppBlkContent = sAppBlkContent & " data-totoken='" & Val(drAppBlkData(0)("APN_TOTOKEN") & "") & "'"
                                            sAppBlkContent = sAppBlkContent & " data-session='" & dr("cs_code") & "'"

                                            sAppBlkContent = sAppBlkContent & " style='height:" & (nTokenHeight * nAppRowSpan) & "px;text-align:center;white-space: normal;word-break: break-word;'"

                                            Blocktext = "appblock WCPer "

                                            If objSlotBlock.Delete = True Then
                                                ' The unblock class is added only when the user has
                                                ' delete rights on slot blocking and the day is on
                                                ' or after today plus the grace days.
                                                If dCurrDate.AddDays(nDCount) >= Date.Today.AddDays(nGrace) Then
                                                    Blocktext = Blocktext + " UnBlockEvent"
                                                End If
                                            End If

                                            sContent.AppendLine("<div " & sAppBlkContent & " class='" & Blocktext & "'>" & "<span class='AppTime'>" & Val(drAppBlkData(0)("APN_FROMTOKEN") & "") & " - " & Val(drAppBlkData(0)("APN_TOTOKEN") & "") & "</span> - " & HttpUtility.HtmlEncode(drAppBlkData(0)("AB_BlockRemarks") & ""))

                                            sContent.AppendLine("</div>")
                                            ' The running counter moves forward by the whole span
                                            ' of the block, so free slots after the block keep
                                            ' counting from the right position.
                                            nTotalSession += nAppRowSpan
                                        End If
                                        sAppBlkContent = ""
                                    Else
                                        ' The appointment filter requires an exact token match,
                                        ' the same date, doctor and session, and a cancel flag of
                                        ' 'N', so cancelled bookings leave the token free.
                                        sAppContent = "[ApBk_CAppDate]='" & dCurrDate.AddDays(nDCount).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "' and [ApBk_DoctorCode]='" & dr("DO_CODE") & "' and  [ApBk_AppCancel]='N' and "
                                        sAppContent = sAppContent & " [APBK_SESSIONCODE]='" & dr("cs_code") & "' and [APBK_APPTOKEN]=" & nPCount
                                        Dim drAppData() As DataRow
                                        drAppData = dtAppointment.Select(sAppContent)
                                        If drAppData.Count > 0 Then
                                            ' Mode A marks a booked slot. Its attributes carry the
                                            ' booking serial number, the local hospital code and
                                            ' the token so that the client can open that
                                            ' appointment.
                                            sAppData = "data-date='" & dCurrDate.AddDays(nDCount).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'"
                                            sAppData = sAppData & " data-doc='" & dr("DO_CODE") & "'"
                                            sAppData = sAppData & " data-mode='A'"
                                            sAppData = sAppData & " data-session='" & dr("cs_code") & "'"
                                            sAppData = sAppData & " id='divSlot" & dCurrDate.AddDays(nDCount).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & dr("cs_code") & nPCount & nDCount & "'"
                                            sAppData = sAppData & " data-token='" & nPCount & "'"
                                            sAppData = sAppData & " data-app='" & drAppData(0)("ApBk_SLNO") & "'"
                                            sAppData = sAppData & " data-tooltip='" & drAppData(0)("ApBk_SLNO") & "'"
                                            sAppData = sAppData & " data-Lh='" & drAppData(0)("ApBk_LocalHospitalCode") & "'"
                                            sAppData = sAppData & " id='divSlot" & dCurrDate.AddDays(nDCount).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & dr("cs_code") & nPCount & nDCount & "'"
                                            sAppData = sAppData & " data-token='" & nPCount & "'"
                                            ' The remarks and patient-number attributes are added
                                            ' only when the column is not null. A blank value
                                            ' becomes an empty attribute.
                                            If Not IsDBNull(drAppData(0)("ApBk_AppRemarks")) Then
                                                If Len(Trim(drAppData(0)("ApBk_AppRemarks"))) > 0 Then
                                                    sAppData = sAppData & " data-Remarks='" & HttpUtility.HtmlEncode(drAppData(0)("ApBk_AppRemarks") & "") & "'"
                                                Else
                                                    sAppData = sAppData & " data-Remarks=''"
                                                End If
                                            End If
                                            If Not IsDBNull(drAppData(0)("ApBk_PtNo")) Then
                                                If Len(Trim(drAppData(0)("ApBk_PtNo"))) > 0 Then
                                                    sAppData = sAppData & " data-ptno='" & drAppData(0)("ApBk_PtNo") & "'"
                                                Else
                                                    sAppData = sAppData & " data-ptno=''"
                                                End If
                                            End If

                                            ' The title attribute opens here with the token and
                                            ' the proper-cased patient name. The optional time and
                                            ' remarks are added after it, and the closing quote is
                                            ' added further down.
                                            sAppData = sAppData & " title='" & nPCount & " - " & HttpUtility.HtmlEncode(StrConv(drAppData(0)("ApBk_PtName") & "", VbStrConv.ProperCase))

                                            ' The approximate time is the session start plus
                                            ' (token − 1) times the session duration. For example,
                                            ' a 09:00 start with 10-minute tokens gives token 4
                                            ' the time 09:30 AM. The consultation start date is
                                            ' preferred over the session start time.
                                            If bShowDuration = 1 Then

                                                Dim ndur As Integer = 0
                                                Dim sdt As String = ""

                                                If Not IsDBNull(dr("SSN_DURATION")) Then
                                                    ndur = dr("SSN_DURATION")
                                                Else
                                                    ndur = 0
                                                End If

                                                If Not IsDBNull(dr("DOD_CON_STARTDT")) Then
                                                    sdt = objGen.GetDateString(dr("DOD_CON_STARTDT"), "dd/MM/yyyy hh:mm tt")
                                                ElseIf Not IsDBNull(dr("CSN_STIME")) Then
                                                    sdt = objGen.GetDateString(dr("CSN_STIME"), "dd/MM/yyyy hh:mm tt")
                                                End If

                                                objGen.ConvertToDate(sdt, dCurrTime, "dd/MM/yyyy hh:mm tt")

                                                ' A zero or null duration adds no time, because
                                                ' every token would then show the same start time.
                                                If Not ndur = 0 Then
                                                    dCurrTime = dCurrTime.AddMinutes((nPCount - 1) * ndur)
                                                    sAppData = sAppData & "(" & objGen.GetDateString(dCurrTime, "hh:mm tt") & ")"
                                                End If


                                            End If

                                            ' Booked slots always get the edit-slot classes. The
                                            ' teleconsult class is added when the appointment's
                                            ' teleconsult flag is "Y".
                                            Blocktext = "AppEditSlot app WCPer"
                                            If drAppData(0)("ADC_TELECONSULT") = "Y" Then
                                                Blocktext += " AppTeleConsult"
                                            End If

                                            If Not IsDBNull(drAppData(0)("ApBk_AppRemarks")) AndAlso Len(Trim(drAppData(0)("ApBk_AppRemarks"))) > 0 Then
                                                sAppData &= " [ " & HttpUtility.HtmlEncode(drAppData(0)("ApBk_AppRemarks") & "") & " ]"

                                                ' Remarks that contain "D-Visit" add NoButtons,
                                                ' which the client can use to hide the slot's action
                                                ' buttons.
                                                If InStr(drAppData(0)("ApBk_AppRemarks"), "D-Visit") <> 0 Then
                                                    Blocktext = Blocktext + " NoButtons"
                                                End If
                                            End If

                                            sAppData = sAppData & "' "

                                            sAppText = ""
                                            sImages = ""
                                            ' Arrival takes priority over confirmation, so an
                                            ' arrived appointment never shows the confirmed icon.
                                            ' An arrival with no patient number cannot be
                                            ' cancelled.
                                            If drAppData(0)("ApBk_AppArrivalMark") = "Y" Then
                                                sImages = "<img src='img/Arrived.png' border='0'  class='Arrived' />"

                                                If IsDBNull(drAppData(0)("ApBk_PtNo")) = True Or drAppData(0)("ApBk_PtNo").ToString.Trim = "" Then

                                                    Blocktext = Blocktext + " NoCancel "
                                                Else

                                                    ' For an arrived patient who has a number, the
                                                    ' cancel-visit class is added only when the user
                                                    ' holds the cancel right and the appointment type is
                                                    ' not "D".
                                                    If CancelVisit AndAlso Not drAppData(0)("AppType") = "D" Then
                                                        Blocktext = Blocktext + " NoCancel CancelVisit "
                                                    End If
                                                End If
                                            ElseIf drAppData(0)("ApBk_AppConfirm") = "Y" Then
                                                sImages = "<img src='img/confirm.png' border='0'  class='Confirmed' />"
                                            End If
                                            ' The follow-up, teleconsult, new-patient, VIP and
                                            ' source icons are appended after the status icon, and
                                            ' their order here decides the order on screen.
                                            If drAppData(0)("VSC_FOLLOWUP") = "Y" Then
                                                sImages = sImages & "<img src='Img/followup.png' border='0'  class='FollowUP' />"
                                            End If
                                            If drAppData(0)("ADC_TELECONSULT") = "Y" Then
                                                sImages = sImages & "<img src='Img/Tele-medicine.png' border='0'   class='Teleconsult' />"
                                            End If

                                            ' A null or blank patient number marks the booking as
                                            ' a patient who has not yet registered.
                                            If IsDBNull(drAppData(0)("ApBk_PtNo")) = True Or drAppData(0)("ApBk_PtNo").ToString.Trim = "" Then
                                                sImages = sImages & "<img src='img/add_fd.png' border='0'  class='NewPatient' />"
                                            End If

                                            If Not IsDBNull(drAppData(0)("pttype")) Then

                                                If drAppData(0)("pttype") = "VI" Then
                                                    sImages = sImages & "<img src='img/vip.png' border='0' style='' class='ImgVIP' />"
                                                ElseIf drAppData(0)("pttype") = "VV" Then
                                                    sImages = sImages & "<img src='img/vvip.png' border='0' style='' class='ImgVVIP' />"
                                                End If

                                            End If
                                            ' The badge shows where the booking came from. WP adds
                                            ' nothing, and PP or MM adds a small labelled badge.
                                            If Not IsDBNull(drAppData(0)("APBK_APPFROMMODULE")) Then

                                                If drAppData(0)("APBK_APPFROMMODULE") = "WP" Then

                                                ElseIf drAppData(0)("APBK_APPFROMMODULE") = "PP" Then
                                                    sImages = sImages & " <div title='Appointment from Patient Portal' style='width: 19px;background-color: rgb(253, 108, 5);color: white; float: left; margin-right: 4px;text-shadow:none;'>PP</div>"
                                                ElseIf drAppData(0)("APBK_APPFROMMODULE") = "MM" Then
                                                    sImages = sImages & " <div title='Appointment from Manorama' class='LGShadow' style='width: 19px;background-color:rgb(253, 108, 5);padding: 2px;border-radius: 5px;color: white; float: left; margin-right: 4px;'>MM</div>"
                                                End If

                                            End If


                                            ' The visible text is the token number, then the
                                            ' proper-cased name, then the optional approximate
                                            ' time and the bracketed remarks, built the same way
                                            ' as the title attribute.
                                            sAppText = sAppText & "<span class='AppTime'>" & nPCount & "</span> - "
                                            sAppText = sAppText & HttpUtility.HtmlEncode(StrConv(drAppData(0)("ApBk_PtName") & "", VbStrConv.ProperCase))

                                            If bShowDuration = 1 Then
                                                Dim ndur As Integer = 0
                                                Dim sdt As String = ""

                                                If Not IsDBNull(dr("SSN_DURATION")) Then
                                                    ndur = dr("SSN_DURATION")
                                                Else
                                                    ndur = 0
                                                End If

                                                If Not IsDBNull(dr("DOD_CON_STARTDT")) Then
                                                    sdt = objGen.GetDateString(dr("DOD_CON_STARTDT"), "dd/MM/yyyy hh:mm tt")
                                                ElseIf Not IsDBNull(dr("CSN_STIME")) Then
                                                    sdt = objGen.GetDateString(dr("CSN_STIME"), "dd/MM/yyyy hh:mm tt")
                                                End If

                                                objGen.ConvertToDate(sdt, dCurrTime, "dd/MM/yyyy hh:mm tt")



                                                If Not ndur = 0 Then
                                                    dCurrTime = dCurrTime.AddMinutes((nPCount - 1) * ndur)

                                                    sAppText = sAppText & "(" & objGen.GetDateString(dCurrTime, "hh:mm tt") & ")"
                                                End If

                                            End If

                                            If Not IsDBNull(drAppData(0)("ApBk_AppRemarks")) AndAlso Len(Trim(drAppData(0)("ApBk_AppRemarks"))) > 0 Then
                                                sAppText = sAppText & " [ " & HttpUtility.HtmlEncode(drAppData(0)("ApBk_AppRemarks") & "") & " ]"
                                            End If
                                            ' Editing is offered only for bookings that have not
                                            ' arrived, when the user has edit rights, the session
                                            ' is not on leave, and the day is on or after today
                                            ' plus the grace days.
                                            If drAppData(0)("ApBk_AppArrivalMark") = "N" AndAlso (objEdit.Edit And bLeaveavailable = False) Then
                                                If dCurrDate.AddDays(nDCount) >= Date.Today.AddDays(nGrace) Then
                                                    Blocktext = Blocktext + " EditEvent"
                                                    ' Only a DBNull patient number leads to the
                                                    ' registration branch. A non-null number, even a
                                                    ' blank one, goes through the visit-entry check
                                                    ' instead.
                                                    If Not IsDBNull(drAppData(0)("APBK_PTNO")) Then
                                                        If objVisitEntryClk.Edit = True Then

                                                            ' The visit and registration classes need an exact
                                                            ' match with today plus the grace days. With grace 0
                                                            ' they appear only on today's bookings, even though
                                                            ' later days stay editable.
                                                            If dCurrDate.Date.AddDays(nDCount) = Date.Now.Date.AddDays(nGrace) Then
                                                                Blocktext = Blocktext + " NewVisitEdit"

                                                            End If
                                                        End If
                                                    ElseIf objRegClk.Add Then

                                                        If dCurrDate.Date.AddDays(nDCount) = Date.Now.Date.AddDays(nGrace) Then
                                                            Blocktext = Blocktext + " NewRegistration"
                                                        End If

                                                    End If
                                                End If
                                            End If

                                            ' The approximate time is computed again into dAppDate
                                            ' for the data-approxtime attribute. When the duration
                                            ' is zero, the attribute carries the session start
                                            ' time.
                                            If bShowDuration = 1 Then
                                                Dim ndur As Integer = 0
                                                Dim sdt As String = ""

                                                If Not IsDBNull(dr("SSN_DURATION")) Then
                                                    ndur = dr("SSN_DURATION")
                                                Else
                                                    ndur = 0
                                                End If

                                                If Not IsDBNull(dr("DOD_CON_STARTDT")) Then
                                                    sdt = objGen.GetDateString(dr("DOD_CON_STARTDT"), "dd/MM/yyyy hh:mm tt")
                                                ElseIf Not IsDBNull(dr("CSN_STIME")) Then
                                                    sdt = objGen.GetDateString(dr("CSN_STIME"), "dd/MM/yyyy hh:mm tt")
                                                End If

                                                objGen.ConvertToDate(sdt, dAppDate, "dd/MM/yyyy hh:mm tt")

                                                If Not ndur = 0 Then
                                                    dAppDate = dAppDate.AddMinutes((nPCount - 1) * ndur)
                                                End If


                                                ' Tokens below SSN_ADVSTART carry a "P" priority
                                                ' marker. For example, with SSN_ADVSTART 5, tokens 1
                                                ' to 4 are marked.
                                                If nPCount < dr("SSN_ADVSTART") Then
                                                    sContent.AppendLine("<div class='" & Blocktext & "'  " & sAppData & " data-approxtime='" & objGen.GetDateString(dAppDate, "hh:mm tt") & "'>" & sImages & "" & sAppText & "")
                                                    sContent.AppendLine("<div class='Priority '>P</div>")
                                                    sContent.AppendLine("</div>")
                                                Else
                                                    sContent.AppendLine("<div class='" & Blocktext & "'  " & sAppData & " data-approxtime='" & objGen.GetDateString(dAppDate, "hh:mm tt") & "'>" & sImages & "" & sAppText & "")
                                                    sContent.AppendLine("</div>")
                                                End If
                                            Else

                                                If nPCount < dr("SSN_ADVSTART") Then
                                                    sContent.AppendLine("<div class='" & Blocktext & "'  " & sAppData & ">" & sImages & "" & sAppText & "")
                                                    sContent.AppendLine("<div class='Priority '>P</div>")
                                                    sContent.AppendLine("</div>")
                                                Else
                                                    sContent.AppendLine("<div class='" & Blocktext & "'  " & sAppData & ">" & sImages & "" & sAppText & "")
                                                    sContent.AppendLine("</div>")
                                                End If
                                            End If
                                            ' The counter goes up by one for each booked slot,
                                            ' keeping it in step with the rows drawn for this
                                            ' session.
                                            nTotalSession = nTotalSession + 1
                                        Else
                                            ' Mode F marks a free token. Its id and data
                                            ' attributes match those of booked slots, so the
                                            ' client can start a new booking for that date,
                                            ' doctor, session and token.
                                            sAppData = "data-date='" & dCurrDate.AddDays(nDCount).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'"
                                            sAppData = sAppData & " data-doc='" & dr("DO_CODE") & "'"
                                            sAppData = sAppData & " data-mode='F'"
                                            sAppData = sAppData & " data-session='" & dr("cs_code") & "'"
                                            sAppData = sAppData & " id='divSlot" & dCurrDate.AddDays(nDCount).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & dr("cs_code") & nPCount & nDCount & "'"
                                            sAppData = sAppData & " data-token='" & nPCount & "'"
                                            Blocktext = "AppNewSlot gray WCPer "
                                            ' Booking a free slot needs add rights, a session not
                                            ' on leave, and a day on or after today plus the grace
                                            ' days. The registration shortcut also needs the exact
                                            ' grace day.
                                            If objEdit.Add = True And bLeaveavailable = False Then
                                                If dCurrDate.AddDays(nDCount) >= Date.Today.AddDays(nGrace) Then
                                                    Blocktext = Blocktext + " NewEvent"
                                                    If objRegClk.Add = True Then

                                                        If dCurrDate.Date.AddDays(nDCount) = Date.Now.Date.AddDays(nGrace) Then
                                                            Blocktext = Blocktext + " NewRegistration"
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            If bShowDuration = 1 Then
                                                Dim ndur As Integer = 0
                                                Dim sdt As String = ""

                                                If Not IsDBNull(dr("SSN_DURATION")) Then
                                                    ndur = dr("SSN_DURATION")
                                                Else
                                                    ndur = 0
                                                End If

                                                If Not IsDBNull(dr("DOD_CON_STARTDT")) Then
                                                    sdt = objGen.GetDateString(dr("DOD_CON_STARTDT"), "dd/MM/yyyy hh:mm tt")
                                                ElseIf Not IsDBNull(dr("CSN_STIME")) Then
                                                    sdt = objGen.GetDateString(dr("CSN_STIME"), "dd/MM/yyyy hh:mm tt")
                                                End If

                                                objGen.ConvertToDate(sdt, dCurrTime, "dd/MM/yyyy hh:mm tt")

                                                If Not ndur = 0 Then
                                                    dCurrTime = dCurrTime.AddMinutes((nPCount - 1) * ndur)
                                                End If

                                                ' A free slot shows its token number and the
                                                ' optional "P" marker, plus the greyed approximate
                                                ' time when a duration is set.
                                                If nPCount < dr("SSN_ADVSTART") Then
                                                    sContent.AppendLine("<div class='" & Blocktext & "'  " & sAppData & " data-approxtime='" & objGen.GetDateString(dCurrTime, "hh:mm tt") & "'>" & nPCount & "")
                                                    sContent.AppendLine("<div class='Priority '>P</div>")
                                                Else
                                                    sContent.AppendLine("<div class='" & Blocktext & "'  " & sAppData & " data-approxtime='" & objGen.GetDateString(dCurrTime, "hh:mm tt") & "'>" & nPCount & "")
                                                End If
                                                If Not ndur = 0 Then
                                                    sContent.AppendLine("<span style='color:#DCD2D2;'>(" & objGen.GetDateString(dCurrTime, "hh:mm tt") & ")</span>")
                                                End If
                                            Else
                                                If nPCount < dr("SSN_ADVSTART") Then
                                                    sContent.AppendLine("<div class='" & Blocktext & "'  " & sAppData & ">" & nPCount & "")
                                                    sContent.AppendLine("<div class='Priority '>P</div>")
                                                Else
                                                    sContent.AppendLine("<div class='" & Blocktext & "'  " & sAppData & ">" & nPCount & "")
                                                End If
                                            End If
                                            ' The greyed number is the slot's running position
                                            ' within the session, counting block spans. For
                                            ' example, a block over tokens 1 to 3 followed by free
                                            ' token 4 shows 4.
                                            sContent.AppendLine("<span style='float:left;color:#DCD2D2;'>" & nTotalSession & "</span>")
                                            sContent.AppendLine("</div>")
                                            nTotalSession = nTotalSession + 1
                                        End If
                                    End If
                                End While ' End of While
                            End If
                            ' The leave flag is reset after each session. Without this reset, one
                            ' session's leave would disable booking and editing on the next
                            ' session and on later days.
                            bLeaveavailable = False
                        End If

                    Next

                    ' A spacer row ends the day's slots.
                    sContent.AppendLine("<div class='WCPer' style='height:35px;float:left;'>&nbsp;</div>")
                    ' The fallback message appears when no session passed the consultation check,
                    ' including the case of no token settings rows at all.
                    If bDocConsult = False Then
                        sContent.AppendLine("    <div class='DocDiv' style='text-align: center;width: 100%;height: 467px;background-color: rgba(250, 248, 207, 0.619608);white-space: normal;padding: 8px;' id='Doc01Div'>")
                        sContent.AppendLine("No Token Settings found for this Doctor.")
                        sContent.AppendLine("    </div>")
                    End If
                    ' These close DocDiv and the outer day column that were opened at the start of
                    ' this day.
                    sContent.AppendLine("    </div>")
                    sContent.AppendLine("</div>")
                End If

            Next
            ' The summary covers the full seven-day range from the same appointment table used for
            ' the slots.
            sContent.AppendLine(FillAppSummary(dtAppointment, dCurrDate, dCurrDate.AddDays(nDays), sDoctors))

            ' The hidden inputs hold the page number and the shifted start date, so the client can
            ' page from the week it is showing.
            sContent.AppendLine("<input type='hidden' id='txtCurPage' value='" & nCurrentPage & "'/>")
            sContent.AppendLine("<input type='hidden' id='txtCurDate' value='" & dCurrDate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'/>")
            sContent.AppendLine("</div>")
            ' The built HTML is written in one call at the end, so any exception raised earlier
            ' writes none of it.
            Response.Write(sContent.ToString)

        Catch ex As Exception
            ' The failure is logged with the method name and request URL, and the client receives
            ' only a plain failure message in place of the grid.
            objGen.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Response.Write("Failed to Display Appointment Slots.")
        Finally

        End Try

    End Sub

#End Region

End Class
