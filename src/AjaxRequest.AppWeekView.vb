#Region "References"

#Region "Imports"
Imports System.Text
Imports System.Configuration
Imports System.Globalization
Imports System.Web

Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
#End Region

#End Region


Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "Appointment"
    ''' <summary>
    ''' Writes an HTML week grid of appointment slots for a doctor: seven day columns starting from
    ''' a given or current date, shifted by whole weeks per page. Holidays, schedules, appointments
    ''' and slot blocks for the range are loaded once. Each day's schedule rows are then walked slot
    ''' by slot. Each slot becomes a leave, block, break, booked (regular or standby) or free div.
    ''' Its CSS classes, set from the user's rights and a configured grace period in days, tell
    ''' client script which actions to offer. The markup, a summary and paging fields are written in
    ''' one piece at the end.
    ''' </summary>
    Private Sub AppWeekView(Hospital As String, sDate As String, sDoctors As String, Optional nCurrentPage As Integer = 0, Optional ByVal TimeFormatCAS As String = "")
        Dim gen As New GenFunction
        Dim sbHtml As New StringBuilder
        Dim SCHBLL As New ScheduleBLL
        Dim hoc_desc As String = ""
        Dim DocLst As New List(Of DoctorDto)
        Try
            Dim dtschedl As New DataTable
            Dim dtHospitalHoliday As New DataTable
            Dim DateTime_Start As DateTime
            Dim sDtfrom As DateTime
            ' app_days is the last day offset, not the day count. Offsets 0 to 6 give seven
            ' columns, and each page moves the start by app_days + 1 = 7 days.
            Dim app_days As Integer = 6
            Dim dtm As New DataTable
            Dim blnAppFound As Boolean = False
            Dim dtAbt As New DataTable
            Dim bln_Hoc_found As Boolean = False
            Dim blnleave As Boolean = False
            Dim blnHoliday As Boolean = False
            Dim doc_rmks As String = ""
            ' Pixel height of one slot. A div covering n slots gets 25 × n − 2 px, so a three-slot
            ' appointment is drawn 73 px high and a one-slot div keeps its CSS height.
            Dim nSlotHeight As Integer = 25
            ' Number of slot durations the cursor advances after the current slot. Leave and
            ' blocks leave it at their full span so the cursor jumps past them. Appointments and
            ' free slots end with it at 1.
            Dim nSlot As Integer = 0
            Dim nSlotTime As Double
            ' Serial number of the last standby appointment drawn. A standby row with the same
            ' number is not drawn again. It is not reset per day, so it carries over across
            ' schedule rows and days within one call.
            Dim nPrevStandBySlNo As Long = 0
            Dim nSpanMinutes As Integer
            Dim sSlotAttributes As String = ""
            ' Serial number of the last regular appointment drawn. Because the cursor steps one
            ' slot at a time through a multi-slot appointment, this keeps its div from being
            ' repeated at every slot it covers.
            Dim nPrevAppSlNo As Long = 0
            Dim sSlotClass As String = ""
            Dim sStatusHtml As String = ""
            ' Serial number shown in each slot and sent as data-serialno. It is reset to 1 per
            ' day, rises by one per free slot or regular appointment row, and by the whole span
            ' for a block.
            Dim SlotNo As Integer

            Dim urAppEntry As New UserRightsDto
            Dim UsProfBLL As New UserProfileBLL
            Dim urNewRegistration As New UserRightsDto

            Dim uractSlot As New UserRightsDto

            Dim vn_days As Integer
            ' Running slot counter used in element ids and data-token. It is reset to 1 per
            ' working day and raised by one before every non-leave slot, so the day's first drawn
            ' slot carries 2. Blocks and breaks add the extra slots they cover.
            Dim token As Integer = 1
            Dim nGracePeriod As Integer
            nGracePeriod = 0
            ' The grace period is used in days, since it is only ever added with AddDays. The
            ' string setting is converted implicitly to Integer, and negatives are clamped to 0
            ' below. This line runs before the inner Try, so a non-numeric value is not handled by
            ' the log-and-message handler. Example: with 1, only slots later than this time
            ' tomorrow get the new or edit action classes.
            nGracePeriod = ConfigurationManager.AppSettings("AppointmentGraceTimeforCAS")
            If IsNothing(nGracePeriod) Then
                nGracePeriod = 0
            End If
            If nGracePeriod < 0 Then nGracePeriod = 0

            Try
                ' The Add, Edit and Delete flags of these rights gate client actions later.
                ' APPOINTMENT ENTRY Add and Edit decide NewEvent and EditEvent. SLOT BLOCKING
                ' Delete decides UnBlockEvent. NEW REGISTRATION Add decides NewRegistration.
                urAppEntry = UsProfBLL.GetUserRights(Session("UserCode"), "WP", "APPOINTMENT ENTRY", Hospital)
                uractSlot = UsProfBLL.GetUserRights(Session("UserCode"), "WP", "APPOINTMENT SLOT BLOCKING", Hospital)
                urNewRegistration = UsProfBLL.GetUserRights(Session("UserCode"), "WP", "NEW REGISTRATION", Hospital)
                Dim urVisitEntry As New UserRightsDto
                ' The Edit flag of VISIT ENTRY decides NewVisitEdit for appointments that already
                ' carry a patient number.
                urVisitEntry = UsProfBLL.GetUserRights(Session("UserCode"), "WP", "VISIT ENTRY", Hospital)
                Dim bCancelVisit As Boolean = False

                ' Any count above zero turns on CancelVisit. That class is added only to arrived
                ' appointments that have a patient number and are not of AppType "D".
                Dim nCnt As Integer = New LabResultBLL().GetUserRightsCount(Hospital, Session("UserCode"), Session("UserName"), "OP", "S", "ALLOW_CANCEL_VISIT")
                If nCnt > 0 Then
                    bCancelVisit = True
                End If

                ' An empty date, or one that does not parse as dd/MM/yyyy, falls back to today.
                ' Both paths give a date without time of day, which the later equality tests
                ' against Date.Now.Date rely on.
                If sDate = "" Then
                    DateTime_Start = Date.Today
                ElseIf gen.ConvertToDate(sDate, DateTime_Start, "dd/MM/yyyy") = False Then
                    DateTime_Start = Date.Today
                End If

                ' Paging works in whole weeks. Page 1 starts 7 days later, page −1 starts 7 days
                ' earlier, and page 0 keeps the date. This shifted date is also what txtCurDate
                ' returns to the client.
                DateTime_Start = DateTime_Start.AddDays(nCurrentPage * (app_days + 1))

                'Check for Holiday 
                Hospital = Session("HoCode")

                Dim cl As New AppointmentBLL
                ' Only the third element of the returned array is used here. It is the
                ' hospital-wide standby switch, and only the value "Y" lets standby halves appear,
                ' combined below with the doctor's own flag.
                Dim sParms() As String = cl.getHospitalTimeFormatType()
                Dim st_standbyCAs As String = sParms(2)
                Dim sAllowStandBy As String = "Y"

                ' Holidays for the whole hospital. They are matched to each day column by HOD_DATE
                ' below, and any match replaces the column with a banner.
                dtHospitalHoliday = New AppointmentBLL().GetHospitalHolidays(Hospital)
                ' Schedules, appointments and blocks all cover the same seven days, DateTime_Start
                ' to DateTime_Start + 6. They are filtered in memory per day and per slot, so only
                ' leave and the doctor's standby flag are queried again inside the loops.
                dtschedl = SCHBLL.GetScheduleForDoctor(sDoctors, DateTime_Start, DateTime_Start.AddDays(app_days), Hospital)
                ' Appointments for the doctor over the range. The cancel flag and the numeric time
                ' range are applied per slot below, not here.
                dtm = New AppointmentBLL().GetAppointmentAsDt(sDoctors, DateTime_Start, DateTime_Start.AddDays(app_days), Session("HoCode"))
                ' Slot blocks are tested before breaks and appointments in the slot loop, so a
                ' block wins over anything else at the same time.
                dtAbt = New AppBlockBLL().GetAppSlotBlockingForDoctor(Hospital, sDoctors, DateTime_Start, DateTime_Start.AddDays(app_days))
                ' This outer wrapper stays open through all seven columns, the summary and the
                ' hidden inputs, and is closed just before the response is written.
                sbHtml.Append("<div style='width:100%; overflow:auto'>")


                For vn_days = 0 To app_days
                    ' Each column gets an equal integer share of the width: Int(100 / 7) gives
                    ' 14%.
                    sbHtml.Append("<div class='divDocOuter' style='width:" & Int(100 / (app_days + 1)) & "%'>")
                    ' The header uses the invariant culture, so day and month names do not depend
                    ' on the server's culture.
                    sbHtml.AppendLine("<div  class='DoctorHead'>" & DateTime_Start.AddDays(vn_days).ToString("dddd, dd MMM yyyy", CultureInfo.InvariantCulture) & "</div>")
                    Dim drHoliday As DataRow()
                    ' blnHoliday is reassigned only when the holiday table has rows. With no rows
                    ' it keeps its initial False, and every day is drawn as a working day.
                    If IsNothing(dtHospitalHoliday) = False AndAlso dtHospitalHoliday.Rows.Count > 0 Then
                        ' The column date is turned into text by implicit conversion and compared
                        ' with HOD_DATE inside the DataTable filter. The first matching row's
                        ' HOC_DESC, or an empty string when it is null, becomes the banner text.
                        drHoliday = dtHospitalHoliday.Select("[HOD_DATE]='" & DateTime_Start.AddDays(vn_days) & "'")
                        If drHoliday.Count > 0 Then
                            blnHoliday = True
                            hoc_desc = If(Not IsDBNull(drHoliday(0)("HOC_DESC")), drHoliday(0)("HOC_DESC"), "")
                        Else
                            blnHoliday = False
                        End If
                    End If
                    ' A holiday column has no slots. The two closing divs end both DocDiv and
                    ' divDocOuter, because this branch skips the common close that the working-day
                    ' path writes.
                    If blnHoliday = True Then
                        sbHtml.AppendLine("    <div class='DocDiv' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:87%;' id='Doc01Div'>")
                        sbHtml.AppendLine(" <div style='background-color: #CA0505;color: #FFF;padding: 12px;border-radius: 6px;margin-top: 10px;margin-left: 10px;font-size: 1.4em;padding-left: 7px;'> Hospital Holiday </div>")
                        ' The holiday description comes from data and is HTML-encoded before it
                        ' goes into the banner.
                        sbHtml.AppendLine(" <div style='background-color: #F8AC00; color:white;padding: 3px;border-radius: 6px;margin-top: 10px;margin-left: 10px;font-size: 1.4em;'> " + HttpUtility.HtmlEncode(hoc_desc) + " </div>")
                        sbHtml.AppendLine("    </div>")
                        sbHtml.AppendLine("    </div>")



                    Else

                        ' These counters restart each working day, so serial numbers, tokens and
                        ' the cursor step begin fresh in every column.
                        nSlot = 1
                        SlotNo = 1
                        token = 1

                        ' In VB, & binds looser than +, so vn_days + 1 is computed first: day
                        ' offset 0 gives id DocDiv1 and offset 6 gives DocDiv7.
                        sbHtml.AppendLine("    <div class='DocDiv' id='DocDiv" & vn_days + 1 & "'>")
                        ' The day's schedule rows are matched on datestring in dd/MM/yyyy. A day
                        ' may have several rows. Each row gets its optional title, its own run of
                        ' slots and a 50 px spacer, in the order the table returns them.
                        For Each row As DataRow In dtschedl.Select("[datestring]='" & DateTime_Start.AddDays(vn_days).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'")
                            blnAppFound = True

                            ' The doctor's standby flag is fetched again for each schedule row. A
                            ' missing row or a null DOC_SHOWSTANDBYAPP counts as "Y".
                            Dim dt_dr As DataTable = New AppointmentBLL().GetDrStandByappParam(sDoctors, Session("HoCode"))
                            Dim sShowStandByApp As String = "Y"
                            If dt_dr.Rows.Count > 0 AndAlso IsDBNull(dt_dr.Rows(0)("DOC_SHOWSTANDBYAPP")) = False Then
                                sShowStandByApp = dt_dr.Rows(0)("DOC_SHOWSTANDBYAPP").ToString
                            End If
                            ' Standby is allowed only when both the hospital switch and the doctor
                            ' flag are "Y". For example, hospital "Y" with doctor "N" gives "N",
                            ' and all appointments then use the full slot width.
                            If st_standbyCAs = "Y" Then
                                If sShowStandByApp = "Y" Then
                                    sAllowStandBy = "Y"
                                Else
                                    sAllowStandBy = "N"
                                End If
                            Else
                                sAllowStandBy = "N"
                            End If


                            ' Both day flags are set together for each schedule row and cleared
                            ' after the column is closed. They decide between the "No Schedule"
                            ' message and the plain close.
                            bln_Hoc_found = True
                            ' The slot cursor starts at the schedule row's fromTime and is
                            ' advanced by whole slot durations at the bottom of the loop.
                            sDtfrom = CDate(row("fromTime"))
                            If IsDBNull(row("ScheduleTitle")) = False Then
                                sbHtml.AppendLine("<div class='SchTitleDiv'>" & HttpUtility.HtmlEncode(Trim(row("ScheduleTitle"))) & "</div>")
                            End If
                            ' Leave rows for this doctor and day are fetched once per schedule row
                            ' and matched per slot by numeric start and end times.
                            Dim dtLeave As DataTable = New AppointmentBLL().GetDoctorsLeaveFortheDay(sDoctors, DateTime_Start.AddDays(vn_days), Session("HoCode"))

                            Dim strSQL As String
                            ' The end test is inclusive, so a slot starting exactly at ToTime is
                            ' drawn. For example, 09:00 to 10:00 with 15-minute slots gives 09:00,
                            ' 09:15, 09:30, 09:45 and 10:00, five slots.
                            Do While sDtfrom <= row("ToTime")
                                ' The slot time becomes a number through HHmm, for example 09:05 →
                                ' "0905" → 905. It can then be compared with the numeric start and
                                ' end columns in the leave, block and appointment filters.
                                nSlotTime = Val(sDtfrom.ToString("HHmm", CultureInfo.InvariantCulture))
                                ' Single quotes in the doctor code are doubled so the value stays
                                ' one string literal inside the DataTable filter expression.
                                strSQL = "[DO_CODE]='" & Replace(sDoctors, "'", "''") & "' AND " & nSlotTime & " >= [ST_TIME] AND " & nSlotTime & "<=[EN_TIME] "

                                If dtLeave.Rows.Count > 0 Then
                                    Dim SchLeaveRow As DataRow()
                                    SchLeaveRow = dtLeave.Select(strSQL)
                                    ' When leave covers this slot, nSlot becomes the span in slots
                                    ' plus one, since both ends count. For example, 10:00 to 11:00
                                    ' with 15-minute slots gives 60 / 15 + 1 = 5: one 123 px div,
                                    ' and the cursor moves on to 11:15. Assigning the Double
                                    ' quotient to an Integer rounds it, so 50 / 15 ≈ 3.33 gives 3
                                    ' and then 4.
                                    If SchLeaveRow.Count > 0 Then
                                        blnleave = True
                                        doc_rmks = SchLeaveRow(0)("DOC_REMARKS").ToString
                                        nSpanMinutes = DateDiff(DateInterval.Minute, SchLeaveRow(0)("CSN_STIME"), SchLeaveRow(0)("CSN_ETIME"))
                                        nSlot = (nSpanMinutes / row("SlotDuation")) + 1
                                    End If
                                End If
                                ' blnleave is cleared right after the leave div is drawn, so the
                                ' slot after the leave span is checked afresh.
                                If blnleave = True Then
                                    Dim sapp As String = ""
                                    If nSlot > 1 Then
                                        sapp = " style='height:" & (nSlotHeight * nSlot) - 2 & "px;width: 98%;color:black;font-weight:bold;'"
                                    End If
                                    sbHtml.AppendLine("<div class='leavediv WCPer' " & sapp & " >Doctor on Leave</div>")
                                    blnleave = False
                                Else
                                    Dim strAppSql As String = ""
                                    ' The token rises before every non-leave slot, whether it
                                    ' turns out to be a block, break, appointment or free slot.
                                    token = token + 1
                                    ' A block matches when the slot's numeric time lies between
                                    ' AB_AppNFrom and AB_AppNTo inclusive, on the same dd/MM/yyyy
                                    ' datestring as the day column.
                                    strAppSql = "[datestring]='" & DateTime_Start.AddDays(vn_days).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "' and "
                                    strAppSql = strAppSql & Val(sDtfrom.ToString("HHmm", CultureInfo.InvariantCulture)) & " >= [AB_AppNFrom] and "
                                    strAppSql = strAppSql & Val(sDtfrom.ToString("HHmm", CultureInfo.InvariantCulture)) & " <= [AB_AppNTo] "

                                    Dim rowBlock As DataRow()
                                    rowBlock = dtAbt.Select(strAppSql)
                                    ' Only the first matching block is used. Its span plus one
                                    ' gives the slot count, as with leave, so the cursor skips the
                                    ' whole block in one step.
                                    If rowBlock.Count > 0 Then
                                        Dim sBlockClass As String = ""
                                        nSpanMinutes = DateDiff(DateInterval.Minute, rowBlock(0)("AB_AppFrom"), rowBlock(0)("AB_AppTo"))
                                        nSlot = (nSpanMinutes / row("SlotDuation")) + 1
                                        ' The data attributes give client script the day, doctor,
                                        ' slot time and schedule. Mode "B" and data-app carry the
                                        ' block number for unblocking.
                                        sSlotAttributes = " data-date='" & row("datestring") & "'"
                                        sSlotAttributes = sSlotAttributes & " data-doc='" & row("DocCode") & "'"
                                        sSlotAttributes = sSlotAttributes & " data-slot='" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "'"
                                        sSlotAttributes = sSlotAttributes & " data-Sch='" & row("ScheduleCode") & "'"
                                        sSlotAttributes = sSlotAttributes & " data-mode='B'"
                                        sSlotAttributes = sSlotAttributes & " data-app='" & rowBlock(0)("APBLK_NO") & "'"
                                        ' The slot id joins "divSlot", the day as yyyyMMdd, the
                                        ' slot as HHmm, the token and the day offset. For example,
                                        ' 09:15 with token 5 on offset 2 ends in "091552".
                                        sSlotAttributes = sSlotAttributes & " id='divSlot" & DateTime_Start.AddDays(vn_days).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & sDtfrom.ToString("HHmm", CultureInfo.InvariantCulture) & token & vn_days & "'"
                                        sSlotAttributes = sSlotAttributes & " data-token='" & token & "'"
                                        sSlotAttributes = sSlotAttributes & " data-serialno='" & SlotNo & "'"

                                        ' The tooltip shows the slot time and the block remarks,
                                        ' which are HTML-encoded because they come from data.
                                        sSlotAttributes = sSlotAttributes & " title='" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & " - " & HttpUtility.HtmlEncode(rowBlock(0)("AB_BlockRemarks").ToString()) & "'"
                                        If nSlot > 1 Then
                                            sSlotAttributes = sSlotAttributes & " style='height:" & (nSlotHeight * nSlot) - 2 & "px;'"
                                        End If
                                        sBlockClass = "appblock WCPer "

                                        Dim dBlockEnd As Date
                                        ' UnBlockEvent needs the Delete right and a block end
                                        ' still ahead. dBlockEnd takes DateTime_Start's date with
                                        ' the AB_AppTo time, adds one slot duration (the end of
                                        ' the last covered slot, since spans are inclusive), then
                                        ' adds vn_days. For example, a 10:00–10:45 block with
                                        ' 15-minute slots on offset 2 ends at DateTime_Start + 2
                                        ' days, 11:00, and must be strictly later than now plus
                                        ' the grace days.
                                        If uractSlot.Delete = True Then
                                            If Date.TryParseExact(DateTime_Start.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " " & CDate(rowBlock(0)("AB_AppTo")).ToString("HH:mm:ss", CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, dBlockEnd) Then
                                                dBlockEnd = dBlockEnd.AddMinutes(row("SlotDuation"))
                                                Dim date_addIteration As DateTime = dBlockEnd.AddDays(vn_days)
                                                If Date.Compare(date_addIteration, Date.Now.AddDays(nGracePeriod)) > 0 Then
                                                    sBlockClass = sBlockClass & " UnBlockEvent"
                                                End If
                                            End If
                                        End If

                                        ' "24" selects HH:mm. Any other value, including the empty
                                        ' default, gives hh:mm with AM/PM. Every slot type uses
                                        ' the same choice.
                                        If TimeFormatCAS.Equals("24") Then
                                            sbHtml.AppendLine("<div " & sSlotAttributes & " class='" & sBlockClass & "'><span class='AppTime'>" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "</span> - " & HttpUtility.HtmlEncode(rowBlock(0)("AB_BlockRemarks").ToString()) & "</div>")
                                        Else
                                            sbHtml.AppendLine("<div " & sSlotAttributes & " class='" & sBlockClass & "'><span class='AppTime'>" & sDtfrom.ToString("hh:mm tt", CultureInfo.InvariantCulture) & "</span> - " & HttpUtility.HtmlEncode(rowBlock(0)("AB_BlockRemarks").ToString()) & "</div>")
                                        End If

                                        ' Token and serial skip the slots the block covers, so the
                                        ' slots after it keep the numbers they would have had. For
                                        ' example, a three-slot block at token 4 and SlotNo 2
                                        ' leaves token 6 (7 at the next slot) and SlotNo 5. nSlot
                                        ' stays at 3, so the cursor jumps the whole block.
                                        If nSlot > 1 Then
                                            token = token + nSlot - 1
                                        End If
                                        SlotNo = SlotNo + nSlot
                                        sSlotAttributes = ""
                                    ElseIf sDtfrom >= row("BreakStartTime") And sDtfrom < row("BreakEndTime") Then
                                        nSpanMinutes = DateDiff(DateInterval.Minute, row("BreakStartTime"), row("BreakEndTime"))
                                        ' No + 1 is needed here because the break end is
                                        ' exclusive. For example, 13:00 to 14:00 with 15-minute
                                        ' slots gives 4, and the cursor lands on 14:00, outside
                                        ' the break. A break shorter than half a slot rounds to 0,
                                        ' which the guard before the cursor step turns into 1.
                                        nSlot = nSpanMinutes / row("SlotDuation")
                                        If nSlot > 1 Then
                                            token = token + nSlot - 1
                                        End If
                                        ' Break divs carry no data attributes, so client script
                                        ' gets no slot details from them. The cleared string also
                                        ' keeps a block's attributes from leaking in.
                                        sSlotAttributes = ""

                                        If TimeFormatCAS.Equals("24") Then
                                            sbHtml.AppendLine("<div class='blue WCPer' " & sSlotAttributes & ">" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & " - Break</div>")
                                        Else
                                            sbHtml.AppendLine("<div class='blue WCPer' " & sSlotAttributes & ">" & sDtfrom.ToString("hh:mm tt", CultureInfo.InvariantCulture) & " - Break</div>")
                                        End If

                                    Else

                                        ' An appointment matches when it is not cancelled, falls
                                        ' on this dd/MM/yyyy date and has the slot's numeric time
                                        ' within [ApBk_AppNFrom, ApBk_AppNTo]. A multi-slot
                                        ' appointment therefore matches at every slot time it
                                        ' covers.
                                        strAppSql = "[ApBk_CAppDate]='" & DateTime_Start.AddDays(vn_days).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'  and  [ApBk_AppCancel]='N' and "
                                        strAppSql = strAppSql & Val(sDtfrom.ToString("HHmm", CultureInfo.InvariantCulture)) & " >= [ApBk_AppNFrom] and "
                                        strAppSql = strAppSql & Val(sDtfrom.ToString("HHmm", CultureInfo.InvariantCulture)) & " <= [ApBk_AppNTo] "

                                        Dim rowAppointment As DataRow()
                                        rowAppointment = dtm.Select(strAppSql)
                                        ' Each matching row is drawn by ApBk_AppStandBy. With
                                        ' standby allowed, "N" goes on the left half and any other
                                        ' value on the right half. When the slot holds only one
                                        ' row and standby is allowed, the empty other half is
                                        ' drawn as a free slot first.
                                        If rowAppointment.Count > 0 Then
                                            sSlotClass = ""
                                            For Each rowApp As DataRow In rowAppointment
                                                sSlotClass = ""
                                                If rowApp("ApBk_AppStandBy") = "N" Then

                                                    ' Mode "AF" is the free standby half beside a lone
                                                    ' regular appointment. Its serial shows as
                                                    ' "SlotNo/2". Its id and token are offset by 749, so
                                                    ' they differ from the regular appointment's id,
                                                    ' which is built from the plain token at the same
                                                    ' slot.
                                                    If rowAppointment.Count = 1 Then
                                                        sSlotAttributes = " data-date='" & row("datestring") & "'"
                                                        sSlotAttributes = sSlotAttributes & " data-doc='" & row("DocCode") & "'"
                                                        sSlotAttributes = sSlotAttributes & " data-slot='" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "'"
                                                        sSlotAttributes = sSlotAttributes & " data-Sch='" & row("ScheduleCode") & "'"
                                                        sSlotAttributes = sSlotAttributes & " data-mode='AF'"
                                                        sSlotAttributes = sSlotAttributes & " id='divSlot" & DateTime_Start.AddDays(vn_days).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & sDtfrom.ToString("HHmm", CultureInfo.InvariantCulture) & (token + 749) & vn_days & "'"
                                                        sSlotAttributes = sSlotAttributes & " data-token='" & token + 749 & "'"
                                                        sSlotAttributes = sSlotAttributes & " data-serialno='" & SlotNo & "'"

                                                        ' Without standby the free half is not drawn, and
                                                        ' the regular appointment below takes the full
                                                        ' width.
                                                        If sAllowStandBy <> "N" Then
                                                            sSlotClass = "AppNewSlot gray WCPer Right50"
                                                            ' NewEvent needs the Add right and a slot time not
                                                            ' before now plus the grace days. NewRegistration
                                                            ' further needs the slot's day to equal today plus
                                                            ' the grace days. With grace 0, today's later slots
                                                            ' get both, and tomorrow's slots get only NewEvent.
                                                            If urAppEntry.Add Then
                                                                Dim dt As Date
                                                                If Date.TryParseExact((DateTime_Start.AddDays(vn_days).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " " & sDtfrom.ToString("HH:mm:ss", CultureInfo.InvariantCulture)), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, dt) Then
                                                                    If Date.Compare(dt, Date.Now.AddDays(nGracePeriod)) >= 0 Then
                                                                        sSlotClass = sSlotClass & " NewEvent"
                                                                        If urNewRegistration.Add Then
                                                                            If Date.Compare(DateTime_Start.Date.AddDays(vn_days), Date.Now.Date.AddDays(nGracePeriod)) = 0 Then
                                                                                sSlotClass = sSlotClass & " NewRegistration"
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If

                                                            sbHtml.AppendLine("<div class='" & sSlotClass & "'  " & sSlotAttributes & ">")
                                                            sbHtml.AppendLine("<span class='spnSerialno' style='color:#DCD2D2;'>" & SlotNo & "/2</span>")
                                                            If TimeFormatCAS.Equals("24") Then
                                                                sbHtml.AppendLine("<span>" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "</span>")
                                                            Else
                                                                sbHtml.AppendLine("<span>" & sDtfrom.ToString("hh:mm tt", CultureInfo.InvariantCulture) & "</span>")
                                                            End If

                                                            If IsDBNull(row("OPShort")) = False Then
                                                                Dim shCode As String = ""
                                                                Dim opDsc As String = ""
                                                                shCode = row("OPShort")
                                                                If IsDBNull(row("OPDescription")) = False Then
                                                                    opDsc = row("OPDescription")
                                                                End If
                                                                ' The first character of the trimmed OPShort is
                                                                ' shown, with the full OPDescription
                                                                ' attribute-encoded into its title. An OPShort that
                                                                ' is blank after trimming makes Substring throw,
                                                                ' which ends in the Catch, so no grid is written.
                                                                sbHtml.AppendLine("<span class='spnShortcode' title='" & HttpUtility.HtmlAttributeEncode(opDsc) & "'>" & shCode.Trim.Substring(0, 1) & "</span>")
                                                            End If
                                                            sbHtml.AppendLine("</div>")
                                                            nSlot = 1
                                                        End If
                                                    End If

                                                    ' The slot count (span + 1) sets the div height and
                                                    ' the "Slots [Minutes]" text. After the row loop
                                                    ' nSlot is reset to 1, so the cursor still steps one
                                                    ' slot at a time. Later slots inside the appointment
                                                    ' match it again but are skipped by the serial
                                                    ' check, while the tall div covers them.
                                                    nSpanMinutes = DateDiff(DateInterval.Minute, rowApp("ApBk_AppFrom"), rowApp("ApBk_AppTo"))
                                                    nSlot = (nSpanMinutes / row("SlotDuation")) + 1
                                                    ' Only a regular appointment whose serial differs
                                                    ' from the one drawn just before is drawn. Later
                                                    ' slots of the same appointment fall through to the
                                                    ' counters below.
                                                    If nPrevAppSlNo <> rowApp("ApBk_SLNO") Then

                                                        sSlotClass = ""

                                                        sSlotAttributes = "data-date='" & row("datestring") & "'"
                                                        sSlotAttributes = sSlotAttributes & " data-doc='" & row("DocCode") & "'"
                                                        sSlotAttributes = sSlotAttributes & " data-slot='" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "'"
                                                        sSlotAttributes = sSlotAttributes & " data-Sch='" & row("ScheduleCode") & "'"
                                                        ' Mode "AS" marks a slot shared by more than one
                                                        ' row, such as a regular and a standby booking. A
                                                        ' lone regular booking gets "A".
                                                        If rowAppointment.Count > 1 Then
                                                            sSlotAttributes = sSlotAttributes & " data-mode='AS'"
                                                        Else
                                                            sSlotAttributes = sSlotAttributes & " data-mode='A'"
                                                        End If

                                                        sSlotAttributes = sSlotAttributes & " data-app='" & rowApp("ApBk_SLNO") & "'"
                                                        sSlotAttributes = sSlotAttributes & " data-Lh='" & rowApp("ApBk_LocalHospitalCode") & "'"
                                                        sSlotAttributes = sSlotAttributes & " data-tooltip='" & rowApp("ApBk_SLNO") & "'"
                                                        sSlotAttributes = sSlotAttributes & " id='divSlot" & DateTime_Start.AddDays(vn_days).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & sDtfrom.ToString("HHmm", CultureInfo.InvariantCulture) & token & vn_days & "'"
                                                        sSlotAttributes = sSlotAttributes & " data-token='" & token & "'"
                                                        sSlotAttributes = sSlotAttributes & " data-serialno='" & SlotNo & "'"

                                                        ' Remarks, department code and patient number become
                                                        ' data attributes only when the column is not null.
                                                        ' A blank value gives an empty attribute, and
                                                        ' remarks are HTML-encoded.
                                                        If IsDBNull(rowApp("ApBk_AppRemarks")) = False Then
                                                            If Len(Trim(rowApp("ApBk_AppRemarks"))) > 0 Then
                                                                sSlotAttributes = sSlotAttributes & " data-Remarks='" & HttpUtility.HtmlEncode(rowApp("ApBk_AppRemarks").ToString()) & "'"
                                                            Else
                                                                sSlotAttributes = sSlotAttributes & " data-Remarks=''"
                                                            End If
                                                        End If
                                                        If IsDBNull(rowApp("OPDC_CODE")) = False Then
                                                            If Len(Trim(rowApp("OPDC_CODE"))) > 0 Then
                                                                sSlotAttributes = sSlotAttributes & " data-opdcode='" & rowApp("OPDC_CODE") & "'"
                                                            Else
                                                                sSlotAttributes = sSlotAttributes & " data-opdcode=''"
                                                            End If
                                                        End If
                                                        If IsDBNull(rowApp("ApBk_PtNo")) = False Then
                                                            If Len(Trim(rowApp("ApBk_PtNo"))) > 0 Then
                                                                sSlotAttributes = sSlotAttributes & " data-ptno='" & rowApp("ApBk_PtNo") & "'"
                                                            Else
                                                                sSlotAttributes = sSlotAttributes & " data-ptno=''"
                                                            End If
                                                        End If
                                                        ' The title attribute is opened here with the time
                                                        ' and the proper-cased patient name. Appending ""
                                                        ' turns a null name into empty text. The quote is
                                                        ' closed only after the optional remarks, so the
                                                        ' closing append must stay after them.
                                                        sSlotAttributes = sSlotAttributes & " title='" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "-" & HttpUtility.HtmlEncode(StrConv(rowApp("ApBk_PtName") & "", vbProperCase))

                                                        If IsDBNull(rowApp("ApBk_AppRemarks")) = False AndAlso Len(Trim(rowApp("ApBk_AppRemarks"))) > 0 Then
                                                            sSlotAttributes = sSlotAttributes & " [ " & HttpUtility.HtmlEncode(rowApp("ApBk_AppRemarks").ToString()) & " ]"
                                                            ' An appointment of AppType "D" gets NoButtons, but
                                                            ' only when it also has non-blank remarks, since
                                                            ' this test sits inside the remarks check.
                                                            If rowApp("AppType") = "D" Then
                                                                sSlotClass = sSlotClass & " NoButtons"
                                                            End If
                                                        End If
                                                        sSlotAttributes = sSlotAttributes & "' "

                                                        If nSlot > 1 Then
                                                            sSlotAttributes = sSlotAttributes & " style='height:" & (nSlotHeight * nSlot) - 2 & "px;'"
                                                        End If

                                                        sStatusHtml = ""
                                                        ' An arrived appointment shows the arrived icon and
                                                        ' gets NoCancel. CancelVisit is added as well when
                                                        ' it has a patient number, the user may cancel
                                                        ' visits, and it is not of AppType "D". The
                                                        ' confirmed icon appears only for appointments that
                                                        ' have not arrived.
                                                        If rowApp("ApBk_AppArrivalMark") = "Y" Then
                                                            sStatusHtml = "<img src='img/Arrived.png' border='0'  class='Arrived' />"

                                                            If IsDBNull(rowApp("ApBk_PtNo")) = True Or rowApp("ApBk_PtNo").ToString.Trim = "" Then
                                                                sSlotClass = sSlotClass & " NoCancel "
                                                            ElseIf bCancelVisit = True AndAlso Not rowApp("AppType") = "D" Then
                                                                sSlotClass = sSlotClass & " NoCancel CancelVisit "
                                                            End If
                                                        ElseIf rowApp("ApBk_AppConfirm") = "Y" Then
                                                            sStatusHtml = "<img src='img/confirm.png' border='0'  class='Confirmed' />"
                                                        End If

                                                        ' Icons are added in a fixed order: follow-up,
                                                        ' teleconsult, new patient (no patient number), VIP
                                                        ' or VVIP by pttype, then a PP or MM source badge.
                                                        ' WP gets no badge. Time and name follow last.
                                                        If rowApp("VSC_FOLLOWUP") = "Y" Then
                                                            sStatusHtml = sStatusHtml + "<img src='Img/followup.png' border='0'  class='FollowUP'  />"
                                                        End If
                                                        If rowApp("ADC_TELECONSULT") = "Y" Then
                                                            sStatusHtml = sStatusHtml + "<img src='Img/Tele-medicine.png' border='0'   class='Teleconsult' />"
                                                        End If
                                                        If IsDBNull(rowApp("ApBk_PtNo")) = True Or rowApp("ApBk_PtNo").ToString.Trim = "" Then
                                                            sStatusHtml = sStatusHtml + "<img src='img/add_fd.png' border='0'  class='NewPatient'  />"
                                                        End If

                                                        If IsDBNull(rowApp("pttype")) = False Then

                                                            If rowApp("pttype") = "VI" Then
                                                                sStatusHtml = sStatusHtml + "<img src='img/vip.png' border='0' style='margin-top: 0%;float:left;' class='ImgVIP' />"
                                                            ElseIf rowApp("pttype") = "VV" Then
                                                                sStatusHtml = sStatusHtml + "<img src='img/vvip.png' border='0'  style='margin-top: 0%;float:left;' class='ImgVVIP'   />"
                                                            End If
                                                        End If

                                                        If IsDBNull(rowApp("APBK_APPFROMMODULE")) = False Then
                                                            If rowApp("APBK_APPFROMMODULE") = "WP" Then
                                                                ''do nothing for WP
                                                            ElseIf rowApp("APBK_APPFROMMODULE") = "PP" Then
                                                                sStatusHtml = sStatusHtml + " <div title='Appointment from Patient Portal'  style='width: 19px;background-color: rgb(253, 108, 5);color: white; float: left; margin-right: 4px;text-shadow:none;'>PP</div>"
                                                            ElseIf rowApp("APBK_APPFROMMODULE") = "MM" Then
                                                                sStatusHtml = sStatusHtml + " <div title='Appointment from Media Partner' class='LGShadow' style='width: 19px;background-color:rgb(253, 108, 5);padding: 2px;border-radius: 5px;color: white; float: left; margin-right: 4px;'>MM</div>"
                                                            End If
                                                        End If

                                                        If TimeFormatCAS.Equals("24") Then
                                                            sStatusHtml = sStatusHtml + "<span class='AppTime'>" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "</span> - "
                                                        Else
                                                            sStatusHtml = sStatusHtml + "<span class='AppTime'>" & sDtfrom.ToString("hh:mm tt", CultureInfo.InvariantCulture) & "</span> - "
                                                        End If

                                                        sStatusHtml = sStatusHtml + "" & HttpUtility.HtmlEncode(StrConv(rowApp("ApBk_PtName") & "", vbProperCase)) & ""
                                                        If nSlot > 1 Then
                                                            ' For a 09:00–09:30 booking with 15-minute slots,
                                                            ' the span is 30 and nSlot is 3. The line reads "3
                                                            ' Slots [45 Minutes]", the span plus one slot.
                                                            sStatusHtml = ("" & sStatusHtml & "<br/><span class='AppSlotStatus'>" & nSlot & " Slots [") & nSpanMinutes + row("SlotDuation") & " Minutes]</span>"
                                                        End If
                                                        ' With standby allowed the regular booking takes the
                                                        ' left half, leaving the right half for a standby
                                                        ' booking or its free slot.
                                                        sSlotClass = sSlotClass + " AppEditSlot app WCPer"
                                                        If sAllowStandBy <> "N" Then
                                                            sSlotClass = sSlotClass + " Left50"
                                                        End If

                                                        ' Action classes go only to appointments not yet
                                                        ' marked arrived. Arrived ones are limited to the
                                                        ' cancel classes set above.
                                                        If rowApp("ApBk_AppArrivalMark") = "N" Then
                                                            If urAppEntry.Edit Then
                                                                Dim dt As Date
                                                                If Date.TryParseExact((DateTime_Start.AddDays(vn_days).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " " & sDtfrom.ToString("HH:mm:ss", CultureInfo.InvariantCulture)), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, dt) Then
                                                                    If Date.Compare(dt, Date.Now.AddDays(nGracePeriod)) >= 0 Then
                                                                        sSlotClass = sSlotClass & " EditEvent"
                                                                    End If
                                                                End If
                                                            End If
                                                            ' A booking with a patient number can get
                                                            ' NewVisitEdit, and one without can get
                                                            ' NewRegistration. Both apply only on the day equal
                                                            ' to today plus the grace days. DateTime_Start has
                                                            ' no time of day, so the equality holds for that
                                                            ' whole column.
                                                            If IsDBNull(rowApp("APBK_PTNO")) = False Then
                                                                If urVisitEntry.Edit = True Then
                                                                    If Date.Compare(DateTime_Start.AddDays(vn_days), Date.Now.Date.AddDays(nGracePeriod)) = 0 Then
                                                                        sSlotClass = sSlotClass + " NewVisitEdit"
                                                                    End If
                                                                End If
                                                            ElseIf urNewRegistration.Add Then
                                                                If Date.Compare(DateTime_Start.AddDays(vn_days), Date.Now.Date.AddDays(nGracePeriod)) = 0 Then
                                                                    sSlotClass = sSlotClass + " NewRegistration"
                                                                End If
                                                            End If
                                                        End If

                                                        sbHtml.AppendLine("<div class='" & sSlotClass & "'  " & sSlotAttributes & ">" & sStatusHtml)
                                                        sbHtml.AppendLine("</div>")
                                                    End If

                                                    ' SlotNo rises for every regular row, drawn or
                                                    ' skipped as a repeat, so serial numbers keep
                                                    ' counting each slot a long appointment covers.
                                                    nPrevAppSlNo = rowApp("ApBk_SLNO")
                                                    SlotNo = SlotNo + 1
                                                Else
                                                    ' A standby row with standby disallowed draws
                                                    ' nothing. Its serial is still recorded below.
                                                    If sAllowStandBy <> "N" Then

                                                        ' Mode "FS" is the free regular half on the left
                                                        ' beside a lone standby booking. It uses the plain
                                                        ' token, unlike the standby div itself.
                                                        If rowAppointment.Count = 1 Then
                                                            sSlotAttributes = " data-date='" & row("datestring") & "'"
                                                            sSlotAttributes = sSlotAttributes & " data-doc='" & row("DocCode") & "'"
                                                            sSlotAttributes = sSlotAttributes & " data-slot='" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "'"
                                                            sSlotAttributes = sSlotAttributes & " data-Sch='" & row("ScheduleCode") & "'"
                                                            sSlotAttributes = sSlotAttributes & " data-mode='FS'"
                                                            sSlotAttributes = sSlotAttributes & " id='divSlot" & DateTime_Start.AddDays(vn_days).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & sDtfrom.ToString("HHmm", CultureInfo.InvariantCulture) & token & vn_days & "'"
                                                            sSlotAttributes = sSlotAttributes & " data-token='" & token & "'"
                                                            sSlotAttributes = sSlotAttributes & " data-serialno='" & SlotNo & "'"

                                                            If IsDBNull(rowApp("OPDC_CODE")) = False Then
                                                                If Len(Trim(rowApp("OPDC_CODE"))) > 0 Then

                                                                    sSlotAttributes = sSlotAttributes & " data-opdcode='" & rowApp("OPDC_CODE") & "'"
                                                                Else
                                                                    sSlotAttributes = sSlotAttributes & " data-opdcode=''"
                                                                End If
                                                            End If

                                                            ' Unlike the other free slots, NewRegistration here
                                                            ' is added to any slot that qualifies for NewEvent,
                                                            ' with no test that the slot falls on today plus the
                                                            ' grace days.
                                                            sSlotClass = "AppNewSlot gray WCPer Left50"

                                                            If urAppEntry.Add Then
                                                                Dim dt As Date
                                                                If Date.TryParseExact((DateTime_Start.AddDays(vn_days).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " " & sDtfrom.ToString("HH:mm:ss", CultureInfo.InvariantCulture)), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, dt) Then
                                                                    If Date.Compare(dt, Date.Now.AddDays(nGracePeriod)) >= 0 Then
                                                                        sSlotClass = sSlotClass & " NewEvent"
                                                                        If urNewRegistration.Add Then
                                                                            sSlotClass = sSlotClass & " NewRegistration"
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If

                                                            sbHtml.AppendLine("<div class='" & sSlotClass & "'  " & sSlotAttributes & ">")
                                                            sbHtml.AppendLine("<span class='spnSerialno' style='color:#DCD2D2;'>" & SlotNo & "</span>")
                                                            If TimeFormatCAS.Equals("24") Then
                                                                sbHtml.AppendLine("<span>" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "</span>")
                                                            Else
                                                                sbHtml.AppendLine("<span>" & sDtfrom.ToString("hh:mm tt", CultureInfo.InvariantCulture) & "</span>")
                                                            End If

                                                            If IsDBNull(row("OPShort")) = False Then
                                                                Dim shCode As String = ""
                                                                Dim opDsc As String = ""
                                                                shCode = row("OPShort")
                                                                If IsDBNull(row("OPDescription")) = False Then
                                                                    opDsc = row("OPDescription")
                                                                End If
                                                                sbHtml.AppendLine("<span class='spnShortcode' title='" & HttpUtility.HtmlAttributeEncode(opDsc) & "'>" & shCode.Trim.Substring(0, 1) & "</span>")
                                                            End If
                                                            sbHtml.AppendLine("</div>")
                                                            ' This reset is overwritten just below when the
                                                            ' standby booking is new. When it is a repeat, nSlot
                                                            ' stays 1 for the cursor.
                                                            nSlot = 1
                                                        End If
                                                        ' A standby booking is drawn once per serial. Its
                                                        ' own span plus one sets its height and slot text,
                                                        ' as for regular bookings.
                                                        If nPrevStandBySlNo <> rowApp("ApBk_SLNO") Then

                                                            sSlotClass = ""
                                                            nSpanMinutes = DateDiff(DateInterval.Minute, rowApp("ApBk_AppFrom"), rowApp("ApBk_AppTo"))
                                                            nSlot = (nSpanMinutes / row("SlotDuation")) + 1
                                                            sSlotAttributes = "data-date='" & row("datestring") & "'"
                                                            sSlotAttributes = sSlotAttributes & " data-doc='" & row("DocCode") & "'"
                                                            sSlotAttributes = sSlotAttributes & " data-slot='" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "'"
                                                            sSlotAttributes = sSlotAttributes & " data-Sch='" & row("ScheduleCode") & "'"
                                                            If rowAppointment.Count > 1 Then
                                                                sSlotAttributes = sSlotAttributes & " data-mode='AS'"
                                                            Else
                                                                sSlotAttributes = sSlotAttributes & " data-mode='S'"
                                                            End If

                                                            sSlotAttributes = sSlotAttributes & " data-app='" & rowApp("ApBk_SLNO") & "'"
                                                            sSlotAttributes = sSlotAttributes & " data-Lh='" & rowApp("ApBk_LocalHospitalCode") & "'"
                                                            sSlotAttributes = sSlotAttributes & " data-tooltip='" & rowApp("ApBk_SLNO") & "'"
                                                            ' The id takes the token offset by 749, as the "AF"
                                                            ' half does. data-token comes from the booking's
                                                            ' stored ApBk_AppToken rather than the running
                                                            ' counter.
                                                            sSlotAttributes = sSlotAttributes & " id='divSlot" & DateTime_Start.AddDays(vn_days).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & sDtfrom.ToString("HHmm", CultureInfo.InvariantCulture) & (token + 749) & vn_days & "'"
                                                            sSlotAttributes = sSlotAttributes & " data-token='" & rowApp("ApBk_AppToken") & "'"
                                                            sSlotAttributes = sSlotAttributes & " data-serialno='" & SlotNo & "'"
                                                            If IsDBNull(rowApp("ApBk_AppRemarks")) = False Then
                                                                If Len(Trim(rowApp("ApBk_AppRemarks"))) > 0 Then
                                                                    sSlotAttributes = sSlotAttributes & " data-Remarks='" & HttpUtility.HtmlEncode(rowApp("ApBk_AppRemarks").ToString()) & "'"
                                                                Else
                                                                    sSlotAttributes = sSlotAttributes & " data-Remarks=''"
                                                                End If
                                                            End If

                                                            If IsDBNull(rowApp("ApBk_PtNo")) = False Then
                                                                If Len(Trim(rowApp("ApBk_PtNo"))) > 0 Then
                                                                    sSlotAttributes = sSlotAttributes & " data-ptno='" & rowApp("ApBk_PtNo") & "'"
                                                                Else
                                                                    sSlotAttributes = sSlotAttributes & " data-ptno=''"
                                                                End If
                                                            End If

                                                            sSlotAttributes = sSlotAttributes & " title='" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "-" & HttpUtility.HtmlEncode(StrConv(rowApp("ApBk_PtName") & "", vbProperCase))

                                                            If IsDBNull(rowApp("ApBk_AppRemarks")) = False AndAlso Len(Trim(rowApp("ApBk_AppRemarks"))) > 0 Then
                                                                sSlotAttributes = sSlotAttributes & " [ " & HttpUtility.HtmlEncode(rowApp("ApBk_AppRemarks").ToString()) & " ]"
                                                                If rowApp("AppType") = "D" Then
                                                                    sSlotClass = sSlotClass & " NoButtons"
                                                                End If
                                                            End If
                                                            sSlotAttributes = sSlotAttributes & "' "

                                                            If nSlot > 1 Then
                                                                sSlotAttributes = sSlotAttributes & " style='height:" & (nSlotHeight * nSlot) - 2 & "px;'"
                                                            End If

                                                            sStatusHtml = ""
                                                            If rowApp("ApBk_AppArrivalMark") = "Y" Then
                                                                sStatusHtml = "<img src='img/Arrived.png' border='0'  class='Arrived' />"

                                                                If IsDBNull(rowApp("ApBk_PtNo")) = True Or rowApp("ApBk_PtNo").ToString.Trim = "" Then
                                                                    sSlotClass = sSlotClass & " NoCancel "
                                                                ElseIf bCancelVisit = True AndAlso Not rowApp("AppType") = "D" Then
                                                                    sSlotClass = sSlotClass & " NoCancel CancelVisit "
                                                                End If
                                                            ElseIf rowApp("ApBk_AppConfirm") = "Y" Then
                                                                sStatusHtml = "<img src='img/confirm.png' border='0'  class='Confirmed' />"
                                                            End If
                                                            If rowApp("VSC_FOLLOWUP") = "Y" Then
                                                                sStatusHtml = sStatusHtml + "<img src='Img/followup.png' border='0'   class='FollowUP' />"
                                                            End If

                                                            If rowApp("ADC_TELECONSULT") = "Y" Then
                                                                sStatusHtml = sStatusHtml + "<img src='Img/Tele-medicine.png' border='0'   class='Teleconsult' />"
                                                            End If
                                                            If IsDBNull(rowApp("ApBk_PtNo")) = True Or rowApp("ApBk_PtNo").ToString.Trim = "" Then
                                                                sStatusHtml = sStatusHtml + "<img src='img/add_fd.png' border='0'    class='NewPatient' />"
                                                            End If

                                                            If IsDBNull(rowApp("pttype")) = False Then
                                                                If rowApp("pttype") = "VI" Then
                                                                    sStatusHtml = sStatusHtml + "<img src='img/vip.png' border='0' style='margin-top: 0%;float:left;' class='ImgVIP'/>"
                                                                ElseIf rowApp("pttype") = "VV" Then
                                                                    sStatusHtml = sStatusHtml + "<img src='img/vvip.png' border='0'  style='margin-top: 0%;float:left;' class='ImgVVIP'   />"
                                                                End If
                                                            End If
                                                            If IsDBNull(rowApp("APBK_APPFROMMODULE")) = False Then
                                                                If rowApp("APBK_APPFROMMODULE") = "WP" Then
                                                                    ''do nothing for WP
                                                                ElseIf rowApp("APBK_APPFROMMODULE") = "PP" Then
                                                                    sStatusHtml = sStatusHtml + " <div title='Appointment from Patient Portal'  style='width: 19px;background-color: rgb(253, 108, 5);color: white; float: left; margin-right: 4px;text-shadow:none;'>PP</div>"
                                                                ElseIf rowApp("APBK_APPFROMMODULE") = "MM" Then
                                                                    sStatusHtml = sStatusHtml + " <div title='Appointment from Media Partner' class='LGShadow' style='width: 19px;background-color:rgb(253, 108, 5);padding: 2px;border-radius: 5px;color: white; float: left; margin-right: 4px;'>MM</div>"
                                                                End If
                                                            End If
                                                            If TimeFormatCAS.Equals("24") Then
                                                                sStatusHtml = sStatusHtml + "<span class='AppTime'>" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "</span> - "
                                                            Else
                                                                sStatusHtml = sStatusHtml + "<span class='AppTime'>" & sDtfrom.ToString("hh:mm tt", CultureInfo.InvariantCulture) & "</span> - "
                                                            End If

                                                            sStatusHtml = sStatusHtml + "" & HttpUtility.HtmlEncode(StrConv(rowApp("ApBk_PtName") & "", vbProperCase)) & ""
                                                            If nSlot > 1 Then
                                                                sStatusHtml = ("" & sStatusHtml & "<br/><span class='AppSlotStatus'>" & nSlot & " Slots [") & nSpanMinutes + row("SlotDuation") & " Minutes]</span>"
                                                            End If

                                                            ' appStandBy and Right50 place the standby booking
                                                            ' on the right half, opposite the regular booking or
                                                            ' the free "FS" slot.
                                                            sSlotClass = sSlotClass + " AppEditSlot appStandBy app WCPer Right50 W7"
                                                            If rowApp("ApBk_AppArrivalMark") = "N" Then
                                                                If urAppEntry.Edit Then
                                                                    Dim dt As Date
                                                                    If Date.TryParseExact((DateTime_Start.AddDays(vn_days).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " " & sDtfrom.ToString("HH:mm:ss", CultureInfo.InvariantCulture)), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, dt) Then
                                                                        If Date.Compare(dt, Date.Now.AddDays(nGracePeriod)) >= 0 Then
                                                                            sSlotClass = sSlotClass & " EditEvent"
                                                                        End If
                                                                    End If
                                                                End If
                                                                ' These rules mirror those for regular bookings:
                                                                ' NewVisitEdit with a patient number,
                                                                ' NewRegistration without one, each only on the day
                                                                ' equal to today plus the grace days.
                                                                If IsDBNull(rowApp("APBK_PTNO")) = False Then
                                                                    If urVisitEntry.Edit = True Then
                                                                        If Date.Compare(DateTime_Start.AddDays(vn_days), Date.Now.Date.AddDays(nGracePeriod)) = 0 Then
                                                                            sSlotClass = sSlotClass + " NewVisitEdit"
                                                                        End If
                                                                    End If
                                                                ElseIf urNewRegistration.Add Then
                                                                    If Date.Compare(DateTime_Start.AddDays(vn_days), Date.Now.Date.AddDays(nGracePeriod)) = 0 Then
                                                                        sSlotClass = sSlotClass + " NewRegistration"
                                                                    End If
                                                                End If
                                                            End If

                                                            sbHtml.AppendLine("<div class='" & sSlotClass & "' " & sSlotAttributes & ">" & sStatusHtml & "</div>")
                                                        End If
                                                    End If
                                                    ' The serial is recorded even when nothing was
                                                    ' drawn, so the next slot of the same standby
                                                    ' booking is skipped either way.
                                                    nPrevStandBySlNo = rowApp("ApBk_SLNO")
                                                End If
                                            Next
                                            ' The cursor advances one slot after any booked slot,
                                            ' whatever span the bookings had. Covered slots are
                                            ' then revisited and skipped by the serial checks.
                                            nSlot = 1
                                        Else
                                            ' With no block, break or booking at this time, the
                                            ' slot is free. It gets mode "F" and one slot of
                                            ' advance.
                                            nSlot = 1
                                            sSlotAttributes = " data-date='" & row("datestring") & "'"
                                            sSlotAttributes = sSlotAttributes & " data-doc='" & row("DocCode") & "'"
                                            sSlotAttributes = sSlotAttributes & " data-slot='" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "'"
                                            sSlotAttributes = sSlotAttributes & " data-Sch='" & row("ScheduleCode") & "'"
                                            sSlotAttributes = sSlotAttributes & " data-mode='F'"
                                            sSlotAttributes = sSlotAttributes & " id='divSlot" & DateTime_Start.AddDays(vn_days).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & sDtfrom.ToString("HHmm", CultureInfo.InvariantCulture) & token & vn_days & "'"
                                            sSlotAttributes = sSlotAttributes & " data-token='" & token & "'"
                                            sSlotAttributes = sSlotAttributes & " data-serialno='" & SlotNo & "'"
                                            ' The free slot's department code comes from the
                                            ' schedule row, not from a booking.
                                            If IsDBNull(row("OPDC_CODE")) = False Then
                                                sSlotAttributes = sSlotAttributes & " data-OPDCode='" & row("OPDC_CODE") & "'"
                                            End If

                                            sSlotClass = "AppNewSlot gray WCPer"
                                            If urAppEntry.Add Then
                                                Dim dt As Date
                                                If Date.TryParseExact((DateTime_Start.AddDays(vn_days).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " " & sDtfrom.ToString("HH:mm:ss", CultureInfo.InvariantCulture)), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, dt) Then
                                                    If Date.Compare(dt, Date.Now.AddDays(nGracePeriod)) >= 0 Then
                                                        sSlotClass = sSlotClass & " NewEvent"
                                                        If urNewRegistration.Add Then
                                                            If Date.Compare(DateTime_Start.Date.AddDays(vn_days), Date.Now.Date.AddDays(nGracePeriod)) = 0 Then
                                                                sSlotClass = sSlotClass & " NewRegistration"
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            sbHtml.AppendLine("<div class='" & sSlotClass & "'  " & sSlotAttributes & ">")
                                            sbHtml.AppendLine("<span class='spnSerialno' style='color:#DCD2D2;'>" & SlotNo & "</span>")
                                            If TimeFormatCAS.Equals("24") Then
                                                sbHtml.AppendLine("<span>" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "</span>")
                                            Else
                                                sbHtml.AppendLine("<span>" & sDtfrom.ToString("hh:mm tt", CultureInfo.InvariantCulture) & "</span>")
                                            End If

                                            If IsDBNull(row("OPShort")) = False Then
                                                Dim shCode As String = ""
                                                Dim opDsc As String = ""
                                                shCode = row("OPShort")
                                                If IsDBNull(row("OPDescription")) = False Then
                                                    opDsc = row("OPDescription")
                                                End If
                                                sbHtml.AppendLine("<span class='spnShortcode' title='" & HttpUtility.HtmlAttributeEncode(opDsc) & "'>" & shCode.Trim.Substring(0, 1) & "</span>")
                                            End If
                                            sbHtml.AppendLine("</div>")
                                            ' Each free slot adds one to the serial that shows in
                                            ' the next slot.
                                            SlotNo = SlotNo + 1
                                        End If
                                    End If
                                End If
                                ' This guard keeps the loop advancing when a short break rounded
                                ' nSlot down to zero.
                                If nSlot = 0 Then nSlot = 1
                                ' The cursor advances by nSlot slot durations. For example, 5
                                ' slots of 15 minutes after a leave span move it 75 minutes.
                                sDtfrom = sDtfrom.AddMinutes(row("SlotDuation") * nSlot)
                            Loop
                            ' A 50 px spacer separates consecutive schedule rows within the same
                            ' day column.
                            sbHtml.AppendLine("<div class='WCPer' style='height:50px;float:left;'>&nbsp;</div>")
                        Next

                        ' With no schedule row for the day, a "No Schedule" message is shown. The
                        ' extra closing div ends DocDiv, as the plain close does in the last
                        ' branch.
                        If blnAppFound = False Then
                            sbHtml.AppendLine("    <div style='text-align: center;background-color: rgba(235, 235, 235, 0.62);width: 90%' >")
                            sbHtml.AppendLine("No Schedule")
                            sbHtml.AppendLine("    </div>")
                            sbHtml.AppendLine("    </div>")
                        ElseIf bln_Hoc_found = False Then

                            sbHtml.AppendLine("    <div style='text-align: center;background-color: rgba(235, 235, 235, 0.62);width: 90%' >")
                            sbHtml.AppendLine("No Consulting Days")
                            sbHtml.AppendLine("    </div>")
                            sbHtml.AppendLine("    </div>")
                        Else
                            sbHtml.AppendLine("    </div>")
                        End If
                        ' Both flags are cleared per day so the next column's message depends only
                        ' on its own schedule rows.
                        blnAppFound = False
                        bln_Hoc_found = False
                        ' This closes divDocOuter for a working day. A holiday closes it inside
                        ' its own branch.
                        sbHtml.AppendLine("</div>")
                    End If
                Next
                ' The summary is built by FillAppSummary from the same appointment table and
                ' seven-day range as the grid.
                sbHtml.AppendLine(FillAppSummary(dtm, DateTime_Start, DateTime_Start.AddDays(app_days), sDoctors))
                ' The hidden fields give client script the current page and the shifted start date
                ' in dd/MM/yyyy, so the next request can page from them.
                sbHtml.AppendLine("<input type='hidden' id='txtCurPage' value='" & nCurrentPage & "'/>")
                sbHtml.AppendLine("<input type='hidden' id='txtCurDate' value='" & DateTime_Start.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'/>")
                sbHtml.AppendLine("</div>")
                ' The markup is written in one call. On an exception none of the partly built grid
                ' reaches the response.
                Response.Write(sbHtml.ToString)

            Catch ex As Exception
                ' The log entry carries the method name, the exception message and the raw request
                ' URL. The client then receives only a plain failure text in place of the grid.
                gen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
                Response.Write("Failed to Display Appointment Slots.")
            End Try
        Finally
        End Try
    End Sub
#End Region


End Class
