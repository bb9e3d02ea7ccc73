' Builds the HTML fragment for a doctor's outpatient dashboard and writes it straight to the
' response for an AJAX caller. EMR_GetOp_App_List turns the dd/MM/yyyy date range into dates and
' loads four things once: the doctor's settings, the appointment table (dsApp), the outpatient
' visit table (dsView) and the hospital settings. The rows of every table it renders are then
' picked from dsApp and dsView in memory with DataTable.Select. Screen "App" renders the
' appointment table, "Op" renders the waiting and consulted outpatient tables, and the summary
' counts are appended for any screen value. Header columns and row cells are switched by the same
' settings flags, so a table stays aligned only while both sides test the same conditions.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.Services
Imports System.Web.HttpContext
Imports Cylaza.Mediware.CAS.Domain
Imports System.Reflection.MethodBase
Imports System.Web
Imports System.Text
Imports Cylaza.Mediware.CAS.Core
Imports System.Web.Script.Serialization
Imports Cylaza.Mediware.CAS.Core.UserDto
Imports Cylaza.Mediware.CAS.Domain.UserBLL
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Linq
Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
#Region "OutPatient Waiting/Completed List"
    ''' <summary>
    ''' Returns nothing; the whole fragment goes out through Response.Write at the end. DoCode picks
    ''' the doctor, Screen picks which tables are drawn, FromDate and ToDate are dd/MM/yyyy strings,
    ''' and CallFrom "Dietary" trims the consultation actions and the appointment counts.
    ''' </summary>
    Private Sub EMR_GetOp_App_List(ByVal DoCode As String, ByVal Screen As String, ByVal FromDate As String, Optional ByVal ToDate As String = "", Optional ByVal CallFrom As String = "")
        Dim objGen As New GenFunction
        Dim objOpBLL As New OutPatientBLL
        Dim objAppBLL As New AppointmentBLL
        Dim objreopBLL As New PostponeSurgeryScheduleBLL
        Dim ipAddress As String
        Dim dsView, dsApp As New DataTable
        Dim strBuilder As New Text.StringBuilder
        Dim nowdate As DateTime
        Dim ToAppDate As DateTime
        Dim i As Integer
        Dim AppPtno As String
        Dim AppType As String
        Dim AppDate As String
        Dim AppStatus As String
        Dim AppArrivalMark As String
        Dim MaritalStatus As String
        Dim strstyle As String = ""
        Dim objPhysio As New PhysiotherapyBLL
        ' Row counter shared by all three tables. It feeds the Sl# column and tells each table
        ' whether any row was written, so it is reset before the waiting and consulted loops.
        i = 0
        Dim objset As New SettingsBLL
        Dim HospitalSetDto As New HospitalSettingsDto
        Dim objRef As New ReferenceBLL


        Dim objInvBLL As New InvestigationBLL
        Dim rowTestStatus As DataRow
        Dim rowImaging As DataRow
        Dim rowMicro As DataRow
        Dim rowPath As DataRow
        Dim rowInv As DataRow
        Dim rowProcedure As DataRow
        Dim ColorGray As String
        Dim TestStatusColor As String
        Dim dtImgRes As DataTable
        Dim dtMicroRes As DataTable
        Dim dtPathRes As DataTable
        Dim dtInvRes As DataTable
        Dim dtProcRes As DataTable
        Dim ImgRes As String
        Dim MicroRes As String
        Dim PathRes As String
        Dim InvRes As String
        Dim ProcRes As String

        Dim objDocBll As New DoctorBLL
        Dim objDocSetDto As New DoctorSettingsDto
        Dim objDocSetDto1 As New DoctorSettingsDto
        Try
            ' An empty start date means today. A value ConvertToDate cannot read as dd/MM/yyyy
            ' also falls back to today rather than failing the request.
            If FromDate = "" Then
                nowdate = Date.Today
            Else
                If Not objGen.ConvertToDate(FromDate, nowdate, "dd/MM/yyyy") Then
                    nowdate = Date.Today
                End If
            End If

            ' When the end date is missing or unreadable it takes the resolved start date, so the
            ' default query covers exactly one day.
            If ToDate = "" Then
                ToAppDate = nowdate
            Else
                If Not objGen.ConvertToDate(ToDate, ToAppDate, "dd/MM/yyyy") Then

                    ToAppDate = nowdate
                End If
            End If
            ' These doctor settings drive most column toggles in the Op screen: appointment time
            ' display, room, token TV display, ordering and the being-seen flag.
            objDocSetDto = objset.GetDoctorSettings(DoCode)
            ' The appointments for the session's hospital (Session("HoCode")), this doctor and the
            ' date range. They feed the App table, the appointment-note lookups in both Op tables,
            ' and the appointment counts in the summary.
            dsApp = objAppBLL.GetAppointmentDetails(Session("HoCode"), DoCode, nowdate, ToAppDate)
            ' The visits for the same doctor and range. The waiting table, the consulted table and
            ' the visit counts in the summary are all filtered from this one table.
            dsView = objOpBLL.GetOutPatientList(DoCode, nowdate, ToAppDate, "", "", "", "")
            ' Hospital-wide settings: slot versus token appointment mode, whether the patient type
            ' column is shown, the web image path and the doctor-remarks flag.
            HospitalSetDto = objset.GetHospitalSettings()

            ' Only "App" and "Op" render tables. Any other value skips straight to the summary
            ' panel, which is still written.
            Select Case Screen
                Case "App"
                    strBuilder.AppendLine(" <div id='DivDashBoardApp' class='LGShadow'>")
                    strBuilder.AppendLine("    <h1>Today's Appointments List</h1>")
                    strBuilder.AppendLine("        <div id='DivAppList'>")
                    strBuilder.AppendLine("<table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblAppointment'>  ")
                    strBuilder.AppendLine("    <thead>")
                    strBuilder.AppendLine("      <tr> ")
                    strBuilder.AppendLine("        <th align='center'>Sl#</th>  ")
                    If HospitalSetDto.AppointmentMode = HospitalSettingsDto.AppointmentModes.Slot Then
                        strBuilder.AppendLine("        <th>Slot Time</th> ")
                    Else
                        strBuilder.AppendLine("        <th>Token No</th> ")
                    End If

                    strBuilder.AppendLine("        <th>Patient ID</th>")
                    strBuilder.AppendLine("        <th>Patient Name</th>  ")
                    strBuilder.AppendLine("        <th>Age/Gender</th>     ")
                    strBuilder.AppendLine("        <th>Type</th>        ")
                    strBuilder.AppendLine("        <th>Nationality</th> ")
                    strBuilder.AppendLine("        <th>Info</th>        ")
                    strBuilder.AppendLine("        <th>Status</th>      ")
                    If HospitalSetDto.AppointmentMode = HospitalSettingsDto.AppointmentModes.Slot Then
                        strBuilder.AppendLine("        <th>App.Time</th>      ")
                    Else
                        strBuilder.AppendLine("        <th>Session</th>      ")
                    End If

                    strBuilder.AppendLine("        <th>Mobile</th>  ")
                    strBuilder.AppendLine("        <th>Resi-Phone</th>  ")
                    strBuilder.AppendLine("        <th style='width:1px'>&nbsp;</th>    ")
                    strBuilder.AppendLine("      </tr>                ")
                    strBuilder.AppendLine("     </thead>              ")
                    strBuilder.AppendLine("     <tbody>")
                    ' In this screen ImgRes collects the icons for the Info cell and MicroRes the
                    ' status legend; the names do not describe their content.
                    ImgRes = ""
                    MicroRes = ""
                    Dim appSortSql As String = ""
                    ' Rows are ordered by slot start time in slot mode and by token number in
                    ' token mode, matching the column shown second.
                    If HospitalSetDto.AppointmentMode = HospitalSettingsDto.AppointmentModes.Slot Then
                        appSortSql = "ApBk_AppFrom"
                    Else
                        appSortSql = "ApBk_AppToken"
                    End If
                    ' An empty filter with a sort expression returns every appointment, ascending
                    ' on the chosen column.
                    For Each dr In dsApp.Select("", appSortSql)  'View List
                        ' Incremented before writing, so the first row is numbered 1 and i ends as
                        ' the number of rows written.
                        i = i + 1
                        strBuilder.AppendLine("<tr style='cursor:default'>")
                        strBuilder.AppendLine("<td>" & i & "</td>")
                        If HospitalSetDto.AppointmentMode = HospitalSettingsDto.AppointmentModes.Slot Then
                            ' A booking with no slot time still gets an empty cell so the columns
                            ' after it do not shift left.
                            If Not IsDBNull(dr("ApBk_AppFrom")) Then
                                strBuilder.AppendLine("<td>" & objGen.GetLocalTime(dr("ApBk_AppFrom"), "hh:mm tt") & "</td>")
                            Else
                                strBuilder.AppendLine("<td></td>")
                            End If
                        Else
                            ' Token mode writes the token as-is, with no DBNull check.
                            strBuilder.AppendLine("<td>" & dr("ApBk_AppToken") & "</td>")
                        End If

                        ' A booking with no patient number belongs to an unregistered patient and
                        ' is shown as "New" in the ID column.
                        If IsDBNull(dr("ApBk_PtNo")) Then
                            strBuilder.AppendLine("<td>New</td>")
                        Else
                            strBuilder.AppendLine("<td>" & HttpUtility.HtmlEncode(dr("ApBk_PtNo").ToString()) & "</td>")
                        End If
                        'column Patient name
                        strBuilder.AppendLine("<td class='PInfoTd' style='font-weight:bold;cursor:pointer;'><span class='spnPatientName' style='max-width: 200px !important;'>" & HttpUtility.HtmlEncode(dr("ApBk_PtName").ToString()) & "</span></td>")
                        strBuilder.AppendLine("</td>")

                        ' Both buffers are cleared per row. Otherwise icons or a status from the
                        ' previous appointment would carry into this row, for example for a
                        ' Dietary row in status S that sets no status text.
                        ImgRes = ""
                        MicroRes = ""
                        Dim strAgeSex As String = ""

                        strAgeSex = ""

                        ' Each age part is added only when it is present and above zero. For
                        ' example YEARAGE 3, MONTHAGE 0 and DAYAGE 12 give "3Y 12D", each number
                        ' in an orange span.
                        If Not IsDBNull(dr("YEARAGE")) AndAlso dr("YEARAGE") > 0 Then
                            strAgeSex = "<span style='color:orangered;'>" & dr("YEARAGE") & "</span>" & "Y "
                        End If
                        If Not IsDBNull(dr("MONTHAGE")) AndAlso dr("MONTHAGE") > 0 Then
                            strAgeSex = strAgeSex & "<span style='color:orangered;'>" & dr("MONTHAGE") & "</span>" & "M "
                        End If
                        If Not IsDBNull(dr("DAYAGE")) AndAlso dr("DAYAGE") > 0 Then
                            strAgeSex = strAgeSex & "<span style='color:orangered;'>" & dr("DAYAGE") & "</span>" & "D"
                        End If
                        ' The slash is added only when some age text was built and a sex value
                        ' exists, so an ageless row shows just the sex.
                        If strAgeSex <> "" And Not IsDBNull(dr("SEX")) Then
                            strAgeSex = strAgeSex & "/"
                        End If
                        strBuilder.AppendLine("<td>" & strAgeSex & HttpUtility.HtmlEncode(dr("SEX").ToString()) & "</td>")
                        'column Type
                        strBuilder.AppendLine("<td>" & IIf(IIf(IsDBNull(dr("ApBK_PtNo")), "", dr("ApBK_PtNo")) <> "", "Revisit", "New") & "</td>")
                        'column Nationality
                        strBuilder.AppendLine("<td>" & HttpUtility.HtmlEncode(dr("Nationality").ToString()) & "</td>")
                        'column Info - Images (Appointment confirmed)
                        If dr("APBK_APPCONFIRM") = "Y" AndAlso dr("ApBk_AppCancel") = "N" Then
                            ' The confirmed icon needs the booking to be confirmed and not
                            ' cancelled. It is assigned rather than appended because it is always
                            ' the first icon in the cell.
                            ImgRes = "<img src='../Img/Confirm.png' class='Confirmed' title='Confirmed'>"
                        End If

                        ' The teleconsult flag is read from ADC_TELECONSULT here, while the Op
                        ' tables read VSC_TELECONSULT from the visit row.
                        If Not IsDBNull(dr("ADC_TELECONSULT")) AndAlso dr("ADC_TELECONSULT") = "Y" Then
                            ImgRes = ImgRes & "<img src='../Img/Tele-medicine.png' title='Teleconsultation'/>"
                        End If

                        ' VI gives the VIP icon and VV the VVIP icon; any other patient type adds
                        ' nothing.
                        If Not IsDBNull(dr("pttype")) Then
                            If dr("pttype") = "VI" Then
                                ImgRes = ImgRes & "<img src='../Img/vip.png' title='VIP patient'/>"
                            ElseIf dr("pttype") = "VV" Then
                                ImgRes = ImgRes + "<img src='../Img/vvip.png' title='VVIP patient'/>"
                            End If
                        End If

                        Dim vulnerableImg As String = ""

                        ' VL and CN share the same image and differ only by the extra Contagious
                        ' class. data-infdisptno carries the patient number, left empty for
                        ' unregistered patients, for the InfectionFlag click handlers.
                        If Not IsDBNull(dr("InfectStatus")) Then
                            Dim InfDispNo As String = ""
                            If Not IsDBNull(dr("ApBk_PtNo")) Then
                                InfDispNo = dr("ApBk_PtNo")
                            End If
                            If dr("InfectStatus") = "VL" Then
                                ImgRes = ImgRes + "<img id='imgalert' class='Vulnerable InfectionFlag' data-infdisptno='" & InfDispNo & "' src='../img/Diseases.png' alt='alert img' width='16px' >"
                            End If
                            If dr("InfectStatus") = "CN" Then
                                ImgRes = ImgRes + "<img id='imgalert ' class='Vulnerable Contagious InfectionFlag' data-infdisptno='" & InfDispNo & "' src='../img/Diseases.png' alt='alert img' width='16px'>"
                            End If
                        End If

                        ' The Info cell is written even when no flag applied, keeping the column
                        ' count fixed.
                        strBuilder.AppendLine("<td>" & ImgRes & "</td>")
                        'column Status - Appointment Arrive
                        If dr("APBK_APPARRIVALMARK") = "Y" Then
                            ' For arrived bookings the visit state wins in this order: Result
                            ' Ready, then Re-Consult, then the VSC_STATUS code. For example, an
                            ' arrived row with VSC_RESULTREADY "Y" and status "C" shows Result
                            ' Ready, not Consulted.
                            If dr("VSC_RESULTREADY") = "Y" Then
                                MicroRes = "<div class='RowLegend' style='background-color: #990099; color:#FFFFFF'>Result Ready</div>"
                            ElseIf dr("VSC_RECONSULT") = "Y" Then
                                MicroRes = "<div class='RowLegend' style='background-color: #F97777; color:#000000'>Re-Consult</div>"
                            Else
                                ' Maps the visit status code to a legend. C and V both read
                                ' Consulted, O and Q both read Completed (Q adds a "(C)" marker),
                                ' and any unknown code shows Reserved.
                                Select Case dr("VSC_STATUS")
                                    Case "P"
                                        MicroRes = "<div class='Arrived RowLegend'>Arrived</div>"
                                    Case "A"
                                        MicroRes = "<div class='Pre-Consult RowLegend'>Pre-Consulted</div>"

                                    Case "B"
                                        MicroRes = "<div class='RowLegend' style='background-color:rgb(139, 215, 139);'>Pre-Consulting</div>"
                                    Case "S"
                                        If CallFrom <> "Dietary" Then
                                            MicroRes = "<div class='BeingSeen RowLegend'>BeingSeen</div>"
                                        End If

                                    Case "C", "V"
                                        MicroRes = "<div class='Consulted RowLegend'>Consulted</div>"
                                    Case "O"
                                        MicroRes = "<div class='Completed RowLegend'>Completed</div>"
                                    Case "R"
                                        MicroRes = "<div class='Reopen RowLegend'>Reopened</div>"
                                    Case "Q"
                                        MicroRes = "<div class='Completed RowLegend'>Completed</div><div class='VisitReopen' style='width: 86px;'>(C)</div>"
                                    Case Else
                                        MicroRes = "<div class='Reserved RowLegend'>Reserved</div>"
                                End Select
                            End If
                        ElseIf dr("ApBk_AppCancel") = "Y" Then
                            ' Cancelled bookings keep the booking serial, patient number and
                            ' doctor code on the legend for the CancelledAppointNotes handler. The
                            ' string is assigned fresh, so it starts with this row's values only.
                            strstyle = "data-Capbkslno='" & dr("APBK_SLNO") & "' "
                            If IsDBNull(dr("ApBk_PtNo")) Or dr("ApBk_PtNo").ToString.Trim = "" Then
                                strstyle = strstyle + "data-ptno='' "
                            Else
                                strstyle = strstyle & "data-ptno='" & dr("ApBk_PtNo") & "' "
                            End If
                            strstyle = strstyle & "data-docode='" & dr("APBK_DOCTORCODE") & "' "
                            MicroRes = "<div " & strstyle & " class='Cancelled RowLegend CancelledAppointNotes'>Cancelled</div>"

                        Else
                            ' A booking that is neither arrived nor cancelled shows as Reserved.
                            MicroRes = "<div class='Reserved RowLegend'>Reserved</div>" 'Reserved
                        End If

                        strBuilder.AppendLine("<td>" & MicroRes & "</td>")
                        'column Session (morning, evening, night)
                        If HospitalSetDto.AppointmentMode = HospitalSettingsDto.AppointmentModes.Slot Then
                            ' InvariantCulture fixes the AM/PM designator and digits regardless of
                            ' the server's culture settings.
                            If Not IsDBNull(dr("AppointmentTime")) Then
                                Dim apptime As DateTime = dr("AppointmentTime")
                                strBuilder.AppendLine("<td>" & apptime.ToString("hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & "</td>")
                            Else
                                strBuilder.AppendLine("<td></td>")
                            End If
                        Else
                            ' Token mode shows the session name in proper case, so a stored
                            ' "MORNING" is shown as "Morning".
                            strBuilder.AppendLine("<td>" & StrConv(dr("Session").ToString, VbStrConv.ProperCase) & "</td>")
                        End If

                        'column mobile
                        strBuilder.AppendLine("<td>" & HttpUtility.HtmlEncode(dr("ApBk_PtMobile").ToString()) & "</td>")
                        'column telephone
                        If Not IsDBNull(dr("ptc_lophone")) Then
                            strBuilder.AppendLine("<td>" & HttpUtility.HtmlEncode(dr("ptc_lophone").ToString()) & "</td>")
                        Else
                            strBuilder.AppendLine("<td></td>")
                        End If
                        ' The Save Visit button appears only for bookings that have not arrived,
                        ' are not cancelled and are dated today. The dates are compared as
                        ' dd/MM/yyyy strings, so the time part is ignored, and bookings on other
                        ' days of the requested range get an empty cell.
                        If Not IsDBNull(dr("APBK_APPDATE")) Then
                            'If AppointmentDate Change day not submit visit once again 

                            If (dr("APBK_APPARRIVALMARK") <> "Y" And objGen.GetDateString(dr("APBK_APPDATE"), "dd/MM/yyyy") = objGen.GetDateString(Date.Today, "dd/MM/yyyy")) AndAlso dr("ApBk_AppCancel") = "N" Then
                                strstyle = "data-apbkslno='" & dr("APBK_SLNO") & "' "
                                If IsDBNull(dr("ApBk_PtNo")) Or dr("ApBk_PtNo").ToString.Trim = "" Then
                                    strstyle = strstyle & "data-ptno='' "
                                Else
                                    strstyle = strstyle & "data-ptno='" & dr("ApBk_PtNo") & "' "
                                End If
                                strstyle = strstyle & "data-docode='" & dr("APBK_DOCTORCODE") & "' "
                                strstyle = strstyle & "data-SerialNo='" & dr("SERIALNO") & "' "
                                strstyle = strstyle & "data-appdate='" & objGen.GetDateString(dr("APBK_APPDATE"), "dd/MM/yyyy") & "' "
                                strBuilder.AppendLine("<td><input type='button' id='btnArrived'  value='Save Visit' " & strstyle & " class='NewButton' style='display:block' /></td>")
                            Else
                                If IsDBNull(dr("ApBk_PtNo")) Or dr("ApBk_PtNo").ToString.Trim = "" Then
                                    strstyle = strstyle + "data-ptno='' "
                                Else
                                    strstyle = strstyle & "data-ptno='" & dr("ApBk_PtNo") & "' "
                                End If
                                strBuilder.AppendLine("<td>&nbsp;</td>")
                            End If
                        Else
                            strBuilder.AppendLine("<td>&nbsp;</td>")
                        End If
                        ' The hidden cell carries the row's data- attributes on a PLink icon. It
                        ' is written for every row whether or not a button was rendered.
                        strBuilder.AppendLine("<td style='display:none;'><img src='../Img/ico-search2.png' class='PLink' " & strstyle & " title='View Patient Record'></td>")
                        ' Cleared only after the hidden cell has used it.
                        strstyle = ""
                        strBuilder.AppendLine("</tr>")


                    Next

                    ' When no appointment matched, one centred placeholder row fills the body
                    ' instead of leaving it empty.
                    If i = 0 Then
                        strBuilder.AppendLine("<tr style='cursor:default'>")
                        strBuilder.AppendLine("<td colspan='12' style='text-align:center'>No appointment for today !</td>")
                        strBuilder.AppendLine("</tr>")
                    End If

                    strBuilder.AppendLine("        </tbody></table>")
                    strBuilder.AppendLine("    </div>")
                    ' The button sits outside the table, so it renders even when the list is
                    ' empty.
                    strBuilder.AppendLine("    <input type='button' id='btnNewApp' value='Manage Appointments' class='NewButton'/>")
                    strBuilder.AppendLine(" </div>")
                ' The Op screen renders two tables from dsView, waiting then consulted, sharing
                ' the triage and permission settings worked out at the top of this case.
                Case "Op"
                    Dim dtColor As New DataTable
                    Dim dt As New DataTable
                    Dim dtTriage As New DataTable
                    Dim objCaSet As New CASettingsBLL
                    Dim blnChangeDrPerm As Boolean = False
                    Dim blncasdr As Boolean = False
                    Dim objDocBll1 As New DoctorBLL
                    Dim TriageFlag As String = "N"
                    ' A casualty doctor turns on the triage column and, through blnChangeDrPerm,
                    ' may be allowed to move patients to another doctor.
                    blncasdr = objDocBll1.CheckCasualtyDoctor(DoCode)
                    TriageFlag = IIf(blncasdr, "Y", "N")

                    ' The change-doctor option applies only to a named doctor's list that starts
                    ' today. It begins as the casualty flag and is switched off when the user's
                    ' default doctor is this same doctor, or when the user has no default doctor
                    ' or it is null. So it stays on only when a casualty doctor's list is viewed
                    ' by a user whose default doctor is a different doctor.
                    If Not String.IsNullOrEmpty(DoCode) And nowdate = DateTime.Now.Date Then
                        blnChangeDrPerm = blncasdr
                        Dim defaultDocTable As New DataTable

                        ' The default doctor is looked up for the logged-in user from
                        ' Session("UserCode").
                        defaultDocTable = (New DoctorBLL).GetUserDefaultDoctor(Session("UserCode"))
                        If defaultDocTable.Rows.Count > 0 Then
                            If Not IsDBNull(defaultDocTable.Rows(0)("DO_CODE")) Then
                                If DoCode = defaultDocTable.Rows(0)("DO_CODE") Then
                                    blnChangeDrPerm = False
                                End If
                            Else
                                blnChangeDrPerm = False
                            End If
                        Else
                            blnChangeDrPerm = False
                        End If
                    End If

                    ' The color and triage masters are loaded only when triage is on. Otherwise
                    ' both stay as empty new tables and are never read.
                    If TriageFlag = "Y" Then
                        dtColor = objCaSet.LoadColor("")
                        dtTriage = objCaSet.LoadTriageMaster("")
                    End If
                    objDocSetDto1 = objset.GetDoctorSettings(DoCode)
                    strBuilder.AppendLine("<div id='DivDashBoardOP' class='LGShadow'>")
                    ' The maximize icon in the heading is only markup; its behaviour lives in the
                    ' page script.
                    strBuilder.AppendLine("   <h1>Waiting Outpatients <img id='btnMaxMinOpPendingList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 5px;margin-right: 3px;' title='Maximize'> </h1>")
                    strBuilder.AppendLine("   	<div id='DivOutPatListPending'>")
                    strBuilder.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting'>")
                    strBuilder.AppendLine("    <thead>")
                    strBuilder.AppendLine("      <tr>")
                    strBuilder.AppendLine("        <th align='center'>Sl#</th>")

                    strBuilder.AppendLine("        <th style='text-align: left;'>Patient ID</th>")
                    strBuilder.AppendLine("        <th style='text-align: left;'>Patient Name</th>")
                    strBuilder.AppendLine("        <th style='text-align: left;'>Age/Gender</th>")
                    strBuilder.AppendLine("        <th style='text-align: left;'>Type</th>")
                    strBuilder.AppendLine("        <th style='text-align: left;'>Nationality</th>")
                    If HospitalSetDto.ShowPatientTypeInList = "Y" Then
                        strBuilder.AppendLine("        <th style= 'text-align:left;'>Patient Type</th>")
                    End If
                    strBuilder.AppendLine("        <th style='text-align: left;'>Contacts</th>")
                    If Session("DocName") <> "" Then
                        If Session("DocName") = "All" Then
                            strBuilder.AppendLine("    <th>Doctor</th>")
                        End If
                    End If
                    ' A Token column is always present. It is followed by Session in token mode
                    ' and App Time otherwise.
                    strBuilder.AppendLine("        <th>Token</th>")
                    If HospitalSetDto.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                        strBuilder.AppendLine("        <th>Session</th>")
                    Else
                        strBuilder.AppendLine("        <th>App Time</th>")
                    End If
                    If HospitalSetDto.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token And (objDocSetDto.ShowAppointmentTimeinPatList = "Y" Or objDocSetDto.ShowAppointmentTimeinPatList = "A") Then
                        strBuilder.AppendLine("        <th>App Time</th>")
                    End If
                    strBuilder.AppendLine("        <th style='text-align: left;'>Arrival Time</th>")
                    ' The Room column follows the doctor's ExternalReferrence setting, as does the
                    ' external admission column further right.
                    If objDocSetDto.ExternalReferrence = "Y" Then
                        strBuilder.AppendLine("        <th style='text-align: left;'>Room</th>")
                    End If
                    strBuilder.AppendLine("        <th style='text-align: left;'>Info</th>")
                    strBuilder.AppendLine("        <th style='text-align: left;'>Status</th>")
                    If CallFrom <> "Dietary" Then
                        strBuilder.AppendLine("        <th style='width:1px'>&nbsp;</th>")
                    End If
                    If (objDocSetDto.ExternalReferrence = "Y") AndAlso CallFrom <> "Dietary" Then
                        strBuilder.AppendLine("        <th style='text-align: left;'></th>")
                    End If

                    If blnChangeDrPerm Then strBuilder.AppendLine("        <th>&nbsp;</th>")
                    If TriageFlag = "Y" Then
                        strBuilder.AppendLine("        <th>Triage</th>")
                    End If
                    ' Hidden header matching the hidden PLink cell written at the end of each row.
                    strBuilder.AppendLine("        <th style='display:none;'>&nbsp;</th>")
                    strBuilder.AppendLine("      </tr>")
                    strBuilder.AppendLine("     </thead>")
                    strBuilder.AppendLine("     <tbody>")
                    ' Numbering restarts for the waiting table.
                    i = 0
                    Dim sorting As String = ""
                    ' With OrderByToken "Y" rows sort ascending by token in token mode or by
                    ' serial number otherwise. An empty sort string leaves rows in the order
                    ' dsView holds them.
                    If objDocSetDto.OrderByToken = "Y" Then
                        If HospitalSetDto.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                            sorting = "vsn_token ASC"
                        Else
                            sorting = "VSN_SERIALNO ASC"
                        End If
                    End If

                    ' Waiting rows are visits in states A, P, B, S, Q or R, or any visit flagged
                    ' result-ready or re-consult, or a completed visit reopened with status R. For
                    ' example, a row with status C and VSC_RECONSULT "Y" lands here rather than in
                    ' the consulted table.
                    For Each dr In dsView.Select("VSC_STATUS in ('A','P','B','S','Q','R') or VSC_RESULTREADY ='Y' or VSC_RECONSULT='Y' or (VSC_STATUS='O' and vsc_reopenstatus='R')", sorting) 'View List
                        Dim PatWait As Boolean = False
                        i = i + 1

                        ' The doctor code is HTML-encoded before it goes into the attribute
                        ' because it comes from the request.
                        strBuilder.AppendLine("<tr data-docode='" & HttpUtility.HtmlEncode(DoCode) & "'>")

                        strBuilder.AppendLine("<td>" & i & "</td>")
                        strBuilder.AppendLine("<td>" & HttpUtility.HtmlEncode(dr("PT_NO").ToString()) & "</td>")
                        'column Patient name
                        strBuilder.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")
                        ' With no photo on file a placeholder image is shown. Otherwise the
                        ' encoded file name is appended to the hospital's WebImagePath under
                        ' /PatientPhoto/.
                        If IsDBNull(dr("PATIENTPHOTO")) Then
                            strBuilder.AppendLine("<img src='../img/nophoto.png' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                        Else
                            strBuilder.AppendLine("<img src='" + HospitalSetDto.WebImagePath & "/PatientPhoto/" & HttpUtility.HtmlEncode(dr("PATIENTPHOTO").ToString()) & "' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                        End If

                        ' Dots are removed from the salutation alias and one ". " is added back,
                        ' so an alias "Mr." and name "X" display as "Mr. X". The whole string is
                        ' HTML-encoded.
                        strBuilder.AppendLine("<span class='spnPatientName'>" + HttpUtility.HtmlEncode(dr("sac_alias").ToString().Replace(".", "") & ". " & dr("PATIENTNAME").ToString()) & "</span></td>")
                        'column AgeGender
                        Dim strAgeSex As String = ""
                        ' ispatwait1 stays True only if no age part present is zero or less. For
                        ' example PTN_YEARAGE 0, MONTHAGE 4 and DAYAGE 10 set it False, and the
                        ' cell shows "4M 10D / " plus the gender without the width-limited span.
                        Dim ispatwait1 As Boolean = True
                        If Not IsDBNull(dr("PTN_YEARAGE")) Then
                            If dr("PTN_YEARAGE") > 0 Then
                                strAgeSex = "<span style='color:orangered;'>" & dr("PTN_YEARAGE") & "</span>" & "Y "
                            Else
                                ispatwait1 = False
                            End If
                        End If
                        If Not IsDBNull(dr("MONTHAGE")) Then
                            If dr("MONTHAGE") > 0 Then
                                strAgeSex = strAgeSex & "<span style='color:orangered;'>" & dr("MONTHAGE") & "</span>" & "M "
                            Else
                                ispatwait1 = False
                            End If
                        End If
                        If Not IsDBNull(dr("DAYAGE")) Then
                            If dr("DAYAGE") > 0 Then
                                strAgeSex = strAgeSex & "<span style='color:orangered;'>" & dr("DAYAGE") & "</span>" & "D"
                            Else
                                ispatwait1 = False
                            End If
                        End If
                        If ispatwait1 Then
                            ' The width-limited span clips a long gender text at 45px and keeps
                            ' the full text in the title tooltip.
                            strBuilder.AppendLine("<td>" & strAgeSex & " / " & "<span style='width: auto; display: inline-block; text-overflow: ellipsis; max-width:45px;overflow: hidden; vertical-align: middle;' title='" & GetGender(dr("PTC_SEX")) & "'>" & GetGender(dr("PTC_SEX")) & "<span></td>")
                        Else
                            strBuilder.AppendLine("<td>" & strAgeSex & " / " & GetGender(dr("PTC_SEX")) & "</td>")
                        End If

                        ' With ConsultType "Y" the Type comes from VSC_FIRST, where N and F both
                        ' mean New and any other value Old. Otherwise vsc_ent "N" means New and
                        ' anything else Old. A null gives an empty cell.
                        If objDocSetDto1.ConsultType = "Y" Then
                            If Not IsDBNull(dr("VSC_FIRST")) Then
                                strBuilder.AppendLine("<td>" & IIf(dr("VSC_FIRST") = "N", "New", IIf(dr("VSC_FIRST") = "F", "New", "Old")) & "</td>")
                            Else
                                strBuilder.AppendLine("<td></td>")
                            End If
                        Else
                            If Not IsDBNull(dr("vsc_ent")) Then
                                strBuilder.AppendLine("<td>" & IIf(dr("vsc_ent") = "N", "New", "Old") & "</td>")
                            Else
                                strBuilder.AppendLine("<td></td>")
                            End If
                        End If


                        ' Nationality is clipped visually at 65px, with the full text kept in the
                        ' cell's title.
                        strBuilder.AppendLine("<td title='" & HttpUtility.HtmlEncode(dr("Nationality").ToString()) & "'><span style='width: auto; display: inline-block; text-overflow: ellipsis; max-width:65px;overflow: hidden; vertical-align: middle;'>" & HttpUtility.HtmlEncode(dr("Nationality").ToString()) & "</span></td>")
                        ''column patient type (inpatient/observation)

                        If HospitalSetDto.ShowPatientTypeInList = "Y" Then
                            If Not IsDBNull(dr("PatientType")) Then
                                strBuilder.AppendLine("<td>" & HttpUtility.HtmlEncode(dr("PatientType").ToString()) & "</td>")
                            Else
                                strBuilder.AppendLine("<td></td>")
                            End If
                        End If

                        'column mobile
                        strBuilder.AppendLine("<td>" & HttpUtility.HtmlEncode(dr("PTC_MOBILE").ToString()) & "</td>")

                        If Session("DocName") <> "" Then
                            If Session("DocName") = "All" Then
                                strBuilder.AppendLine("<td>" & HttpUtility.HtmlEncode(dr("doc_name").ToString()) & "</td>")
                            End If
                        End If
                        ' In slot mode the token column shows the serial number. When DispToken is
                        ' on, an icon that opens the display list is added: a megaphone unless
                        ' TokenDispTV is "Y", in which case a TV icon.
                        If HospitalSetDto.AppointmentMode <> HospitalSettingsDto.AppointmentModes.Token Then
                            If Not objDocSetDto1.DispToken = "Y" Then
                                strBuilder.AppendLine("<td>" & dr("VSN_SERIALNO") & "</td>") 'column token
                            Else
                                If Not objDocSetDto.TokenDispTV = "Y" Then
                                    strBuilder.AppendLine("<td class='Tokendisp'><img id='imgBtnToken' runat='server' src='../Img/Megaphone.png' onclick='toggleDropList();' alt='' title='Token Display' class='NewButton' style='padding: 0px; cursor: pointer; margin-top: 1px;' /><span style='text-align:right;display:inline-block;width: 18px;' >" & dr("VSN_SERIALNO") & "</span></td>")
                                Else
                                    strBuilder.AppendLine("<td class='Tokendisp'><img id='imgBtnToken' runat='server' src='../tv/img/Display.png' onclick='toggleDropList();' alt='' title='TV Display' class='NewButton' style='padding: 0px; cursor: pointer; width: 21px; height: 19px; margin-top: 1px;' /><span style='text-align:right;display:inline-block;width: 18px;' >" & dr("VSN_SERIALNO") & "</span></td>")
                                End If

                            End If
                        ElseIf HospitalSetDto.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                            ' Token mode follows the same icon rules but shows vsn_token instead
                            ' of the serial number.
                            If objDocSetDto1.DispToken = "Y" Then
                                If objDocSetDto.TokenDispTV = "Y" Then
                                    strBuilder.AppendLine("<td class='Tokendisp' ><img id='imgBtnToken' runat='server' src='../tv/img/Display.png' onclick='toggleDropList();' alt='' title='TV Display' class='NewButton' style='padding: 0px; cursor: pointer; width: 21px; height: 19px; margin-top: 1px;' /><span style='text-align:right;display:inline-block;width: 18px;' >" & dr("vsn_token") & "</span></td>")
                                Else
                                    strBuilder.AppendLine("<td class='Tokendisp'><img id='imgBtnToken' runat='server' src='../Img/Megaphone.png' onclick='toggleDropList();' alt='' title='Token Display' class='NewButton' style='padding: 0px; cursor: pointer; margin-top: 1px;' /><span style='text-align:right;display:inline-block;width: 18px;' >" & dr("vsn_token") & "</span></td>")
                                End If
                            Else
                                strBuilder.AppendLine("<td>" & dr("vsn_token") & "</td>")
                            End If
                        End If
                        'column Time
                        If HospitalSetDto.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                            ' Token mode shows the session alias, with the full session
                            ' description as a tooltip.
                            strBuilder.AppendLine("<td title='" & HttpUtility.HtmlEncode(dr("CSC_DESC").ToString()) & "'>" & HttpUtility.HtmlEncode(dr("csc_alias").ToString()) & "</td>")
                        Else
                            If Not IsDBNull(dr("AppointmentTime")) Then
                                Dim apptime As DateTime = dr("AppointmentTime")
                                strBuilder.AppendLine("<td>" & apptime.ToString("hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & "</td>")

                            Else
                                strBuilder.AppendLine("<td></td>")
                            End If
                        End If

                        ' The estimated time is start + (token - 1) × slot length. For example a
                        ' session starting at 09:00 AM with SSN_DURATION 10 and token 4 gives
                        ' 09:30 AM. GetDocTokenSettings is called once for each row, using the
                        ' row's doctor and session codes.
                        If HospitalSetDto.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token And (objDocSetDto.ShowAppointmentTimeinPatList = "Y" Or objDocSetDto.ShowAppointmentTimeinPatList = "A") Then
                            Dim dtAppSetting As New DataTable
                            ' The settings are read per row because a row's do_code can differ
                            ' from DoCode, for example in a list covering all doctors.
                            dtAppSetting = objAppBLL.GetDocTokenSettings(dr("do_code"), Session("HoCode"), dr("cs_code"))
                            Dim apptime As Integer = 0
                            Dim appstime As String = ""
                            Dim datetime As DateTime

                            If dtAppSetting.Rows.Count > 0 Then

                                apptime = Val(dtAppSetting.Rows(0)("SSN_DURATION").ToString())
                                If Not IsDBNull(dtAppSetting.Rows(0)("DOD_CON_STARTDT")) Then
                                    appstime = objGen.GetDateString(dtAppSetting.Rows(0)("DOD_CON_STARTDT"), "dd/MM/yyyy hh:mm tt")
                                ElseIf Not IsDBNull(dtAppSetting.Rows(0)("CSN_STIME")) Then
                                    appstime = objGen.GetDateString(dtAppSetting.Rows(0)("CSN_STIME"), "dd/MM/yyyy hh:mm tt")
                                End If

                                ' The doctor's consultation start (DOD_CON_STARTDT) takes priority
                                ' over the session start (CSN_STIME). Formatting as "dd/MM/yyyy
                                ' hh:mm tt" and parsing back keeps only minute precision.
                                objGen.ConvertToDate(appstime, datetime, "dd/MM/yyyy hh:mm tt")
                                If apptime <> 0 Then
                                    ' Token 1 starts at the session start itself, which is why one
                                    ' is subtracted before multiplying.
                                    datetime = datetime.AddMinutes((dr("vsn_token") - 1) * apptime)
                                    ' Setting "A" shows the estimate only for rows with a non-zero
                                    ' BookingNo. "Y" shows it for every row.
                                    If objDocSetDto.ShowAppointmentTimeinPatList = "A" Then
                                        If Not IsDBNull(dr("BookingNo")) Then
                                            If dr("BookingNo") <> 0 Then
                                                strBuilder.AppendLine("<td>" & objGen.GetDateString(datetime, "hh:mm tt") & "</td>")
                                            Else
                                                strBuilder.AppendLine("<td></td>")
                                            End If
                                        Else
                                            strBuilder.AppendLine("<td></td>")
                                        End If
                                    Else
                                        strBuilder.AppendLine("<td>" & objGen.GetDateString(datetime, "hh:mm tt") & "</td>")
                                    End If

                                Else
                                    strBuilder.AppendLine("<td></td>")
                                End If
                            Else
                                strBuilder.AppendLine("<td></td>")
                            End If

                        End If

                        'column Arrival Time
                        If Not IsDBNull(dr("VSD_DATE")) Then
                            ' Arrival time comes from the visit date through GetLocalTime.
                            strBuilder.AppendLine("<td>" & objGen.GetLocalTime(dr("VSD_DATE"), "hh:mm:ss tt") & "</td>")
                        Else
                            strBuilder.AppendLine("<td></td>")
                        End If

                        If objDocSetDto.ExternalReferrence = "Y" Then
                            ' The room description is clipped at 45px with the full text kept as
                            ' the title.
                            strBuilder.AppendLine("<td title='" & HttpUtility.HtmlEncode(dr("CRC_DESC").ToString()) & "'><span style='width: auto; display: inline-block; text-overflow: ellipsis; max-width:45px;overflow: hidden; vertical-align: middle;'>" & HttpUtility.HtmlEncode(dr("CRC_DESC").ToString()) & "</span></td>")
                        End If

                        ' MicroRes is reused here as the Info icon buffer and must be emptied per
                        ' row, since icons are appended to it.
                        MicroRes = ""
                        Dim AppPtno1 As String = ""
                        ' The notes icon appears only when the visit came from a booking and dsApp
                        ' has that booking for this patient. AndAlso stops the filter from being
                        ' built when BookingNo is null. The patient number is quoted in the filter
                        ' and the booking number is not, so it must be numeric.
                        If Not IsDBNull(dr("BookingNo")) AndAlso dsApp.Select("ApBk_PtNo = '" & dr("PT_NO") & "' and ApbK_SLNO=" & dr("BookingNo") & "").Length > 0 Then
                            Dim dtNot As New DataTable
                            ' The same filter runs again to copy the matches; only the first
                            ' matching booking is read, and the icon is added only if it has
                            ' remarks.
                            dtNot = dsApp.Select("ApBk_PtNo = '" & dr("PT_NO") & "' and ApbK_SLNO=" & dr("BookingNo") & "").CopyToDataTable
                            If Not IsDBNull(dtNot.Rows(0)("ApBk_PtNo")) AndAlso Not IsDBNull(dtNot.Rows(0)("ApBk_AppRemarks")) Then
                                AppPtno1 = dtNot.Rows(0)("ApBk_PtNo")

                                MicroRes = MicroRes & "<img id='imgNotes' src='../img/Letters.png' class='AppointNotes' data-infdisptno='" & AppPtno1 & "' data-bkslno='" & dr("BookingNo") & "'>"
                            End If
                        End If


                        ' VI or VV add the VIP or VVIP icon; other types add nothing.
                        If Not IsDBNull(dr("pttype")) Then
                            If dr("pttype") = "VI" Then
                                MicroRes = MicroRes + "<img src='../Img/vip.png' title='VIP patient'/>"
                            ElseIf dr("pttype") = "VV" Then
                                MicroRes = MicroRes + "<img src='../Img/vvip.png' title='VVIP patient'/>"
                            End If
                        End If

                        ''''Insurance And Schema
                        If Not IsDBNull(dr("INS_SLNO")) Then
                            ' A linked insurance record wins over a scheme code, so at most one of
                            ' the two icons appears.
                            MicroRes = MicroRes + "<img src='../Img/umbrella.png' title='Insured : " & HttpUtility.HtmlEncode(dr("SchemeName").ToString()) & "'/>"
                        ElseIf Not IsDBNull(dr("SchemeCode")) Then
                            MicroRes = MicroRes + "<img src='../Img/scheme.png' title='Scheme : " & HttpUtility.HtmlEncode(dr("schemename").ToString()) & "' />"
                        End If

                        ' ToString turns a null EMERGENCY into an empty string, so this comparison
                        ' needs no DBNull check.
                        If dr("EMERGENCY").ToString() = "Y" Then
                            MicroRes = MicroRes + "<img src='../Img/Emergency.png' title='Emergency'/>"
                        End If

                        If Not IsDBNull(dr("Observation")) AndAlso dr("Observation").ToString() = "Y" Then
                            MicroRes = MicroRes + "<img src='../Img/Observation.png' title='Observation' data-observation='Y'/>"
                        End If

                        If Not IsDBNull(dr("Observation")) AndAlso dr("Observation").ToString() = "D" Then
                            MicroRes = MicroRes + "<img src='../Img/Discharg.png' title='Discharged' />"
                        End If

                        ' The MLC icon also carries data-MLC so client code can find such rows.
                        If Not IsDBNull(dr("VSC_MLC")) Then
                            If dr("VSC_MLC").ToString() = "Y" Then
                                MicroRes = MicroRes + "<img src='../Img/MLC.png' title='MLC' data-MLC='Y'>"
                            End If
                        End If

                        ''''''''COnverted ref
                        If Not IsDBNull(dr("vsc_ent")) Then
                            ' vsc_ent "C" adds a Reference icon that carries the patient and visit
                            ' numbers for its click handler.
                            If dr("vsc_ent") = "C" Then
                                MicroRes = MicroRes & "<img class='imgRefOP' src='../img/Reference.png' data-ptno='" & dr("pt_no") & "' data-visitno='" & dr("vsc_slno") & "' />"
                            End If
                        End If

                        ''APPOINTMENT PATIENTS IMAGE
                        If Not IsDBNull(dr("BookingNo")) Then
                            ' Any non-zero booking number marks the visit as coming from an
                            ' appointment.
                            If dr("BookingNo") <> 0 Then
                                MicroRes = MicroRes + "<img src='../Img/Appointment.png' title='Appointment' style='width:16px;height:16px;' />"
                            End If
                        End If

                        ' The teleconsult flag here is the visit's own VSC_TELECONSULT.
                        If Not IsDBNull(dr("VSC_TELECONSULT")) Then
                            If dr("VSC_TELECONSULT") = "Y" Then
                                MicroRes = MicroRes & "<img src='../Img/Tele-medicine.png' title='Teleconsultation' />"
                            End If
                        End If

                        'PTC_SCANNED
                        If Not IsDBNull(dr("PTC_SCANNED")) Then
                            ' PTC_SCANNED "Y" adds the attachment icon.
                            If dr("PTC_SCANNED").ToString() = "Y" Then
                                MicroRes = MicroRes + "<img src='../Img/Attach.png' title='Attached File' />"
                            End If
                        End If

                        ' VSC_FOLLOWUP "Y" adds the follow-up icon.
                        If Not IsDBNull(dr("VSC_FOLLOWUP")) Then
                            If dr("VSC_FOLLOWUP").ToString() = "Y" Then
                                MicroRes = MicroRes + "<img src='../Img/followup.png' title='FollowUp'/>"
                            End If
                        End If

                        ' Doctor remark counts are shown only when the hospital enables per-doctor
                        ' remarks. Any count above zero adds the icon.
                        If HospitalSetDto.Docwisepatremarks = "Y" Then
                            If dr("DrRemarksCnt") > 0 Then
                                MicroRes = MicroRes & "<img src='../Img/Remarks.png' title='Doctor Remarks'/>"
                            End If
                        End If

                        ' Same infection flags as in the appointment table, keyed here by PT_NO.
                        If Not IsDBNull(dr("InfectStatus")) Then
                            Dim InfDispNo As String = ""
                            If Not IsDBNull(dr("PT_NO")) Then
                                InfDispNo = dr("PT_NO")
                            End If
                            If dr("InfectStatus") = "VL" Then
                                MicroRes = MicroRes & "<img id='imgalert' class='Vulnerable InfectionFlag'  data-infdisptno='" & InfDispNo & "' src='../img/Diseases.png' alt='alert img' width='16px' />"
                            End If
                            If dr("InfectStatus") = "CN" Then
                                MicroRes = MicroRes & "<img id='imgalert' class='Vulnerable Contagious InfectionFlag'  data-infdisptno='" & InfDispNo & "' src='../img/Diseases.png' alt='alert img' width='16px' />"
                            End If
                        End If

                        ' All Info icons end up in one cell, written even when no icon applied.
                        strBuilder.AppendLine("<td>" & MicroRes & "</td>")

                        ' The status order matches the appointment screen: Result Ready, then
                        ' Re-Consult, then the status code.
                        If dr("VSC_RESULTREADY") = "Y" Then
                            strBuilder.AppendLine("<td><div class='RowLegend' style='background-color: #990099; color:#FFFFFF'>Result Ready</div></td>")
                        ElseIf dr("VSC_RECONSULT") = "Y" Then
                            strBuilder.AppendLine("<td><div class='RowLegend' style='background-color: #F97777; color:#000000'>Re-Consult</div></td>")
                        Else

                            ' Only the waiting-list statuses are mapped. Any other code gets an
                            ' empty cell so the row keeps its width.
                            Select Case dr("VSC_STATUS")

                                Case "P"
                                    strBuilder.AppendLine("<td><div class='Arrived RowLegend'>Arrived</div></td>")
                                Case "R"
                                    strBuilder.AppendLine("<td><div class='Reopen RowLegend'>Reopened</div></td>")
                                Case "Q"
                                    strBuilder.AppendLine("<td style='width:85px;'><div class='Completed RowLegend'>Completed</div><div class='VisitReopen' style='width: 86px;'>(C)</div></td>")
                                Case "A"
                                    strBuilder.AppendLine("<td><div class='Pre-Consult RowLegend'>Pre-Consulted</div></td>")
                                Case "B"
                                    strBuilder.AppendLine("<td><div class='RowLegend' style='background-color:rgb(139, 215, 139);'>Pre-Consulting</div></td>")
                                Case "O"
                                    strBuilder.AppendLine("<td><div class='Completed RowLegend'>Completed</div><div style='width: 86px;' class='VisitReopen'>(R)</div></td>")
                                Case "S"
                                    If CallFrom <> "Dietary" Then
                                        strBuilder.AppendLine("<td><div class='BeingSeen RowLegend'>BeingSeen</div></td>")
                                    Else
                                        strBuilder.AppendLine("<td></td>")
                                    End If
                                ' The empty cell keeps the Status column present for unmapped
                                ' codes.
                                Case Else : strBuilder.AppendLine("<td></td>")
                            End Select
                        End If

                        If CallFrom <> "Dietary" Then
                            If (dr("VSC_STATUS") = "A" Or dr("VSC_STATUS") = "P" Or dr("VSC_STATUS") = "B") And dr("VSC_RECONSULT") <> "Y" Then
                                strBuilder.AppendLine("<td class='ClsBeingSeen'><img src='../img/eye.png' class='NewButton' id='imgBeingSeen' style='width: 15px;margin-top: 0px;padding: 1px;' title='Start Consultation'></td>")
                            Else
                                strBuilder.AppendLine("<td></td>")
                            End If
                        End If

                        ' VSC_EXTADMN R, A or D give the Reffered class; every other value gives
                        ' OpReferr. Both show the same External icon, so the class tells the
                        ' client which state the row is in.
                        If (objDocSetDto.ExternalReferrence = "Y") AndAlso CallFrom <> "Dietary" Then
                            ' External admission column
                            Select Case dr("VSC_EXTADMN")
                                Case "R", "A", "D"
                                    strBuilder.AppendLine("<td class='ExtAdmin'><div id='Referred' style='width:13px;padding-top: 0px;padding-left: 1px;' title='External admission req.' class='Reffered  NewButton'><img src='../img/External.png' /></div></td>")
                                Case Else
                                    strBuilder.AppendLine("<td class='ExtAdmin'><div id='OutPatient'style='width:13px;padding-top: 0px;padding-left: 1px;'  title='External admission req.' class='OpReferr  NewButton'><img src='../img/External.png' /></div> </td>")
                            End Select
                        End If
                        ' AppPtno collects the row's data- attributes. The triage div and the
                        ' hidden PLink cell both reuse it. Only the patient name is HTML-encoded;
                        ' the other values are inserted as they come.
                        AppPtno = "data-visitno='" & dr("vsc_slno") & "' "
                        AppPtno = AppPtno & "data-ptno='" & dr("PT_NO") & "' "
                        AppPtno = AppPtno & "data-ptname='" + HttpUtility.HtmlEncode(dr("sac_alias").ToString().Replace(".", "") & ". " & dr("PATIENTNAME").ToString()) & "' "
                        AppPtno = AppPtno & "data-docode='" & dr("do_Code") & "' "
                        AppPtno = AppPtno & "data-status='" & dr("VSC_STATUS") & "' "



                        If dr("VSC_RESULTREADY") = "Y" Then
                            AppPtno = AppPtno & "data-reconsult='" & dr("VSC_RESULTREADY") & "' "
                        ElseIf dr("VSC_RECONSULT") = "Y" Then
                            AppPtno = AppPtno & "data-reconsult='" & dr("VSC_RECONSULT") & "' "
                        End If
                        ' Status O in this table comes from a reopened visit, so it is flagged
                        ' like a re-consult.
                        If dr("VSC_STATUS") = "O" Then
                            AppPtno = AppPtno + "data-reconsult='Y' "
                        End If
                        If Not IsDBNull(dr("VSD_DATE")) Then
                            AppPtno = AppPtno & "data-visitdate='" & objGen.GetDateString(dr("VSD_DATE"), "dd/MM/yyyy") & "' "
                        End If


                        ' The being-seen option is the same for every row, because it comes from
                        ' the doctor's settings rather than from the visit.
                        If objDocSetDto.chkBeingSeenOpt = "Y" Then
                            AppPtno = AppPtno + "data-beingseen = Y "
                        Else
                            AppPtno = AppPtno + "data-beingseen = N "
                        End If

                        ' Any non-blank Observation value gives data-Observation='Y'. For example
                        ' "D" (discharged) gives 'Y' too, while a null adds no attribute at all.
                        If Not IsDBNull(dr("Observation")) Then
                            If dr("Observation").ToString().Trim <> "" Then
                                AppPtno = AppPtno + "data-Observation='Y' "
                            Else
                                AppPtno = AppPtno + "data-Observation='' "
                            End If
                        End If


                        ' A null VSC_MLC adds no attribute. Any other value gives 'Y' only when it
                        ' trims to "Y".
                        If Not IsDBNull(dr("VSC_MLC")) Then
                            If dr("VSC_MLC").ToString().Trim = "Y" Then
                                AppPtno = AppPtno & "data-MLC='Y' "
                            Else
                                AppPtno = AppPtno + "data-MLC='' "
                            End If
                        End If

                        ' A visit whose vsc_first is exactly "R[IP]" exposes its own visit number
                        ' as data-cvslno; every other visit gets an empty value.
                        If dr("vsc_first").ToString() = "R[IP]" Then
                            AppPtno = AppPtno & "data-cvslno='" & dr("vsc_slno") & "' "
                        Else
                            AppPtno = AppPtno + "data-cvslno='' "
                        End If


                        ' The token display attributes are added only when DispToken is on: the
                        ' token, the WithPtno and WithPtName display options, and a
                        ' gender-plus-age string.
                        If objDocSetDto1.DispToken = "Y" Then
                            If Not IsDBNull(dr("vsn_token")) Then
                                AppPtno = AppPtno & "data-token='" & dr("vsn_token") & "' "
                            Else
                                AppPtno = AppPtno & "data-token='' "
                            End If
                            ' These two carry the doctor's settings, not patient data, so they are
                            ' the same on every row.
                            AppPtno = AppPtno + "data-Dispptno= '" & objDocSetDto1.WithPtno & " '"
                            AppPtno = AppPtno + "data-Dispptname= '" & objDocSetDto1.WithPtName & "'"

                            ' The age text is added only for a positive year age. For example a
                            ' year age of 45 with a gender text G gives "G45 Y".
                            If Not IsDBNull(dr("PTN_YEARAGE")) AndAlso dr("PTN_YEARAGE") > 0 Then
                                AppPtno = AppPtno & " data-GenderAge='" & GetGender(dr("PTC_SEX")) & dr("PTN_YEARAGE") & " Y'"
                            End If
                        End If
                        If blnChangeDrPerm Then
                            If dr("VSC_STATUS") = "P" Or dr("VSC_STATUS") = "A" Or dr("VSC_STATUS") = "B" Then
                                strBuilder.AppendLine("<td class='DocChange'><img class='NewButton OpReferr RowLegend ChangeDocLegend' title='Change Doctor' src='../img/ChangeDr.png' style='min-width: 16px;margin-top: -1px;padding: 1px;' /></td>")
                            Else
                                strBuilder.AppendLine("<td></td>")
                            End If


                        End If

                        ' dt is cleared and reset for each row so that rows and schema copied for
                        ' the previous patient cannot supply this row's color.
                        If TriageFlag = "Y" Then
                            dt.Clear()
                            dt.Reset()
                            ' A null triage code becomes an empty string, which leads to an empty
                            ' cell below.
                            Dim tri As String = IIf(IsDBNull(dr("VSC_TRIAGE")), "", dr("VSC_TRIAGE"))
                            ' The color row is the one whose TSC_DEFAULT equals the visit's triage
                            ' code. Its first column is used as the CSS background color.
                            If dtColor.Select("TSC_DEFAULT='" & tri & "'", "").Length > 0 Then
                                dt = dtColor.Select("TSC_DEFAULT='" & tri & "'", "").CopyToDataTable
                            End If

                            ' When the triage master has rows, colors come from the color table.
                            ' Otherwise fixed classes TriageI, TriageO, TriageW, TriageD and
                            ' TriageE are used, and unknown codes get an empty cell.
                            If dtTriage.Rows.Count > 0 Then
                                If dt.Rows.Count > 0 And (tri <> "") Then
                                    strBuilder.AppendLine("<td><div id='divTriage' class='TriageSet'" & AppPtno & "style='background-color:" & dt.Rows(0)(0) & ";'></div>" & " </td>")
                                Else
                                    strBuilder.AppendLine("<td></td>")
                                End If
                            Else
                                Select Case IIf(IsDBNull(dr("VSC_TRIAGE")), "", dr("VSC_TRIAGE"))
                                    Case "I"
                                        strBuilder.AppendLine("<td><div id='divTriage' class='TriageI'" & AppPtno & "></div> </td>")
                                    Case "O"
                                        strBuilder.AppendLine("<td><div id='divTriage' class='TriageO'" & AppPtno & "></div> </td>")
                                    Case "W"
                                        strBuilder.AppendLine("<td><div id='divTriage' class='TriageW'" & AppPtno & "></div> </td>")
                                    Case "D"
                                        strBuilder.AppendLine("<td><div id='divTriage' class='TriageD'" & AppPtno & "></div> </td>")
                                    Case "E"
                                        strBuilder.AppendLine("<td><div id='divTriage' class='TriageE'" & AppPtno & "></div> </td>")
                                    Case Else
                                        strBuilder.AppendLine("<td></td>")

                                End Select
                            End If
                        End If
                        ' The hidden cell exposes the full attribute set for the row's View
                        ' Patient Record link.
                        strBuilder.AppendLine("<td style='display:none;'><img src='../Img/ico-search2.png' class='PLink' " & AppPtno & " title='View Patient Record'></td>")
                        ' Cleared only after both the triage div and the hidden cell have used it.
                        AppPtno = ""

                        strBuilder.AppendLine("</tr>")
                    Next

                    ' Placeholder row spanning the table when no visit is waiting.
                    If i = 0 Then
                        strBuilder.AppendLine("<tr>")
                        'column Current Waiting Details
                        strBuilder.AppendLine("<td colspan='17' style='text-align:center'>No patient waiting for visit !</td>")
                        strBuilder.AppendLine("</tr>")
                    End If

                    strBuilder.AppendLine("        </tbody></table>")

                    strBuilder.AppendLine("    </div>")
                    ' The consulted table follows in the same container, with its own maximize
                    ' icon.
                    strBuilder.AppendLine("   <h1>Consulted Outpatients <img id='btnMaxMinOpCompletedList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 7px;margin-right: 3px;' title='Maximize'></h1>")
                    strBuilder.AppendLine("   	<div id='DivOutPatListCompleted'>")
                    strBuilder.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpCompleted'>")
                    strBuilder.AppendLine("    <thead>")
                    strBuilder.AppendLine("      <tr>")
                    strBuilder.AppendLine("        <th align='center'>Sl#</th>")
                    strBuilder.AppendLine("        <th style='text-align: left;'>Patient ID</th>")
                    strBuilder.AppendLine("        <th style='text-align: left;'>Patient Name</th>")
                    strBuilder.AppendLine("        <th style='text-align: left;'>Age/Gender</th>")
                    strBuilder.AppendLine("        <th style='text-align: left;'>Type</th>")
                    strBuilder.AppendLine("        <th style='text-align: left;'>Nationality</th>")
                    If HospitalSetDto.ShowPatientTypeInList = "Y" Then
                        strBuilder.AppendLine("        <th style='text-align:left;'>Patient Type</th>")
                    End If
                    strBuilder.AppendLine("        <th style='text-align: left;'>Contacts</th>")
                    If Session("DocName") <> "" Then
                        If Session("DocName") = "All" Then
                            strBuilder.AppendLine("    <th>Doctor</th>")
                        End If
                    End If
                    strBuilder.AppendLine("        <th>Token</th>")
                    If HospitalSetDto.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                        strBuilder.AppendLine("        <th>Session</th>")
                    Else
                        strBuilder.AppendLine("        <th>App Time</th>")
                    End If
                    If HospitalSetDto.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token And (objDocSetDto.ShowAppointmentTimeinPatList = "Y" Or objDocSetDto.ShowAppointmentTimeinPatList = "A") Then
                        strBuilder.AppendLine("        <th>App Time</th>")
                    End If
                    strBuilder.AppendLine("        <th style='text-align: left;'>Arrival Time</th>")
                    strBuilder.AppendLine("        <th style='text-align: left;'>Consultation Time</th>")
                    If objDocSetDto.ExternalReferrence = "Y" Then
                        strBuilder.AppendLine("        <th style='text-align: left;'>Room</th>")
                    End If
                    strBuilder.AppendLine("        <th style='text-align: left;'>Info</th>")
                    strBuilder.AppendLine("        <th style='text-align: left;'>Status</th>")
                    ' This 5% blank header sits over an always-empty cell written after the Status
                    ' cell.
                    strBuilder.AppendLine("        <th width='5%'>&nbsp;</th>")
                    If (objDocSetDto.ExternalReferrence = "Y") AndAlso CallFrom <> "Dietary" Then
                        strBuilder.AppendLine("        <th style='text-align: left;'></th>")
                    End If
                    If TriageFlag = "Y" Then
                        strBuilder.AppendLine("        <th>Triage</th>")
                    End If
                    strBuilder.AppendLine("        <th style='display:none;'>&nbsp;</th>")
                    strBuilder.AppendLine("      </tr>")
                    strBuilder.AppendLine("     </thead>")
                    strBuilder.AppendLine("     <tbody>")
                    ' Numbering restarts for the consulted table.
                    i = 0
                    ' Consulted rows are visits in V, C or O with no result-ready or re-consult
                    ' flag and not reopened with status R. The newest consultation start comes
                    ' first.
                    For Each dr In dsView.Select("VSC_STATUS in ('V','C','O') and  VSC_RESULTREADY <>'Y' and VSC_RECONSULT <>'Y' and vsc_reopenstatus<>'R'", "ConsultStartTime desc")  'View List
                        Dim PatWait As Boolean = False

                        i = i + 1
                        strBuilder.AppendLine("<tr>")
                        'column Sl#
                        strBuilder.AppendLine("<td>" & i & "</td>")
                        'column Patient id
                        strBuilder.AppendLine("<td>" & HttpUtility.HtmlEncode(dr("PT_NO").ToString()) & "</td>")
                        'Patient Name

                        strBuilder.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")
                        ' Photo handling matches the waiting table.
                        If IsDBNull(dr("PATIENTPHOTO")) Then
                            strBuilder.AppendLine("<img src='../img/nophoto.png' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                        Else
                            strBuilder.AppendLine("<img src='" + HospitalSetDto.WebImagePath & "/PatientPhoto/" & HttpUtility.HtmlEncode(dr("PATIENTPHOTO").ToString()) & "' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                        End If

                        strBuilder.AppendLine("<span class='spnPatientName'>" + HttpUtility.HtmlEncode(dr("sac_alias").ToString().Replace(".", "") & ". " & dr("PATIENTNAME").ToString()) & "</span></td>")
                        'column AgeGender
                        Dim strAgeSex As String = ""
                        Dim ispatwait2 As Boolean = True
                        If Not IsDBNull(dr("PTN_YEARAGE")) Then
                            If dr("PTN_YEARAGE") > 0 Then
                                strAgeSex = "<span style='color:orangered;'>" & dr("PTN_YEARAGE") & "</span>" & "Y "
                            Else
                                ispatwait2 = False
                            End If
                        End If
                        If Not IsDBNull(dr("MONTHAGE")) Then
                            If dr("MONTHAGE") > 0 Then
                                strAgeSex = strAgeSex & "<span style='color:orangered;'>" & dr("MONTHAGE") & "</span>" & "M "
                            Else
                                ispatwait2 = False
                            End If
                        End If
                        If Not IsDBNull(dr("DAYAGE")) Then
                            If dr("DAYAGE") > 0 Then
                                strAgeSex = strAgeSex & "<span style='color:orangered;'>" & dr("DAYAGE") & "</span>" & "D"
                            Else
                                ispatwait2 = False
                            End If
                        End If
                        If ispatwait2 Then
                            strBuilder.AppendLine("<td>" & strAgeSex & " / " & "<span style='width: auto; display: inline-block; text-overflow: ellipsis; max-width:45px;overflow: hidden; vertical-align: middle;' title='" & GetGender(dr("PTC_SEX")) & "'>" & GetGender(dr("PTC_SEX")) & "<span></td>")
                        Else
                            strBuilder.AppendLine("<td>" & strAgeSex & " / " & GetGender(dr("PTC_SEX")) & "</td>")
                        End If


                        ' Type rules match the waiting table: ConsultType picks either VSC_FIRST
                        ' or vsc_ent as the source.
                        If objDocSetDto1.ConsultType = "Y" Then
                            If Not IsDBNull(dr("VSC_FIRST")) Then
                                strBuilder.AppendLine("<td>" & IIf(dr("VSC_FIRST") = "N", "New", IIf(dr("VSC_FIRST") = "F", "New", "Old")) & "</td>")
                            Else
                                strBuilder.AppendLine("<td></td>")
                            End If
                        Else
                            If Not IsDBNull(dr("vsc_ent")) Then
                                strBuilder.AppendLine("<td>" & IIf(dr("vsc_ent") = "N", "New", "Old") & "</td>")
                            Else
                                strBuilder.AppendLine("<td></td>")
                            End If
                        End If

                        strBuilder.AppendLine("<td title='" & HttpUtility.HtmlEncode(dr("Nationality").ToString()) & "'><span style='width: auto; display: inline-block; text-overflow: ellipsis; max-width:65px;overflow: hidden; vertical-align: middle;'>" & HttpUtility.HtmlEncode(dr("Nationality").ToString()) & "</span></td>")
                        ''column patient type (inpatient/observation)
                        If HospitalSetDto.ShowPatientTypeInList = "Y" Then
                            If Not IsDBNull(dr("PatientType")) Then
                                strBuilder.AppendLine("<td>" & HttpUtility.HtmlEncode(dr("PatientType").ToString()) & "</td>")
                            Else
                                strBuilder.AppendLine("<td></td>")
                            End If
                        End If
                        'column mobile
                        strBuilder.AppendLine("<td>" & HttpUtility.HtmlEncode(dr("PTC_MOBILE").ToString()) & "</td>")

                        If Session("DocName") <> "" Then
                            If Session("DocName") = "All" Then
                                strBuilder.AppendLine("<td>" & HttpUtility.HtmlEncode(dr("doc_name").ToString()) & "</td>")
                            End If
                        End If

                        ' This table shows the token as plain text, with no display icon. Token
                        ' mode pairs it with the session alias, and slot mode pairs the serial
                        ' number with the appointment time.
                        If HospitalSetDto.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                            strBuilder.AppendLine("<td>" & dr("vsn_token") & "</td>") 'column token
                            strBuilder.AppendLine("<td title='" & HttpUtility.HtmlEncode(dr("CSC_DESC").ToString()) & "'>" & HttpUtility.HtmlEncode(dr("csc_alias").ToString()) & "</td>")
                        Else
                            strBuilder.AppendLine("<td>" & dr("VSN_SERIALNO") & "</td>") 'column token
                            If Not IsDBNull(dr("AppointmentTime")) Then
                                Dim apptime As DateTime = dr("AppointmentTime")
                                strBuilder.AppendLine("<td>" & apptime.ToString("hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & "</td>")
                            Else
                                strBuilder.AppendLine("<td></td>")
                            End If
                        End If

                        If HospitalSetDto.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token And (objDocSetDto.ShowAppointmentTimeinPatList = "Y" Or objDocSetDto.ShowAppointmentTimeinPatList = "A") Then
                            Dim dtAppSetting As New DataTable
                            dtAppSetting = objAppBLL.GetDocTokenSettings(dr("do_code"), Session("HoCode"), dr("cs_code"))
                            Dim apptime As Integer = 0
                            Dim appstime As String = ""
                            Dim datetime As DateTime

                            If dtAppSetting.Rows.Count > 0 Then

                                apptime = Val(dtAppSetting.Rows(0)("SSN_DURATION").ToString())
                                If Not IsDBNull(dtAppSetting.Rows(0)("DOD_CON_STARTDT")) Then
                                    appstime = objGen.GetDateString(dtAppSetting.Rows(0)("DOD_CON_STARTDT"), "dd/MM/yyyy hh:mm tt")
                                ElseIf Not IsDBNull(dtAppSetting.Rows(0)("CSN_STIME")) Then
                                    appstime = objGen.GetDateString(dtAppSetting.Rows(0)("CSN_STIME"), "dd/MM/yyyy hh:mm tt")
                                End If
                                objGen.ConvertToDate(appstime, datetime, "dd/MM/yyyy hh:mm tt")
                                If apptime <> 0 Then
                                    datetime = datetime.AddMinutes((dr("vsn_token") - 1) * apptime)
                                    If objDocSetDto.ShowAppointmentTimeinPatList = "A" Then
                                        If Not IsDBNull(dr("BookingNo")) Then
                                            If dr("BookingNo") <> 0 Then
                                                strBuilder.AppendLine("<td>" & objGen.GetDateString(datetime, "hh:mm tt") & "</td>")
                                            Else
                                                strBuilder.AppendLine("<td></td>")
                                            End If
                                        Else
                                            strBuilder.AppendLine("<td></td>")
                                        End If
                                    Else
                                        strBuilder.AppendLine("<td>" & objGen.GetDateString(datetime, "hh:mm tt") & "</td>")
                                    End If

                                Else
                                    strBuilder.AppendLine("<td></td>")
                                End If
                            Else
                                strBuilder.AppendLine("<td></td>")
                            End If

                        End If

                        'column Arrival Time
                        If Not IsDBNull(dr("VSD_DATE")) Then
                            ' Arrival time from VSD_DATE, converted by GetLocalTime.
                            strBuilder.AppendLine("<td>" & objGen.GetLocalTime(dr("VSD_DATE"), "hh:mm:ss tt") & "</td>")
                        Else
                            strBuilder.AppendLine("<td></td>")
                        End If
                        'column Consult Time
                        If Not IsDBNull(dr("ConsultStartTime")) Then
                            ' Consultation start is shown in local time; a null gives a
                            ' non-breaking space so the cell keeps its height.
                            Dim AppTime As DateTime = dr("ConsultStartTime")
                            strBuilder.AppendLine("<td>" & objGen.GetLocalTime(AppTime, "hh:mm:ss tt") & "</td>")
                        Else
                            strBuilder.AppendLine("<td>&nbsp;</td>")
                        End If
                        If objDocSetDto.ExternalReferrence = "Y" Then
                            strBuilder.AppendLine("<td title='" & HttpUtility.HtmlEncode(dr("CRC_DESC").ToString()) & "'><span style='width: auto; display: inline-block; text-overflow: ellipsis; max-width:45px;overflow: hidden; vertical-align: middle;'>" & HttpUtility.HtmlEncode(dr("CRC_DESC").ToString()) & "</span></td>")
                        End If
                        'column Info - Images (Vulnerable, Arrived)
                        strAgeSex = ""
                        ' strAgeSex is reused here as the Info icon buffer; it was emptied just
                        ' before.
                        Dim AppPtno2 As String = ""
                        ' Unlike the waiting table, this lookup matches the patient number only.
                        ' The first matching booking with remarks decides, and data-bkslno comes
                        ' from the visit's own BookingNo.
                        If dsApp.Select("ApBk_PtNo = '" & dr("PT_NO") & "'").Length > 0 Then
                            Dim dtNot As New DataTable
                            dtNot = dsApp.Select("ApBk_PtNo = '" & dr("PT_NO") & "'").CopyToDataTable
                            If Not IsDBNull(dtNot.Rows(0)("ApBk_PtNo")) AndAlso Not IsDBNull(dtNot.Rows(0)("ApBk_AppRemarks")) Then
                                AppPtno2 = dtNot.Rows(0)("ApBk_PtNo")

                                strAgeSex = strAgeSex + "<img id='imgNotes' class='AppointNotes'  data-infdisptno='" & AppPtno2 & "' data-bkslno='" & dr("BookingNo") & "' src='../img/Letters.png' >"
                            End If
                        End If

                        ' The icons follow the same order and rules as the waiting table's Info
                        ' cell, so both tables show a patient the same way.
                        If Not IsDBNull(dr("pttype")) Then
                            If dr("pttype") = "VI" Then
                                strAgeSex = strAgeSex + "<img src='../Img/vip.png' title='VIP patient'/>"
                            ElseIf dr("pttype") = "VV" Then
                                strAgeSex = strAgeSex + "<img src='../Img/vvip.png' title='VVIP patient'/>"
                            End If
                        End If

                        ''''Insurance And Schema
                        If Not IsDBNull(dr("INS_SLNO")) Then
                            ' Insurance wins over scheme here as well.
                            strAgeSex = strAgeSex + "<img src='../Img/umbrella.png' title='Insured : " & HttpUtility.HtmlEncode(dr("SchemeName").ToString()) & "'/>"
                        ElseIf Not IsDBNull(dr("SchemeCode")) Then
                            strAgeSex = strAgeSex + "<img src='../Img/scheme.png' title='Scheme : " & HttpUtility.HtmlEncode(dr("schemename").ToString()) & "'/>"
                        End If

                        If dr("EMERGENCY").ToString() = "Y" Then
                            strAgeSex = strAgeSex + "<img src='../Img/Emergency.png' title='Emergency'/>"
                        End If

                        If Not IsDBNull(dr("Observation")) AndAlso dr("Observation").ToString() = "Y" Then
                            strAgeSex = strAgeSex + "<img src='../Img/Observation.png' title='Observation'  data-observation='Y'/>"
                        End If
                        If Not IsDBNull(dr("Observation")) AndAlso dr("Observation").ToString() = "D" Then
                            strAgeSex = strAgeSex + "<img src='../Img/Discharg.png' title='Discharged' />"
                        End If

                        If Not IsDBNull(dr("VSC_MLC")) Then
                            If dr("VSC_MLC").ToString() = "Y" Then
                                strAgeSex = strAgeSex + "<img src='../Img/MLC.png' title='MLC' data-MLC='Y'>"
                            End If
                        End If

                        ''''''''COnverted ref
                        If Not IsDBNull(dr("vsc_ent")) Then
                            If dr("vsc_ent") = "C" Then
                                strAgeSex = strAgeSex + "<img class='imgRefOP' src='../img/Reference.png' data-ptno='" & dr("pt_no") & "' data-visitno='" & dr("vsc_slno") & "' />"
                            End If
                        End If

                        ''APPOINTMENT PATIENTS IMAGE
                        If Not IsDBNull(dr("BookingNo")) Then
                            If dr("BookingNo") <> 0 Then
                                strAgeSex = strAgeSex + "<img src='../Img/Appointment.png' title='Appointment' style='width:16px;height:16px;' />"
                            End If
                        End If

                        If Not IsDBNull(dr("VSC_TELECONSULT")) Then
                            If dr("VSC_TELECONSULT") = "Y" Then
                                strAgeSex = strAgeSex + "<img src='../Img/Tele-medicine.png' title='Teleconsultation'  />"
                            End If

                        End If

                        'PTC_SCANNED
                        If Not IsDBNull(dr("PTC_SCANNED")) Then
                            If dr("PTC_SCANNED").ToString() = "Y" Then
                                strAgeSex = strAgeSex + "<img src='../Img/Attach.png' title='Attached File' />"
                            End If
                        End If

                        If Not IsDBNull(dr("VSC_FOLLOWUP")) Then
                            If dr("VSC_FOLLOWUP").ToString() = "Y" Then
                                strAgeSex = strAgeSex + "<img src='../Img/followup.png' title='FollowUp'/>"
                            End If
                        End If
                        ' Remark counts appear only when per-doctor remarks are enabled, as in the
                        ' waiting table.
                        If HospitalSetDto.Docwisepatremarks = "Y" Then
                            If dr("DrRemarksCnt") > 0 Then
                                strAgeSex = strAgeSex + "<img src='../Img/Remarks.png' title='Doctor Remarks'/>"
                            End If
                        End If

                        If Not IsDBNull(dr("InfectStatus")) Then
                            Dim InfDispNo As String = ""
                            If Not IsDBNull(dr("PT_NO")) Then
                                InfDispNo = dr("PT_NO")
                            End If
                            If dr("InfectStatus") = "VL" Then
                                strAgeSex = strAgeSex & "<img id='imgalert' class='Vulnerable InfectionFlag' data-infdisptno='" & InfDispNo & "' src='../img/Diseases.png' alt='alert img' width='16px' />"
                            End If
                            If dr("InfectStatus") = "CN" Then
                                strAgeSex = strAgeSex & "<img id='imgalert' class='Vulnerable Contagious InfectionFlag' data-infdisptno='" & InfDispNo & "' src='../img/Diseases.png' alt='alert img' width='16px' />"
                            End If
                        End If

                        ' All collected icons go into one Info cell.
                        strBuilder.AppendLine("<td>" & strAgeSex & "</td>") 'column photos
                        'column Status
                        Dim strRecon As String = ""
                        'RECONSULT
                        If dr("vsc_reopenstatus") = "C" Then
                            ' A reopen status of "C" appends a "(C)" marker under whichever status
                            ' legend is shown.
                            strRecon = "<div class='VisitReopen' style='width: 86px;'>(C)</div>"
                        End If
                        ' V always shows Consulted, and C shows Consulted only when VSC_RECONSULT
                        ' is "N". O shows Completed, and other codes get an empty cell.
                        Select Case dr("VSC_STATUS")
                            Case "C", "V"
                                If (dr("VSC_STATUS") = "C" AndAlso dr("VSC_RECONSULT") = "N") Or dr("VSC_STATUS") = "V" Then
                                    strBuilder.AppendLine("<td><div class='Consulted RowLegend'>Consulted</div>" & strRecon & "</td>")
                                End If
                            Case "O"
                                strBuilder.AppendLine("<td><div class='Completed RowLegend'>Completed</div>" & strRecon & "</td>")
                            ' The empty cell keeps the Status column in place for other codes.
                            Case Else : strBuilder.AppendLine("<td></td>")
                        End Select
                        'Over

                        strBuilder.AppendLine("<td></td>")


                        ' The external admission cell uses the same class rule as the waiting
                        ' table: R, A and D give Reffered, and anything else gives OpReferr.
                        If (objDocSetDto.ExternalReferrence = "Y") AndAlso CallFrom <> "Dietary" Then
                            ' External admission column
                            Select Case dr("VSC_EXTADMN")
                                Case "R", "A", "D"
                                    strBuilder.AppendLine("<td class='ExtAdmin'><div id='Referred' style='width:13px;padding-top: 0px;padding-left: 1px;' title='External admission req.' class='Reffered  NewButton'><img src='../img/External.png' /></div></td>")
                                Case Else
                                    strBuilder.AppendLine("<td class='ExtAdmin'><div id='Referred' style='width:13px;padding-top: 0px;padding-left: 1px;' title='External admission req.' class='OpReferr  NewButton'><img src='../img/External.png' /></div> </td>")
                            End Select
                        End If

                        ' The attribute set is smaller here: no name, status, re-consult,
                        ' being-seen or token attributes.
                        AppPtno = "data-visitno='" & dr("vsc_slno") & "' "
                        AppPtno = AppPtno & "data-ptno='" & dr("PT_NO") & "' "
                        AppPtno = AppPtno & "data-docode='" & dr("do_Code") & "' "

                        ' Unlike the waiting table, a missing visit date still writes an empty
                        ' data-visitdate.
                        If Not IsDBNull(dr("VSD_DATE")) Then
                            AppPtno = AppPtno & "data-visitdate='" & objGen.GetDateString(dr("VSD_DATE"), "dd/MM/yyyy") & "' "
                        Else
                            AppPtno = AppPtno + "data-visitdate='' "
                        End If

                        If Not IsDBNull(dr("Observation")) Then
                            If dr("Observation").ToString().Trim <> "" Then
                                AppPtno = AppPtno + "data-Observation='Y' "
                            Else
                                AppPtno = AppPtno + "data-Observation='' "
                            End If
                        End If

                        If Not IsDBNull(dr("VSC_MLC")) Then
                            If dr("VSC_MLC").ToString().Trim = "Y" Then
                                AppPtno = AppPtno & "data-MLC='Y' "
                            Else
                                AppPtno = AppPtno + "data-MLC='' "
                            End If

                        End If

                        ' "R[IP]" visits expose their visit number as data-cvslno, as in the
                        ' waiting table.
                        If dr("vsc_first").ToString() = "R[IP]" Then
                            AppPtno = AppPtno & "data-cvslno='" & dr("vsc_slno") & "' "
                        Else
                            AppPtno = AppPtno + "data-cvslno='' "
                        End If
                        ' Triage coloring repeats the waiting table's logic, including the per-row
                        ' reset of dt.
                        If TriageFlag = "Y" Then
                            dt.Clear()
                            dt.Reset()
                            Dim tri As String = IIf(IsDBNull(dr("VSC_TRIAGE")), "", dr("VSC_TRIAGE"))
                            If dtColor.Select("TSC_DEFAULT='" & tri & "'", "").Length > 0 Then
                                dt = dtColor.Select("TSC_DEFAULT='" & tri & "'", "").CopyToDataTable
                            End If

                            If dtTriage.Rows.Count > 0 Then
                                If dt.Rows.Count > 0 And (tri <> "") Then
                                    strBuilder.AppendLine("<td><div id='divTriage' class='TriageSet'" & AppPtno & "style='background-color:" & dt.Rows(0)(0) & ";'></div>" & " </td>")
                                Else
                                    strBuilder.AppendLine("<td></td>")
                                End If
                            Else
                                Select Case IIf(IsDBNull(dr("VSC_TRIAGE")), "", dr("VSC_TRIAGE"))
                                    Case "I"
                                        strBuilder.AppendLine("<td><div id='divTriage' class='TriageI'" & AppPtno & "></div> </td>")
                                    Case "O"
                                        strBuilder.AppendLine("<td><div id='divTriage' class='TriageO'" & AppPtno & "></div> </td>")
                                    Case "W"
                                        strBuilder.AppendLine("<td><div id='divTriage' class='TriageW'" & AppPtno & "></div> </td>")
                                    Case "D"
                                        strBuilder.AppendLine("<td><div id='divTriage' class='TriageD'" & AppPtno & "></div> </td>")
                                    Case "E"
                                        strBuilder.AppendLine("<td><div id='divTriage' class='TriageE'" & AppPtno & "></div> </td>")
                                    Case Else
                                        strBuilder.AppendLine("<td></td>")

                                End Select
                            End If
                        End If
                        ' The hidden link cell takes this table's smaller attribute set.
                        strBuilder.AppendLine("<td style='display:none;'><img src='../Img/ico-search2.png' class='PLink' " & AppPtno & " title='View Patient Record'></td>")
                        AppPtno = ""

                        strBuilder.AppendLine("</tr>")
                    Next

                    ' Placeholder row when no consultation is finished yet.
                    If i = 0 Then
                        strBuilder.AppendLine("<tr>")
                        'column Current Waiting Details
                        strBuilder.AppendLine("<td colspan='17' style='text-align:center'>No patients consulted yet for today !</td>")
                        strBuilder.AppendLine("</tr>")
                    End If

                    strBuilder.AppendLine("        </tbody></table>")
                    strBuilder.AppendLine("    </div>")
                    strBuilder.AppendLine(" </div>")
                ' No table is written for other screen values; only the summary follows.
                Case Else
            End Select

            Dim selectedDoc As String = ""
            'Summary
            strBuilder.AppendLine("         <div id='DivRightSummary' class='LGShadow'>                  ")
            ' The collapse image is absolutely positioned against the summary panel.
            strBuilder.AppendLine("         <div id='DivSummaryCap'><img id='imgSummExpand' src='../img/Hide.png' alt='' style='top: 200px;position: absolute;left: -3px;'/></div>                  ")
            strBuilder.AppendLine(" 	<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
            strBuilder.AppendLine("      <!-- Summary Values and Notes -->                               ")
            strBuilder.AppendLine("     <div class='SummaryMain'>                                        ")
            Dim Summcount As Integer
            ' Appointment counts are left out for the Dietary caller.
            If CallFrom <> "Dietary" Then
                ' The count is taken over the DataRow array that Select returns. For example 10
                ' bookings with 2 cancelled show 8 here.
                Summcount = dsApp.Select("[ApBk_AppCancel]='N'").Count()   'View Summary
                strBuilder.AppendLine("     	<div class='SummaryCount'>" & Summcount & "</div>")
                strBuilder.AppendLine("         <div class='SummaryNote'>Today's Appointments</div>          ")
                strBuilder.AppendLine("     </div>")
                ' Confirmed means confirmed and not cancelled, matching the rule for the confirmed
                ' icon.
                Summcount = dsApp.Select("[ApBk_AppConfirm]='Y' and [ApBk_AppCancel]='N'").Count()
                strBuilder.AppendLine("     <div class='SummaryMain'>                                        ")
                strBuilder.AppendLine("     	<div class='SummaryCount'>" & Summcount & "</div>")
                strBuilder.AppendLine("         <div class='SummaryNote'>Confirmed Appointments</div>        ")
                strBuilder.AppendLine("     </div>")
                ' Cancelled bookings are counted whatever their confirmation state.
                Summcount = dsApp.Select("[ApBk_AppCancel]='Y'").Count()
                strBuilder.AppendLine("      <div class='SummaryMain'>                                       ")
                strBuilder.AppendLine("     	<div class='SummaryCount'>" & Summcount & "</div> ")
                strBuilder.AppendLine("         <div class='SummaryNote'>Cancelled Appointments</div>        ")
                strBuilder.AppendLine("     </div>  ")
            End If

            Dim Summcount1 As Integer = 0
            ' Consulted Patients counts visits in C or O.
            Summcount1 = dsView.Select("VSC_STATUS in ('C','O')").Count()     'View Summary
            strBuilder.AppendLine("     <div class='SummaryMain'>                                        ")
            strBuilder.AppendLine("     	<div class='SummaryCount'>" & Summcount1 & "</div>")
            strBuilder.AppendLine("         <div class='SummaryNote'>Consulted Patients</div>              ")
            strBuilder.AppendLine("     </div>")
            Dim Summcount2 As Integer = 0
            ' The waiting count covers V, A, P, B, S, R and Q. It ignores the result-ready and
            ' re-consult flags that the waiting table filter also uses.
            Summcount2 = dsView.Select("VSC_STATUS in ('V','A','P','B','S','R','Q')").Count()     'View Summary
            strBuilder.AppendLine("     <div class='SummaryMain'>                                        ")
            strBuilder.AppendLine("     	<div class='SummaryCount'>" & Summcount2 & "</div>")
            strBuilder.AppendLine("         <div class='SummaryNote'>Waiting Out-Patients</div>           ")
            strBuilder.AppendLine("     </div> ")

            ' The New Patients rule depends on ConsultType: VSC_FIRST not "R", or vsc_ent "N". In
            ' the App screen objDocSetDto1 is still the instance created at declaration, so its
            ' default ConsultType decides.
            If CallFrom <> "Dietary" Then
                If objDocSetDto1.ConsultType = "Y" Then
                    Summcount2 = dsView.Select("VSC_FIRST not in ('R')").Count()     'View Summary
                Else
                    Summcount2 = dsView.Select("vsc_ent='N'").Count()     'View Summary
                End If
                strBuilder.AppendLine("     <div class='SummaryMain'>                                        ")
                strBuilder.AppendLine("     	<div class='SummaryCount'>" & Summcount2 & "</div> ")
                strBuilder.AppendLine("         <div class='SummaryNote'>New Patients</div>                  ")
                strBuilder.AppendLine("     </div>")
            End If
            ' The total counts every visit row in dsView.
            Summcount = dsView.Select().Count()     'View Summary
            strBuilder.AppendLine("     <div class='SummaryMain'>                                        ")
            strBuilder.AppendLine("     	<div class='SummaryCount'>" & Summcount & "</div>")
            strBuilder.AppendLine("         <div class='SummaryNote'><b class='DocName'>Total Out-Patients</b></div>  ")
            strBuilder.AppendLine("     </div>")
            strBuilder.AppendLine(" </div> ")
            ' The fragment is written in one call at the end. An exception anywhere before this
            ' point leaves the response without any of the markup.
            Response.Write(strBuilder.ToString())
        Catch ex As Exception
            ' The exception is logged with the method name, its message and the raw request URL,
            ' and is then swallowed, so the caller receives no error.
            objGen.AddToLogFile("Method : " & GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub
#End Region
End Class
