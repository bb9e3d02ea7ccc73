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
            Dim app_days As Integer = 6
            Dim dtm As New DataTable
            Dim blnAppFound As Boolean = False
            Dim dtAbt As New DataTable
            Dim bln_Hoc_found As Boolean = False
            Dim blnleave As Boolean = False
            Dim blnHoliday As Boolean = False
            Dim doc_rmks As String = ""
            Dim maxSlot As Integer = 25
            Dim nSlot As Integer = 0
            Dim ldst As Double
            Dim leddt As Long = 0
            Dim leSt As Integer
            Dim ldst_dt As String = ""
            Dim ldst_dtMn As Long = 0
            Dim sapp_title As String = ""
            Dim AppCome As String = ""
            Dim SlotNo As Integer

            Dim urAppEntry As New UserRightsDto
            Dim UsProfBLL As New UserProfileBLL
            Dim uractapp As New UserRightsDto

            Dim uractSlot As New UserRightsDto

            Dim vn_days As Integer
            Dim token As Integer = 1
            Dim nGracePeriod As Integer
            nGracePeriod = 0
            nGracePeriod = ConfigurationManager.AppSettings("AppointmentGraceTimeforCAS")
            If IsNothing(nGracePeriod) Then
                nGracePeriod = 0
            End If
            If nGracePeriod < 0 Then nGracePeriod = 0

            Try
                urAppEntry = UsProfBLL.GetUserRights(Session("UserCode"), "WP", "APPOINTMENT ENTRY", Hospital)
                uractSlot = UsProfBLL.GetUserRights(Session("UserCode"), "WP", "APPOINTMENT SLOT BLOCKING", Hospital)
                uractapp = UsProfBLL.GetUserRights(Session("UserCode"), "WP", "NEW REGISTRATION", Hospital)
                Dim urVisitEntry As New UserRightsDto
                urVisitEntry = UsProfBLL.GetUserRights(Session("UserCode"), "WP", "VISIT ENTRY", Hospital)
                Dim istVisitEdit As Boolean = False

                Dim nCnt As Integer = New LabResultBLL().GetUserRightsCount(Hospital, Session("UserCode"), Session("UserName"), "OP", "S", "ALLOW_CANCEL_VISIT")
                If nCnt > 0 Then
                    istVisitEdit = True
                End If

                If sDate = "" Then
                    DateTime_Start = Date.Today
                ElseIf gen.ConvertToDate(sDate, DateTime_Start, "dd/MM/yyyy") = False Then
                    DateTime_Start = Date.Today
                End If

                DateTime_Start = DateTime_Start.AddDays(nCurrentPage * (app_days + 1))

                'Check for Holiday 
                Hospital = Session("HoCode")

                Dim cl As New AppointmentBLL
                Dim sParms() As String = cl.getHospitalTimeFormatType()
                Dim st_standbyCAs As String = sParms(2)
                Dim stbalow As String = "Y"

                dtHospitalHoliday = New AppointmentBLL().GetHospitalHolidays(Hospital)
                dtschedl = SCHBLL.GetScheduleForDoctor(sDoctors, DateTime_Start, DateTime_Start.AddDays(app_days), Hospital)
                dtm = New AppointmentBLL().GetAppointmentAsDt(sDoctors, DateTime_Start, DateTime_Start.AddDays(app_days), Session("HoCode"))
                dtAbt = New AppBlockBLL().GetAppSlotBlockingForDoctor(Hospital, sDoctors, DateTime_Start, DateTime_Start.AddDays(app_days))
                sbHtml.Append("<div style='width:100%; overflow:auto'>")


                For vn_days = 0 To app_days
                    sbHtml.Append("<div class='divDocOuter' style='width:" & Int(100 / (app_days + 1)) & "%'>")
                    sbHtml.AppendLine("<div  class='DoctorHead'>" & DateTime_Start.AddDays(vn_days).ToString("dddd, dd MMM yyyy", CultureInfo.InvariantCulture) & "</div>")
                    Dim SchRow As DataRow()
                    If IsNothing(dtHospitalHoliday) = False AndAlso dtHospitalHoliday.Rows.Count > 0 Then
                        SchRow = dtHospitalHoliday.Select("[HOD_DATE]='" & DateTime_Start.AddDays(vn_days) & "'")
                        If SchRow.Count > 0 Then
                            blnHoliday = True
                            hoc_desc = If(Not IsDBNull(SchRow(0)("HOC_DESC")), SchRow(0)("HOC_DESC"), "")
                        Else
                            blnHoliday = False
                        End If
                    End If
                    If blnHoliday = True Then
                        sbHtml.AppendLine("    <div class='DocDiv' style='text-align: center;background-color: rgba(235, 235, 235, 0.62); width:87%;' id='Doc01Div'>")
                        sbHtml.AppendLine(" <div style='background-color: #CA0505;color: #FFF;padding: 12px;border-radius: 6px;margin-top: 10px;margin-left: 10px;font-size: 1.4em;padding-left: 7px;'> Hospital Holiday </div>")
                        sbHtml.AppendLine(" <div style='background-color: #F8AC00; color:white;padding: 3px;border-radius: 6px;margin-top: 10px;margin-left: 10px;font-size: 1.4em;'> " + HttpUtility.HtmlEncode(hoc_desc) + " </div>")
                        sbHtml.AppendLine("    </div>")
                        sbHtml.AppendLine("    </div>")



                    Else

                        nSlot = 1
                        SlotNo = 1
                        token = 1

                        sbHtml.AppendLine("    <div class='DocDiv' id='DocDiv" & vn_days + 1 & "'>")
                        For Each row As DataRow In dtschedl.Select("[datestring]='" & DateTime_Start.AddDays(vn_days).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'")
                            blnAppFound = True

                            Dim dt_dr As DataTable = New AppointmentBLL().GetDrStandByappParam(sDoctors, Session("HoCode"))
                            Dim Gen_show As String = "Y"
                            If dt_dr.Rows.Count > 0 AndAlso IsDBNull(dt_dr.Rows(0)("DOC_SHOWSTANDBYAPP")) = False Then
                                Gen_show = dt_dr.Rows(0)("DOC_SHOWSTANDBYAPP").ToString
                            End If
                            If st_standbyCAs = "Y" Then
                                If Gen_show = "Y" Then
                                    stbalow = "Y"
                                Else
                                    stbalow = "N"
                                End If
                            Else
                                stbalow = "N"
                            End If


                            bln_Hoc_found = True
                            sDtfrom = CDate(row("fromTime"))
                            If IsDBNull(row("ScheduleTitle")) = False Then
                                sbHtml.AppendLine("<div class='SchTitleDiv'>" & HttpUtility.HtmlEncode(Trim(row("ScheduleTitle"))) & "</div>")
                            End If
                            Dim dtLeave As DataTable = New AppointmentBLL().GetDoctorsLeaveFortheDay(sDoctors, DateTime_Start.AddDays(vn_days), Session("HoCode"))

                            Dim strSQL As String
                            Do While sDtfrom <= row("ToTime")
                                ldst = Val(sDtfrom.ToString("HHmm", CultureInfo.InvariantCulture))
                                strSQL = "[DO_CODE]='" & Replace(sDoctors, "'", "''") & "' AND " & ldst & " >= [ST_TIME] AND " & ldst & "<=[EN_TIME] "

                                If dtLeave.Rows.Count > 0 Then
                                    Dim SchLeaveRow As DataRow()
                                    SchLeaveRow = dtLeave.Select(strSQL)
                                    If SchLeaveRow.Count > 0 Then
                                        blnleave = True
                                        doc_rmks = SchLeaveRow(0)("DOC_REMARKS").ToString
                                        leSt = DateDiff(DateInterval.Minute, SchLeaveRow(0)("CSN_STIME"), SchLeaveRow(0)("CSN_ETIME"))
                                        nSlot = (leSt / row("SlotDuation")) + 1
                                    End If
                                End If
                                If blnleave = True Then
                                    Dim sapp As String = ""
                                    If nSlot > 1 Then
                                        sapp = " style='height:" & (maxSlot * nSlot) - 2 & "px;width: 98%;color:black;font-weight:bold;'"
                                    End If
                                    sbHtml.AppendLine("<div class='leavediv WCPer' " & sapp & " >Doctor on Leave</div>")
                                    blnleave = False
                                Else
                                    Dim strAppSql As String = ""
                                    token = token + 1
                                    strAppSql = "[datestring]='" & DateTime_Start.AddDays(vn_days).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "' and "
                                    strAppSql = strAppSql & Val(sDtfrom.ToString("HHmm", CultureInfo.InvariantCulture)) & " >= [AB_AppNFrom] and "
                                    strAppSql = strAppSql & Val(sDtfrom.ToString("HHmm", CultureInfo.InvariantCulture)) & " <= [AB_AppNTo] "

                                    Dim rowBlock As DataRow()
                                    rowBlock = dtAbt.Select(strAppSql)
                                    If rowBlock.Count > 0 Then
                                        Dim cols As String = ""
                                        leSt = DateDiff(DateInterval.Minute, rowBlock(0)("AB_AppFrom"), rowBlock(0)("AB_AppTo"))
                                        nSlot = (leSt / row("SlotDuation")) + 1
                                        ldst_dt = " data-date='" & row("datestring") & "'"
                                        ldst_dt = ldst_dt & " data-doc='" & row("DocCode") & "'"
                                        ldst_dt = ldst_dt & " data-slot='" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "'"
                                        ldst_dt = ldst_dt & " data-Sch='" & row("ScheduleCode") & "'"
                                        ldst_dt = ldst_dt & " data-mode='B'"
                                        ldst_dt = ldst_dt & " data-app='" & rowBlock(0)("APBLK_NO") & "'"
                                        ldst_dt = ldst_dt & " id='divSlot" & DateTime_Start.AddDays(vn_days).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & sDtfrom.ToString("HHmm", CultureInfo.InvariantCulture) & token & vn_days & "'"
                                        ldst_dt = ldst_dt & " data-token='" & token & "'"
                                        ldst_dt = ldst_dt & " data-serialno='" & SlotNo & "'"

                                        ldst_dt = ldst_dt & " title='" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & " - " & HttpUtility.HtmlEncode(rowBlock(0)("AB_BlockRemarks").ToString()) & "'"
                                        If nSlot > 1 Then
                                            ldst_dt = ldst_dt & " style='height:" & (maxSlot * nSlot) - 2 & "px;'"
                                        End If
                                        cols = "appblock WCPer "

                                        Dim dt_acntCancel_GraPer As Date
                                        If uractSlot.Delete = True Then
                                            If Date.TryParseExact(DateTime_Start.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " " & CDate(rowBlock(0)("AB_AppTo")).ToString("HH:mm:ss", CultureInfo.InvariantCulture), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, dt_acntCancel_GraPer) Then
                                                dt_acntCancel_GraPer = dt_acntCancel_GraPer.AddMinutes(row("SlotDuation"))
                                                Dim date_addIteration As DateTime = dt_acntCancel_GraPer.AddDays(vn_days)
                                                If Date.Compare(date_addIteration, Date.Now.AddDays(nGracePeriod)) > 0 Then
                                                    cols = cols & " UnBlockEvent"
                                                End If
                                            End If
                                        End If

                                        If TimeFormatCAS.Equals("24") Then
                                            sbHtml.AppendLine("<div " & ldst_dt & " class='" & cols & "'><span class='AppTime'>" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "</span> - " & HttpUtility.HtmlEncode(rowBlock(0)("AB_BlockRemarks").ToString()) & "</div>")
                                        Else
                                            sbHtml.AppendLine("<div " & ldst_dt & " class='" & cols & "'><span class='AppTime'>" & sDtfrom.ToString("hh:mm tt", CultureInfo.InvariantCulture) & "</span> - " & HttpUtility.HtmlEncode(rowBlock(0)("AB_BlockRemarks").ToString()) & "</div>")
                                        End If

                                        If nSlot > 1 Then
                                            token = token + nSlot - 1
                                        End If
                                        SlotNo = SlotNo + nSlot
                                        ldst_dt = ""
                                    ElseIf sDtfrom >= row("BreakStartTime") And sDtfrom < row("BreakEndTime") Then
                                        leSt = DateDiff(DateInterval.Minute, row("BreakStartTime"), row("BreakEndTime"))
                                        nSlot = leSt / row("SlotDuation")
                                        If nSlot > 1 Then
                                            token = token + nSlot - 1
                                        End If
                                        ldst_dt = ""

                                        If TimeFormatCAS.Equals("24") Then
                                            sbHtml.AppendLine("<div class='blue WCPer' " & ldst_dt & ">" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & " - Break</div>")
                                        Else
                                            sbHtml.AppendLine("<div class='blue WCPer' " & ldst_dt & ">" & sDtfrom.ToString("hh:mm tt", CultureInfo.InvariantCulture) & " - Break</div>")
                                        End If

                                    Else

                                        strAppSql = "[ApBk_CAppDate]='" & DateTime_Start.AddDays(vn_days).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'  and  [ApBk_AppCancel]='N' and "
                                        strAppSql = strAppSql & Val(sDtfrom.ToString("HHmm", CultureInfo.InvariantCulture)) & " >= [ApBk_AppNFrom] and "
                                        strAppSql = strAppSql & Val(sDtfrom.ToString("HHmm", CultureInfo.InvariantCulture)) & " <= [ApBk_AppNTo] "

                                        Dim rowAppointment As DataRow()
                                        rowAppointment = dtm.Select(strAppSql)
                                        If rowAppointment.Count > 0 Then
                                            sapp_title = ""
                                            For Each rowApp As DataRow In rowAppointment
                                                sapp_title = ""
                                                If rowApp("ApBk_AppStandBy") = "N" Then

                                                    Dim nsj As Integer = rowAppointment.Count
                                                    If nsj = 1 Then
                                                        ldst_dt = " data-date='" & row("datestring") & "'"
                                                        ldst_dt = ldst_dt & " data-doc='" & row("DocCode") & "'"
                                                        ldst_dt = ldst_dt & " data-slot='" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "'"
                                                        ldst_dt = ldst_dt & " data-Sch='" & row("ScheduleCode") & "'"
                                                        ldst_dt = ldst_dt & " data-mode='AF'"
                                                        ldst_dt = ldst_dt & " id='divSlot" & DateTime_Start.AddDays(vn_days).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & sDtfrom.ToString("HHmm", CultureInfo.InvariantCulture) & (token + 749) & vn_days & "'"
                                                        ldst_dt = ldst_dt & " data-token='" & token + 749 & "'"
                                                        ldst_dt = ldst_dt & " data-serialno='" & SlotNo & "'"

                                                        If stbalow <> "N" Then
                                                            sapp_title = "AppNewSlot gray WCPer Right50"
                                                            If urAppEntry.Add Then
                                                                Dim dt As Date
                                                                If Date.TryParseExact((DateTime_Start.AddDays(vn_days).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " " & sDtfrom.ToString("HH:mm:ss", CultureInfo.InvariantCulture)), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, dt) Then
                                                                    If Date.Compare(dt, Date.Now.AddDays(nGracePeriod)) >= 0 Then
                                                                        sapp_title = sapp_title & " NewEvent"
                                                                        If uractapp.Add Then
                                                                            If Date.Compare(DateTime_Start.Date.AddDays(vn_days), Date.Now.Date.AddDays(nGracePeriod)) = 0 Then
                                                                                sapp_title = sapp_title & " NewRegistration"
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If

                                                            sbHtml.AppendLine("<div class='" & sapp_title & "'  " & ldst_dt & ">")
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
                                                                sbHtml.AppendLine("<span class='spnShortcode' title='" & HttpUtility.HtmlAttributeEncode(opDsc) & "'>" & shCode.Trim.Substring(0, 1) & "</span>")
                                                            End If
                                                            sbHtml.AppendLine("</div>")
                                                            nSlot = 1
                                                        End If
                                                    End If

                                                    leSt = DateDiff(DateInterval.Minute, rowApp("ApBk_AppFrom"), rowApp("ApBk_AppTo"))
                                                    nSlot = (leSt / row("SlotDuation")) + 1
                                                    If ldst_dtMn <> rowApp("ApBk_SLNO") Then

                                                        sapp_title = ""

                                                        ldst_dt = "data-date='" & row("datestring") & "'"
                                                        ldst_dt = ldst_dt & " data-doc='" & row("DocCode") & "'"
                                                        ldst_dt = ldst_dt & " data-slot='" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "'"
                                                        ldst_dt = ldst_dt & " data-Sch='" & row("ScheduleCode") & "'"
                                                        If rowAppointment.Count > 1 Then
                                                            ldst_dt = ldst_dt & " data-mode='AS'"
                                                        Else
                                                            ldst_dt = ldst_dt & " data-mode='A'"
                                                        End If

                                                        ldst_dt = ldst_dt & " data-app='" & rowApp("ApBk_SLNO") & "'"
                                                        ldst_dt = ldst_dt & " data-Lh='" & rowApp("ApBk_LocalHospitalCode") & "'"
                                                        ldst_dt = ldst_dt & " data-tooltip='" & rowApp("ApBk_SLNO") & "'"
                                                        ldst_dt = ldst_dt & " id='divSlot" & DateTime_Start.AddDays(vn_days).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & sDtfrom.ToString("HHmm", CultureInfo.InvariantCulture) & token & vn_days & "'"
                                                        ldst_dt = ldst_dt & " data-token='" & token & "'"
                                                        ldst_dt = ldst_dt & " data-serialno='" & SlotNo & "'"

                                                        If IsDBNull(rowApp("ApBk_AppRemarks")) = False Then
                                                            If Len(Trim(rowApp("ApBk_AppRemarks"))) > 0 Then
                                                                ldst_dt = ldst_dt & " data-Remarks='" & HttpUtility.HtmlEncode(rowApp("ApBk_AppRemarks").ToString()) & "'"
                                                            Else
                                                                ldst_dt = ldst_dt & " data-Remarks=''"
                                                            End If
                                                        End If
                                                        If IsDBNull(rowApp("OPDC_CODE")) = False Then
                                                            If Len(Trim(rowApp("OPDC_CODE"))) > 0 Then
                                                                ldst_dt = ldst_dt & " data-opdcode='" & rowApp("OPDC_CODE") & "'"
                                                            Else
                                                                ldst_dt = ldst_dt & " data-opdcode=''"
                                                            End If
                                                        End If
                                                        If IsDBNull(rowApp("ApBk_PtNo")) = False Then
                                                            If Len(Trim(rowApp("ApBk_PtNo"))) > 0 Then
                                                                ldst_dt = ldst_dt & " data-ptno='" & rowApp("ApBk_PtNo") & "'"
                                                            Else
                                                                ldst_dt = ldst_dt & " data-ptno=''"
                                                            End If
                                                        End If
                                                        ldst_dt = ldst_dt & " title='" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "-" & HttpUtility.HtmlEncode(StrConv(rowApp("ApBk_PtName") & "", vbProperCase))

                                                        If IsDBNull(rowApp("ApBk_AppRemarks")) = False AndAlso Len(Trim(rowApp("ApBk_AppRemarks"))) > 0 Then
                                                            ldst_dt = ldst_dt & " [ " & HttpUtility.HtmlEncode(rowApp("ApBk_AppRemarks").ToString()) & " ]"
                                                            If rowApp("AppType") = "D" Then
                                                                sapp_title = sapp_title & " NoButtons"
                                                            End If
                                                        End If
                                                        ldst_dt = ldst_dt & "' "

                                                        If nSlot > 1 Then
                                                            ldst_dt = ldst_dt & " style='height:" & (maxSlot * nSlot) - 2 & "px;'"
                                                        End If

                                                        AppCome = ""
                                                        If rowApp("ApBk_AppArrivalMark") = "Y" Then
                                                            AppCome = "<img src='img/Arrived.png' border='0'  class='Arrived' />"

                                                            If IsDBNull(rowApp("ApBk_PtNo")) = True Or rowApp("ApBk_PtNo").ToString.Trim = "" Then
                                                                sapp_title = sapp_title & " NoCancel "
                                                            ElseIf istVisitEdit = True AndAlso Not rowApp("AppType") = "D" Then
                                                                sapp_title = sapp_title & " NoCancel CancelVisit "
                                                            End If
                                                        ElseIf rowApp("ApBk_AppConfirm") = "Y" Then
                                                            AppCome = "<img src='img/confirm.png' border='0'  class='Confirmed' />"
                                                        End If

                                                        If rowApp("VSC_FOLLOWUP") = "Y" Then
                                                            AppCome = AppCome + "<img src='Img/followup.png' border='0'  class='FollowUP'  />"
                                                        End If
                                                        If rowApp("ADC_TELECONSULT") = "Y" Then
                                                            AppCome = AppCome + "<img src='Img/Tele-medicine.png' border='0'   class='Teleconsult' />"
                                                        End If
                                                        If IsDBNull(rowApp("ApBk_PtNo")) = True Or rowApp("ApBk_PtNo").ToString.Trim = "" Then
                                                            AppCome = AppCome + "<img src='img/add_fd.png' border='0'  class='NewPatient'  />"
                                                        End If

                                                        If IsDBNull(rowApp("pttype")) = False Then

                                                            If rowApp("pttype") = "VI" Then
                                                                AppCome = AppCome + "<img src='img/vip.png' border='0' style='margin-top: 0%;float:left;' class='ImgVIP' />"
                                                            ElseIf rowApp("pttype") = "VV" Then
                                                                AppCome = AppCome + "<img src='img/vvip.png' border='0'  style='margin-top: 0%;float:left;' class='ImgVVIP'   />"
                                                            End If
                                                        End If

                                                        If IsDBNull(rowApp("APBK_APPFROMMODULE")) = False Then
                                                            If rowApp("APBK_APPFROMMODULE") = "WP" Then
                                                                ''do nothing for WP
                                                            ElseIf rowApp("APBK_APPFROMMODULE") = "PP" Then
                                                                AppCome = AppCome + " <div title='Appointment from Patient Portal'  style='width: 19px;background-color: rgb(253, 108, 5);color: white; float: left; margin-right: 4px;text-shadow:none;'>PP</div>"
                                                            ElseIf rowApp("APBK_APPFROMMODULE") = "MM" Then
                                                                AppCome = AppCome + " <div title='Appointment from Media Partner' class='LGShadow' style='width: 19px;background-color:rgb(253, 108, 5);padding: 2px;border-radius: 5px;color: white; float: left; margin-right: 4px;'>MM</div>"
                                                            End If
                                                        End If

                                                        If TimeFormatCAS.Equals("24") Then
                                                            AppCome = AppCome + "<span class='AppTime'>" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "</span> - "
                                                        Else
                                                            AppCome = AppCome + "<span class='AppTime'>" & sDtfrom.ToString("hh:mm tt", CultureInfo.InvariantCulture) & "</span> - "
                                                        End If

                                                        AppCome = AppCome + "" & HttpUtility.HtmlEncode(StrConv(rowApp("ApBk_PtName") & "", vbProperCase)) & ""
                                                        If nSlot > 1 Then
                                                            AppCome = ("" & AppCome & "<br/><span class='AppSlotStatus'>" & nSlot & " Slots [") & leSt + row("SlotDuation") & " Minutes]</span>"
                                                        End If
                                                        sapp_title = sapp_title + " AppEditSlot app WCPer"
                                                        If stbalow <> "N" Then
                                                            sapp_title = sapp_title + " Left50"
                                                        End If

                                                        If rowApp("ApBk_AppArrivalMark") = "N" Then
                                                            If urAppEntry.Edit Then
                                                                Dim dt As Date
                                                                If Date.TryParseExact((DateTime_Start.AddDays(vn_days).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " " & sDtfrom.ToString("HH:mm:ss", CultureInfo.InvariantCulture)), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, dt) Then
                                                                    If Date.Compare(dt, Date.Now.AddDays(nGracePeriod)) >= 0 Then
                                                                        sapp_title = sapp_title & " EditEvent"
                                                                    End If
                                                                End If
                                                            End If
                                                            If IsDBNull(rowApp("APBK_PTNO")) = False Then
                                                                If urVisitEntry.Edit = True Then
                                                                    If Date.Compare(DateTime_Start.AddDays(vn_days), Date.Now.Date.AddDays(nGracePeriod)) = 0 Then
                                                                        sapp_title = sapp_title + " NewVisitEdit"
                                                                    End If
                                                                End If
                                                            ElseIf uractapp.Add Then
                                                                If Date.Compare(DateTime_Start.AddDays(vn_days), Date.Now.Date.AddDays(nGracePeriod)) = 0 Then
                                                                    sapp_title = sapp_title + " NewRegistration"
                                                                End If
                                                            End If
                                                        End If

                                                        sbHtml.AppendLine("<div class='" & sapp_title & "'  " & ldst_dt & ">" & AppCome)
                                                        sbHtml.AppendLine("</div>")
                                                    End If

                                                    ldst_dtMn = rowApp("ApBk_SLNO")
                                                    SlotNo = SlotNo + 1
                                                Else
                                                    If stbalow <> "N" Then

                                                        Dim nsj As Integer = rowAppointment.Count
                                                        If nsj = 1 Then
                                                            ldst_dt = " data-date='" & row("datestring") & "'"
                                                            ldst_dt = ldst_dt & " data-doc='" & row("DocCode") & "'"
                                                            ldst_dt = ldst_dt & " data-slot='" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "'"
                                                            ldst_dt = ldst_dt & " data-Sch='" & row("ScheduleCode") & "'"
                                                            ldst_dt = ldst_dt & " data-mode='FS'"
                                                            ldst_dt = ldst_dt & " id='divSlot" & DateTime_Start.AddDays(vn_days).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & sDtfrom.ToString("HHmm", CultureInfo.InvariantCulture) & token & vn_days & "'"
                                                            ldst_dt = ldst_dt & " data-token='" & token & "'"
                                                            ldst_dt = ldst_dt & " data-serialno='" & SlotNo & "'"

                                                            If IsDBNull(rowApp("OPDC_CODE")) = False Then
                                                                If Len(Trim(rowApp("OPDC_CODE"))) > 0 Then

                                                                    ldst_dt = ldst_dt & " data-opdcode='" & rowApp("OPDC_CODE") & "'"
                                                                Else
                                                                    ldst_dt = ldst_dt & " data-opdcode=''"
                                                                End If
                                                            End If

                                                            sapp_title = "AppNewSlot gray WCPer Left50"

                                                            If urAppEntry.Add Then
                                                                Dim dt As Date
                                                                If Date.TryParseExact((DateTime_Start.AddDays(vn_days).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " " & sDtfrom.ToString("HH:mm:ss", CultureInfo.InvariantCulture)), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, dt) Then
                                                                    If Date.Compare(dt, Date.Now.AddDays(nGracePeriod)) >= 0 Then
                                                                        sapp_title = sapp_title & " NewEvent"
                                                                        If uractapp.Add Then
                                                                            sapp_title = sapp_title & " NewRegistration"
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If

                                                            sbHtml.AppendLine("<div class='" & sapp_title & "'  " & ldst_dt & ">")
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
                                                            nSlot = 1
                                                        End If
                                                        If leddt <> rowApp("ApBk_SLNO") Then

                                                            sapp_title = ""
                                                            leSt = DateDiff(DateInterval.Minute, rowApp("ApBk_AppFrom"), rowApp("ApBk_AppTo"))
                                                            nSlot = (leSt / row("SlotDuation")) + 1
                                                            ldst_dt = "data-date='" & row("datestring") & "'"
                                                            ldst_dt = ldst_dt & " data-doc='" & row("DocCode") & "'"
                                                            ldst_dt = ldst_dt & " data-slot='" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "'"
                                                            ldst_dt = ldst_dt & " data-Sch='" & row("ScheduleCode") & "'"
                                                            If rowAppointment.Count > 1 Then
                                                                ldst_dt = ldst_dt & " data-mode='AS'"
                                                            Else
                                                                ldst_dt = ldst_dt & " data-mode='S'"
                                                            End If

                                                            ldst_dt = ldst_dt & " data-app='" & rowApp("ApBk_SLNO") & "'"
                                                            ldst_dt = ldst_dt & " data-Lh='" & rowApp("ApBk_LocalHospitalCode") & "'"
                                                            ldst_dt = ldst_dt & " data-tooltip='" & rowApp("ApBk_SLNO") & "'"
                                                            ldst_dt = ldst_dt & " id='divSlot" & DateTime_Start.AddDays(vn_days).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & sDtfrom.ToString("HHmm", CultureInfo.InvariantCulture) & (token + 749) & vn_days & "'"
                                                            ldst_dt = ldst_dt & " data-token='" & rowApp("ApBk_AppToken") & "'"
                                                            ldst_dt = ldst_dt & " data-serialno='" & SlotNo & "'"
                                                            If IsDBNull(rowApp("ApBk_AppRemarks")) = False Then
                                                                If Len(Trim(rowApp("ApBk_AppRemarks"))) > 0 Then
                                                                    ldst_dt = ldst_dt & " data-Remarks='" & HttpUtility.HtmlEncode(rowApp("ApBk_AppRemarks").ToString()) & "'"
                                                                Else
                                                                    ldst_dt = ldst_dt & " data-Remarks=''"
                                                                End If
                                                            End If

                                                            If IsDBNull(rowApp("ApBk_PtNo")) = False Then
                                                                If Len(Trim(rowApp("ApBk_PtNo"))) > 0 Then
                                                                    ldst_dt = ldst_dt & " data-ptno='" & rowApp("ApBk_PtNo") & "'"
                                                                Else
                                                                    ldst_dt = ldst_dt & " data-ptno=''"
                                                                End If
                                                            End If

                                                            ldst_dt = ldst_dt & " title='" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "-" & HttpUtility.HtmlEncode(StrConv(rowApp("ApBk_PtName") & "", vbProperCase))

                                                            If IsDBNull(rowApp("ApBk_AppRemarks")) = False AndAlso Len(Trim(rowApp("ApBk_AppRemarks"))) > 0 Then
                                                                ldst_dt = ldst_dt & " [ " & HttpUtility.HtmlEncode(rowApp("ApBk_AppRemarks").ToString()) & " ]"
                                                                If rowApp("AppType") = "D" Then
                                                                    sapp_title = sapp_title & " NoButtons"
                                                                End If
                                                            End If
                                                            ldst_dt = ldst_dt & "' "

                                                            If nSlot > 1 Then
                                                                ldst_dt = ldst_dt & " style='height:" & (maxSlot * nSlot) - 2 & "px;'"
                                                            End If

                                                            AppCome = ""
                                                            If rowApp("ApBk_AppArrivalMark") = "Y" Then
                                                                AppCome = "<img src='img/Arrived.png' border='0'  class='Arrived' />"

                                                                If IsDBNull(rowApp("ApBk_PtNo")) = True Or rowApp("ApBk_PtNo").ToString.Trim = "" Then
                                                                    sapp_title = sapp_title & " NoCancel "
                                                                ElseIf istVisitEdit = True AndAlso Not rowApp("AppType") = "D" Then
                                                                    sapp_title = sapp_title & " NoCancel CancelVisit "
                                                                End If
                                                            ElseIf rowApp("ApBk_AppConfirm") = "Y" Then
                                                                AppCome = "<img src='img/confirm.png' border='0'  class='Confirmed' />"
                                                            End If
                                                            If rowApp("VSC_FOLLOWUP") = "Y" Then
                                                                AppCome = AppCome + "<img src='Img/followup.png' border='0'   class='FollowUP' />"
                                                            End If

                                                            If rowApp("ADC_TELECONSULT") = "Y" Then
                                                                AppCome = AppCome + "<img src='Img/Tele-medicine.png' border='0'   class='Teleconsult' />"
                                                            End If
                                                            If IsDBNull(rowApp("ApBk_PtNo")) = True Or rowApp("ApBk_PtNo").ToString.Trim = "" Then
                                                                AppCome = AppCome + "<img src='img/add_fd.png' border='0'    class='NewPatient' />"
                                                            End If

                                                            If IsDBNull(rowApp("pttype")) = False Then
                                                                If rowApp("pttype") = "VI" Then
                                                                    AppCome = AppCome + "<img src='img/vip.png' border='0' style='margin-top: 0%;float:left;' class='ImgVIP'/>"
                                                                ElseIf rowApp("pttype") = "VV" Then
                                                                    AppCome = AppCome + "<img src='img/vvip.png' border='0'  style='margin-top: 0%;float:left;' class='ImgVVIP'   />"
                                                                End If
                                                            End If
                                                            If IsDBNull(rowApp("APBK_APPFROMMODULE")) = False Then
                                                                If rowApp("APBK_APPFROMMODULE") = "WP" Then
                                                                    ''do nothing for WP
                                                                ElseIf rowApp("APBK_APPFROMMODULE") = "PP" Then
                                                                    AppCome = AppCome + " <div title='Appointment from Patient Portal'  style='width: 19px;background-color: rgb(253, 108, 5);color: white; float: left; margin-right: 4px;text-shadow:none;'>PP</div>"
                                                                ElseIf rowApp("APBK_APPFROMMODULE") = "MM" Then
                                                                    AppCome = AppCome + " <div title='Appointment from Media Partner' class='LGShadow' style='width: 19px;background-color:rgb(253, 108, 5);padding: 2px;border-radius: 5px;color: white; float: left; margin-right: 4px;'>MM</div>"
                                                                End If
                                                            End If
                                                            If TimeFormatCAS.Equals("24") Then
                                                                AppCome = AppCome + "<span class='AppTime'>" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "</span> - "
                                                            Else
                                                                AppCome = AppCome + "<span class='AppTime'>" & sDtfrom.ToString("hh:mm tt", CultureInfo.InvariantCulture) & "</span> - "
                                                            End If

                                                            AppCome = AppCome + "" & HttpUtility.HtmlEncode(StrConv(rowApp("ApBk_PtName") & "", vbProperCase)) & ""
                                                            If nSlot > 1 Then
                                                                AppCome = ("" & AppCome & "<br/><span class='AppSlotStatus'>" & nSlot & " Slots [") & leSt + row("SlotDuation") & " Minutes]</span>"
                                                            End If

                                                            sapp_title = sapp_title + " AppEditSlot appStandBy app WCPer Right50 W7"
                                                            If rowApp("ApBk_AppArrivalMark") = "N" Then
                                                                If urAppEntry.Edit Then
                                                                    Dim dt As Date
                                                                    If Date.TryParseExact((DateTime_Start.AddDays(vn_days).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " " & sDtfrom.ToString("HH:mm:ss", CultureInfo.InvariantCulture)), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, dt) Then
                                                                        If Date.Compare(dt, Date.Now.AddDays(nGracePeriod)) >= 0 Then
                                                                            sapp_title = sapp_title & " EditEvent"
                                                                        End If
                                                                    End If
                                                                End If
                                                                If IsDBNull(rowApp("APBK_PTNO")) = False Then
                                                                    If urVisitEntry.Edit = True Then
                                                                        If Date.Compare(DateTime_Start.AddDays(vn_days), Date.Now.Date.AddDays(nGracePeriod)) = 0 Then
                                                                            sapp_title = sapp_title + " NewVisitEdit"
                                                                        End If
                                                                    End If
                                                                ElseIf uractapp.Add Then
                                                                    If Date.Compare(DateTime_Start.AddDays(vn_days), Date.Now.Date.AddDays(nGracePeriod)) = 0 Then
                                                                        sapp_title = sapp_title + " NewRegistration"
                                                                    End If
                                                                End If
                                                            End If

                                                            sbHtml.AppendLine("<div class='" & sapp_title & "' " & ldst_dt & ">" & AppCome & "</div>")
                                                        End If
                                                    End If
                                                    leddt = rowApp("ApBk_SLNO")
                                                End If
                                            Next
                                            nSlot = 1
                                        Else
                                            nSlot = 1
                                            ldst_dt = " data-date='" & row("datestring") & "'"
                                            ldst_dt = ldst_dt & " data-doc='" & row("DocCode") & "'"
                                            ldst_dt = ldst_dt & " data-slot='" & sDtfrom.ToString("HH:mm", CultureInfo.InvariantCulture) & "'"
                                            ldst_dt = ldst_dt & " data-Sch='" & row("ScheduleCode") & "'"
                                            ldst_dt = ldst_dt & " data-mode='F'"
                                            ldst_dt = ldst_dt & " id='divSlot" & DateTime_Start.AddDays(vn_days).ToString("yyyyMMdd", CultureInfo.InvariantCulture) & sDtfrom.ToString("HHmm", CultureInfo.InvariantCulture) & token & vn_days & "'"
                                            ldst_dt = ldst_dt & " data-token='" & token & "'"
                                            ldst_dt = ldst_dt & " data-serialno='" & SlotNo & "'"
                                            If IsDBNull(row("OPDC_CODE")) = False Then
                                                ldst_dt = ldst_dt & " data-OPDCode='" & row("OPDC_CODE") & "'"
                                            End If

                                            sapp_title = "AppNewSlot gray WCPer"
                                            If urAppEntry.Add Then
                                                Dim dt As Date
                                                If Date.TryParseExact((DateTime_Start.AddDays(vn_days).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & " " & sDtfrom.ToString("HH:mm:ss", CultureInfo.InvariantCulture)), "dd/MM/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal, dt) Then
                                                    If Date.Compare(dt, Date.Now.AddDays(nGracePeriod)) >= 0 Then
                                                        sapp_title = sapp_title & " NewEvent"
                                                        If uractapp.Add Then
                                                            If Date.Compare(DateTime_Start.Date.AddDays(vn_days), Date.Now.Date.AddDays(nGracePeriod)) = 0 Then
                                                                sapp_title = sapp_title & " NewRegistration"
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            sbHtml.AppendLine("<div class='" & sapp_title & "'  " & ldst_dt & ">")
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
                                            SlotNo = SlotNo + 1
                                        End If
                                    End If
                                End If
                                If nSlot = 0 Then nSlot = 1
                                sDtfrom = sDtfrom.AddMinutes(row("SlotDuation") * nSlot)
                            Loop
                            sbHtml.AppendLine("<div class='WCPer' style='height:50px;float:left;'>&nbsp;</div>")
                        Next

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
                        blnAppFound = False
                        bln_Hoc_found = False
                        sbHtml.AppendLine("</div>")
                    End If
                Next
                sbHtml.AppendLine(FillAppSummary(dtm, DateTime_Start, DateTime_Start.AddDays(app_days), sDoctors))
                sbHtml.AppendLine("<input type='hidden' id='txtCurPage' value='" & nCurrentPage & "'/>")
                sbHtml.AppendLine("<input type='hidden' id='txtCurDate' value='" & DateTime_Start.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) & "'/>")
                sbHtml.AppendLine("</div>")
                Response.Write(sbHtml.ToString)

            Catch ex As Exception
                gen.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
                Response.Write("Failed to Display Appointment Slots.")
            End Try
        Finally
        End Try
    End Sub
#End Region


End Class
