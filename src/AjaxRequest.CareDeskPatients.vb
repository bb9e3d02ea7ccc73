' Builds the HTML fragment for the care desk outpatient screen and writes it straight to the
' response for an AJAX caller. One routine parses the requested date range and fetches the visit
' rows once, then filters that single table several ways: into a "waiting" table, a "consulted"
' table ordered by consult start time, and a summary panel of counts. A page code picks among
' three variants (emergency list, observation list, plain list), which change the fetch arguments,
' headings, extra columns and empty-table messages. All markup is collected in one StringBuilder
' and written only at the very end, so any exception leaves the response without this fragment and
' is logged instead.
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web
Imports System.Text
Imports System.Web.UI
Imports System.Reflection
Imports System.Globalization

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "Care Desk "

    ''' <summary>
    ''' Renders the care desk lists for one doctor code and date range. FromDate and ToDate are
    ''' expected as dd/MM/yyyy text. PageCode "ERLIST" adds triage and observation columns, "OBLIST"
    ''' adds room and bed columns and forces the "Op" screen, and any other value gives the plain
    ''' waiting/consulted layout. Only Screen "Op" produces the two patient tables; any other Screen
    ''' value still gets the summary panel. Output goes to Response.Write rather than a return
    ''' value.
    ''' </summary>
    Private Sub CD_GetCareDeskpatients(ByVal DoCode As String, ByVal Screen As String, ByVal FromDate As String, Optional ByVal ToDate As String = "", Optional ByVal UserCode As String = "", Optional ByVal PageCode As String = "", Optional ByVal TriageCat As String = "")
        Dim genFun As New GenFunction
        Dim outPatientBLL As New OutPatientBLL
        Dim AppointmentBLL As New AppointmentBLL
        ''Registered Dt
        Dim RegTable As New DataTable
        Dim sb As New System.Text.StringBuilder
        Dim FromDt As DateTime
        Dim ToDt As DateTime
        Dim strLocalInfo As String = ""
        Dim SumReg As Integer
        Dim cnt As Integer = 0
        Dim DocSetting As New DoctorSettingsDto
        Dim SettingsBll As New SettingsBLL
        Dim HospitalSettings As New HospitalSettingsDto
        Dim ReferenceBll As New ReferenceBLL
        Dim InvBll As New InvestigationBLL
        Dim DocBll As New DoctorBLL
        Dim dtInvOrder As New DataTable
        Dim CASettingsBLL As New CASettingsBLL
        Dim dtColor As New DataTable
        Dim Triage_dt_Color As New DataTable
        Dim dtTriageCat As New DataTable
        Try

            ' A blank or unparsable FromDate falls back to today, so the method never fails on a
            ' bad start date.
            If FromDate = "" Then
                FromDt = Date.Today
            Else
                If Not genFun.ConvertToDate(FromDate, FromDt, "dd/MM/yyyy") Then
                    FromDt = Date.Today
                End If
            End If
            ' ToDate falls back to the resolved FromDt, not to today. With both dates blank the
            ' range is today to today; with only FromDate given, the range is that single day.
            If ToDate = "" Then
                ToDt = FromDt
            Else
                If Not genFun.ConvertToDate(ToDate, ToDt, "dd/MM/yyyy") Then
                    ToDt = FromDt
                End If
            End If

            ' The emergency list passes "Y" and the requested triage category to the fetch. The
            ' observation list passes "OB" with no triage filter. Every other page code passes
            ' empty strings for both. The user code is trimmed first, so padded input matches the
            ' same rows.
            If PageCode = "ERLIST" Then
                RegTable = outPatientBLL.GetOutPatientList(DoCode, FromDt, ToDt, UserCode.Trim(), "CD", "Y", TriageCat)
            ElseIf PageCode = "OBLIST" Then
                RegTable = outPatientBLL.GetOutPatientList(DoCode, FromDt, ToDt, UserCode.Trim(), "CD", "OB", "")
                ' Forcing the screen here means an observation request always renders the tables,
                ' whatever Screen the caller sent.
                Screen = "Op"
            Else
                RegTable = outPatientBLL.GetOutPatientList(DoCode, FromDt, ToDt, UserCode.Trim(), "CD", "", "")
            End If

            ' Hospital settings are read once and reused for every row. They decide whether a
            ' Token column appears and supply the base path for patient photos.
            HospitalSettings = SettingsBll.GetHospitalSettings()
            ' The triage colour table and triage master are loaded only for the emergency list,
            ' which is the only branch that reads them; for other pages they stay empty tables.
            If PageCode = "ERLIST" Then
                dtColor = CASettingsBLL.LoadColor("")
                dtTriageCat = CASettingsBLL.LoadTriageMaster("")
            End If

            Select Case Screen
                Case "Op"

                    ' The outer dashboard div opened here is closed only after both the waiting
                    ' and consulted tables, just before the summary panel.
                    sb.AppendLine("<div id='DivDashBoardOP' class='LGShadow'>")
                    If PageCode = "ERLIST" Then
                        sb.AppendLine("<h1>Waiting Out-Patients <img id='btnMaxMinPendingList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 5px;margin-right: 3px;' title='Maximize'></h1>")
                    ElseIf PageCode = "OBLIST" Then
                        sb.AppendLine("   <h1>Observations <img id='btnMaxMinPendingList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 5px;margin-right: 3px;' title='Maximize'></h1>")
                    Else
                        sb.AppendLine("   <h1>Waiting Out-Patients <img id='btnMaxMinPendingList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 5px;margin-right: 3px;' title='Maximize'></h1>")
                        ' Only the plain list gets the Manage Appointments button; the emergency
                        ' and observation variants omit it.
                        sb.AppendLine("<input type='button' id='btnNewApp' style='left:28%;' value='Manage Appointments' class='NewButton'/>")
                    End If
                    sb.AppendLine("   " & vbTab & "<div id='DivOutPatListPending'>")
                    sb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting'>")
                    sb.AppendLine("    <thead>")
                    sb.AppendLine("      <tr>")
                    sb.AppendLine("        <th align='center'>Sl#</th>")
                    sb.AppendLine("        <th>Patient ID</th>")
                    sb.AppendLine("        <th>Patient Name</th>")
                    sb.AppendLine("        <th>Age/Gender</th>")
                    sb.AppendLine("        <th>Type</th>")
                    sb.AppendLine("        <th>Nationality</th>")
                    sb.AppendLine("        <th>Contacts</th>")
                    ' AndAlso binds tighter than Or, so this reads as (session DocName is "All")
                    ' Or (DoCode is "All"). The row loop repeats exactly the same test, so header
                    ' and cells stay aligned.
                    If Session("DocName") <> "" AndAlso Session("DocName") = "All" Or DoCode = "All" Then
                        sb.AppendLine("    <th>Doctor</th>")
                    End If
                    ' The Token column exists only in token appointment mode. The same test guards
                    ' the row cell, so the column count matches.
                    If HospitalSettings.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                        sb.AppendLine("        <th>Token</th>")
                    End If
                    sb.AppendLine("        <th>App Time</th>")
                    sb.AppendLine("        <th  style='text-align:left;'>Arrival Time</th>")
                    sb.AppendLine("        <th>Info</th>")
                    sb.AppendLine("        <th>Status</th>")

                    ' The trailing columns depend on the page code: two for the emergency list,
                    ' two for the observation list, and one blank column for the plain list. Each
                    ' row emits matching cells further down.
                    If PageCode = "ERLIST" Then
                        sb.AppendLine("<th>Triage</th>")
                        sb.AppendLine("<th>Observation</th>")
                    ElseIf PageCode = "OBLIST" Then
                        sb.AppendLine("        <th>Room</th>")
                        sb.AppendLine("        <th>Bed</th>")
                    Else
                        sb.AppendLine("<th>&nbsp;</th>")
                    End If
                    sb.AppendLine("      </tr>")
                    sb.AppendLine("     </thead>")
                    sb.AppendLine("     <tbody>")
                    ' cnt numbers the rows shown and also detects an empty table after the loop;
                    ' it is reset again before the consulted table.
                    cnt = 0

                    ' A visit counts as waiting if its status is one of V, A, P, B, S, R or Q, or
                    ' its result is ready, or it was completed ("O") and then reopened ("R"). A
                    ' completed visit that was reopened therefore shows here and not among the
                    ' consulted ones. A consulted visit whose result is ready also shows here.
                    Dim Arr_WaitingRows As DataRow() = RegTable.Select("VSC_STATUS in ('V','A','P','B','S','R','Q') or VSC_RESULTREADY ='Y' or (VSC_STATUS='O' and vsc_reopenstatus='R')")
                    For i As Integer = 0 To Arr_WaitingRows.Length - 1
                        Dim rw As DataRow = Arr_WaitingRows(i)

                        cnt += 1
                        sb.AppendLine("<tr>")
                        ' The index cell gets an id built from the running count, for example
                        ' tdindxid_3 for the third waiting row.
                        sb.AppendLine("<td id='tdindxid_" & cnt & "'>" & cnt & "</td>")
                        ' The patient ID cell class follows the visit status: S, C and O get
                        ' VistPnt, and V, A, P and B get PendingPnt. Any other status, such as R
                        ' or Q, gets a plain cell. NewPnt is added when VSC_FIRST is present and
                        ' not "R".
                        If rw("VSC_STATUS") = "S" Or rw("VSC_STATUS") = "C" Or rw("VSC_STATUS") = "O" Then
                            If Not IsDBNull(rw("VSC_FIRST")) AndAlso rw("VSC_FIRST") <> "R" Then
                                sb.AppendLine("<td class='VistPnt NewPnt'>" & HtmlText(rw("PT_NO")) & "</td>")
                            Else
                                sb.AppendLine("<td class='VistPnt'>" & HtmlText(rw("PT_NO")) & "</td>")
                            End If

                        ElseIf rw("VSC_STATUS") = "V" Or rw("VSC_STATUS") = "A" Or rw("VSC_STATUS") = "P" Or rw("VSC_STATUS") = "B" Then
                            If Not IsDBNull(rw("VSC_FIRST")) AndAlso rw("VSC_FIRST") <> "R" Then
                                sb.AppendLine("<td class='PendingPnt NewPnt'>" & HtmlText(rw("PT_NO")) & "</td>")
                            Else
                                sb.AppendLine("<td class='PendingPnt'>" & HtmlText(rw("PT_NO")) & "</td>")
                            End If
                        Else
                            sb.AppendLine("<td>" & HtmlText(rw("PT_NO")) & "</td>")
                        End If
                        sb.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")
                        ' With no photo file name the placeholder image is used. Otherwise the
                        ' photo URL is the hospital's web image path plus "/PatientPhoto/" and the
                        ' stored name.
                        If (IsDBNull(rw("PATIENTPHOTO"))) Then
                            sb.AppendLine("<img src='../img/nophoto.png' style='width:20px;vertical-align: middle;' id='imgPatient'/>")

                        Else
                            sb.AppendLine("<img src='" & "" & ("" & HospitalSettings.WebImagePath) & "/PatientPhoto/" & HtmlText(rw("PATIENTPHOTO")) & "' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                        End If
                        ' Any dots are stripped from the salutation alias and a single ". " is
                        ' appended. An alias of "Mr." becomes "Mr. " ahead of the name.
                        sb.AppendLine("<span class='spnPatientName'>" & HtmlText(rw("sac_alias").ToString().Replace(".", "") & ". ") & HtmlText(rw("PATIENTNAME")) & "</span></td>")
                        ' The age text keeps only the year, month and day parts that are present
                        ' and above zero. For example, 2 years, 0 months and 5 days becomes "2Y
                        ' 5D", each number wrapped in an orange span. When all three are zero or
                        ' null, the cell shows just " / " and the gender.
                        Dim age As String = ""

                        If (Not IsDBNull(rw("PTN_YEARAGE")) AndAlso rw("PTN_YEARAGE") > 0) Then
                            age = "<span style='color:orangered;'>" & rw("PTN_YEARAGE") & "</span>" & "Y "
                        End If

                        If (Not IsDBNull(rw("MONTHAGE")) AndAlso rw("MONTHAGE") > 0) Then
                            age = age & "<span style='color:orangered;'>" & rw("MONTHAGE") & "</span>" & "M "
                        End If

                        If (Not IsDBNull(rw("DAYAGE")) AndAlso rw("DAYAGE") > 0) Then
                            age = age & "<span style='color:orangered;'>" & rw("DAYAGE") & "</span>" & "D"
                        End If

                        ' The gender text from GetGender is used both as the tooltip and inside
                        ' the span. The span is capped at 122px with an ellipsis.
                        sb.AppendLine("<td title='" & GetGender(rw("PTC_SEX")) & "'><span  style='width: auto; display: inline-block;text-overflow: ellipsis; max-width: 122px;overflow: hidden;vertical-align: middle;'>" & age & " / " & GetGender(rw("PTC_SEX")) & "</span></td>")

                        ' For consult-schedule rows, VSC_FIRST "N" or "F" means New and anything
                        ' else Old. For other rows, the vsc_ent value "N" decides instead. A null
                        ' source value leaves the cell empty.
                        If rw("consultType") = "Y" Then  'consult schedule
                            If (Not IsDBNull(rw("VSC_FIRST"))) Then
                                sb.AppendLine("<td>" & IIf(rw("VSC_FIRST") = "N" OrElse rw("VSC_FIRST") = "F", "New", "Old") & "</td>")
                            Else
                                sb.AppendLine("<td></td>")
                            End If
                        Else
                            If (Not IsDBNull(rw("vsc_ent"))) Then
                                sb.AppendLine("<td>" & IIf(rw("vsc_ent") = "N", "New", "Old") & "</td>")
                            Else
                                sb.AppendLine("<td></td>")
                            End If
                        End If


                        sb.AppendLine("<td title='" & HtmlText(rw("Nationality")) & "'><span  style='width: auto; display: inline-block;text-overflow: ellipsis; max-width: 85px;overflow: hidden;vertical-align: middle;'>" & HtmlText(rw("Nationality")) & "</span></td>")
                        ' This contacts cell is not closed here; the next cell markup follows
                        ' straight after the mobile number.
                        sb.AppendLine("<td>" & HtmlText(rw("PTC_MOBILE")) & "")

                        ' Same grouping as the header: the doctor cell appears when session
                        ' DocName is "All" or DoCode is "All". StrConv ProperCase turns a name
                        ' like "JOHN SMITH" into "John Smith".
                        If Session("DocName") <> "" AndAlso Session("DocName") = "All" Or DoCode = "All" Then
                            sb.AppendLine("<td><span class='spnPatientName' title='Dr." & HtmlText(StrConv(rw("doc_name"), VbStrConv.ProperCase)) & "'>Dr." & HtmlText(StrConv(rw("doc_name"), VbStrConv.ProperCase)) & "</span></td>")
                        End If
                        If HospitalSettings.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                            sb.AppendLine("<td>" & HtmlText(rw("vsn_token")) & "</td>")
                        End If
                        ' App Time is blank for a null appointment time. The Arrival Time cell
                        ' takes the VISIT column as it stands.
                        If (Not IsDBNull(rw("vsd_apptime"))) Then
                            sb.AppendLine("<td>" & HtmlText(rw("vsd_apptime")) & "</td>")
                        Else
                            sb.AppendLine("<td></td>")
                        End If
                        sb.AppendLine("<td>" & HtmlText(rw("VISIT")) & "</td>")

                        ' strLocalInfo is reused twice per row. Here it builds the Info cell's
                        ' icons; after the status cell it is rebuilt as data attributes for the
                        ' trailing cells.
                        strLocalInfo = ""
                        ' Insurance and scheme are exclusive: an insured visit shows only the
                        ' umbrella icon even if it also has a scheme code. The flags that follow
                        ' are added independently.
                        If (Not IsDBNull(rw("INS_SLNO"))) Then
                            strLocalInfo = "<img src='../Img/umbrella.png' title='Insured'/>"
                        ElseIf Not IsDBNull(rw("SchemeCode")) Then
                            strLocalInfo = "<img src='../Img/scheme.png' title='Scheme'>"

                        End If
                        If rw("EMERGENCY").ToString() = "Y" Then
                            strLocalInfo = strLocalInfo & "<img src='../Img/Emergency.png' title='Emergency'>"
                        End If
                        If rw("VSC_MLC").ToString() = "Y" Then
                            strLocalInfo = strLocalInfo & "<img src='../Img/MLC.png' title='MLC'>"
                        End If
                        ''Referral Appoinment Report
                        If (Not IsDBNull(rw("vsc_ent"))) AndAlso rw("vsc_ent") = "C" Then
                            strLocalInfo = strLocalInfo & "<img class='imgRefOP' src='../img/Reference.png' data-ptno='" & HtmlText(rw("pt_no")) & "' data-visitno='" & HtmlText(rw("vsc_slno")) & "'/>"
                        End If
                        If (Not IsDBNull(rw("pttype"))) Then
                            If rw("pttype") = "VI" Then
                                strLocalInfo = strLocalInfo & "<img src='../Img/vip.png' title='VIP patient'/>"
                            ElseIf rw("pttype") = "VV" Then
                                strLocalInfo = strLocalInfo & "<img src='../Img/vvip.png' title='VVIP patient'/>"
                            End If
                        End If

                        ''Followup
                        If Not IsDBNull(rw("VSC_FOLLOWUP")) AndAlso (rw("VSC_FOLLOWUP")) = "Y" Then
                            strLocalInfo = strLocalInfo & "<img src='../Img/followup.png' title='FollowUp'/>"
                        End If

                        If Not IsDBNull(rw("VSC_TELECONSULT")) AndAlso (rw("VSC_TELECONSULT")) = "Y" Then
                            strLocalInfo = strLocalInfo & "<img src='../Img/Tele-medicine.png' title='Teleconsultation'/>"
                        End If

                        ' Holds at most one infection marker. "VL" and "CN" are distinct values,
                        ' so the two tests below never both match, and any other status adds
                        ' nothing.
                        Dim strDivInfFlag As String = ""


                        'Infection Status

                        If Not IsDBNull(rw("InfectStatus")) Then
                            ' When PT_NO is null the marker's patient data attribute is an empty
                            ' string.
                            Dim PtIdOn_DataInfect As String = ""
                            If Not IsDBNull(rw("PT_NO")) Then
                                PtIdOn_DataInfect = rw("PT_NO")
                            End If

                            If rw("InfectStatus") = "VL" Then
                                strDivInfFlag = "<div class='InfectionFlag' data-infdisptno='" & HtmlText(PtIdOn_DataInfect) & "' style='display: inline-block;'>" & "<img id='imgalert' class='Vulnerable'  src='../img/Diseases.png' alt='alert img' width='16px' >"
                            End If


                            If rw("InfectStatus") = "CN" Then
                                strDivInfFlag = "<div class='InfectionFlag' data-infdisptno='" & HtmlText(PtIdOn_DataInfect) & "' style='display: inline-block;'>" & "<img id='imgalert' class='Vulnerable Contagious' src='../img/Diseases.png' alt='alert img' width='16px'>"
                            End If
                        End If

                        ' The infection marker always comes after all the icon flags in the Info
                        ' cell.
                        strLocalInfo = strLocalInfo & strDivInfFlag

                        ' Only the observation list colours the Info cell by observation state:
                        ' "Y" gives ObservPnts, "D" gives DischPnts, anything else a plain cell.
                        If PageCode = "OBLIST" Then
                            If rw("VSC_OBSERVATION").ToString() = "Y" Then
                                sb.AppendLine("<td class='ObservPnts'>" & strLocalInfo & "</td>")
                            ElseIf rw("VSC_OBSERVATION").ToString() = "D" Then
                                sb.AppendLine("<td class='DischPnts'>" & strLocalInfo & "</td>")
                            Else
                                sb.AppendLine("<td>" & strLocalInfo & "</td>")
                            End If
                        Else
                            sb.AppendLine("<td>" & strLocalInfo & "</td>")
                        End If

                        ' A ready result outranks every status, so such rows always show the
                        ' purple Result Ready legend, whatever VSC_STATUS holds.
                        If (rw("VSC_RESULTREADY")) = "Y" Then
                            sb.AppendLine("<td><div class='RowLegend' style='background-color: #990099; color:#FFFFFF'>Result Ready</div></td>")
                        Else
                            ' An observation value of "D" overrides the visit status and shows
                            ' Discharged. If reading or comparing the observation value throws,
                            ' the plain visit status is used instead, so rows without a usable
                            ' observation value still get a legend.
                            Dim strstatus As String = ""
                            Try
                                If (rw("VSC_OBSERVATION")) = "D" Then
                                    strstatus = "D"
                                Else
                                    strstatus = rw("VSC_STATUS")
                                End If
                            Catch ex As Exception
                                strstatus = rw("VSC_STATUS")
                            End Try
                            ' V and P share the Arrived legend. A status of "O" reaches this table
                            ' only when reopened, so it shows Completed plus an "(R)" marker. Q,
                            ' and any other unlisted status, gives an empty cell.
                            Select Case strstatus
                                Case "V", "P"
                                    sb.AppendLine("<td><div class='Arrived RowLegend'>Arrived</div></td>")
                                Case "A"
                                    sb.AppendLine("<td><div class='Pre-Consult RowLegend'>Pre-Consulted</div></td>")

                                Case "B"
                                    sb.AppendLine("<td><div class='RowLegend' style='background-color:rgb(139, 215, 139);'>Pre-Consulting</div></td>")

                                Case "S"
                                    sb.AppendLine("<td><div class='BeingSeen RowLegend'>BeingSeen</div></td>")
                                Case "D"
                                    sb.AppendLine("<td><div class='Discharged RowLegend'>Discharged</div></td>")

                                Case "R"
                                    sb.AppendLine("<td><div class='Reopen RowLegend'>Reopened</div></td>")
                                Case "O"
                                    sb.AppendLine("<td><div class='Completed RowLegend'>Completed</div><div class='VisitReopen' style='width: 86px;'>(R)</div></td>")
                                Case Else
                                    sb.AppendLine("<td></td>")
                            End Select
                        End If


                        ' The hidden inputs carry visit number, patient, doctor, visit date and
                        ' time, and status for client script. Date and time are formatted from
                        ' VSD_DATE as dd/MM/yyyy and hh:mm:ss tt.
                        sb.AppendLine("<input type='hidden' id='hiddata_visitno' value='" & HtmlText(rw("vsc_slno")) & "' />")
                        sb.AppendLine("<input type='hidden' id='hiddata_ptno'  value='" & HtmlText(rw("PT_NO")) & "' />")
                        sb.AppendLine("<input type='hidden' id='hiddata_docode' value='" & HtmlText(rw("do_Code")) & "' /><input type='hidden' value='" & genFun.GetDateString(rw("VSD_DATE"), "dd/MM/yyyy") & "' runat='server' id='hiddata_visitdate' />")
                        sb.AppendLine("<input type='hidden' id='hiddata_visitTime' value='" & genFun.GetDateString(rw("VSD_DATE"), "hh:mm:ss tt") & "' />")
                        sb.AppendLine("<input type='hidden' id='hiddata_visitstatus' value='" & HtmlText(rw("VSC_STATUS")) & "' /></td>")

                        ' From here strLocalInfo becomes a string of data attributes (visit,
                        ' patient, doctor, and date and status when not null). It is spliced into
                        ' the triage and action elements so clicks can identify the visit.
                        strLocalInfo = "data-visitno='" & HtmlText(rw("vsc_slno")) & "' "

                        strLocalInfo = strLocalInfo & "data-ptno='" & HtmlText(rw("PT_NO")) & "' "

                        strLocalInfo = strLocalInfo & "data-docode='" & HtmlText(rw("do_Code")) & "' "

                        If Not IsDBNull(rw("VSD_DATE")) Then
                            strLocalInfo = strLocalInfo & "data-visitdate='" & genFun.GetDateString(rw("VSD_DATE"), "dd/MM/yyyy") & "' "
                        End If

                        If Not IsDBNull(rw("VSC_STATUS")) Then
                            strLocalInfo = strLocalInfo & "data-visitstatus='" & HtmlText(rw("VSC_STATUS")) & "'"
                        End If


                        ' The emergency list adds a triage indicator and an "OM" action cell. Both
                        ' carry the visit data attributes.
                        If PageCode = "ERLIST" Then

                            Dim TriageVal As String
                            ' Clearing and resetting the shared table before each row keeps a
                            ' previous row's triage colour from carrying over when this row has no
                            ' match.
                            Triage_dt_Color.Clear()
                            Triage_dt_Color.Reset()
                            ' A null triage becomes an empty string. The colour lookup then
                            ' filters the colour table on TSC_DEFAULT equal to that value and
                            ' copies the matching rows.
                            TriageVal = IIf(IsDBNull(rw("VSC_TRIAGE")), "", rw("VSC_TRIAGE"))
                            If dtColor.Select("TSC_DEFAULT='" & TriageVal & "'", "").Length > 0 Then
                                Triage_dt_Color = dtColor.Select("TSC_DEFAULT='" & TriageVal & "'", "").CopyToDataTable()
                            End If


                            ' A non-empty triage master switches to configured colours: the first
                            ' column of the first matching colour row becomes the background. If
                            ' there is no match or no triage value, the cell is empty.
                            If dtTriageCat.Rows.Count > 0 Then

                                If Triage_dt_Color.Rows.Count > 0 And TriageVal <> "" Then
                                    sb.AppendLine("<td><div id='divTriage' class='RowLegend'" & strLocalInfo & "style='background-color:" & HtmlText(Triage_dt_Color.Rows(0).Item(0)) & ";Width:21px;Height:10px;'>" & "</div>" & " </td>")
                                Else
                                    sb.AppendLine("<td></td>")
                                End If


                            Else

                                ' With no triage master rows, fixed CSS classes are used for the
                                ' codes I, O, W, D and E. Any other or empty code gives an empty
                                ' cell.
                                Select Case IIf(IsDBNull(rw("VSC_TRIAGE")), "", rw("VSC_TRIAGE"))
                                    Case "I"
                                        sb.AppendLine("<td><div id='divTriage' class='TriageI RowLegend'" & strLocalInfo & "></div> </td>")
                                    Case "O"
                                        sb.AppendLine("<td><div id='divTriage' class='TriageO RowLegend'" & strLocalInfo & "></div> </td>")
                                    Case "W"
                                        sb.AppendLine("<td><div id='divTriage' class='TriageW RowLegend'" & strLocalInfo & "></div> </td>")
                                    Case "D"
                                        sb.AppendLine("<td><div id='divTriage' class='TriageD RowLegend'" & strLocalInfo & "></div> </td>")
                                    Case "E"
                                        sb.AppendLine("<td><div id='divTriage' class='TriageE RowLegend'" & strLocalInfo & "></div> </td>")
                                    Case Else
                                        sb.AppendLine("<td></td>")
                                End Select
                            End If

                            sb.AppendLine("<td class='ExtAdmin' style=''><div id='OutPatient' style='width:20px;' class='OpReferr RowLegend' " & strLocalInfo & ">OM</div> </td>")

                        ElseIf PageCode = "OBLIST" Then
                            ' Observation rows show room and bed. The bed is repeated in a hidden
                            ' input, and a hidden image carries the visit data attributes for
                            ' client script.
                            sb.AppendLine("<td>" & HtmlText(rw("Room")) & "</td>")
                            sb.AppendLine("<td>" & HtmlText(rw("BedDesc")) & "")
                            sb.AppendLine("<input type='hidden' id='hiddata_Bed' runat='server' value='" & HtmlText(rw("BedDesc")) & "' />")
                            sb.AppendLine("<img src='' class='OpReferr' " & strLocalInfo & " style='display:none;'></td>")
                        Else
                            ' Every other page code gets a hidden search icon with the visit data
                            ' attributes, which client script can use to open the patient record.
                            sb.AppendLine("<td><img src='../Img/ico-search2.png' class='PLink' " & strLocalInfo & " title='View Patient Record' style='display:none;'></td>")
                        End If
                        ' Cleared so the next row starts its Info icons from nothing.
                        strLocalInfo = ""
                        sb.AppendLine("</tr>")

                    Next
                    ' An empty waiting list is shown as a single centred row whose message and
                    ' span depend on the page code.
                    If cnt = 0 Then
                        sb.AppendLine("<tr>")

                        If PageCode = "OBLIST" Then
                            sb.AppendLine("<td colspan='14' style='text-align:center'>No patient in observation !</td>")
                        ElseIf PageCode = "ERLIST" Then
                            sb.AppendLine("<td colspan='15' style='text-align:center'>No patient waiting for visit !</td>")
                        Else
                            sb.AppendLine("<td colspan='14' style='text-align:center'>No patient waiting for visit !</td>")
                        End If

                        sb.AppendLine("</tr>")
                    End If
                    sb.AppendLine("        </tbody></table>")
                    sb.AppendLine("    </div>")

                    'Div completed List

                    If PageCode = "OBLIST" Then
                        ' The consulted section heading says Observations for the observation list
                        ' and Out-Patients otherwise.
                        sb.AppendLine("   <h1>Consulted Observations <img id='btnMaxMinCompletedList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 7px;margin-right: 3px;' title='Maximize'></h1>")
                    Else
                        sb.AppendLine("   <h1>Consulted Out-Patients <img id='btnMaxMinCompletedList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 7px;margin-right: 3px;' title='Maximize'></h1>")
                    End If

                    sb.AppendLine("   " & vbTab & "<div id='DivOutPatListCompleted'>")
                    sb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpCompleted'>")
                    sb.AppendLine("    <thead>")
                    sb.AppendLine("      <tr>")
                    sb.AppendLine("        <th align='center'>Sl#</th>")
                    sb.AppendLine("        <th>Patient ID</th>")
                    sb.AppendLine("        <th>Patient Name</th>")
                    sb.AppendLine("        <th>Age/Gender</th>")
                    sb.AppendLine("        <th>Type</th>")
                    sb.AppendLine("        <th>Nationality</th>")
                    sb.AppendLine("        <th>Contacts</th>")
                    ' Unlike the waiting table, the consulted table's Doctor column depends only
                    ' on session DocName being "All". The row cells use the same test.
                    If Session("DocName") <> "" AndAlso Session("DocName") = "All" Then
                        sb.AppendLine("    <th>Doctor</th>")
                    End If
                    If HospitalSettings.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                        sb.AppendLine("        <th>Token</th>")
                    End If
                    sb.AppendLine("        <th>App Time</th>")
                    sb.AppendLine("        <th>Arrival Time</th>")
                    ' This table has an extra Consult Time column compared with the waiting table.
                    sb.AppendLine("        <th>Consult Time</th>")
                    sb.AppendLine("        <th>Info</th>")
                    sb.AppendLine("        <th>Status</th>")
                    If PageCode = "ERLIST" Then
                        sb.AppendLine("<th>Triage</th>")
                        sb.AppendLine("<th>Observation</th>")
                    ElseIf PageCode = "OBLIST" Then
                        sb.AppendLine("        <th>Room No</th>")
                        sb.AppendLine("        <th>Bed No</th>")
                    Else
                        sb.AppendLine("<th>&nbsp;</th>")
                    End If
                    sb.AppendLine("      </tr>")
                    sb.AppendLine("     </thead>")
                    sb.AppendLine("     <tbody>")


                    ' The count restarts so the consulted rows are numbered from 1 again.
                    cnt = 0

                    ' Consulted rows have status C or O, no ready result, and no reopen status of
                    ' "R". This makes them the complement of the waiting filter for those
                    ' statuses. They are sorted newest consult start first.
                    For Each r1 As DataRow In RegTable.Select("VSC_STATUS in ('C','O') and  VSC_RESULTREADY <>'Y' and vsc_reopenstatus<>'R'   ", "ConsultStartTime desc")
                        cnt += 1
                        sb.AppendLine("<tr>")
                        sb.AppendLine("<td>" & cnt & "</td>")
                        ' Consulted rows show the patient ID without the status-based classes used
                        ' in the waiting table.
                        sb.AppendLine("<td>" & HtmlText(r1("PT_NO")) & "</td>")
                        sb.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")
                        If (IsDBNull(r1("PATIENTPHOTO"))) Then
                            sb.AppendLine("<img src='../img/nophoto.png' style='width:20px;vertical-align: middle;' id='imgPatient'/>")

                        Else
                            sb.AppendLine("<img src='" & "" & ("" & HospitalSettings.WebImagePath) & "/PatientPhoto/" & HtmlText(r1("PATIENTPHOTO")) & "' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                        End If
                        sb.AppendLine("<span class='spnPatientName'>" & HtmlText(r1("sac_alias").ToString().Replace(".", "") & ". ") & HtmlText(r1("PATIENTNAME")) & "</span></td>")

                        ' Same age rule as the waiting table: only the year, month and day parts
                        ' above zero, for example "3M 12D" for an infant.
                        Dim age As String = ""

                        If (Not IsDBNull(r1("PTN_YEARAGE")) AndAlso r1("PTN_YEARAGE") > 0) Then
                            age = "<span style='color:orangered;'>" & r1("PTN_YEARAGE") & "</span>" & "Y "
                        End If

                        If (Not IsDBNull(r1("MONTHAGE")) AndAlso r1("MONTHAGE") > 0) Then
                            age = age & "<span style='color:orangered;'>" & r1("MONTHAGE") & "</span>" & "M "
                        End If

                        If (Not IsDBNull(r1("DAYAGE")) AndAlso r1("DAYAGE") > 0) Then
                            age = age & "<span style='color:orangered;'>" & r1("DAYAGE") & "</span>" & "D"
                        End If

                        sb.AppendLine("<td title='" & GetGender(r1("PTC_SEX")) & "'><span  style='width: auto; display: inline-block;text-overflow: ellipsis; max-width: 122px;overflow: hidden;vertical-align: middle;'>" & age & " / " & GetGender(r1("PTC_SEX")) & "</span></td>")
                        ' Same New/Old rule as the waiting table: VSC_FIRST for consult-schedule
                        ' rows, vsc_ent otherwise.
                        If r1("consultType") = "Y" Then  'consult schedule
                            If (Not IsDBNull(r1("VSC_FIRST"))) Then
                                sb.AppendLine("<td>" & IIf(r1("VSC_FIRST") = "N" OrElse r1("VSC_FIRST") = "F", "New", "Old") & "</td>")
                            Else
                                sb.AppendLine("<td></td>")
                            End If
                        Else
                            If (Not IsDBNull(r1("vsc_ent"))) Then
                                sb.AppendLine("<td>" & IIf(r1("vsc_ent") = "N", "New", "Old") & "</td>")
                            Else
                                sb.AppendLine("<td></td>")
                            End If
                        End If


                        sb.AppendLine("<td title='" & HtmlText(r1("Nationality")) & "'><span  style='width: auto; display: inline-block;text-overflow: ellipsis; max-width: 85px;overflow: hidden;vertical-align: middle;'>" & HtmlText(r1("Nationality")) & "</span></td>")
                        sb.AppendLine("<td>" & HtmlText(r1("PTC_MOBILE")) & "")

                        ' Row-level match for this table's Doctor header, tested on the session
                        ' value only.
                        If Session("DocName") <> "" AndAlso Session("DocName") = "All" Then
                            sb.AppendLine("<td><span class='spnPatientName' title='Dr." & HtmlText(StrConv(r1("doc_name"), VbStrConv.ProperCase)) & "'>Dr." & HtmlText(StrConv(r1("doc_name"), VbStrConv.ProperCase)) & "</span></td>")
                        End If
                        If HospitalSettings.AppointmentMode = HospitalSettingsDto.AppointmentModes.Token Then
                            sb.AppendLine("<td>" & HtmlText(r1("vsn_token")) & "</td>")
                        End If
                        If (Not IsDBNull(r1("vsd_apptime"))) Then
                            sb.AppendLine("<td>" & HtmlText(r1("vsd_apptime")) & "</td>")
                        Else
                            sb.AppendLine("<td></td>")
                        End If
                        sb.AppendLine("<td>" & HtmlText(r1("VISIT")) & "</td>")

                        ' The consult start is formatted in 12-hour form with the invariant
                        ' culture, so 14:05:09 becomes "02:05:09 PM" regardless of server locale.
                        ' A null start gives a blank cell.
                        If (Not IsDBNull(r1("ConsultStartTime"))) Then
                            Dim contime As DateTime = r1("ConsultStartTime")
                            sb.AppendLine("<td>" & contime.ToString("hh:mm:ss tt", CultureInfo.InvariantCulture) & "</td>")
                        Else
                            sb.AppendLine("<td>&nbsp;</td>")
                        End If

                        ' The Info icons here follow the waiting table's rules. The MLC and
                        ' referral icons are not added in this table.
                        strLocalInfo = ""
                        If (Not IsDBNull(r1("INS_SLNO"))) Then
                            strLocalInfo = "<img src='../Img/umbrella.png' title='Insured'/>"
                        ElseIf Not IsDBNull(r1("SchemeCode")) Then
                            strLocalInfo = "<img src='../Img/scheme.png' title='Scheme'>"

                        End If

                        If r1("EMERGENCY").ToString() = "Y" Then
                            strLocalInfo = strLocalInfo & "<img src='../Img/Emergency.png' title='Emergency'>"
                        End If
                        If (Not IsDBNull(r1("pttype"))) Then
                            If r1("pttype") = "VI" Then
                                strLocalInfo = strLocalInfo & "<img src='../Img/vip.png' title='VIP patient'/>"
                            ElseIf r1("pttype") = "VV" Then
                                strLocalInfo = strLocalInfo & "<img src='../Img/vvip.png' title='VVIP patient'/>"
                            End If
                        End If

                        ''Followup
                        If Not IsDBNull(r1("VSC_FOLLOWUP")) AndAlso (r1("VSC_FOLLOWUP")) = "Y" Then
                            strLocalInfo = strLocalInfo & "<img src='../Img/followup.png' title='FollowUp'/>"
                        End If

                        If Not IsDBNull(r1("VSC_TELECONSULT")) AndAlso (r1("VSC_TELECONSULT")) = "Y" Then
                            strLocalInfo = strLocalInfo & "<img src='../Img/Tele-medicine.png' title='Teleconsultation'/>"
                        End If

                        ' Same single infection marker as the waiting table, appended after the
                        ' icons in one Info cell.
                        Dim strDivInfFlag As String = ""


                        'Infection Status

                        If Not IsDBNull(r1("InfectStatus")) Then
                            Dim PtIdOn_DataInfect As String = ""
                            If Not IsDBNull(r1("PT_NO")) Then
                                PtIdOn_DataInfect = r1("PT_NO")
                            End If

                            If r1("InfectStatus") = "VL" Then
                                strDivInfFlag = "<div class='InfectionFlag' data-infdisptno='" & HtmlText(PtIdOn_DataInfect) & "' style='display: inline-block;'>" & "<img id='imgalert' class='Vulnerable'  src='../img/Diseases.png' alt='alert img' width='16px' >"
                            End If


                            If r1("InfectStatus") = "CN" Then
                                strDivInfFlag = "<div class='InfectionFlag' data-infdisptno='" & HtmlText(PtIdOn_DataInfect) & "' style='display: inline-block;'>" & "<img id='imgalert' class='Vulnerable Contagious' src='../img/Diseases.png' alt='alert img' width='16px'>"
                            End If

                        End If
                        sb.AppendLine("<td>" & strLocalInfo & strDivInfFlag & "</td>")

                        ' A reopen status of "C" adds a "(C)" marker under the Consulted or
                        ' Completed legend.
                        Dim strRopen As String = ""
                        If (r1("vsc_reopenstatus")) = "C" Then
                            strRopen = "<div class='VisitReopen' style='width: 86px;'>(C)</div>"
                        End If

                        ' Only C and O can occur after the filter above. The Case Else gives an
                        ' empty cell if the data ever differs.
                        Select Case r1("VSC_STATUS")
                            Case "C"
                                sb.AppendLine("<td><div class='Consulted RowLegend'>Consulted</div>" & strRopen & "</td>")
                            Case "O"
                                sb.AppendLine("<td><div class='Completed RowLegend'>Completed</div>" & strRopen & "</td>")

                            Case Else
                                sb.AppendLine("<td></td>")
                        End Select


                        ' Hidden inputs mirror the waiting table's, with the same date formats
                        ' taken from VSD_DATE.
                        sb.AppendLine("<input type='hidden' id='hiddata_visitno'  value='" & HtmlText(r1("vsc_slno")) & "' />")
                        sb.AppendLine("<input type='hidden' id='hiddata_visitTime' value='" & genFun.GetDateString(r1("VSD_DATE"), "hh:mm:ss tt") & "' />")
                        sb.AppendLine("<input type='hidden' id='hiddata_ptno' value='" & HtmlText(r1("PT_NO")) & "' />")
                        sb.AppendLine("<input type='hidden' id='hiddata_docode' value='" & HtmlText(r1("do_Code")) & "' /><input type='hidden' value='" & genFun.GetDateString(r1("VSD_DATE"), "dd/MM/yyyy") & "' runat='server' id='hiddata_visitdate' />")
                        sb.AppendLine("<input type='hidden' id='hiddata_visitstatus' value='" & HtmlText(r1("VSC_STATUS")) & "' /></td>")

                        ' Data attributes rebuilt for the trailing cells. A null visit date gives
                        ' an empty data-visitdate here, where the waiting table omits the
                        ' attribute.
                        strLocalInfo = "data-visitno='" & HtmlText(r1("vsc_slno")) & "' "

                        strLocalInfo = strLocalInfo & "data-ptno='" & HtmlText(r1("PT_NO")) & "' "

                        strLocalInfo = strLocalInfo & "data-docode='" & HtmlText(r1("do_Code")) & "'"

                        If Not IsDBNull(r1("VSD_DATE")) Then
                            strLocalInfo = strLocalInfo & "data-visitdate='" & genFun.GetDateString(r1("VSD_DATE"), "dd/MM/yyyy") & "' "
                        Else
                            strLocalInfo = strLocalInfo & "data-visitdate='" & "" & "' "
                        End If

                        If Not IsDBNull(r1("VSC_STATUS")) Then
                            strLocalInfo = strLocalInfo & "data-visitstatus='" & HtmlText(r1("VSC_STATUS")) & "'"
                        End If

                        ' Same triage logic as the waiting table: configured colour when the
                        ' triage master has rows, fixed classes otherwise, with the shared colour
                        ' table reset first.
                        If PageCode = "ERLIST" Then
                            Dim TriageVal As String
                            Triage_dt_Color.Clear()
                            Triage_dt_Color.Reset()

                            TriageVal = IIf(IsDBNull(r1("VSC_TRIAGE")), "", r1("VSC_TRIAGE"))
                            If dtColor.Select("TSC_DEFAULT='" & TriageVal & "'", "").Length > 0 Then
                                Triage_dt_Color = dtColor.Select("TSC_DEFAULT='" & TriageVal & "'", "").CopyToDataTable()
                            End If


                            If dtTriageCat.Rows.Count > 0 Then

                                If Triage_dt_Color.Rows.Count > 0 And TriageVal <> "" Then
                                    sb.AppendLine("<td><div id='divTriage' class='RowLegend'" & strLocalInfo & "style='background-color:" & HtmlText(Triage_dt_Color.Rows(0).Item(0)) & ";Width:21px;Height:10px;'>" & "</div>" & " </td>")
                                Else
                                    sb.AppendLine("<td></td>")
                                End If


                            Else

                                Select Case IIf(IsDBNull(r1("VSC_TRIAGE")), "", r1("VSC_TRIAGE"))
                                    Case "I"
                                        sb.AppendLine("<td><div id='divTriage' class='TriageI RowLegend'" & strLocalInfo & "></div> </td>")
                                    Case "O"
                                        sb.AppendLine("<td><div id='divTriage' class='TriageO RowLegend'" & strLocalInfo & "></div> </td>")
                                    Case "W"
                                        sb.AppendLine("<td><div id='divTriage' class='TriageW RowLegend'" & strLocalInfo & "></div> </td>")
                                    Case "D"
                                        sb.AppendLine("<td><div id='divTriage' class='TriageD RowLegend'" & strLocalInfo & "></div> </td>")
                                    Case "E"
                                        sb.AppendLine("<td><div id='divTriage' class='TriageE RowLegend'" & strLocalInfo & "></div> </td>")
                                    Case Else
                                        sb.AppendLine("<td></td>")
                                End Select
                            End If
                            sb.AppendLine("<td class='ExtAdmin' style=''><div id='OutPatient' style='width:20px;' class='OpReferr RowLegend' " & strLocalInfo & ">OM</div> </td>")

                        ElseIf PageCode = "OBLIST" Then
                            ' Observation rows again show room and bed, with a hidden bed input
                            ' and a hidden image carrying the data attributes.
                            sb.AppendLine("<td>" & HtmlText(r1("Room")) & "</td>")
                            sb.AppendLine("<td>" & HtmlText(r1("BedDesc")) & "")
                            sb.AppendLine("<input type='hidden' id='hiddata_Bed' runat='server' value='" & HtmlText(r1("BedDesc")) & "' />")
                            sb.AppendLine("<img src='' class='OpReferr' " & strLocalInfo & " style='display:none;'></td>")
                        ElseIf PageCode = "" Then
                            sb.AppendLine("<td><img src='../Img/ico-search2.png' class='PLink' " & strLocalInfo & " title='View Patient Record' style='display:none;'></td>")
                        End If
                        strLocalInfo = ""
                        sb.AppendLine("</tr>")

                    Next
                    ' An empty consulted list gets a single centred message row whose text and
                    ' span depend on the page code.
                    If cnt = 0 Then
                        sb.AppendLine("<tr>")
                        If PageCode = "OBLIST" Then
                            sb.AppendLine("<td colspan='14' style='text-align:center'>No patients consulted yet from observation !</td>")
                        ElseIf PageCode = "ERLIST" Then
                            sb.AppendLine("<td colspan='16' style='text-align:center'>No patients consulted yet for today !</td>")
                        Else
                            sb.AppendLine("<td colspan='14' style='text-align:center'>No patients consulted yet for today !</td>")
                        End If
                        sb.AppendLine("</tr>")
                    End If
                    sb.AppendLine("        </tbody></table>")
                    sb.AppendLine("    </div>")


                    ' Closes the outer dashboard div opened before the waiting table.
                    sb.AppendLine(" </div>")
            End Select


            Dim strRefSts = ""


            ' The summary panel is built for every Screen value. Its counts are taken from the
            ' whole fetched table, not from the two filtered lists.
            sb.AppendLine("         <div id='DivRightSummary' class='LGShadow'>                  ")

            sb.AppendLine("         <div id='DivSummaryCap'><img id='imgSummExpand' src='../img/Hide.png' alt='' style='top: 200px;position: absolute;left: -3px;'/></div>     ")
            sb.AppendLine(" " & vbTab & "<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
            sb.AppendLine("      <!-- Summary Values and Notes -->                               ")
            sb.AppendLine("     <div class='SummaryMain'>                                        ")

            ' For the observation list the counts are observation "Y", observation "D", and all
            ' rows. With five rows of which three are "Y" and one is "D", the panel shows 3, 1 and
            ' 5.
            If PageCode = "OBLIST" Then
                SumReg = RegTable.Select("VSC_OBSERVATION in ('Y')").Count
                sb.AppendLine("     <div class='SummaryMain  '>                                        ")
                sb.AppendLine("     " & vbTab & "<div class='SummaryCount smryGrp OBPnts'>" & SumReg & "</div>")
                sb.AppendLine("         <div class='SummaryNote smryGrp OBPnts'>Observation Patients</div>              ")
                sb.AppendLine("     </div>")

                SumReg = RegTable.Select("VSC_OBSERVATION in ('D')").Count
                sb.AppendLine("     <div class='SummaryMain '>                                        ")
                sb.AppendLine("     " & vbTab & "<div class='SummaryCount smryGrp DisPnts'>" & SumReg & "</div>")
                sb.AppendLine("         <div class='SummaryNote smryGrp DisPnts'>Discharged Patients</div>           ")
                sb.AppendLine("     </div> ")

                SumReg = RegTable.Select().Count
                sb.AppendLine("     <div class='SummaryMain' id='TotalP'>                                        ")
                sb.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & SumReg & "</div>")
                sb.AppendLine("         <div class='SummaryNote'><b class='DocName'>Total Patients</b></div>  ")
                sb.AppendLine("     </div>")

            Else
                ' Waiting counts only statuses V, A, P and B, so it can differ from the number of
                ' rows in the waiting table, which also takes S, R, Q and ready results. For
                ' statuses V, S, C and R, this count is 1, the consulted count is 2, and the total
                ' is 4.
                SumReg = RegTable.Select("VSC_STATUS in ('V','A','P','B')").Count
                sb.AppendLine("     <div class='SummaryMain '>                                        ")
                sb.AppendLine("     " & vbTab & "<div class='SummaryCount smryGrp PendingPnts'>" & SumReg & "</div>")
                sb.AppendLine("         <div class='SummaryNote smryGrp PendingPnts'>Waiting Out-Patients</div>           ")
                sb.AppendLine("     </div> ")

                SumReg = RegTable.Select("VSC_STATUS in ('S','C','O')").Count
                sb.AppendLine("     <div class='SummaryMain  '>                                        ")
                sb.AppendLine("     " & vbTab & "<div class='SummaryCount smryGrp VistedPnts'>" & SumReg & "</div>")
                sb.AppendLine("         <div class='SummaryNote smryGrp VistedPnts'>Consulted Out-Patients</div>              ")
                sb.AppendLine("     </div>")

                ' New patients are rows whose VSC_FIRST is not "R". This mirrors the rule that
                ' adds the NewPnt class to the patient ID.
                SumReg = RegTable.Select("VSC_FIRST not in ('R')").Count
                sb.AppendLine("     <div class='SummaryMain  '>                                        ")
                sb.AppendLine("     " & vbTab & "<div class='SummaryCount smryGrp NewPnts'>" & SumReg & "</div> ")
                sb.AppendLine("         <div class='SummaryNote smryGrp NewPnts'>New Patients</div>                  ")
                sb.AppendLine("     </div>")

                ' Select() with no filter returns every row, so this total is the full fetched row
                ' count.
                SumReg = RegTable.Select().Count
                sb.AppendLine("     <div class='SummaryMain' id='TotalP'>                                        ")
                sb.AppendLine("     " & vbTab & "<div class='SummaryCount'>" & SumReg & "</div>")
                sb.AppendLine("         <div class='SummaryNote'><b class='DocName'>Total Out-Patients</b></div>  ")
                sb.AppendLine("     </div>")

            End If


            ' Closes the summary panel. The whole fragment is written in one piece only after
            ' every section is built.
            sb.AppendLine(" </div> ")
            Response.Write(sb.ToString())

        Catch ex As Exception
            ' On any failure the method name, message and raw request URL are logged. Because the
            ' write is the last step of the Try block, a failure before it sends none of the
            ' fragment.
            genFun.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

End Class
