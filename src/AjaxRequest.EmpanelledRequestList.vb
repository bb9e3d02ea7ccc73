' Builds the HTML for a doctor's external-admission dashboard and writes it straight to the page
' response. Two date strings are turned into a range, and that range and the doctor code feed two
' OutPatientBLL queries: one for pending external admission requests and one for external
' admissions. Hospital settings supply the base path for patient photos. For the "EMPL" screen the
' code emits two tables. Each row holds inputs, buttons and data- attributes that client-side
' script reads by class and id. The markup is collected in one StringBuilder and written only at
' the end. Any exception is logged and swallowed.
Imports Cylaza.Core
Imports Cylaza.BusinessLogic
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports System.Web.Script.Services
Imports System.Web.Services
Imports System.Web.Services.WebService
Imports System.Web.UI.WebControls.WebControl
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.UI
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.ServiceAdapter
Imports System.Reflection
Imports System.Reflection.MethodBase
Imports System.Web
Imports SautinSoft.RtfToHtml
Imports System.IO
Imports System.Text
Imports System.Web.UI.WebControls

Partial Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "EMR"


    ''' <summary>
    ''' DoCode goes to both list queries, and Screen picks the layout. FromDate and ToDate are
    ''' dd/MM/yyyy text, and ToDate may be left out.
    ''' </summary>
    Private Sub EMR_GetEmpanelledRequestList(ByVal DoCode As String, ByVal Screen As String, ByVal FromDate As String, Optional ByVal ToDate As String = "")
        Dim fromDateTime As DateTime
        Dim toDateTime As DateTime
        Dim gendat As New GenFunction
        Dim hsp As DataTable
        Dim dtblMaster As DataTable
        Dim dtblAdmitMaster As DataTable
        Dim Dtbl As DataTable
        Dim appbll As New AppointmentBLL
        Dim objDoctorBLL As DoctorBLL
        Dim insuranceflag As String
        Dim index As Integer = 0
        Dim sbHTML As New StringBuilder
        Dim hsbll As New SettingsBLL
        Dim objSetHospital As HospitalSettingsDto = New HospitalSettingsDto()
        Dim objReferenceBLL As ReferenceBLL
        Dim objInvestigationBLL As InvestigationBLL
        Dim outbll As OutPatientBLL = New OutPatientBLL
        objReferenceBLL = New ReferenceBLL
        objInvestigationBLL = New InvestigationBLL
        objDoctorBLL = New DoctorBLL
        hsp = New DataTable
        dtblMaster = New DataTable()
        Dtbl = New DataTable
        Try
            ' An empty or unparsable FromDate falls back to today. The code relies on
            ' ConvertToDate filling fromDateTime when it returns True.
            If FromDate = "" Then
                fromDateTime = DateTime.Today()
            Else
                If gendat.ConvertToDate(FromDate, fromDateTime, "dd/MM/yyyy") = False Then
                    fromDateTime = DateTime.Today()
                End If
            End If
            ' ToDate defaults to the resolved from-date, so a call with only FromDate covers that
            ' single day. A bad ToDate also collapses the range to one day rather than reaching
            ' back to today.
            If ToDate = "" Then
                toDateTime = fromDateTime
            Else
                If gendat.ConvertToDate(ToDate, toDateTime, "dd/MM/yyyy") = False Then
                    toDateTime = fromDateTime
                End If
            End If

            ' Both queries use the same range, which is widened by nothing here. The admitted list
            ' is filtered further to today's entries when its rows are rendered.
            dtblMaster = outbll.GetEmpanelledRequestList(DoCode, fromDateTime, toDateTime, "", "")
            dtblAdmitMaster = outbll.GetEmpanelledAdmitList(DoCode, fromDateTime, toDateTime, "", "")
            ' Only WebImagePath is read from these settings. It is the prefix for the photo URLs
            ' in both tables.
            objSetHospital = hsbll.GetHospitalSettings()


            ' Only "EMPL" produces tables. Any other value leaves just the closing div that is
            ' appended after the Select.
            Select Case Screen


                Case "EMPL"
                    ' This outer container is closed after the Select block, once both sections
                    ' are written.
                    sbHTML.AppendLine("<div id='DivDashBoardOP' style='width:98%!important' class='LGShadow'>")
                    sbHTML.AppendLine("   <h1>Pending External Admission<img id='btnMaxMinOpPendingList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 5px;margin-right: 3px;' title='Maximize'></h1>")
                    sbHTML.AppendLine("   	<div id='DivOutPatListPending'>")
                    sbHTML.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblEmpanelRequest'>")
                    sbHTML.AppendLine("    <thead>")
                    sbHTML.AppendLine("      <tr>")
                    sbHTML.AppendLine("        <th align='left'>Sl#</th>")
                    sbHTML.AppendLine("        <th style='width:65px' align='left'>Req Date</th>")
                    sbHTML.AppendLine("        <th style='width:80px' align='left'>Patient ID</th>")
                    sbHTML.AppendLine("        <th align='left'>Patient Name</th>")
                    sbHTML.AppendLine("        <th align='left'>Age/Gender</th>")
                    sbHTML.AppendLine("        <th style='text-align: left;'>Info</th>")
                    sbHTML.AppendLine("        <th align='left'>Admission Date</th>")
                    sbHTML.AppendLine("        <th align='left'>Admitted Doctor</th>")
                    sbHTML.AppendLine("        <th align='left'>Department</th>")
                    sbHTML.AppendLine("        <th align='left'>Hospital</th>")
                    sbHTML.AppendLine("        <th>Bed</th>")
                    sbHTML.AppendLine("        <th align='left'>Remarks</th>")
                    sbHTML.AppendLine("        <th align='left'>Admit</th>")
                    sbHTML.AppendLine("        <th align='left'>Close</th>")
                    ' These three hidden headers line the header up with the three extra cells
                    ' each row adds after Close: the infection flag, the hidden inputs and the
                    ' record-link icon.
                    sbHTML.AppendLine("        <th style='display:none;'>&nbsp;</th>")
                    sbHTML.AppendLine("        <th style='display:none;'>&nbsp;</th>")
                    sbHTML.AppendLine("        <th style='display:none;'>&nbsp;</th>")
                    sbHTML.AppendLine("      </tr>")
                    sbHTML.AppendLine("     </thead>")
                    sbHTML.AppendLine("     <tbody>")
                    ' index is both the visible serial number and the suffix that keeps element
                    ' ids unique per row. For example, the third request gets txtAdmitDate3,
                    ' txtDoctorName3 and btnRequestSave3. It is reset before the second table and
                    ' checked afterwards to detect an empty list.
                    index = 0
                    Dim strdate As String = ""
                    Dim sdrowPaddVisit As DataRow
                    For Each sdrowPaddVisit In dtblMaster.Rows
                        index = index + 1
                        sbHTML.AppendLine("<tr>")
                        sbHTML.AppendLine("<td>" & index & "</td>")
                        ' A null request date gives an empty cell instead of a formatted
                        ' dd/MM/yyyy string.
                        If Not IsDBNull(sdrowPaddVisit("VSD_DATE")) Then
                            strdate = gendat.GetDateString(sdrowPaddVisit("VSD_DATE"), "dd/MM/yyyy")
                        Else
                            strdate = ""
                        End If
                        sbHTML.AppendLine("<td>" & strdate & "</td>")
                        ' Text columns go through HtmlText before being placed in cell text or
                        ' quoted attribute values.
                        sbHTML.AppendLine("<td>" & HtmlText(sdrowPaddVisit("PT_NO")) & "</td>")
                        sbHTML.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")
                        If IsDBNull(sdrowPaddVisit("PATIENTPHOTO")) Then
                            sbHTML.AppendLine("<img src='../img/nophoto.png' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                        Else
                            ' The photo URL is the configured image path plus "/PatientPhoto/"
                            ' plus the stored file name. A null column falls back to the
                            ' placeholder image.
                            sbHTML.AppendLine("<img src='" & objSetHospital.WebImagePath & "/PatientPhoto/" & HtmlText(sdrowPaddVisit("PATIENTPHOTO")) & "' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                        End If
                        ' Dots are stripped from the alias and ". " is added back. So "Mr." and
                        ' "Mr" both render as "Mr. Name". A null alias becomes an empty string
                        ' through ToString, leaving ". Name".
                        sbHTML.AppendLine("<span class='spnPatientName'>" & HtmlText(sdrowPaddVisit("sac_alias").ToString.Replace(".", "")) & ". " & HtmlText(sdrowPaddVisit("PATIENTNAME")) & "</span></td>")
                        ' The age text is built from the year, month and day parts, and each is
                        ' shown only when it is non-null and above zero. For example, 2 years, 0
                        ' months and 5 days gives "2Y 5D" (each number in its own span). When
                        ' every part is zero, only " / " and the gender remain.
                        Dim Tage As String
                        Tage = ""
                        If Not IsDBNull(sdrowPaddVisit("PTN_YEARAGE")) Then

                            ' The comparison works on the Object column value through late
                            ' binding, so the column must hold something convertible to a number.
                            If sdrowPaddVisit("PTN_YEARAGE") > 0 Then
                                Tage = "<span style='color:orangered;'>" & sdrowPaddVisit("PTN_YEARAGE") & "</span>" & "Y "
                            End If
                        End If
                        If Not IsDBNull(sdrowPaddVisit("MONTHAGE")) Then
                            If sdrowPaddVisit("MONTHAGE") > 0 Then
                                Tage = Tage & "<span style='color:orangered;'>" & sdrowPaddVisit("MONTHAGE") & "</span>" & "M "

                            End If
                        End If

                        If Not IsDBNull(sdrowPaddVisit("DAYAGE")) Then
                            If sdrowPaddVisit("DAYAGE") > 0 Then

                                Tage = Tage & "<span style='color:orangered;'>" & sdrowPaddVisit("DAYAGE") & "</span>" & "D"

                            End If
                        End If

                        ' PTC_SEX is turned into display text by GetGender, and the result sits
                        ' after the age with a slash separator.
                        sbHTML.AppendLine("<td>" & Tage & " / " & GetGender(sdrowPaddVisit("PTC_SEX")) & "</td>")
                        insuranceflag = ""
                        ' Insured takes precedence over scheme, so at most one of them appears in the
                        ' Info column, followed by the Emergency icon for an emergency request.
                        If Not IsDBNull(sdrowPaddVisit("INS_SLNO")) Then
                            insuranceflag = "<img src='../Img/umbrella.png' title='Insured'/>"
                        ElseIf Not IsDBNull(sdrowPaddVisit("SchemeCode")) Then
                            insuranceflag = "<img src='../Img/scheme.png' title='Scheme'>"
                        End If
                        ' ToString turns a null EMERGENCY into "", so only an exact "Y" adds the
                        ' icon after any insured or scheme icon.
                        If sdrowPaddVisit("EMERGENCY").ToString = "Y" Then
                            insuranceflag = insuranceflag + "<img src='../Img/Emergency.png' title='Emergency'>"
                        End If
                        sbHTML.AppendLine("<td>" & insuranceflag & "</td>")
                        ' The admit-date box is pre-filled with the requested external admission
                        ' time on a 12-hour clock (dd/MM/yyyy hh:mm tt), or left blank when none
                        ' was requested. The Mandatory class marks it for client-side checks.
                        If Not IsDBNull(sdrowPaddVisit("VSD_EXTADMREQDATE")) Then
                            sbHTML.AppendLine("<td><input type='text' id='txtAdmitDate" & index & "' class='Admitdate Mandatory'  name='txtAdmitDate' value='" & gendat.GetDateString(sdrowPaddVisit("VSD_EXTADMREQDATE"), "dd/MM/yyyy hh:mm tt") & "' autocomplete='off'/></td>")
                        Else
                            sbHTML.AppendLine("<td><input type='text' id='txtAdmitDate" & index & "' class='Admitdate Mandatory'  name='txtAdmitDate' value='' autocomplete='off'/></td>")
                        End If
                        ' The doctor name is editable text. The matching doctor code travels
                        ' separately in the hidden hidDoctor input of the same row.
                        sbHTML.AppendLine("<td><input type='text' class='Doctor Mandatory' id='txtDoctorName" & index & "' name='txtDoctorName' value='" & HtmlText(sdrowPaddVisit("DOC_NAME")) & "' autocomplete='off'/></td>")
                        ' Department and hospital are shown read-only through the disabled
                        ' attribute. Browsers leave disabled inputs out of form posts, so their
                        ' values are display only.
                        sbHTML.AppendLine("<td><input type='text' class='Department' id='txtDepartmentName" & index & "' name='txtDepartmentName' value='" & HtmlText(sdrowPaddVisit("DPC_DESC")) & "' autocomplete='off' disabled style='background:none;'/></td>")

                        sbHTML.AppendLine("<td><input type='text' class='Hospital' id='txtHospitalName" & index & "' name='txtHospitalName' value='" & HtmlText(sdrowPaddVisit("RHC_DESC")) & "' autocomplete='off'/ disabled style='background:none;' /></td>")

                        insuranceflag = ""
                        If Not IsDBNull(sdrowPaddVisit("INS_SLNO")) Then
                            insuranceflag = "<img src='../Img/umbrella.png' title='Insured'/>"
                        ElseIf Not IsDBNull(sdrowPaddVisit("SchemeCode")) Then
                            insuranceflag = "<img src='../Img/scheme.png' title='Scheme'>"
                        End If


                        ' Bed number and remarks start empty and are filled in by the user before
                        ' admitting.
                        sbHTML.AppendLine("<td><input type='text' id='txtBedno" & index & "' class='BedNo'  name='txtBedno' style='width:70%' autocomplete='off' /></td>")
                        sbHTML.AppendLine("<td><input type='text' id='txtEmpRemarks" & index & "' class='Remarks' name='txtEmpRemarks' autocomplete='off'/></td>")

                        ' The Admit and Close Request images are found by their RequestSave and
                        ' btnRequestCancel classes. Their indexed ids tie them to the inputs of
                        ' the same row.
                        sbHTML.AppendLine("<td><img id='btnRequestSave" & index & "' alt='' src='../Img/Admit.png' class='RequestSave NewButton'  title='Admit' style='margin-left: 10px;cursor: pointer;margin-right: 18px;margin-top: 0px;padding: 1px;'></td>")
                        sbHTML.AppendLine("<td><img id='imgClear" & index & "' alt='' src='../Img/Clear.png' class='btnRequestCancel NewButton'  title='Close Request' style='padding: 2px;cursor: pointer;margin-top: 0px;padding: 1px;'></td>")
                        ' insuranceflag is reused here to build the data- attributes of the hidden
                        ' PLink image, which carry the visit number, patient number and doctor
                        ' codes for the row's script actions.
                        insuranceflag = "data-visitno='" & HtmlText(sdrowPaddVisit("vsc_slno")) & "' "
                        insuranceflag = insuranceflag & "data-ptno='" & HtmlText(sdrowPaddVisit("PT_NO")) & "' "
                        insuranceflag = insuranceflag & "data-docode='" & HtmlText(sdrowPaddVisit("do_Code")) & "' "
                        insuranceflag = insuranceflag & "data-refdocode='" & HtmlText(sdrowPaddVisit("VSC_EXTREFDOCODE")) & "' "
                        ' The visit date and status attributes are added only when the column is
                        ' non-null, so script must allow them to be missing.
                        If Not IsDBNull(sdrowPaddVisit("VSD_DATE")) Then
                            insuranceflag = insuranceflag & "data-visitdate='" & gendat.GetDateString(sdrowPaddVisit("VSD_DATE"), "dd/MM/yyyy") & "' "
                        End If
                        If Not IsDBNull(sdrowPaddVisit("VSC_STATUS")) Then
                            insuranceflag = insuranceflag & "data-visitstatus='" & HtmlText(sdrowPaddVisit("VSC_STATUS")) & "'"

                        End If

                        ' data-cvslno repeats the visit number only for visits whose vsc_first is
                        ' "R[IP]". Every other visit gets an empty value.
                        If sdrowPaddVisit("vsc_first") = "R[IP]" Then
                            insuranceflag = insuranceflag & "data-cvslno='" & HtmlText(sdrowPaddVisit("vsc_slno")) & "' "
                        Else
                            insuranceflag = insuranceflag & "data-cvslno='' "
                        End If
                        Dim infectionalert As String = ""
                        ' "VL" gives a Vulnerable flag and "CN" gives the same icon with an extra
                        ' Contagious class. Any other value, or null, leaves the cell empty. The
                        ' patient number goes on the wrapper for script lookups.
                        If Not IsDBNull(sdrowPaddVisit("InfectStatus")) Then
                            Dim PtNo = ""
                            If Not IsDBNull(sdrowPaddVisit("PT_NO")) Then
                                PtNo = HtmlText(sdrowPaddVisit("PT_NO"))
                            End If

                            If sdrowPaddVisit("InfectStatus") = "VL" Then
                                infectionalert = "<div class='InfectionFlag' data-infdisptno='" & PtNo & "'><img id='imgalert' class='Vulnerable'  src='../img/Diseases.png' alt='alert img' width='16px' >"
                            End If

                            If sdrowPaddVisit("InfectStatus") = "CN" Then
                                infectionalert = "<div class='InfectionFlag' data-infdisptno='" & PtNo & "'><img id='imgalert' class='Vulnerable Contagious' src='../img/Diseases.png' alt='alert img' width='16px'>"
                            End If

                        End If

                        ' The infection cell stays visible at one pixel wide and is the first of
                        ' the three cells matched by the trailing headers.
                        sbHTML.AppendLine("<td style='width:1px'>" & infectionalert & "</td>")
                        ' This hidden cell holds the external referring doctor code and the raw
                        ' year, month and day age values, so script can read them without parsing
                        ' the rendered "Y M D" text.
                        sbHTML.AppendLine("<td style='width:1px;display:none'><input type='hidden' class='hidDoctor' id='hidDoctor" & index & "' name='hidDoctor" & index & "' value='" & HtmlText(sdrowPaddVisit("VSC_EXTREFDOCODE")) & "'/>")
                        sbHTML.AppendLine("<input type='hidden' class='hidDayage' value='" & sdrowPaddVisit("DAYAGE") & "'  id='hidDayAge' name='hidDayAge'/>")
                        sbHTML.AppendLine("<input type='hidden' class='hidMonthAge' value='" & sdrowPaddVisit("MONTHAGE") & "'  id='hidMonthAge' name='hidMonthAge'/>")
                        sbHTML.AppendLine("<input type='hidden' class='hidYearAge' value='" & sdrowPaddVisit("PTN_YEARAGE") & "'  id='hidYearAge' name='hidYearAge'/></td>")
                        ' The record-link icon is rendered hidden and carries the data- attributes
                        ' gathered above.
                        sbHTML.AppendLine("<td style='display:none'><img src='../Img/ico-search2.png' class='PLink' " + insuranceflag + " title='View Patient Record'></td>")
                        ' Clearing the shared string keeps one row's attributes from leaking into
                        ' the next row's icon text.
                        insuranceflag = ""
                        sbHTML.AppendLine("</tr>")
                    Next
                    ' With no request rows, a single message row spanning 14 columns replaces the
                    ' body.
                    If index = 0 Then
                        sbHTML.AppendLine("<tr>")
                        sbHTML.AppendLine("<td colspan='14' style='text-align:center;'>External Admission Request Not Found!</td>")
                        sbHTML.AppendLine("</tr>")
                    End If

                    sbHTML.AppendLine("        </tbody></table>")
                    sbHTML.AppendLine("    </div>")

                    ' The second section lists external in-patients in its own table. Its ids
                    ' differ from the first table, so the two can be maximised separately.
                    sbHTML.AppendLine("   <h1>External In-Patients<img id='btnMaxMinOpCompletedList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 7px;margin-right: 3px;' title='Maximize'> </h1>")
                    sbHTML.AppendLine("   	<div id='DivOutPatListCompleted'>")
                    sbHTML.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblEmpanelledAdmitlist'>")
                    sbHTML.AppendLine("    <thead>")
                    sbHTML.AppendLine("      <tr>")
                    sbHTML.AppendLine("        <th align='left'>Sl#</th>")
                    sbHTML.AppendLine("        <th align='left'>Admission Date</th>")
                    sbHTML.AppendLine("        <th align='left'>Patient ID</th>")
                    sbHTML.AppendLine("        <th align='left'>Patient Name</th>")
                    sbHTML.AppendLine("        <th align='left'>Age/Gender</th>")
                    sbHTML.AppendLine("        <th align='left'>Bed</th>")
                    sbHTML.AppendLine("        <th align='left'>Nationality</th>")
                    sbHTML.AppendLine("    <th align='left' title='External Doctor'>Ext. Doctor</th>")
                    sbHTML.AppendLine("    <th align='left'>Department</th>")
                    sbHTML.AppendLine("    <th align='left'>Hospital</th>")
                    sbHTML.AppendLine("        <th align='left'>Status</th>")
                    sbHTML.AppendLine("        <th>Cancel</th>")
                    sbHTML.AppendLine("        <th style='display:none' style='width:1px'>&nbsp;</th>")
                    sbHTML.AppendLine("        <th style='display:none'>&nbsp;</th>")
                    sbHTML.AppendLine("      </tr>")
                    sbHTML.AppendLine("     </thead>")
                    sbHTML.AppendLine("     <tbody>")
                    index = 0

                    ' The filter keeps only rows whose EAD_ENTDATE equals today's date, with
                    ' DateTime.Today inserted into the expression as text. The empty sort string
                    ' keeps the order returned by GetEmpanelledAdmitList.
                    For Each sdrow1 As DataRow In dtblAdmitMaster.Select("EAD_ENTDATE = '" & DateTime.Today & "'", "")
                        index = index + 1
                        sbHTML.AppendLine("<tr>")
                        sbHTML.AppendLine("<td>" & index & "</td>")
                        If Not IsDBNull(sdrow1("EAD_ADMDATE")) Then
                            ' Admission time is shown with seconds here, unlike the minute-level
                            ' input in the pending table.
                            sbHTML.AppendLine("<td>" & gendat.GetDateString(sdrow1("EAD_ADMDATE"), "dd/MM/yyyy hh:mm:ss tt") & "</td>")
                        Else
                            sbHTML.AppendLine("<td></td>")
                        End If
                        sbHTML.AppendLine("<td>" & HtmlText(sdrow1("PT_NO")) & "</td>")

                        sbHTML.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")
                        If IsDBNull(sdrow1("PATIENTPHOTO")) Then
                            sbHTML.AppendLine("<img src='../img/nophoto.png' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                        Else
                            sbHTML.AppendLine("<img src='" & objSetHospital.WebImagePath & "/PatientPhoto/" & HtmlText(sdrow1("PATIENTPHOTO")) & "' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                        End If
                        ' The name cell follows the same alias, photo and name rules as the
                        ' pending table.
                        sbHTML.AppendLine("<span class='spnPatientName'>" & HtmlText(sdrow1("sac_alias").ToString.Replace(".", "")) & ". " & HtmlText(sdrow1("PATIENTNAME")) & "</span></td>")
                        Dim Tage As String
                        Tage = ""
                        ' Age parts are assembled by the same skip-null, skip-zero rule as in the
                        ' pending table.
                        If Not IsDBNull(sdrow1("PTN_YEARAGE")) Then

                            If sdrow1("PTN_YEARAGE") > 0 Then
                                Tage = "<span style='color:orangered;'>" & sdrow1("PTN_YEARAGE") & "</span>" & "Y "
                            End If
                        End If
                        If Not IsDBNull(sdrow1("MONTHAGE")) Then
                            If sdrow1("MONTHAGE") > 0 Then
                                Tage = Tage & "<span style='color:orangered;'>" & sdrow1("MONTHAGE") & "</span>" & "M "

                            End If
                        End If

                        If Not IsDBNull(sdrow1("DAYAGE")) Then
                            If sdrow1("DAYAGE") > 0 Then

                                Tage = Tage & "<span style='color:orangered;'>" & sdrow1("DAYAGE") & "</span>" & "D"

                            End If
                        End If
                        sbHTML.AppendLine("<td>" & Tage & " / " & GetGender(sdrow1("PTC_SEX")) & "</td>")
                        sbHTML.AppendLine("<td>" & HtmlText(sdrow1("EAC_BED")) & "</td>")
                        sbHTML.AppendLine("<td>" & HtmlText(sdrow1("Nationality")) & "</td>")
                        sbHTML.AppendLine("<td>" & HtmlText(sdrow1("DOC_NAME")) & "</td>")
                        sbHTML.AppendLine("<td>" & HtmlText(sdrow1("DPC_DESC")) & "</td>")
                        sbHTML.AppendLine("<td>" & HtmlText(sdrow1("RHC_DESC")) & "</td>")
                        ' Status is fixed text, since every row in this table comes from the
                        ' admitted list.
                        sbHTML.AppendLine("<td>Admitted</td>")
                        ' Cancel is offered only while EAD_DISC is null and ED_SLNO is zero. Val
                        ' returns 0 for empty or non-numeric text, so a null ED_SLNO, which
                        ' ToString makes "", also counts as zero.
                        If (IsDBNull(sdrow1("EAD_DISC")) And Val(sdrow1("ED_SLNO").ToString()) = 0) Then
                            sbHTML.AppendLine("<td><img id='btnAdmitCancelled' src='../Img/Clear.png' class='AdmitCancelled NewButton'  title='Cancel Admission' style='padding: 2px;cursor: pointer;margin-top: 0px;padding: 1px;'></td>")
                        Else
                            sbHTML.AppendLine("<td></td>")
                        End If
                        ' The attributes mirror the first table but add data-extslno. data-cvslno
                        ' is always the visit number here, with no vsc_first check.
                        insuranceflag = "data-visitno='" & HtmlText(sdrow1("vsc_slno")) & "' "
                        insuranceflag = insuranceflag & "data-ptno='" & HtmlText(sdrow1("PT_NO")) & "' "
                        insuranceflag = insuranceflag & "data-docode='" & HtmlText(sdrow1("do_Code")) & "' "
                        insuranceflag = insuranceflag & "data-refdocode='" & HtmlText(sdrow1("EAC_REFDOCODE")) & "' "
                        insuranceflag = insuranceflag & "data-extslno='" & HtmlText(sdrow1("EAC_SLNO")) & "' "
                        insuranceflag = insuranceflag & "data-cvslno='" & HtmlText(sdrow1("vsc_slno")) & "' "
                        Dim infectionalert As String = ""
                        ' The infection flag follows the same "VL" and "CN" rule as the pending
                        ' table.
                        If Not IsDBNull(sdrow1("InfectStatus")) Then
                            Dim PtNo = ""
                            If Not IsDBNull(sdrow1("PT_NO")) Then
                                PtNo = HtmlText(sdrow1("PT_NO"))
                            End If

                            If sdrow1("InfectStatus") = "VL" Then
                                infectionalert = "<div class='InfectionFlag' data-infdisptno='" & PtNo & "'><img id='imgalert' class='Vulnerable'  src='../img/Diseases.png' alt='alert img' width='16px' >"
                            End If

                            If sdrow1("InfectStatus") = "CN" Then
                                infectionalert = "<div class='InfectionFlag' data-infdisptno='" & PtNo & "'><img id='imgalert' class='Vulnerable Contagious' src='../img/Diseases.png' alt='alert img' width='16px'>"
                            End If

                        End If

                        sbHTML.AppendLine("<td style='width:1px'>" & infectionalert & "</td>")
                        sbHTML.AppendLine("<td style='display:none'><img src='../Img/ico-search2.png' class='PLink' " + insuranceflag + " title='View Patient Record'></td>")
                        insuranceflag = ""
                        sbHTML.AppendLine("</tr>")
                    Next
                    ' An empty admitted list gets a message row spanning 13 columns.
                    If index = 0 Then
                        sbHTML.AppendLine("<tr>")
                        sbHTML.AppendLine("<td colspan='13' style='text-align:center'>External Admission Not Found!</td>")
                        sbHTML.AppendLine("</tr>")
                    End If
                    sbHTML.AppendLine("        </tbody></table>")
                    sbHTML.AppendLine(" </div> ")
                Case Else
            End Select
            ' This closes the outer dashboard div. It is appended even when Screen is not "EMPL".
            sbHTML.AppendLine(" </div> ")
            ' Markup is written only once, at the end, so an exception part way through the loops
            ' leaves no partial table in the response.
            Response.Write(sbHTML.ToString())
        Catch ex As Exception
            ' The log entry records the method name, the message and the request URL. The
            ' exception is not rethrown, so the caller gets no HTML from this method and no error.
            gendat.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

End Class
