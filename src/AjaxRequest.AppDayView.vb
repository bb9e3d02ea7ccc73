Imports System.Linq
Imports System.Net.Mail
Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Data.SqlClient
Imports System.Configuration
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports CASWebService.clsSMS
Imports Cylaza.Mediware.CAS.Domain.SMSBLL
Imports System.Text
Imports System.Globalization


Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "AppDayView"
    ''' <summary>
    ''' Builds the whole appointment day view as one HTML string and writes it straight to the
    ''' Response. The view covers the doctors in sDoctors, a comma separated list of codes, on the
    ''' date sDate, given as dd/MM/yyyy. All tables for the day are loaded once up front. The method
    ''' then chooses which doctors get a column and renders a holiday notice, a "No Schedule" box,
    ''' or one paged column per doctor. It ends by appending the summary and hidden paging fields.
    ''' nCurrentPage is zero based and nDisplayCount is the number of doctor columns per page.
    ''' </summary>
    Private Sub AppDayView(Hospital As String, sDate As String, sDoctors As String, Optional ByVal nCurrentPage As Integer = 0, Optional ByVal nDisplayCount As Integer = 7, Optional ByVal bShowScheduledDoctors As Boolean = True, Optional ByVal TimeFormatCAS As String = "")
        Dim GenFun As New GenFunction
        Dim ScheduleDetails As New Cylaza.Mediware.CAS.Domain.ScheduleBLL
        Dim blAppoinment As New Cylaza.Mediware.CAS.Domain.AppointmentBLL
        Dim dtScheduleDetails As New DataTable
        Dim dtAppoinmentDetails As New DataTable
        Dim dtHospitalHolidays As New DataTable
        Dim dtSlotBlockings As DataTable
        Dim SelectedDate As Date
        Dim blDoctor As Cylaza.Mediware.CAS.Domain.DoctorBLL
        Dim lstDoc As List(Of DoctorDto)
        Dim bsAppSlotBLK As Cylaza.Mediware.CAS.Domain.AppBlockBLL
        Dim sbHTML As StringBuilder
        Dim dtNonConsultingDay As DataTable
        Dim dtDoctorLeave As DataTable
        Dim nAppCount As Integer
        Dim iAssignRoomCount As Integer
        Dim sAppTitle As String
        Dim sSlotClass As String
        Dim sStatusVis As String
        ' Holds the doctor code of the previous schedule row while the doctor list is built, so
        ' repeated rows for the same doctor add only one entry.
        Dim sLastDoc As String = ""
        lstDoc = New List(Of DoctorDto)
        blDoctor = New Cylaza.Mediware.CAS.Domain.DoctorBLL()
        bsAppSlotBLK = New Cylaza.Mediware.CAS.Domain.AppBlockBLL()
        dtSlotBlockings = New DataTable
        sbHTML = New StringBuilder()
        Dim nDoccnt As Integer = 0
        Dim nPosition As Integer = 1
        Dim nSlotshead As Integer = 0
        ' Pixel height of one slot. A block, leave or appointment spanning n slots is drawn 25 * n
        ' - 2 pixels tall, so three slots give 73px.
        Dim nSlotHeight As Integer = 25
        Dim bAddWaitingTR As Boolean = False
        Dim bIsOnLeave As Boolean = False
        Dim bIsHospHoliday As Boolean = False
        Dim sSlotTitle As String = ""
        Dim sHolidayDesc As String = ""
        ' Serial numbers of the last normal and the last standby appointment card drawn. They are
        ' declared at method level, so they keep their values across slot times, schedule sessions
        ' and doctors. An appointment whose serial equals the previous one is therefore not drawn
        ' a second time.
        Dim nPrevSlotEntry As Long = 0
        Dim nPrevNewSlotEntry As Long = 0
        Dim tokenappnew As String = ""
        Dim cWidth As Integer = 0
        Dim objuserrights As New Cylaza.Mediware.CAS.Core.UserRightsDto
        Dim objuserprofileBLL As New Cylaza.Mediware.CAS.Domain.UserProfileBLL
        Dim objBlockrights As New Cylaza.Mediware.CAS.Core.UserRightsDto()
        Dim objNewregistrationrights As New Cylaza.Mediware.CAS.Core.UserRightsDto()
        Dim objVisitEntryrights As New Cylaza.Mediware.CAS.Core.UserRightsDto()
        Dim nPositionCount As Integer = 0
        Dim nGraceTimeDt1 As Integer = 0

        ' Grace offset in days, read from the application settings. A missing key converts to 0
        ' through CInt, and negative values are clamped to 0. The offset is added to the current
        ' date and time in every check that decides whether a slot still gets its add, edit,
        ' unblock or registration classes.
        nGraceTimeDt1 = CInt(ConfigurationManager.AppSettings("AppointmentGraceTimeforCAS"))
        If IsNothing(nGraceTimeDt1) Then nGraceTimeDt1 = 0
        If nGraceTimeDt1 < 0 Then nGraceTimeDt1 = 0

        Try
            Dim objAppBLL As New Cylaza.Mediware.CAS.Domain.AppointmentBLL()
            ' Element 2 of the returned array is the hospital-wide standby flag. Together with
            ' each doctor's own setting, it decides whether slots are split into two halves.
            Dim arrHosptimeformatTypeCln As String() = objAppBLL.getHospitalTimeFormatType()
            Dim sHospStandByCAS As String = arrHosptimeformatTypeCln(2)
            Dim bIshorizontalSlot As String = "Y"

            ' Rights are looked up with the Hospital argument as passed in, before Hospital is
            ' replaced by the session value further down. Appointment entry rights feed the
            ' NewEvent and EditEvent classes, and slot blocking rights feed UnBlockEvent. New
            ' registration rights feed NewRegistration, and visit entry rights feed NewVisitEdit.
            objuserrights = objuserprofileBLL.GetUserRights(Session("UserCode"), "WP", "APPOINTMENT ENTRY", Hospital)
            objBlockrights = objuserprofileBLL.GetUserRights(Session("UserCode"), "WP", "APPOINTMENT SLOT BLOCKING", Hospital)
            objNewregistrationrights = objuserprofileBLL.GetUserRights(Session("UserCode"), "WP", "NEW REGISTRATION", Hospital)
            objVisitEntryrights = objuserprofileBLL.GetUserRights(Session("UserCode"), "WP", "VISIT ENTRY", Hospital)

            Dim bIsShowCancelVisit As Boolean = False
            ' Any positive count of the ALLOW_CANCEL_VISIT right lets arrived appointments with a
            ' patient number, other than type "D", carry the CancelVisit class.
            Dim llallowcount As Integer = New Cylaza.Mediware.CAS.Domain.LabResultBLL().GetUserRightsCount(Hospital, Session("UserCode"), Session("UserName"), "OP", "S", "ALLOW_CANCEL_VISIT")
            If llallowcount > 0 Then
                bIsShowCancelVisit = True
            End If

            ' Page size used for paging the doctor columns and for the page count written at the
            ' end.
            iAssignRoomCount = nDisplayCount
            ' An empty or unparsable date falls back to today, so the view always has a day to
            ' show.
            If sDate = "" Then
                SelectedDate = Date.Today
            ElseIf GenFun.ConvertToDate(sDate, SelectedDate, "dd/MM/yyyy") = False Then
                SelectedDate = Date.Today
            End If
            '-- CHECK IF DR SCHEDULE AVAILABLE

            Hospital = Session("HoCode")

            ' From here on Hospital is the session hospital. Schedule, appointments, blockings and
            ' non-consulting days are all fetched for the single day SelectedDate, passed as both
            ' the start and the end of the range.
            dtScheduleDetails = ScheduleDetails.GetScheduleForDoctor(sDoctors, SelectedDate, SelectedDate, Hospital)
            '-- GET APPOINTMENT DETAILS AS DT
            dtAppoinmentDetails = blAppoinment.GetAppointmentAsDt(sDoctors, SelectedDate, SelectedDate, Session("HoCode"))
            dtSlotBlockings = bsAppSlotBLK.GetAppSlotBlockingForDoctor(Hospital, sDoctors, SelectedDate, SelectedDate)
            dtNonConsultingDay = New Cylaza.Mediware.CAS.Domain.AppointmentBLL().GetNonConsultingDays(sDoctors, Hospital)
            Dim dr As DataRow
            If bShowScheduledDoctors Then
                ' Schedule rows are read sorted by doctor name, so each doctor's rows sit
                ' together. Comparing the code with the previous row's code then adds each doctor
                ' once, in name order.
                For Each dr In dtScheduleDetails.Select("", "[DocName]")
                    Dim objDoc As New Cylaza.Mediware.CAS.Core.DoctorDto
                    '--
                    If sLastDoc <> dr("DocCode") Then
                        objDoc.DoCode = dr("DocCode")
                        objDoc.DocName = dr("DocName")
                        objDoc.Speciality = dr("Speciality")
                        sLastDoc = objDoc.DoCode
                        lstDoc.Add(objDoc)
                    End If
                Next
            Else
                Dim objDoc As New Cylaza.Mediware.CAS.Core.DoctorDto
                Dim objCriteria As New Criteria
                ' Builds an SQL IN list from the comma separated codes, doubling any single quote
                ' first. For example, D1,D2 becomes 'D1','D2'. This branch lists the requested
                ' doctors even when they have no schedule that day.
                objCriteria.Add("DoCode", "IN", "'" & sDoctors.Replace("'", "''").Replace(",", "','") & "'", "")

                lstDoc = blDoctor.Retrieve(objCriteria)

            End If
            ' Total number of doctors. It drives the "No Schedule" check, the column width and the
            ' page count.
            nDoccnt = lstDoc.Count

            dtDoctorLeave = New Cylaza.Mediware.CAS.Domain.AppointmentBLL().GetDoctorsLeaveFortheDay(sDoctors, SelectedDate, Session("HoCode"))
            dtHospitalHolidays = New Cylaza.Mediware.CAS.Domain.AppointmentBLL().GetHospitalHolidays(Hospital)


            sbHTML.Append("<div style='width:100%; overflow:auto'>")
            ' Each holiday date is turned into a dd/MM/yyyy string and parsed back, which drops
            ' any time part before comparing with SelectedDate. The first matching holiday
            ' supplies the description shown.
            If Not IsNothing(dtHospitalHolidays) AndAlso dtHospitalHolidays.Rows.Count > 0 Then
                For Each drholi As DataRow In dtHospitalHolidays.Rows
                    Dim s1 As String = GenFun.GetDateString(drholi("HOD_DATE"), "dd/MM/yyyy")
                    Dim sel As Date
                    GenFun.ConvertToDate(s1, sel, "dd/MM/yyyy")
                    If SelectedDate = sel Then
                        bIsHospHoliday = True
                        sHolidayDesc = If(IsDBNull(drholi("HOC_DESC")) = False, drholi("HOC_DESC"), "")
                        Exit For
                    End If
                Next
            End If

            ' A hospital holiday takes precedence over everything else. No doctor column is drawn
            ' at all on that day, even if schedules exist.
            If bIsHospHoliday Then
                sbHTML.AppendLine("    <div class='DocDiv' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:98%' id='Doc01Div'>")
                sbHTML.AppendLine(" <div style='background-color: #CA0505;color: #FFF;padding: 12px;border-radius: 6px;margin-top: 10px;margin-left: 10px;font-size: 2em;'> Hospital Holiday </div>")
                sbHTML.AppendLine(" <div style='background-color: #F8AC00; color:white;padding: 3px;border-radius: 6px;margin-top: 10px;margin-left: 10px;font-size: 3em;'> " & HttpUtility.HtmlEncode(sHolidayDesc) & " </div>")
                sbHTML.AppendLine("    </div>")
                sbHTML.AppendLine("    </div>")
            ElseIf nDoccnt = 0 Then
                sbHTML.AppendLine("    <div class='DocDiv' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:100%' id='Doc01Div'>")
                sbHTML.AppendLine("No Schedule")
                sbHTML.AppendLine("    </div>")
                sbHTML.AppendLine("    </div>")
            Else

                ' nSlotshead counts doctors from 1 across the whole list. It selects the doctors
                ' of the current page and also becomes part of the column and slot ids.
                nSlotshead = 0
                For Each objDoc As DoctorDto In lstDoc

                    'Check setup DOC_SHOWSTANDBYAPP = 'Y' ,then show standby appointment
                    Dim dts As DataTable = New Cylaza.Mediware.CAS.Domain.AppointmentBLL().GetDrStandByappParam(objDoc.DoCode, Session("HoCode"))
                    Dim sShowStandByApp As String = "Y"
                    ' A doctor without a settings row, or with a null value, defaults to "Y" for
                    ' showing standby appointments.
                    If dts.Rows.Count > 0 AndAlso Not IsDBNull(dts.Rows(0)("DOC_SHOWSTANDBYAPP")) Then
                        sShowStandByApp = dts.Rows(0)("DOC_SHOWSTANDBYAPP").ToString
                    End If

                    ' Slots are split into left and right halves only when both the hospital
                    ' standby flag and the doctor's own flag are "Y". Otherwise every slot is
                    ' drawn at full width.
                    If sHospStandByCAS = "Y" Then
                        If sShowStandByApp = "Y" Then
                            bIshorizontalSlot = "Y"
                        Else
                            bIshorizontalSlot = "N"
                        End If
                    Else
                        bIshorizontalSlot = "N"
                    End If
                    nSlotshead = nSlotshead + 1

                    ' Only doctors numbered from nCurrentPage * page size + 1 up to one page
                    ' further are rendered. With 7 per page, page 0 shows doctors 1 to 7 and page
                    ' 1 shows doctors 8 to 14.
                    If nSlotshead >= nCurrentPage * iAssignRoomCount + 1 And nSlotshead < nCurrentPage * iAssignRoomCount + 1 + iAssignRoomCount Then
                        ' cWidth is the number of columns actually on screen, so fewer doctors
                        ' than the page size gives fewer, wider columns. It is emitted as the W
                        ' class on split half slots.
                        cWidth = IIf(nDoccnt < iAssignRoomCount, nDoccnt, iAssignRoomCount)
                        ' Each column takes an equal percentage, truncated by Int. Three doctors
                        ' with a page size of 7 give Int(100 / 3) = 33%, while 10 doctors give
                        ' Int(100 / 7) = 14%.
                        sbHTML.Append("<div class='divDocOuter' style='width:" & IIf(nDoccnt < iAssignRoomCount, Int(100 / nDoccnt), Int(100 / iAssignRoomCount)) & "%'>")
                        ' The header shows "Dr." with the name and speciality in proper case, HTML
                        ' encoded both in the tooltip and in the body. The doctor code travels in
                        ' data-doc.
                        sbHTML.AppendLine("<div title='" & HttpUtility.HtmlAttributeEncode("Dr. " & StrConv(objDoc.DocName.Trim & " (" & objDoc.Speciality.Trim, VbStrConv.ProperCase) & ")") & "' class='DoctorHead' data-doc='" & objDoc.DoCode & "' >" & HttpUtility.HtmlEncode("Dr. " & StrConv(objDoc.DocName.Trim & " (" & objDoc.Speciality.Trim, VbStrConv.ProperCase) & ")") & "</div>")
                        sbHTML.AppendLine("    <div class='DocDiv' id='DocDiv" & nSlotshead & "'>")

                        ' Per-doctor counters restart here. nPosition is the running slot
                        ' position, and nPositionCount is the serial number shown in each slot.
                        ' nAppCount is the number of slots the current item spans.
                        nAppCount = 1
                        nPosition = 1
                        nPositionCount = 1
                        bAddWaitingTR = False
                        ' Each schedule row is one consulting session with its own from and to
                        ' time, slot duration and break. A doctor may have several sessions, drawn
                        ' one after another.
                        For Each drSch As DataRow In dtScheduleDetails.Select("[DocCode]='" & objDoc.DoCode & "'")
                            bAddWaitingTR = True
                            Dim dtSlotTime As Date = CDate(drSch("fromTime"))

                            '-- CHECK IF SCHEDULE TITLE AVAILABLE
                            If IsDBNull(drSch("ScheduleTitle")) = False Then
                                ' An optional session title is drawn above the session's slots
                                ' after clearing any floats.
                                sbHTML.AppendLine("<div style='clear:both;'/><div class='SchTitleDiv'>" & HttpUtility.HtmlEncode(Trim(drSch("ScheduleTitle"))) & "</div>")
                            End If

                            ' Steps through the session one slot at a time. ToTime is inclusive,
                            ' so a slot starting exactly at ToTime is still drawn. The step size
                            ' depends on how many slots the current item consumed.
                            While dtSlotTime <= drSch("ToTime")
                                ' The slot time as a number in HHmm form, so 09:05 becomes 905.
                                ' Leave, blocking and appointment tables are matched against
                                ' numeric from and to columns in the same form.
                                Dim nTime As Double = Val(dtSlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture))
                                Dim sLeaveFilter As String = "[DO_CODE]='" & objDoc.DoCode & "' AND " & nTime & " >= [ST_TIME] AND " & nTime & "<=[EN_TIME] "
                                '-- CHECK DOC ON LEAVE
                                If dtDoctorLeave.Rows.Count > 0 Then
                                    Dim drnocon() As DataRow = dtDoctorLeave.Select(sLeaveFilter)
                                    If drnocon.Count > 0 Then
                                        bIsOnLeave = True
                                        sSlotTitle = drnocon(0)("DOC_REMARKS").ToString
                                        Dim nDimins As Integer = DateDiff(DateInterval.Minute, CDate(drnocon(0)("CSN_STIME")), CDate(drnocon(0)("CSN_ETIME")))
                                        ' Slots spanned equal the leave minutes divided by the
                                        ' slot duration, plus one for the starting slot. A leave
                                        ' from 10:00 to 10:30 with 15 minute slots covers 30 / 15
                                        ' + 1 = 3 slots, and the loop then jumps from 10:00 to
                                        ' 10:45.
                                        nAppCount = (nDimins / drSch("SlotDuation")) + 1
                                    End If
                                End If
                                If bIsOnLeave = True Then
                                    Dim sLeaveStyle As String = ""
                                    If nAppCount > 1 Then
                                        sLeaveStyle = " style='height:" & CStr(nSlotHeight * nAppCount - 2) & "px;width: 100%;color:black;font-weight:bold;'"
                                    End If

                                    sbHTML.AppendLine("<div class='leavediv WCPer' " & sLeaveStyle & " >Doctor on Leave</div>")
                                    ' The flag is cleared right after drawing, so the next slot is
                                    ' checked against the leave table again.
                                    bIsOnLeave = False
                                Else
                                    Dim sFilter As String = ""
                                    ' nPosition advances for every slot that is not on leave,
                                    ' including blocked, break, free and booked slots. It ends up
                                    ' in slot ids and tokens.
                                    nPosition = nPosition + 1
                                    '-- CHECK APPOINTMENT BLOCKED

                                    sFilter = "[AB_DoctorCode]='" & objDoc.DoCode & "' and "
                                    ' A blocking matches when the slot's HHmm value lies between
                                    ' the block's numeric from and to values, both inclusive.
                                    sFilter = sFilter & Val(dtSlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture)) & " >= [AB_AppNFrom] and "
                                    sFilter = sFilter & Val(dtSlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture)) & " <= [AB_AppNTo] "
                                    Dim drnotes() As DataRow = dtSlotBlockings.Select(sFilter)

                                    If drnotes.Count > 0 Then

                                        '-- GET NUMBER OF SLOTS TO BE GIVEN BY ITERATING MINUTES....
                                        Dim nDimins As Integer = DateDiff(DateInterval.Minute, CDate(drnotes(0)("AB_AppFrom")), CDate(drnotes(0)("AB_AppTo")))
                                        ' Same span rule as for leave. A block from 10:00 to 10:30
                                        ' on 15 minute slots gives nAppCount = 3, the box is 73px
                                        ' tall, and the next slot drawn is 10:45.
                                        nAppCount = (nDimins / drSch("SlotDuation")) + 1
                                        sAppTitle = " data-date='" & drSch("datestring") & "'"
                                        sAppTitle = sAppTitle & " data-doc='" & drSch("DocCode") & "'"
                                        sAppTitle = sAppTitle & " data-slot='" & dtSlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "'"
                                        sAppTitle = sAppTitle & " data-Sch='" & drSch("ScheduleCode") & "'"
                                        sAppTitle = sAppTitle & " data-mode='B'"
                                        sAppTitle = sAppTitle & " data-app='" & drnotes(0)("APBLK_NO") & "'"
                                        ' The slot id joins the date as yyyyMMdd, the slot time as
                                        ' HHmm, the position and the doctor number as strings. For
                                        ' example, 20240105 + 1000 + 4 + 2 gives
                                        ' divSlot2024010510004 followed by 2.
                                        sAppTitle = sAppTitle & " id='divSlot" & SelectedDate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & dtSlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture) & nPosition & "" & nSlotshead & "'"
                                        sAppTitle = sAppTitle & " data-token='" & nPosition & "'"
                                        If nAppCount > 1 Then
                                            sAppTitle = sAppTitle & " style='height:" & CStr(nSlotHeight * nAppCount - 2) & "px;'"
                                        End If

                                        sSlotClass = "appblock WCPer "

                                        ' The unblock class needs the slot blocking delete right.
                                        ' The end of the block plus one slot duration must also
                                        ' still lie at or after now plus the grace days. A block
                                        ' ending at 10:30 on 15 minute slots stays unblockable
                                        ' until 10:45 of SelectedDate when the grace is 0.
                                        If objBlockrights.Delete = True Then
                                            Dim dDtmArrival1 As Date

                                            If Date.TryParseExact(SelectedDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & " " & CDate(drnotes(0)("AB_AppTo")).ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AdjustToUniversal, dDtmArrival1) Then
                                                dDtmArrival1 = dDtmArrival1.AddMinutes(drSch("SlotDuation"))

                                                If dDtmArrival1 >= Date.Now.AddDays(nGraceTimeDt1) Then
                                                    sSlotClass = sSlotClass & " UnBlockEvent"
                                                End If
                                            End If

                                        End If

                                        ' TimeFormatCAS "24" shows 24 hour times such as 14:30.
                                        ' Any other value shows 12 hour times such as 02:30 PM,
                                        ' using the invariant culture.
                                        If TimeFormatCAS.Equals("24") Then
                                            sbHTML.AppendLine("<div " & sAppTitle & " class='" & sSlotClass & "'>" &
                                                              "<span class='AppTime'>" & dtSlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "</span> - " & HttpUtility.HtmlEncode(drnotes(0)("AB_BlockRemarks").ToString()))
                                        Else
                                            sbHTML.AppendLine("<div " & sAppTitle & " class='" & sSlotClass & "'>" &
                                                              "<span class='AppTime'>" & dtSlotTime.ToString("hh:mm tt", System.Globalization.CultureInfo.InvariantCulture) & "</span> - " & HttpUtility.HtmlEncode(drnotes(0)("AB_BlockRemarks").ToString()))
                                        End If

                                        sbHTML.AppendLine("</div>")
                                        ' After a multi-slot block, the position and serial
                                        ' counters jump past the covered slots. This keeps the
                                        ' numbering of later slots in step with the clock.
                                        If nAppCount > 1 Then
                                            nPosition = nPosition + nAppCount - 1
                                            nPositionCount = nPositionCount + nAppCount
                                        End If
                                        sAppTitle = ""
                                    ElseIf dtSlotTime >= drSch("BreakStartTime") And dtSlotTime < drSch("BreakEndTime") Then
                                        Dim nDimins As Integer = DateDiff(DateInterval.Minute, CDate(drSch("BreakStartTime")), CDate(drSch("BreakEndTime")))
                                        ' No plus one here, because the break end is exclusive. A
                                        ' 13:00 to 14:00 break on 15 minute slots gives 4 slots,
                                        ' and the next slot drawn is 14:00.
                                        nAppCount = (nDimins / drSch("SlotDuation"))
                                        If nAppCount > 1 Then
                                            nPosition = nPosition + nAppCount - 1
                                        End If
                                        sAppTitle = ""
                                        If TimeFormatCAS.Equals("24") Then
                                            sbHTML.AppendLine("<div class='blue WCPer' " & sAppTitle & ">" & dtSlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & " - Break</div>")
                                        Else
                                            sbHTML.AppendLine("<div class='blue WCPer' " & sAppTitle & ">" & dtSlotTime.ToString("hh:mm tt", System.Globalization.CultureInfo.InvariantCulture) & " - Break</div>")
                                        End If
                                    Else
                                        '-- CHECK APPOINTMENT AVAILABLE DURING THIS TIME
                                        sFilter = "[ApBk_DoctorCode]='" & objDoc.DoCode & "' and  [ApBk_AppCancel]='N' and "
                                        sFilter = sFilter & Val(dtSlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture)) & " >= [ApBk_AppNFrom] and "
                                        sFilter = sFilter & Val(dtSlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture)) & " <= [ApBk_AppNTo] "
                                        ' Finds the appointments that are not cancelled and whose
                                        ' numeric time range covers this slot. A slot can return
                                        ' one normal and one standby appointment, and each row is
                                        ' handled in turn.
                                        Dim drnote() As DataRow = dtAppoinmentDetails.Select(sFilter)


                                        '-- IN CASE APPOINTMENT IS AVAILABLE ?
                                        If drnote.Count > 0 Then

                                            ' Rows with ApBk_AppStandBy = "N" are normal
                                            ' appointments, drawn in the left half. Every other
                                            ' row is treated as a standby appointment, drawn in
                                            ' the right half.
                                            For Each drConAppoint As DataRow In drnote

                                                sStatusVis = ""
                                                If drConAppoint("ApBk_AppStandBy") = "N" Then

                                                    ' A lone normal appointment in split mode leaves the
                                                    ' right half free. A free standby slot with mode AF
                                                    ' is drawn there first, its serial shown as "n/2".
                                                    If drnote.Count = 1 Then
                                                        sAppTitle = "data-date='" & drSch("datestring") & "'"
                                                        sAppTitle = sAppTitle & " data-doc='" & drSch("DocCode") & "'"
                                                        sAppTitle = sAppTitle & " data-slot='" & dtSlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "'"
                                                        sAppTitle = sAppTitle & " data-Sch='" & drSch("ScheduleCode") & "'"
                                                        sAppTitle = sAppTitle & " data-mode='AF'"
                                                        sAppTitle = sAppTitle & " id='divSlot" & SelectedDate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & dtSlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture) & (nPosition + 749) & "" & nSlotshead & "'"
                                                        sAppTitle = sAppTitle & " data-token='" & nPosition + 749 & "'"
                                                        sAppTitle = sAppTitle & " data-serialno='" & nPositionCount & "'"
                                                        If IsDBNull(drSch("OPDC_CODE")) = False Then
                                                            sAppTitle = sAppTitle & " data-OPDCode='" & drSch("OPDC_CODE") & "'"
                                                        End If

                                                        If bIshorizontalSlot <> "N" Then
                                                            sSlotClass = "AppNewSlot gray WCPer Right50 W" & cWidth & ""
                                                            If drConAppoint("ADC_TELECONSULT") = "Y" Then
                                                                sSlotClass = sSlotClass & " AppTeleConsult"
                                                            End If

                                                            Dim dDtmArrival As Date
                                                            ' A free half gets NewEvent only with appointment
                                                            ' add rights and when the slot start on SelectedDate
                                                            ' is at or after now plus the grace days. With grace
                                                            ' 0 and the time 11:00, a 10:45 slot today gets
                                                            ' nothing, while 11:15 gets NewEvent.
                                                            If objuserrights.Add AndAlso Date.TryParseExact(SelectedDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & " " & dtSlotTime.ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AdjustToUniversal, dDtmArrival) Then
                                                                If dDtmArrival >= Date.Now.AddDays(nGraceTimeDt1) Then
                                                                    sSlotClass = sSlotClass & " NewEvent"
                                                                    If objNewregistrationrights.Add = True Then
                                                                        ' NewRegistration is added only when the slot falls
                                                                        ' on the day equal to today plus the grace days.
                                                                        If dDtmArrival.Date = Date.Now.Date.AddDays(nGraceTimeDt1) Then
                                                                            sSlotClass = sSlotClass & " NewRegistration"
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If

                                                            sbHTML.AppendLine("<div class='" & sSlotClass & "'  " & sAppTitle & ">")
                                                            sbHTML.AppendLine("<span class='spnSerialno' style='color:#DCD2D2;'>" & nPositionCount & "/2</span>")

                                                            If TimeFormatCAS.Equals("24") Then
                                                                sbHTML.AppendLine("<span>" & dtSlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "</span>")
                                                            Else
                                                                sbHTML.AppendLine("<span>" & dtSlotTime.ToString("hh:mm tt", System.Globalization.CultureInfo.InvariantCulture) & "</span>")
                                                            End If

                                                            If IsDBNull(drSch("OPShort")) = False Then
                                                                Dim sShortCode As String = ""
                                                                Dim sDescription As String = ""
                                                                sShortCode = drSch("OPShort")
                                                                If IsDBNull(drSch("OPDescription")) = False Then
                                                                    sDescription = drSch("OPDescription")
                                                                End If

                                                                ' Only the first character of the trimmed OP short
                                                                ' code is shown. The full description is in the
                                                                ' tooltip.
                                                                sbHTML.AppendLine("<span class='spnShortcode' title='" & HttpUtility.HtmlAttributeEncode(sDescription) & "'>" & sShortCode.Trim.Substring(0, 1) & "</span>")
                                                            End If

                                                            sbHTML.AppendLine("</div>")
                                                            ' Resets the span after the free half, so this half
                                                            ' does not change the step of the slot loop.
                                                            nAppCount = 1
                                                        End If
                                                    End If

                                                    '-- GET NUMBER OF SLOTS TO BE GIVEN BY ITERATING MINUTES....
                                                    If nPrevSlotEntry <> drConAppoint("ApBk_SLNO") Then

                                                        ' Span of the appointment itself. A booking from
                                                        ' 10:00 to 10:30 on 15 minute slots covers 3 slots,
                                                        ' and the card is drawn only when its serial differs
                                                        ' from the previous normal card.
                                                        Dim nDimins As Integer = DateDiff(DateInterval.Minute, CDate(drConAppoint("ApBk_AppFrom")), CDate(drConAppoint("ApBk_AppTo")))
                                                        nAppCount = (nDimins / drSch("SlotDuation")) + 1
                                                        sAppTitle = "data-date='" & drSch("datestring") & "'"
                                                        sAppTitle = sAppTitle & " data-doc='" & drSch("DocCode") & "'"
                                                        sAppTitle = sAppTitle & " data-slot='" & dtSlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "'"
                                                        sAppTitle = sAppTitle & " data-Sch='" & drSch("ScheduleCode") & "'"
                                                        ' The mode tells the client what the slot holds. AS
                                                        ' means several appointments share the slot, A a
                                                        ' single normal appointment, and S a single standby
                                                        ' appointment. F and FS mark free slots and B a
                                                        ' blocked one.
                                                        If drnote.Count > 1 Then
                                                            sAppTitle = sAppTitle & " data-mode='AS'"
                                                        Else
                                                            sAppTitle = sAppTitle & " data-mode='A'"
                                                        End If

                                                        sAppTitle = sAppTitle & " data-app='" & drConAppoint("ApBk_SLNO") & "'"
                                                        sAppTitle = sAppTitle & " data-tooltip='" & drConAppoint("ApBk_SLNO") & "'"
                                                        sAppTitle = sAppTitle & " data-Lh='" & drConAppoint("ApBk_LocalHospitalCode") & "'"
                                                        sAppTitle = sAppTitle & " id='divSlot" & SelectedDate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & dtSlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture) & nPosition & "" & nSlotshead & "'"
                                                        sAppTitle = sAppTitle & " data-token='" & nPosition & "'"
                                                        sAppTitle = sAppTitle & " data-serialno='" & nPositionCount & "'"
                                                        If IsDBNull(drConAppoint("ApBk_AppRemarks")) = False Then
                                                            If Len(Trim(drConAppoint("ApBk_AppRemarks"))) > 0 Then
                                                                sAppTitle = sAppTitle & " data-Remarks='" & HttpUtility.HtmlAttributeEncode(drConAppoint("ApBk_AppRemarks").ToString()) & "'"
                                                            Else
                                                                sAppTitle = sAppTitle & " data-Remarks=''"
                                                            End If
                                                        End If

                                                        If IsDBNull(drConAppoint("ApBk_PtNo")) = False Then
                                                            If Len(Trim(drConAppoint("ApBk_PtNo"))) > 0 Then
                                                                sAppTitle = sAppTitle & " data-ptno='" & drConAppoint("ApBk_PtNo") & "'"
                                                            Else
                                                                sAppTitle = sAppTitle & " data-ptno=''"
                                                            End If

                                                        End If
                                                        ' The tooltip combines the slot time, patient
                                                        ' number, name and address in proper case, and the
                                                        ' remarks in brackets. The title attribute is closed
                                                        ' by the quote appended after the remarks.
                                                        sAppTitle = sAppTitle & " title='" & dtSlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & " - " & drConAppoint("ApBk_PtNo") & " - " & HttpUtility.HtmlAttributeEncode(StrConv(drConAppoint("ApBk_PtName") & "", VbStrConv.ProperCase))
                                                        sAppTitle = sAppTitle & " " & HttpUtility.HtmlAttributeEncode(StrConv(drConAppoint("APBK_PTADDRESS").ToString(), VbStrConv.ProperCase)) & ""

                                                        If IsDBNull(drConAppoint("NSC_Alias")) = False Then
                                                            sStatusVis = sStatusVis & " |[NS- " & drConAppoint("NSC_Alias") & "]"
                                                        End If

                                                        If IsDBNull(drConAppoint("ApBk_AppRemarks")) = False AndAlso Len(Trim(drConAppoint("ApBk_AppRemarks"))) > 0 Then
                                                            sAppTitle = sAppTitle & " [ " & HttpUtility.HtmlAttributeEncode(drConAppoint("ApBk_AppRemarks").ToString()) & " ]"
                                                        End If

                                                        sAppTitle = sAppTitle & "' "

                                                        If nAppCount > 1 Then
                                                            sAppTitle = sAppTitle & " style='height:" & CStr(nSlotHeight * nAppCount - 2) & "px;'"
                                                        End If

                                                        ' Normal cards are always AppEditSlot app. In split
                                                        ' mode they also take Left50 and the W column count,
                                                        ' so they sit beside the standby half.
                                                        sSlotClass = "AppEditSlot app WCPer "
                                                        If drConAppoint("ADC_TELECONSULT") = "Y" Then
                                                            sSlotClass = sSlotClass & " AppTeleConsult"
                                                        End If
                                                        If bIshorizontalSlot <> "N" Then
                                                            sSlotClass = sSlotClass & " Left50 W" & cWidth
                                                        End If

                                                        sStatusVis = ""
                                                        ' An arrived appointment shows the arrived icon
                                                        ' instead of the confirmed one. Without a patient
                                                        ' number it gets NoCancel. With a patient number and
                                                        ' the cancel visit right, it also gets CancelVisit
                                                        ' unless its type is "D".
                                                        If drConAppoint("ApBk_AppArrivalMark") = "Y" Then

                                                            sStatusVis = "<img src='img/Arrived.png' border='0'  class='Arrived' />"
                                                            If IsDBNull(drConAppoint("ApBk_PtNo")) = True Or drConAppoint("ApBk_PtNo").ToString.Trim = "" Then
                                                                sSlotClass = sSlotClass & " NoCancel "
                                                            ElseIf bIsShowCancelVisit AndAlso Not drConAppoint("AppType") = "D" Then
                                                                sSlotClass = sSlotClass & " NoCancel CancelVisit "
                                                            End If

                                                        ElseIf drConAppoint("ApBk_AppConfirm") = "Y" Then
                                                            sStatusVis = "<img src='img/confirm.png' border='0'  class='Confirmed' />"
                                                        End If

                                                        ' Status icons are appended in a fixed order:
                                                        ' follow-up, teleconsultation, fee collected, new
                                                        ' patient (no patient number), then VIP or VVIP by
                                                        ' patient type.
                                                        If drConAppoint("VSC_FOLLOWUP") = "Y" Then
                                                            sStatusVis = sStatusVis & "<img src='Img/followup.png' border='0'   class='FollowUP' />"
                                                        End If

                                                        If (drConAppoint("ADC_TELECONSULT") = "Y") Then
                                                            sStatusVis = sStatusVis & "<img src='Img/Tele-medicine.png' border='0'   class='Teleconsult' />"
                                                        End If

                                                        '-- Fee collected image
                                                        If (drConAppoint("ADC_CONSULTFEE") = "Y") Then
                                                            sStatusVis = sStatusVis & "<img src='Img/FullRefund.png' border='0'  style='margin-top: 5px;float:left;' class='FeeCollected' />"
                                                        End If

                                                        If IsDBNull(drConAppoint("ApBk_PtNo")) = True Or drConAppoint("ApBk_PtNo").ToString.Trim = "" Then
                                                            sStatusVis = sStatusVis & "<img src='img/add_fd.png' border='0'    class='NewPatient' />"
                                                        End If

                                                        If IsDBNull(drConAppoint("pttype")) = False Then
                                                            If drConAppoint("pttype") = "VI" Then
                                                                sStatusVis = sStatusVis & "<img src='img/vip.png' border='0' style='margin-top: 0%;float:left;' class='ImgVIP' />"
                                                            ElseIf drConAppoint("pttype") = "VV" Then
                                                                sStatusVis = sStatusVis & "<img src='img/vvip.png' border='0'  style='margin-top: 0%;float:left;' class='ImgVVIP'   />"
                                                            End If
                                                        End If

                                                        ' A badge is added for appointments booked from
                                                        ' modules other than "WP". "PP" and "MM" each get
                                                        ' their own badge, and "WP" gets nothing.
                                                        If IsDBNull(drConAppoint("APBK_APPFROMMODULE")) = False Then
                                                            If drConAppoint("APBK_APPFROMMODULE") = "WP" Then
                                                            ElseIf drConAppoint("APBK_APPFROMMODULE") = "PP" Then
                                                                sStatusVis = sStatusVis & " <div title='Appointment from Patient Portal'  style='width: 19px;background-color: rgb(253, 108, 5);color: white; float: left; margin-right: 4px;text-shadow:none;'>PP</div>"
                                                            ElseIf drConAppoint("APBK_APPFROMMODULE") = "MM" Then
                                                                sStatusVis = sStatusVis & " <div title='Appointment from Manorama' style='width: 19px;background-color:rgb(253, 108, 5);padding: 2px;border-radius: 5px;color: white; float: left; margin-right: 4px;'>MM</div>"
                                                            End If
                                                        End If

                                                        If TimeFormatCAS.Equals("24") Then
                                                            sStatusVis = sStatusVis & "<span class='AppTime'>" & dtSlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "</span> - "
                                                        Else
                                                            sStatusVis = sStatusVis & "<span class='AppTime'>" & dtSlotTime.ToString("hh:mm tt", System.Globalization.CultureInfo.InvariantCulture) & "</span> - "
                                                        End If

                                                        ' The patient number is shown in bold before the
                                                        ' name only when it is not empty.
                                                        If drConAppoint("ApBk_PtNo").ToString <> "" Then
                                                            sStatusVis = sStatusVis & "<span class='Apptno' style='font-weight:bold;'>" & drConAppoint("ApBk_PtNo").ToString & "</span> - "
                                                        End If

                                                        sStatusVis = sStatusVis & HttpUtility.HtmlEncode(StrConv(drConAppoint("ApBk_PtName"), VbStrConv.ProperCase))
                                                        ' The address is appended only when fewer than four
                                                        ' doctor columns per page were requested, which
                                                        ' leaves room for it.
                                                        If nDisplayCount < 4 Then
                                                            sStatusVis = sStatusVis & "<span class='ApAddress'>, " & HttpUtility.HtmlEncode(StrConv(drConAppoint("APBK_PTADDRESS").ToString(), VbStrConv.ProperCase)) & "</span>"
                                                        End If

                                                        If IsDBNull(drConAppoint("NSC_Alias")) = False Then
                                                            sStatusVis = sStatusVis & " |[NS- " & HttpUtility.HtmlEncode(drConAppoint("NSC_Alias").ToString()) & "]"
                                                        End If

                                                        If IsDBNull(drConAppoint("ApBk_AppRemarks")) = False AndAlso Len(Trim(drConAppoint("ApBk_AppRemarks"))) > 0 Then
                                                            ' Remarks longer than 27 characters are cut to the
                                                            ' first 27 and followed by "...". For type "D"
                                                            ' appointments with remarks, the card also gets
                                                            ' NoButtons.
                                                            If Len(drConAppoint("ApBk_AppRemarks")) > 27 Then
                                                                sStatusVis = sStatusVis & " [ " & HttpUtility.HtmlEncode(Left(drConAppoint("ApBk_AppRemarks"), 27)) & "... ]"
                                                            Else
                                                                sStatusVis = sStatusVis & " [ " & HttpUtility.HtmlEncode(drConAppoint("ApBk_AppRemarks").ToString()) & " ]"
                                                            End If
                                                            If drConAppoint("AppType") = "D" Then
                                                                sSlotClass = sSlotClass & " NoButtons"
                                                            End If
                                                        End If

                                                        If nAppCount > 1 Then
                                                            ' Multi-slot cards show the slot count and the total
                                                            ' minutes, that is, the span plus one slot. 10:00 to
                                                            ' 10:30 on 15 minute slots reads "3 Slots [45
                                                            ' Minutes]".
                                                            sStatusVis = sStatusVis & "<br/><span class='AppSlotStatus'>" & nAppCount & " Slots [" & nDimins + drSch("SlotDuation") & " Minutes]</span>"
                                                        End If
                                                        ' Only appointments not yet marked arrived can gain
                                                        ' the edit, visit or registration classes. EditEvent
                                                        ' follows the same time and grace rule as NewEvent,
                                                        ' using the edit right.
                                                        If drConAppoint("ApBk_AppArrivalMark") = "N" Then
                                                            Dim dDtmArrival1 As Date

                                                            If objuserrights.Edit AndAlso Date.TryParseExact(SelectedDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & " " & dtSlotTime.ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AdjustToUniversal, dDtmArrival1) Then
                                                                If dDtmArrival1 >= Date.Now.AddDays(nGraceTimeDt1) Then
                                                                    sSlotClass = sSlotClass & " EditEvent"
                                                                End If
                                                            End If

                                                            ' With a patient number, visit entry edit rights
                                                            ' give NewVisitEdit. Without one, new registration
                                                            ' rights give NewRegistration. In both cases
                                                            ' SelectedDate must equal today plus the grace days.
                                                            If IsDBNull(drConAppoint("APBK_PTNO")) = False Then
                                                                If objVisitEntryrights.Edit = True Then
                                                                    If SelectedDate = Date.Now.Date.AddDays(nGraceTimeDt1) Then
                                                                        sSlotClass = sSlotClass & " NewVisitEdit"
                                                                    End If
                                                                End If
                                                            ElseIf objNewregistrationrights.Add = True Then
                                                                If SelectedDate = Date.Now.Date.AddDays(nGraceTimeDt1) Then
                                                                    sSlotClass = sSlotClass & " NewRegistration"
                                                                End If
                                                            End If
                                                        End If

                                                        sbHTML.AppendLine("<div class='" & sSlotClass & "'  " & sAppTitle & ">" & sStatusVis & "</div>")

                                                    End If

                                                    ' Remembers this serial so the same appointment is
                                                    ' not drawn again. The serial count advances once
                                                    ' per appointment row, whether or not a card was
                                                    ' drawn.
                                                    nPrevSlotEntry = CLng(drConAppoint("ApBk_SLNO"))
                                                    nPositionCount = nPositionCount + 1
                                                Else

                                                    ' A lone standby appointment leaves the normal half
                                                    ' free. A free normal slot with mode FS is drawn
                                                    ' first, in the left half when split or at full
                                                    ' width otherwise.
                                                    If drnote.Count = 1 Then
                                                        sAppTitle = "data-date='" & drSch("datestring") & "'"
                                                        sAppTitle = sAppTitle & " data-doc='" & drSch("DocCode") & "'"
                                                        sAppTitle = sAppTitle & " data-slot='" & dtSlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "'"
                                                        sAppTitle = sAppTitle & " data-Sch='" & drSch("ScheduleCode") & "'"
                                                        sAppTitle = sAppTitle & " data-mode='FS'"
                                                        sAppTitle = sAppTitle & " id='divSlot" & SelectedDate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & dtSlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture) & nPosition & "" & nSlotshead & "'"
                                                        sAppTitle = sAppTitle & " data-token='" & nPosition & "'"
                                                        sAppTitle = sAppTitle & " data-serialno='" & nPositionCount & "'"
                                                        If IsDBNull(drSch("OPDC_CODE")) = False Then
                                                            sAppTitle = sAppTitle & " data-OPDCode='" & drSch("OPDC_CODE") & "'"
                                                        End If


                                                        If bIshorizontalSlot <> "N" Then
                                                            sSlotClass = "AppNewSlot gray WCPer Left50 W" & cWidth & ""
                                                        Else
                                                            sSlotClass = "AppNewSlot gray WCPer"
                                                        End If

                                                        Dim dDtmArrival As Date
                                                        If objuserrights.Add AndAlso Date.TryParseExact(SelectedDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & " " & dtSlotTime.ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AdjustToUniversal, dDtmArrival) Then
                                                            If dDtmArrival >= Date.Now.AddDays(nGraceTimeDt1) Then
                                                                sSlotClass = sSlotClass & " NewEvent"
                                                                If objNewregistrationrights.Add = True Then
                                                                    If dDtmArrival.Date = Date.Now.Date.AddDays(nGraceTimeDt1) Then
                                                                        sSlotClass = sSlotClass & " NewRegistration"
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                        sbHTML.AppendLine("<div class='" & sSlotClass & "'  " & sAppTitle & ">")
                                                        sbHTML.AppendLine("<span class='spnSerialno' style='color:#DCD2D2;'>" & nPositionCount & "</span>")

                                                        If TimeFormatCAS.Equals("24") Then
                                                            sbHTML.AppendLine("<span>" & dtSlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "</span>")
                                                        Else
                                                            sbHTML.AppendLine("<span>" & dtSlotTime.ToString("hh:mm tt", System.Globalization.CultureInfo.InvariantCulture) & "</span>")
                                                        End If

                                                        If IsDBNull(drSch("OPShort")) = False Then
                                                            Dim sShortCode As String = ""
                                                            Dim sDescription As String = ""
                                                            sShortCode = drSch("OPShort")
                                                            If IsDBNull(drSch("OPDescription")) = False Then
                                                                sDescription = drSch("OPDescription")
                                                            End If

                                                            sbHTML.AppendLine("<span class='spnShortcode' title='" & HttpUtility.HtmlAttributeEncode(sDescription) & "'>" & sShortCode.Trim.Substring(0, 1) & "</span>")
                                                        End If

                                                        sbHTML.AppendLine("</div>")
                                                        nAppCount = 1
                                                    End If

                                                    ' The standby card is guarded by its own previous
                                                    ' serial, separate from the normal one, so one
                                                    ' appointment of each kind can follow the other
                                                    ' without being skipped.
                                                    If nPrevNewSlotEntry <> drConAppoint("ApBk_SLNO") Then

                                                        '-- GET NUMBER OF SLOTS TO BE GIVEN BY ITERATING MINUTES....
                                                        Dim nDimins As Integer = DateDiff(DateInterval.Minute, CDate(drConAppoint("ApBk_AppFrom")), CDate(drConAppoint("ApBk_AppTo")))
                                                        nAppCount = (nDimins / drSch("SlotDuation")) + 1
                                                        sAppTitle = "data-date='" & drSch("datestring") & "'"
                                                        sAppTitle = sAppTitle & " data-doc='" & drSch("DocCode") & "'"
                                                        sAppTitle = sAppTitle & " data-slot='" & dtSlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "'"
                                                        sAppTitle = sAppTitle & " data-Sch='" & drSch("ScheduleCode") & "'"
                                                        If drnote.Count > 1 Then
                                                            sAppTitle = sAppTitle & " data-mode='AS'"
                                                        Else
                                                            sAppTitle = sAppTitle & " data-mode='S'"
                                                        End If

                                                        sAppTitle = sAppTitle & " id='divSlot" & SelectedDate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & dtSlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture) & (nPosition + 749) & "" & nSlotshead & "'"
                                                        sAppTitle = sAppTitle & " data-app='" & drConAppoint("ApBk_SLNO") & "'"
                                                        sAppTitle = sAppTitle & " data-tooltip='" & drConAppoint("ApBk_SLNO") & "'"
                                                        sAppTitle = sAppTitle & " data-Lh='" & drConAppoint("ApBk_LocalHospitalCode") & "'"
                                                        ' Standby cards take their token from the
                                                        ' appointment's own token column, while normal cards
                                                        ' use nPosition.
                                                        sAppTitle = sAppTitle & " data-token='" & drConAppoint("ApBk_AppToken") & "'"
                                                        sAppTitle = sAppTitle & " data-serialno='" & nPositionCount & "'"
                                                        If IsDBNull(drConAppoint("ApBk_AppRemarks")) = False Then
                                                            If Len(Trim(drConAppoint("ApBk_AppRemarks"))) > 0 Then
                                                                sAppTitle = sAppTitle & " data-Remarks='" & HttpUtility.HtmlAttributeEncode(drConAppoint("ApBk_AppRemarks").ToString()) & "'"
                                                            Else
                                                                sAppTitle = sAppTitle & " data-Remarks=''"
                                                            End If
                                                        End If
                                                        If IsDBNull(drConAppoint("ApBk_PtNo")) = False Then
                                                            If Len(Trim(drConAppoint("ApBk_PtNo"))) > 0 Then
                                                                sAppTitle = sAppTitle & " data-ptno='" & drConAppoint("ApBk_PtNo") & "'"
                                                            Else
                                                                sAppTitle = sAppTitle & " data-ptno=''"
                                                            End If

                                                        End If
                                                        sAppTitle = sAppTitle & " title='" & dtSlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & " - " & HttpUtility.HtmlAttributeEncode(StrConv(drConAppoint("ApBk_PtName") & "", VbStrConv.ProperCase))
                                                        If IsDBNull(drConAppoint("NSC_Alias")) = False Then
                                                            sAppTitle = sAppTitle & " |[NS- " & HttpUtility.HtmlAttributeEncode(drConAppoint("NSC_Alias").ToString()) & "]"
                                                        End If
                                                        If IsDBNull(drConAppoint("ApBk_AppRemarks")) = False AndAlso Len(Trim(drConAppoint("ApBk_AppRemarks"))) > 0 Then
                                                            sAppTitle = sAppTitle & " [ " & HttpUtility.HtmlAttributeEncode(drConAppoint("ApBk_AppRemarks").ToString()) & " ]"
                                                        End If

                                                        sAppTitle = sAppTitle & "' "

                                                        If nAppCount > 1 Then
                                                            sAppTitle = sAppTitle & " style='height:" & CStr(nSlotHeight * nAppCount - 2) & "px;'"
                                                        End If
                                                        ' A standby card is drawn only in split mode. With
                                                        ' the split off, a standby appointment still
                                                        ' advances the serial count but adds no markup.
                                                        If bIshorizontalSlot <> "N" Then
                                                            sSlotClass = "AppEditSlot appStandBy WCPer"
                                                            sSlotClass = sSlotClass & " Right50 W" & cWidth & ""

                                                            sStatusVis = ""
                                                            If drConAppoint("ApBk_AppArrivalMark") = "Y" Then
                                                                sStatusVis = "<img src='img/Arrived.png' border='0'  class='Arrived' />"
                                                                If IsDBNull(drConAppoint("ApBk_PtNo")) = True Or drConAppoint("ApBk_PtNo").ToString.Trim = "" Then
                                                                    sSlotClass = sSlotClass & " NoCancel "
                                                                ElseIf bIsShowCancelVisit AndAlso Not drConAppoint("AppType") = "D" Then
                                                                    sSlotClass = sSlotClass & " NoCancel CancelVisit "
                                                                End If

                                                            ElseIf drConAppoint("ApBk_AppConfirm") = "Y" Then
                                                                sStatusVis = "<img src='img/confirm.png' border='0'  class='Confirmed' />"
                                                            End If

                                                            If drConAppoint("VSC_FOLLOWUP") = "Y" Then
                                                                sStatusVis = sStatusVis & "<img src='Img/followup.png' border='0'   class='FollowUP'  />"
                                                            End If
                                                            '-- Teleconsult image
                                                            If (drConAppoint("ADC_TELECONSULT") = "Y") Then
                                                                sStatusVis = sStatusVis & "<img src='Img/Tele-medicine.png' border='0'   class='Teleconsult' />"
                                                            End If
                                                            '-- Fee collected image
                                                            If (drConAppoint("ADC_CONSULTFEE") = "Y") Then
                                                                sStatusVis = sStatusVis & "<img src='Img/FullRefund.png' border='0'   style='margin-top: 5px;float:left;' class='FeeCollected' />"
                                                            End If

                                                            If IsDBNull(drConAppoint("ApBk_PtNo")) = True Or drConAppoint("ApBk_PtNo").ToString.Trim = "" Then
                                                                sStatusVis = sStatusVis & "<img src='img/add_fd.png' border='0'    class='Confirmed NewPatient' />"
                                                            End If

                                                            If IsDBNull(drConAppoint("pttype")) = False Then
                                                                If drConAppoint("pttype") = "VI" Then
                                                                    sStatusVis = sStatusVis & "<img src='img/vip.png' border='0' style='margin-top: 0%;float:left;' class='ImgVip' />"
                                                                ElseIf drConAppoint("pttype") = "VV" Then
                                                                    sStatusVis = sStatusVis & "<img src='img/vvip.png' border='0'  style='margin-top: 0%;float:left;' class='ImgVVIP'   />"
                                                                End If
                                                            End If

                                                            If IsDBNull(drConAppoint("APBK_APPFROMMODULE")) = False Then
                                                                If drConAppoint("APBK_APPFROMMODULE") = "WP" Then
                                                                ElseIf drConAppoint("APBK_APPFROMMODULE") = "PP" Then
                                                                    sStatusVis = sStatusVis & " <div title='Appointment from Patient Portal'  style='width: 19px;background-color: rgb(253, 108, 5);color: white; float: left; margin-right: 4px;text-shadow:none;'>PP</div>"
                                                                ElseIf drConAppoint("APBK_APPFROMMODULE") = "MM" Then
                                                                    sStatusVis = sStatusVis & " <div title='Appointment from Manorama' class='LGShadow' style='width: 19px;background-color:rgb(253, 108, 5);padding: 2px;border-radius: 5px;color: white; float: left; margin-right: 4px;'>MM</div>"
                                                                End If
                                                            End If
                                                            If TimeFormatCAS.Equals("24") Then
                                                                sStatusVis = sStatusVis & "<span class='AppTime'>" & dtSlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "</span> - "
                                                            Else
                                                                sStatusVis = sStatusVis & "<span class='AppTime'>" & dtSlotTime.ToString("hh:mm tt", System.Globalization.CultureInfo.InvariantCulture) & "</span> - "
                                                            End If

                                                            sStatusVis = sStatusVis & HttpUtility.HtmlEncode(StrConv(drConAppoint("ApBk_PtName"), VbStrConv.ProperCase))
                                                            If IsDBNull(drConAppoint("NSC_Alias")) = False Then
                                                                sStatusVis = sStatusVis & " |[NS- " & HttpUtility.HtmlEncode(drConAppoint("NSC_Alias").ToString()) & "]"
                                                            End If
                                                            If IsDBNull(drConAppoint("ApBk_AppRemarks")) = False AndAlso Len(Trim(drConAppoint("ApBk_AppRemarks"))) > 0 Then
                                                                If Len(drConAppoint("ApBk_AppRemarks")) > 27 Then
                                                                    sStatusVis = sStatusVis & " [ " & HttpUtility.HtmlEncode(Left(drConAppoint("ApBk_AppRemarks"), 27)) & "... ]"
                                                                Else
                                                                    sStatusVis = sStatusVis & " [ " & HttpUtility.HtmlEncode(drConAppoint("ApBk_AppRemarks").ToString()) & " ]"
                                                                End If
                                                                If drConAppoint("AppType") = "D" Then
                                                                    sSlotClass = sSlotClass & " NoButtons"
                                                                End If
                                                            End If

                                                            If nAppCount > 1 Then
                                                                sStatusVis = sStatusVis & "<br/><span class='AppSlotStatus'>" & nAppCount & " Slots [" & nDimins + drSch("SlotDuation") & " Minutes]</span>"
                                                            End If

                                                            If drConAppoint("ApBk_AppArrivalMark") = "N" Then
                                                                Dim dDtmArrival As Date

                                                                If objuserrights.Edit AndAlso Date.TryParseExact(SelectedDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & " " & dtSlotTime.ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AdjustToUniversal, dDtmArrival) Then
                                                                    If dDtmArrival >= Date.Now.AddDays(nGraceTimeDt1) Then
                                                                        sSlotClass = sSlotClass & " EditEvent"
                                                                    End If
                                                                End If

                                                                If IsDBNull(drConAppoint("APBK_PTNO")) = False Then
                                                                    If objVisitEntryrights.Edit = True Then
                                                                        If SelectedDate = Date.Now.Date.AddDays(nGraceTimeDt1) Then
                                                                            sSlotClass = sSlotClass & " NewVisitEdit"
                                                                        End If
                                                                    End If
                                                                ElseIf objNewregistrationrights.Add = True Then
                                                                    If SelectedDate = Date.Now.Date.AddDays(nGraceTimeDt1) Then
                                                                        sSlotClass = sSlotClass & " NewRegistration"
                                                                    End If
                                                                End If
                                                            End If

                                                            sbHTML.AppendLine("<div class='" & sSlotClass & "' " & sAppTitle & ">" & sStatusVis & "</div>")
                                                        End If
                                                    End If
                                                    ' Counts the standby row in the serial numbering and
                                                    ' records its serial for the duplicate check above.
                                                    nPositionCount = nPositionCount + 1
                                                    nPrevNewSlotEntry = CLng(drConAppoint("ApBk_SLNO"))

                                                End If
                                            Next
                                            ' After all rows of a slot are handled, the span is
                                            ' reset. A booked slot therefore always advances the
                                            ' loop by exactly one slot, whatever span the cards
                                            ' showed.
                                            nAppCount = 1
                                        Else
                                            ' A slot with no leave, blocking, break or appointment
                                            ' is drawn as a full-width free slot with mode F. It
                                            ' carries the OPD code when the schedule has one.
                                            sAppTitle = "data-date='" & drSch("datestring") & "'"
                                            sAppTitle = sAppTitle & " data-doc='" & drSch("DocCode") & "'"
                                            sAppTitle = sAppTitle & " data-slot='" & dtSlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "'"
                                            sAppTitle = sAppTitle & " data-Sch='" & drSch("ScheduleCode") & "'"
                                            sAppTitle = sAppTitle & " data-mode='F'"
                                            sAppTitle = sAppTitle & " id='divSlot" & SelectedDate.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & dtSlotTime.ToString("HHmm", System.Globalization.CultureInfo.InvariantCulture) & nPosition & "" & nSlotshead & "'"
                                            sAppTitle = sAppTitle & " data-token='" & nPosition & "'"
                                            sAppTitle = sAppTitle & " data-serialno='" & nPositionCount & "'"
                                            If IsDBNull(drSch("OPDC_CODE")) = False Then
                                                sAppTitle = sAppTitle & " data-OPDCode='" & drSch("OPDC_CODE") & "'"
                                            End If

                                            sSlotClass = "AppNewSlot gray WCPer "

                                            Dim dDtmArrival As Date
                                            If objuserrights.Add AndAlso Date.TryParseExact(SelectedDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & " " & dtSlotTime.ToString("HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.AdjustToUniversal, dDtmArrival) Then
                                                If dDtmArrival >= Date.Now.AddDays(nGraceTimeDt1) Then
                                                    sSlotClass = sSlotClass & " NewEvent"
                                                    If objNewregistrationrights.Add = True Then
                                                        If dDtmArrival.Date = Date.Now.Date.AddDays(nGraceTimeDt1) Then
                                                            sSlotClass = sSlotClass & " NewRegistration"
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            sbHTML.AppendLine("<div class='" & sSlotClass & "'  " & sAppTitle & ">")
                                            sbHTML.AppendLine("<span class='spnSerialno' style='color:#DCD2D2;'>" & nPositionCount & "</span>")
                                            If TimeFormatCAS.Equals("24") Then
                                                sbHTML.AppendLine("<span>" & dtSlotTime.ToString("HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "</span>")
                                            Else
                                                sbHTML.AppendLine("<span>" & dtSlotTime.ToString("hh:mm tt", System.Globalization.CultureInfo.InvariantCulture) & "</span>")
                                            End If

                                            If IsDBNull(drSch("OPShort")) = False Then
                                                Dim sShortCode As String = ""
                                                Dim sDescription As String = ""
                                                sShortCode = drSch("OPShort")
                                                If IsDBNull(drSch("OPDescription")) = False Then
                                                    sDescription = drSch("OPDescription")
                                                End If

                                                sbHTML.AppendLine("<span class='spnShortcode' title='" & HttpUtility.HtmlAttributeEncode(sDescription) & "'>" & sShortCode.Trim.Substring(0, 1) & "</span>")
                                            End If

                                            sbHTML.AppendLine("</div>")
                                            nAppCount = 1
                                            nPositionCount = nPositionCount + 1

                                        End If
                                    End If
                                End If
                                ' A zero span, for example from a break shorter than one slot, is
                                ' raised to 1. Without this the slot time would not advance and
                                ' the While loop would never end.
                                If nAppCount = 0 Then nAppCount = 1

                                ' Moves to the next slot start. One slot at 15 minutes adds 15,
                                ' and a 3 slot block adds 45.
                                dtSlotTime = dtSlotTime.AddMinutes(drSch("SlotDuation") * nAppCount)
                            End While

                            ' A gray full-width bar separates consecutive sessions of the same
                            ' doctor.
                            sbHTML.AppendLine("<div class='WCPer' style='height: 10px;float: left;background-color: gray;width: 100%;'>&nbsp;</div>")
                        Next

                        ' The flag stays false only when the doctor has no schedule row that day.
                        ' This can happen when the doctor list came from the requested codes
                        ' rather than from the schedule.
                        If bAddWaitingTR = False Then
                            sbHTML.AppendLine("    <div class='DocDiv' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:100%' id='Doc01Div'>")
                            sbHTML.AppendLine("No Schedule")
                            sbHTML.AppendLine("    </div>")
                        End If
                        bAddWaitingTR = False

                        sbHTML.AppendLine("    </div>")

                        sbHTML.AppendLine("</div>")
                    End If
                Next
            End If

            ' The summary produced by FillAppSummary from the same appointment table and date is
            ' added after the doctor columns.
            sbHTML.AppendLine(FillAppSummary(dtAppoinmentDetails, SelectedDate, SelectedDate, sDoctors))

            sbHTML.AppendLine("<input type='hidden' id='txtCurPage' value='" & nCurrentPage & "'/>")
            ' Hidden fields give the client the current page, the last zero-based page index and
            ' the shown date. For 10 doctors at 7 per page, the index is Ceiling(10 / 7) - 1 = 1.
            sbHTML.AppendLine("<input type='hidden' id='txtPageCount' value='" & Math.Ceiling(nDoccnt / iAssignRoomCount) - 1 & "'/>")
            sbHTML.AppendLine("<input type='hidden' id='txtCurDate' value='" & SelectedDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "'/>")

            sbHTML.AppendLine("</div>")

            ' The markup is written only after it has been fully built. A failure part way through
            ' sends none of it.
            Response.Write(sbHTML.ToString)
        Catch ex As Exception
            ' Any exception is logged with the method name, message and request URL. The client
            ' then receives a fixed failure text instead of the view.
            GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Response.Write("Failed to Display Appointment Slots.")
        End Try
    End Sub
#End Region

End Class
