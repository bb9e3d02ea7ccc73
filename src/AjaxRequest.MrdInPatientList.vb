' Builds the HTML table of a doctor's in-patients and writes it directly to the response of an
' AJAX page request. MRD_GetIp_List loads hospital settings and fetches the in-patient rows up to
' the end of today. It then walks each row once, emitting cells for identity, age, bed, diagnosis,
' flag icons, doctor, status and rounds, plus a hidden cell whose data-* attributes carry the
' row's keys for client script. Hospital settings decide the optional nursing-station column and
' the age format, so they are loaded before any markup is built. Errors are logged and not
' rethrown.
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Data
Imports System.Drawing
Imports System.Text

Imports System.IO
Imports SautinSoft.RtfToHtml
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Math
Imports Cylaza.Mediware.CAS.Core.Enums
Imports System.Reflection
Imports System.Web.SessionState

Partial Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "In-Patients"

    ''' <summary>
    ''' The in-patient query uses the DoCode argument, while doctor settings are read using the
    ''' session's DoCode value. The markup is built in a StringBuilder and written only at the end.
    ''' </summary>
    Private Sub MRD_GetIp_List(ByVal DoCode As String, Optional ByVal SFilter As String = "")
        Dim oGeneralFunction As New GenFunction()
        Dim oInPatientBLL As New InPatientBLL
        Dim ohosdto As HospitalSettingsDto
        Dim oInpatientdt, oTblInPatient As New DataTable
        Dim oAppointmentBLL As New AppointmentBLL
        Dim oSettingsBll As SettingsBLL
        Dim HtmlContent As New System.Text.StringBuilder
        Dim PT_TYPE As String = ""
        Dim PT_TYPES As String = ""
        Dim PtCount As Integer = 0
        oSettingsBll = New SettingsBLL()
        Dim odocdto As DoctorSettingsDto
        ohosdto = New HospitalSettingsDto()
        Dim oreferencebll As New ReferenceBLL
        Dim oInvestigationBll As New InvestigationBLL
        odocdto = New DoctorSettingsDto
        Dim odocbll As New DoctorBLL
        Dim oPhysiobll As New PhysiotherapyBLL
        Try
            odocdto = oSettingsBll.GetDoctorSettings(Session("DoCode"))

            ' Formatting with the invariant culture keeps "/" as the separator whatever the server
            ' culture is. ConvertToDate parses the string with the same pattern, so cutOffDate is
            ' the last second of today.
            Dim inputDateStr As String = [DateTime].Today.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) + " 23:59:59"
            Dim cutOffDate As DateTime
            oGeneralFunction.ConvertToDate(inputDateStr, cutOffDate, "dd/MM/yyyy HH:mm:ss")

            ohosdto = oSettingsBll.GetHospitalSettings

            ' The discharge-hours value comes from hospital settings, so GetHospitalSettings must
            ' run before this call.
            oTblInPatient = oInPatientBLL.GetEMRInPatientList(DoCode, cutOffDate, "", "REF", ohosdto.DichargeHours, "")

            HtmlContent.AppendLine("<div id='DivDashBoardIP' style='width: 99%; ' class='LGShadow'>")
            HtmlContent.AppendLine("   <h1>In-Patients </h1>")
            HtmlContent.AppendLine("   	<div id='DivInPatListPending' style='width: auto;'>")
            HtmlContent.AppendLine("    <table width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblIpList'>")
            HtmlContent.AppendLine("    <thead>")
            HtmlContent.AppendLine("      <tr>")
            HtmlContent.AppendLine("        <th align='center'>Sl#</th>")
            HtmlContent.AppendLine("        <th style='text-align: left;'>Patient ID</th>")
            HtmlContent.AppendLine("        <th style='text-align: left;'>Patient Name </th>")
            HtmlContent.AppendLine("        <th style='text-align: left;'>Age/Gender</th>")
            ' The row loop applies the same ShowNSIplist test when it writes the nursing-station
            ' cell, which keeps header and body column counts aligned.
            If ohosdto.ShowNSIplist = "Y" Then
                HtmlContent.AppendLine("        <th style='text-align: left;'>Nursing Station</th>")
            End If
            HtmlContent.AppendLine("        <th style='text-align: left;'>Bed</th>")
            HtmlContent.AppendLine("        <th style='text-align: left;'>Diagnosis</th>")
            HtmlContent.AppendLine("        <th style='text-align: left;'>Nationality</th>")

            HtmlContent.AppendLine("        <th>Info</th>")
            HtmlContent.AppendLine("        <th style='text-align: left;'>Doctor</th>")
            HtmlContent.AppendLine("        <th style='text-align: left;'>Status</th>")
            ' This blank header sits over the rounds-count cell, and the hidden header after it
            ' sits over the hidden link cell.
            HtmlContent.AppendLine("        <th>&nbsp;</th>")
            HtmlContent.AppendLine("        <th style='display:none;'>&nbsp;</th>")
            HtmlContent.AppendLine("      </tr>")
            HtmlContent.AppendLine("     </thead>")
            HtmlContent.AppendLine("    </div>")
            HtmlContent.AppendLine(" </div>")
            HtmlContent.AppendLine("     <tbody>")
            ' PtCount is the 1-based serial shown in the first column and the suffix of each
            ' tdindxid_ id. It stays zero when no rows come back, which triggers the empty-list
            ' row.
            PtCount = 0
            For Each oItem As DataRow In oTblInPatient.Rows
                Dim IsChecked As Boolean = False
                Dim PT_Alert As String = ""
                PtCount = PtCount + 1
                HtmlContent.AppendLine("<tr>")

                HtmlContent.AppendLine("<td  id='tdindxid_" & PtCount & "'>" & PtCount & "</td>")
                ' Database values go through HtmlText before they are placed into markup or
                ' attribute values.
                HtmlContent.AppendLine("<td>" & HtmlText(oItem("PT_NO")) & "</td>")

                HtmlContent.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis; max-width:190px;' class='PInfoTd' valign='middle'>")

                ' A null photo shows a placeholder image. Otherwise the URL is WebImagePath
                ' followed by /PatientPhoto/ and the stored file name.
                If IsDBNull(oItem("PATIENTPHOTO")) Then
                    HtmlContent.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                Else
                    HtmlContent.AppendLine("<img src='" + ohosdto.WebImagePath + "/PatientPhoto/" & HtmlText(oItem("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                End If

                ' Dots are stripped from the salutation alias and one ". " is appended, so an
                ' alias of "Mr." or "Mr" both give "Mr. " before the name.
                HtmlContent.AppendLine(HtmlText(oItem("sac_alias").ToString.Replace(".", "")) + ". " & HtmlText(oItem("PTNAME")) & "</td>")
                ' PT_TYPE is declared outside the loop, so it is reset here. Without the reset,
                ' icons from earlier patients would accumulate on later rows.
                PT_TYPE = ""
                If Not IsDBNull(oItem("pttype")) Then
                    If oItem("pttype") = "VI" Then
                        PT_TYPE = PT_TYPE + "<img src='../Img/vip.png' title='VIP patient'/>"
                    ElseIf oItem("pttype") = "VV" Then
                        PT_TYPE = PT_TYPE + "<img src='../Img/vvip.png' title='VVIP patient'/>"
                    End If
                End If
                ' Insurance takes priority over a scheme. A row with both INS_SLNO and SC_CODE
                ' shows only the insured icon, and the data attributes below follow the same
                ' priority.
                If Not IsDBNull(oItem("INS_SLNO")) Then
                    PT_TYPE = PT_TYPE + "<img src='../Img/umbrella.png' title='Insured'/>"
                ElseIf Not IsDBNull(oItem("SC_CODE")) Then
                    PT_TYPE = PT_TYPE + "<img src='../Img/scheme.png' title='Scheme'>"
                End If
                If Not IsDBNull(oItem("OprStatus")) Then
                    ' The status is trimmed before the exact comparisons. Any value other than
                    ' PREOP or POSTOP adds no badge.
                    If oItem("OprStatus").ToString.Trim = "PREOP" Then
                        PT_TYPE = PT_TYPE + "<span class='ClsPreop' title='Pre-OP'>PR</span>"
                    End If
                    If oItem("OprStatus").ToString.Trim = "POSTOP" Then
                        PT_TYPE = PT_TYPE + "<span class='ClsPostop' title='Post-OP'>PO</span>"
                    End If
                End If
                PT_TYPES = PT_TYPE
                Dim Age As String = ""
                ' When HideDrHomePageData is "Y", only the largest non-zero unit is shown: 2 years
                ' 3 months 10 days gives "2Y ", and 0 years 3 months gives "3M ". Otherwise every
                ' non-zero unit is shown, as "2Y 3M 10D". Null or zero units are skipped, so
                ' all-zero ages leave the cell as " / " plus the gender.
                If ohosdto.HideDrHomePageData = "Y" Then
                    If Not IsDBNull(oItem("PTN_YEARAGE")) AndAlso oItem("PTN_YEARAGE") > 0 Then
                        Age = "<span style='color:orangered;'>" & oItem("PTN_YEARAGE") & "</span>" & "Y "
                    End If
                    If Age = "" AndAlso Not IsDBNull(oItem("PTN_MONTHAGE")) AndAlso oItem("PTN_MONTHAGE") > 0 Then
                        Age = Age + "<span style='color:orangered;'>" & oItem("PTN_MONTHAGE") & "</span>" & "M "
                    End If
                    If Age = "" AndAlso Not IsDBNull(oItem("PTN_DAYAGE")) AndAlso oItem("PTN_DAYAGE") > 0 Then
                        Age = Age + "<span style='color:orangered;'>" & oItem("PTN_DAYAGE") & "</span>" & "D"
                    End If
                Else
                    If Not IsDBNull(oItem("PTN_YEARAGE")) AndAlso oItem("PTN_YEARAGE") > 0 Then
                        Age = "<span style='color:orangered;'>" & oItem("PTN_YEARAGE") & "</span>" & "Y "
                    End If
                    If Not IsDBNull(oItem("PTN_MONTHAGE")) AndAlso oItem("PTN_MONTHAGE") > 0 Then
                        Age = Age + "<span style='color:orangered;'>" & oItem("PTN_MONTHAGE") & "</span>" & "M "
                    End If
                    If Not IsDBNull(oItem("PTN_DAYAGE")) AndAlso oItem("PTN_DAYAGE") > 0 Then
                        Age = Age + "<span style='color:orangered;'>" & oItem("PTN_DAYAGE") & "</span>" & "D"
                    End If
                End If

                HtmlContent.AppendLine("<td>" + Age + " / " + GetGender(oItem("PTC_SEX")) + "</td>")

                If ohosdto.ShowNSIplist = "Y" Then
                    ' ToString turns a null station into an empty string before StrConv applies
                    ' proper case.
                    HtmlContent.AppendLine("<td>" + HtmlText(StrConv(oItem("Nurstation").ToString(), VbStrConv.ProperCase)) + "</td>")
                End If
                HtmlContent.AppendLine("<td>" & HtmlText(oItem("BDC_NO")) & "</td>")
                ' DIAGNOSIS and OTHDIAGNOSIS are joined with a space; when only OTHDIAGNOSIS is
                ' present, the text starts with a space. The same text fills both the title
                ' tooltip and the cell.
                PT_Alert = ""
                If Not IsDBNull(oItem("DIAGNOSIS")) Then
                    PT_Alert = oItem("DIAGNOSIS")
                End If
                If Not IsDBNull(oItem("OTHDIAGNOSIS")) Then
                    PT_Alert = PT_Alert & " " & oItem("OTHDIAGNOSIS")
                End If
                HtmlContent.AppendLine("<td class='tdIpDiagnosis' title='" + HtmlText(PT_Alert) + "'>" + HtmlText(PT_Alert) + "</td>")

                If Not IsDBNull(oItem("PTC_NATIONALITY")) Then
                    HtmlContent.AppendLine("<td>" & HtmlText(oItem("PTC_NATIONALITY")) & "</td>")
                Else
                    HtmlContent.AppendLine("<td></td>")
                End If
                ' PT_Alert is reused here to collect the hidden cell's data attributes. Visit,
                ' patient and doctor keys are always written. Only one of InsSlno or ScCode is
                ' written. Admitdate, CvSlno and TrSlno are written as empty strings when null, so
                ' client script always finds them.
                PT_Alert = "data-visitno='" & HtmlText(oItem("IP_NO")) & "' "
                PT_Alert = PT_Alert + "data-ptno='" & HtmlText(oItem("PT_NO")) & "' "
                PT_Alert = PT_Alert + "data-docode='" & HtmlText(oItem("DoCode")) & "' "
                If Not IsDBNull(oItem("INS_SLNO")) Then
                    PT_Alert = PT_Alert + "data-InsSlno='" & HtmlText(oItem("INS_SLNO")) & "' "
                ElseIf Not IsDBNull(oItem("SC_CODE")) Then
                    PT_Alert = PT_Alert + "data-ScCode='" & HtmlText(oItem("SC_CODE")) & "' "
                End If
                If Not IsDBNull(oItem("IPD_DATE")) Then
                    PT_Alert = PT_Alert + "data-Admitdate='" + oGeneralFunction.GetDateString(oItem("IPD_DATE"), "dd/MM/yyyy") + "' "
                Else
                    PT_Alert = PT_Alert + "data-Admitdate='' "
                End If

                If Not IsDBNull(oItem("CV_SLNO")) Then
                    PT_Alert = PT_Alert + "data-CvSlno='" & HtmlText(oItem("CV_SLNO")) & "' "
                Else
                    PT_Alert = PT_Alert + "data-CvSlno='' "
                End If

                If Not IsDBNull(oItem("TR_SLNO")) Then
                    PT_Alert = PT_Alert + "data-TrSlno='" & HtmlText(oItem("TR_SLNO")) & "' "
                Else
                    PT_Alert = PT_Alert + "data-TrSlno='' "
                End If

                ' A null InfectStatus shows a neutral placeholder. VL gets the Vulnerable class,
                ' and CN adds Contagious. Any other non-null value leaves HaveImage empty, so no
                ' image appears.
                Dim HaveImage As String = ""
                If Not IsDBNull(oItem("InfectStatus")) Then
                    Dim infpatientno As String = ""
                    If Not IsDBNull(oItem("PT_NO")) Then
                        infpatientno = HtmlText(oItem("PT_NO"))
                    End If
                    If oItem("InfectStatus") = "VL" Then
                        HaveImage = "<img  data-infdisptno='" + infpatientno + "' id='imgalert' class='Vulnerable InfectionFlag'  src='../img/Diseases.png' alt='alert img' width='16px' >"
                    End If
                    If oItem("InfectStatus") = "CN" Then
                        HaveImage = "<img  data-infdisptno='" + infpatientno + "' id='imgalert' class='InfectionFlag Vulnerable Contagious' src='../img/Diseases.png' alt='alert img' width='16px'>"
                    End If
                Else
                    HaveImage = HaveImage & "<img src='../Img/NoImage16.png'/>"
                End If

                ' The Info cell combines the type, insurance and operation badges with the
                ' infection icon.
                HtmlContent.AppendLine("<td>" + PT_TYPES + HaveImage + "</td>")

                If Not IsDBNull(oItem("Doc_Name")) Then
                    HtmlContent.AppendLine("<td>" + "Dr. " + HtmlText(StrConv(oItem("Doc_Name"), VbStrConv.ProperCase)) + "</td>")
                Else
                    HtmlContent.AppendLine("<td>" + "</td>")
                End If

                ' Status precedence is Transferred, then Reference or Completed, then Discharged,
                ' then Admitted. For example, a row with both TR_SLNO and CV_SLNO shows
                ' Transferred. Completed needs CV_SLNO together with cvc_close equal to "Y".
                If Not IsDBNull(oItem("TR_SLNO")) Then
                    HtmlContent.AppendLine("<td>" + "<div class='RowLegend divPatTransfered' style='background-color: RGB(255, 228, 225);' >Transferred</Div>" + "</td>")
                ElseIf Not IsDBNull(oItem("CV_SLNO")) Then
                    If oItem("cvc_close") = "Y" Then
                        HtmlContent.AppendLine("<td>" + "<div class='RowLegend divPatClosed' style='background-color: RGB(223, 255, 223);' >Completed</Div>" + "</td>")
                    Else
                        HtmlContent.AppendLine("<td>" + "<div class='RowLegend divPatRefered' style='background-color: RGB(223, 255, 223);' >Reference</Div>" + "</td>")
                    End If

                ElseIf Not IsDBNull(oItem("ipc_status")) Then
                    HtmlContent.AppendLine("<td>" + "<div class='divPatDischarged'>Discharged</Div>" + "</td>")
                Else
                    HtmlContent.AppendLine("<td>" + "<div class='divPatAdmitted'>Admitted</Div>" + "</td>")
                End If

                ' A positive RoundsCnt is shown in parentheses, for example 3 becomes "(3)"; zero
                ' leaves the cell empty.
                If oItem("RoundsCnt") > 0 Then
                    HtmlContent.AppendLine("<td title='Todays Rounds'>(" & oItem("RoundsCnt") & ")</td>")
                Else
                    HtmlContent.AppendLine("<td></td>")
                End If

                ' The hidden cell holds the search icon with all the collected data attributes.
                ' PT_Alert is then cleared before the next row.
                HtmlContent.AppendLine("<td style='display:none;'><img src='../Img/ico-search2.png' class='PLink' " + PT_Alert + " title='View Patient Record'></td>")
                PT_Alert = ""
                HtmlContent.AppendLine("</tr>")
            Next
            HtmlContent.AppendLine("        </tbody>")
            If PtCount = 0 Then
                HtmlContent.AppendLine("<tr>")
                ' The span of 13 matches the header's column count when the nursing-station column
                ' is shown; without that column the header has 12.
                HtmlContent.AppendLine("<td colspan='13' style='text-align:center'>No Admission Found</td>")
                HtmlContent.AppendLine("</tr>")
            End If
            HtmlContent.AppendLine("</table>")
            HtmlContent.AppendLine(" </div> ")

            ' The whole table is written in one call, so an exception earlier in the method writes
            ' no partial markup.
            Response.Write(HtmlContent.ToString)
        Catch ex As Exception
            ' The log entry records the method name (found by reflection), the exception message
            ' and the raw request URL. Because the exception is not rethrown, the request finishes
            ' without this method's HTML.
            oGeneralFunction.AddToLogFile("Method : " + MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region
End Class
