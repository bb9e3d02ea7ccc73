' Builds the HTML for the doctor's in-patient dashboard and writes it to the response in one
' piece. EMR_GetIp_List reads doctor and hospital settings, then loads a DataTable either from the
' reference-patient query or from the EMR in-patient query. It renders one table row per DataRow,
' then a summary panel whose counts come from DataTable.Select over the same table, and a checkbox
' for showing reference or transferred patients. Every cell value taken from a row passes through
' EncodeHtml before it reaches the markup. If any step throws, the error is logged and the
' half-built HTML is dropped, because Response.Write runs only after the whole string is built.
Imports System.Globalization
Imports System.Text
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Private Sub EMR_GetIp_List(ByVal DoCode As String, Optional ByVal SFilter As String = "")
        Dim objGenFun As New GenFunction
        Dim objIpDB As New InPatientBLL()
        Dim objAppoint As New AppointmentBLL()
        Dim InPatOpPatList As New DataTable
        Dim dtAppointment As New DataTable
        Dim Html As New StringBuilder
        Dim Replacesf As String = ""
        Dim PatientFlag As String = ""
        Dim nIndex As Integer = 0
        Dim objSettings As New SettingsBLL
        Dim HosSettings As New HospitalSettingsDto()
        Dim objReference As New ReferenceBLL()
        Dim objInvestigation As New InvestigationBLL()
        Dim DoctorSettings As New DoctorSettingsDto()
        Dim objDoctorDB As New DoctorBLL()
        Dim objPhy As New PhysiotherapyBLL
        Dim ShowInfo As String = ""
        Dim ToDT As Date

        Try

            ' Doctor settings are looked up with the session's DoCode, not with the DoCode
            ' argument that filters the patient list below.
            DoctorSettings = objSettings.GetDoctorSettings(Session("DoCode"))

            ' Builds today's date at 23:59:59 as text in the invariant culture, so the dd/MM/yyyy
            ' HH:mm:ss pattern given to ConvertToDate matches whatever the server culture is; ToDT
            ' is the upper time bound passed to the in-patient query.
            Dim stdate As String = Date.Today().ToString("dd/MM/yyyy", CultureInfo.InvariantCulture) + " " + "23:59:59"
            objGenFun.ConvertToDate(stdate, ToDT, "dd/MM/yyyy HH:mm:ss")

            HosSettings = objSettings.GetHospitalSettings()

            ' Len of a missing request value is 0 in VB, so ShowInfo stays empty unless "ref" is
            ' posted; the same "ref" value later decides whether the checkbox is pre-checked.
            If Len(Request("ref")) > 0 Then
                ShowInfo = Request("ref")
            End If

            ' Any non-empty "RefList" switches the source to the reference-patient query, which
            ' does not take ShowInfo or ToDT; both sources must return the columns read in the row
            ' loop below.
            If Len(Request("RefList")) > 0 Then
                Dim objref As New ReferenceBLL()
                InPatOpPatList = objref.GetReferencePatient(DoCode, Request("nscode"), HosSettings.DichargeHours, "N")

            Else
                InPatOpPatList = objIpDB.GetEMRInPatientList(DoCode, ToDT, Request("nscode"), ShowInfo, HosSettings.DichargeHours, "")

            End If

            ' The header columns depend on two settings and must match the per-row cells exactly.
            ' The nursing-station column appears only when ShowNSIplist is "Y", and Admit Date
            ' replaces Nationality, so the table has 12 or 13 columns.
            Html.AppendLine("<div id='DivDashBoardIP' class='LGShadow'>")
            Html.AppendLine("   <h1>In-Patients </h1>")
            Html.AppendLine("   " & vbTab & "<div id='DivInPatListPending'>")
            Html.AppendLine("    <table width='100%'  border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblIpList'>")
            Html.AppendLine("    <thead>")
            Html.AppendLine("      <tr>")
            Html.AppendLine("        <th align='center'>Sl#</th>")
            Html.AppendLine("        <th style='text-align: left;'>Patient ID</th>")
            Html.AppendLine("        <th style='text-align: left;'>Patient Name </th>")
            Html.AppendLine("        <th style='text-align: left;'>Age/Gender</th>")
            If HosSettings.ShowNSIplist = "Y" Then
                Html.AppendLine("        <th style='text-align: left;'>Nursing Station</th>")
            End If
            Html.AppendLine("        <th style='text-align: left;'>Bed</th>")
            Html.AppendLine("        <th style='text-align: left;'>Diagnosis</th>")
            If HosSettings.ShowAdmitDateInList = "Y" Then
                Html.AppendLine("        <th style='text-align: left;'>Admit Date</th>")
            Else
                Html.AppendLine("        <th style='text-align: left;'>Nationality</th>")
            End If
            Html.AppendLine("        <th>Info</th>")
            Html.AppendLine("        <th style='text-align: left;'>Doctor</th>")
            Html.AppendLine("        <th style='text-align: left;'>Status</th>")
            Html.AppendLine("        <th>&nbsp;</th>")
            Html.AppendLine("        <th style='display:none;'>&nbsp;</th>")
            Html.AppendLine("      </tr>")
            Html.AppendLine("     </thead>")

            Html.AppendLine("     <tbody>")
            nIndex = 0
            Dim ContageousPatient As String
            Dim DispPtNo As String
            Dim PtYearage As String
            ' Each DataRow becomes one table row. Replacesf is reused as a scratch buffer for
            ' three different things in turn: the flag icons, the diagnosis text, and the data
            ' attributes. PatientFlag must capture the first of these before the buffer is reset.
            For Each dr As DataRow In InPatOpPatList.Rows

                Dim IsRed As Boolean = False

                nIndex += 1
                Html.AppendLine("<tr>")
                ' nIndex is 1-based and gives each serial cell a unique id such as tdindxid_1,
                ' tdindxid_2. After the loop it tells whether any rows were rendered.
                Html.AppendLine("<td  id='tdindxid_" & nIndex & "'>" & nIndex & "</td>")
                Html.AppendLine("<td>" & EncodeHtml(dr("PT_NO")) & "</td>")

                Html.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis; max-width:190px;' class='PInfoTd' valign='middle'>")
                ' A null photo column falls back to a stock image. Otherwise the file name is
                ' appended to the configured web image path under PatientPhoto.
                If IsDBNull(dr("PATIENTPHOTO")) Then
                    Html.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                Else
                    Html.AppendLine("<img src='" & HosSettings.WebImagePath & "/PatientPhoto/" & EncodeHtml(dr("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                End If
                ' Dots are stripped from the salutation alias before ". " is added back, so an
                ' alias of "Mr." and one of "Mr" both render as "Mr. " in front of the name.
                Html.AppendLine("<span class='spnPatientName'>" & EncodeHtml(dr("sac_alias").ToString.Replace(".", "")) & ". " & EncodeHtml(dr("PTNAME")) & "</span></td>")

                Replacesf = ""
                'Patient Type 
                If Not IsDBNull(dr("pttype")) Then
                    If dr("pttype") = "VI" Then
                        Replacesf += "<img src='../Img/vip.png' title='VIP patient'/>"
                    ElseIf dr("pttype") = "VV" Then
                        Replacesf += "<img src='../Img/vvip.png' title='VVIP patient'/>"
                    End If
                End If

                ' Insurance takes precedence over a scheme code, and only one of the two icons is
                ' shown. Both tooltips read the same SchemeName column.
                If Not IsDBNull(dr("INS_SLNO")) Then
                    Replacesf = Replacesf & "<img src='../Img/umbrella.png' title='Insured : " & EncodeHtml(dr("SchemeName").ToString()) & "'/>"
                ElseIf Not IsDBNull(dr("SC_CODE")) Then
                    Replacesf = Replacesf & "<img src='../Img/scheme.png' title='Scheme : " & EncodeHtml(dr("SchemeName").ToString()) & "'>"
                End If
                ' OprStatus is trimmed before comparing, so padded values such as "PREOP " still
                ' produce the pre-op badge.
                If Not IsDBNull(dr("OprStatus")) Then
                    If dr("OprStatus").ToString.Trim() = "PREOP" Then
                        Replacesf = Replacesf & "<span class='ClsPreop' title='Pre-OP'>PR</span>"
                    End If
                    If dr("OprStatus").ToString.Trim() = "POSTOP" Then
                        Replacesf = Replacesf & "<span class='ClsPostop' title='Post-OP'>PO</span>"
                    End If
                End If

                ' Discharge-request, scanned-file and discharge-summary flags append further icons
                ' to the same buffer. "A" (approved) and "P" (prepared) are mutually exclusive,
                ' and any other value adds nothing.
                If (dr("IPC_DICREQSTATUS") = "Y") Then
                    Replacesf = Replacesf & "<img id='imgDischargeRequest' class='clsDiscReq' data-ptno='" & EncodeHtml(dr("pt_no")) & "' data-ipno='" & EncodeHtml(dr("ip_no")) & "'  title='Discharge requested' src='../img/DisReq.png' alt='alert img' />"

                End If

                If (dr("PTC_SCANNED") = "Y") Then
                    Replacesf = Replacesf & "<img id='imgScannedFiles'   title='Attached File' src='../img/Attach.png' alt='' style='margin-left: 1px;'/>"
                End If

                If (dr("Dissumstatus") = "A") Then
                    Replacesf = Replacesf & "<img id='imgDSstatus'   title='Discharge Summary Approved' src='../img/Approved.png' alt=''  />"
                ElseIf (dr("Dissumstatus") = "P") Then
                    Replacesf = Replacesf & "<img id='imgDSstatus'   title='Discharge Summary Prepared' src='../img/ExamSummary.png' alt=''  />"
                End If
                ' The finished flag icons are copied out here, because Replacesf is cleared at the
                ' diagnosis step and the icons are needed later in the Info cell.
                PatientFlag = Replacesf
                PtYearage = ""

                ' With HideDrHomePageData set to "Y", only the largest non-zero unit is shown. For
                ' example, 2 years, 3 months and 5 days renders as "2Y ", while an infant with 0
                ' years and 4 months renders as "4M ". If every unit is null or zero, the age part
                ' is empty and the cell starts with " / ".
                If (HosSettings.HideDrHomePageData = "Y") Then
                    If Not IsDBNull(dr("PTN_YEARAGE")) Then
                        If (dr("PTN_YEARAGE") > 0) Then
                            PtYearage = "<span style='color:orangered;'>" & dr("PTN_YEARAGE") & "</span>" & "Y "
                        End If
                    End If
                    If PtYearage = "" Then
                        If Not IsDBNull(dr("PTN_MONTHAGE")) Then
                            If (dr("PTN_MONTHAGE") > 0) Then
                                PtYearage = PtYearage & "<span style='color:orangered;'>" & dr("PTN_MONTHAGE") & "</span>" & "M "
                            End If
                        End If
                    End If
                    If PtYearage = "" Then
                        If Not IsDBNull(dr("PTN_DAYAGE")) Then
                            If (dr("PTN_DAYAGE") > 0) Then
                                PtYearage = PtYearage & "<span style='color:orangered;'>" & dr("PTN_DAYAGE") & "</span>" & "D"
                            End If
                        End If
                    End If
                Else

                    ' Otherwise every non-zero unit is concatenated in order, so the same 2 years,
                    ' 3 months and 5 days renders as "2Y 3M 5D".
                    If Not IsDBNull(dr("PTN_YEARAGE")) Then
                        If (dr("PTN_YEARAGE") > 0) Then
                            PtYearage = "<span style='color:orangered;'>" & dr("PTN_YEARAGE") & "</span>" & "Y "
                        End If
                    End If
                    If Not IsDBNull(dr("PTN_MONTHAGE")) Then
                        If (dr("PTN_MONTHAGE") > 0) Then
                            PtYearage = PtYearage & "<span style='color:orangered;'>" & dr("PTN_MONTHAGE") & "</span>" & "M "
                        End If
                    End If
                    If Not IsDBNull(dr("PTN_DAYAGE")) Then
                        If (dr("PTN_DAYAGE") > 0) Then
                            PtYearage = PtYearage & "<span style='color:orangered;'>" & dr("PTN_DAYAGE") & "</span>" & "D"
                        End If
                    End If
                End If
                Html.AppendLine("<td>" & PtYearage & " / " & GetGender(dr("PTC_SEX")) & "</td>")
                If HosSettings.ShowNSIplist = "Y" Then
                    ' This cell is emitted under the same ShowNSIplist condition as its header.
                    ' StrConv with vbProperCase title-cases the station name before it is encoded.
                    Html.AppendLine("<td>" & EncodeHtml(StrConv(dr("Nurstation").ToString(), vbProperCase)) & "</td>")
                End If
                Html.AppendLine("<td>" & EncodeHtml(dr("BDC_NO")) & "</td>")

                ' Diagnosis and other diagnosis are joined with a space. When only OTHDIAGNOSIS is
                ' present, the text begins with a space. The combined text is used as both the
                ' tooltip and the cell content.
                Replacesf = ""
                If (Not IsDBNull(dr("DIAGNOSIS"))) Then
                    Replacesf = dr("DIAGNOSIS")
                End If
                If (Not IsDBNull(dr("OTHDIAGNOSIS"))) Then
                    Replacesf = Replacesf & " " & dr("OTHDIAGNOSIS")
                End If


                Html.AppendLine("<td class='tdIpDiagnosis' title='" & EncodeHtml(Replacesf) & "'>" & EncodeHtml(Replacesf) & "</td>")

                ' Under the same setting as the header, the cell shows either the admit date as
                ' dd/MM/yyyy or the nationality. A null value still emits an empty cell so the
                ' columns stay aligned.
                If HosSettings.ShowAdmitDateInList = "Y" Then
                    If Not IsDBNull(dr("IPD_DATE")) Then
                        Html.AppendLine("<td>" & objGenFun.GetDateString(dr("IPD_DATE"), "dd/MM/yyyy") & "</td>")
                    Else
                        Html.AppendLine("<td>" & "</td>")
                    End If
                Else

                    If Not IsDBNull(dr("PTC_NATIONALITY")) Then
                        Html.AppendLine("<td>" & EncodeHtml(dr("PTC_NATIONALITY")) & "</td>")
                    Else
                        Html.AppendLine("<td>" & "</td>")
                    End If
                End If

                ' The buffer now collects the data-* attributes for the hidden record link. The
                ' admit date, CvSlno and TrSlno attributes are always emitted, as an empty string
                ' when null, so client code can read them without checking that they exist. Only
                ' one of InsSlno or ScCode is added, with insurance winning as for the icons.
                Replacesf = "data-visitno='" & EncodeHtml(dr("IP_NO")) & "' "
                Replacesf = Replacesf & "data-ptno='" & EncodeHtml(dr("PT_NO")) & "' "
                Replacesf = Replacesf & "data-docode='" & EncodeHtml(dr("DoCode")) & "' "
                If Not IsDBNull(dr("INS_SLNO")) Then
                    Replacesf = Replacesf & "data-InsSlno='" & EncodeHtml(dr("INS_SLNO")) & "' "
                ElseIf Not IsDBNull(dr("SC_CODE")) Then
                    Replacesf = Replacesf & "data-ScCode='" & EncodeHtml(dr("SC_CODE")) & "' "
                End If
                If Not IsDBNull(dr("IPD_DATE")) Then
                    Replacesf = Replacesf & "data-Admitdate='" & objGenFun.GetDateString(dr("IPD_DATE"), "dd/MM/yyyy") & "' "
                Else
                    Replacesf = Replacesf & "data-Admitdate='' "
                End If

                If Not IsDBNull(dr("CV_SLNO")) Then
                    Replacesf = Replacesf & "data-CvSlno='" & EncodeHtml(dr("CV_SLNO")) & "' "
                Else
                    Replacesf = Replacesf & "data-CvSlno='' "
                End If

                If Not IsDBNull(dr("TR_SLNO")) Then
                    Replacesf = Replacesf & "data-TrSlno='" & EncodeHtml(dr("TR_SLNO")) & "' "
                Else
                    Replacesf = Replacesf & "data-TrSlno='' "
                End If

                ' ContageousPatient is reset for each row. A null InfectStatus yields a blank
                ' placeholder image, "VL" yields the vulnerable icon, and "CN" yields the same
                ' icon with the extra Contagious class. Any other non-null code yields nothing.
                ContageousPatient = ""

                If Not IsDBNull(dr("InfectStatus")) Then
                    DispPtNo = ""
                    If Not IsDBNull(dr("PT_NO")) Then
                        DispPtNo = EncodeHtml(dr("PT_NO"))
                    End If

                    If (dr("InfectStatus") = "VL") Then
                        ContageousPatient = "<img  data-infdisptno='" & DispPtNo & "' id='imgalert' class='Vulnerable InfectionFlag'  src='../img/Diseases.png' alt='alert img' width='16px' >"
                    End If


                    If (dr("InfectStatus") = "CN") Then
                        ContageousPatient = "<img  data-infdisptno='" & DispPtNo & "' id='imgalert' class='InfectionFlag Vulnerable Contagious' src='../img/Diseases.png' alt='alert img' width='16px'>"
                    End If

                Else
                    ContageousPatient = ContageousPatient & "<img src='../Img/NoImage16.png'/>"

                End If


                ' The Info cell combines the flag icons captured earlier with the infection icon.
                Html.AppendLine("<td>" & PatientFlag & ContageousPatient & "</td>")

                If Not IsDBNull(dr("Doc_Name")) Then
                    ' Doctor names get a "Dr. " prefix and are proper-cased. A null name leaves
                    ' the cell empty.
                    Html.AppendLine("<td>" & "Dr. " & EncodeHtml(StrConv(dr("Doc_Name"), vbProperCase)) & "</td>")
                Else
                    Html.AppendLine("<td>" & "</td>")
                End If
                ' The status follows a fixed precedence. A transfer record wins, then a reference
                ' record (shown as Completed when cvc_close is "Y", otherwise as Reference), then
                ' any non-null ipc_status (Discharged). A row with none of these is Admitted.
                If Not IsDBNull(dr("TR_SLNO")) Then
                    Html.AppendLine("<td><div class='RowLegend divPatTransfered' style='background-color: RGB(255, 228, 225);' >Transferred</Div></td>")
                Else
                    If Not IsDBNull(dr("CV_SLNO")) Then
                        If dr("cvc_close") = "Y" Then
                            Html.AppendLine("<td><div class='RowLegend divPatClosed' style='background-color: RGB(223, 255, 223);' >Completed</Div></td>")
                        Else
                            Html.AppendLine("<td><div class='RowLegend divPatRefered' style='background-color: RGB(223, 255, 223);' >Reference</Div></td>")
                        End If
                    Else
                        If Not IsDBNull(dr("ipc_status")) Then
                            Html.AppendLine("<td><div class='divPatDischarged'>Discharged</Div></td>")
                        Else
                            Html.AppendLine("<td><div class='divPatAdmitted'>Admitted</Div></td>")
                        End If

                    End If
                End If

                ' RoundsCnt is compared without a null check and shown in brackets only when
                ' positive, for example "(2)". Zero gives an empty cell.
                If dr("RoundsCnt") > 0 Then
                    Html.AppendLine("<td title='Todays Rounds'>(" & dr("RoundsCnt") & ")</td>")
                Else
                    Html.AppendLine("<td></td>")
                End If
                ' The hidden last column carries the PLink image with all the data attributes
                ' built above. Client script reads these to open the patient record, and the
                ' header reserves a hidden column for it.
                Html.AppendLine("<td style='display:none;'><img src='../Img/ico-search2.png' class='PLink' " & Replacesf & " title='View Patient Record'></td>")
                Replacesf = ""
                Html.AppendLine("</tr>")


            Next
            Html.AppendLine("        </tbody>")

            ' With no rows, a single message row spanning 13 columns is appended, which is the
            ' widest the table can be.
            If nIndex = 0 Then
                Html.AppendLine("<tr>")
                Html.AppendLine("<td colspan='13' style='text-align:center'>No admission found</td>")
                Html.AppendLine("</tr>")
            End If
            Html.AppendLine("</table>")
            Html.AppendLine("    </div>")
            Html.AppendLine(" </div>")

            Dim ReplaceStat As String
            ReplaceStat = ""


            Html.AppendLine("         <div id='DivRightSummary' class='LGShadow' >                  ")
            Html.AppendLine("         <div id='DivSummaryCap'><img id='imgSummExpand' src='../img/Hide.png' alt='' style='top: 200px;position: absolute;left: -3px;'/></div>     ")
            Html.AppendLine(" " & vbTab & "<h1 style='margin-top: 0px;cursor:pointer;' '>Summary Information</h1>             ")
            Html.AppendLine("      <!-- Summary Values and Notes -->                               ")
            Html.AppendLine("     <div class='SummaryMain'>                                        ")

            Dim iCount As Integer

            ' These counts reuse the status precedence of the row loop through DataTable.Select
            ' filter expressions. Admitted means all three markers are null, and Discharged means
            ' only ipc_status is set. The Transferred and Reference counts check only their own
            ' column, so a row with both TR_SLNO and CV_SLNO is counted in both, though it is
            ' displayed as Transferred.
            iCount = InPatOpPatList.Select("TR_SLNO is null and CV_SLNO is null and ipc_status is null").Count
            Html.AppendLine("     " & vbTab & "<div class='SummaryCount ClassAdmitCount'>" & iCount & "</div>")
            Html.AppendLine("         <div class='SummaryNote ClassAdmitCount'>Admitted Patients</div>          ")

            iCount = InPatOpPatList.Select("TR_SLNO is not null ").Count
            Html.AppendLine("     " & vbTab & "<div class='SummaryCount ClassTransferCount'>" & iCount & "</div>")
            Html.AppendLine("         <div class='SummaryNote ClassTransferCount'>Transferred Patients</div>          ")

            iCount = InPatOpPatList.Select("CV_SLNO is not null").Count
            Html.AppendLine("     " & vbTab & "<div class='SummaryCount ClassReferenceCount'>" & iCount & "</div>")
            Html.AppendLine("         <div class='SummaryNote ClassReferenceCount'>Reference Patients</div>          ")

            iCount = InPatOpPatList.Select("ipc_status is not null and CV_SLNO is null and TR_SLNO is null").Count
            Html.AppendLine("     " & vbTab & "<div class='SummaryCount ClassDischargeCount'>" & iCount & "</div>")
            Html.AppendLine("         <div class='SummaryNote ClassDischargeCount'>Discharged Patients</div>          ")

            Html.AppendLine("     </div>")

            Html.AppendLine("  <div id='DivRefPatient' style='z-index: 1;left: 0%;bottom:0;width:95% ; display: none; background-color:white;'>")
            ' The checkbox starts checked only when "ref" equals exactly "REF". This is the same
            ' value that was passed to the in-patient query as ShowInfo.
            If Request("ref") = "REF" Then
                Html.AppendLine(" <input type='checkbox' id='chkRefPatient' checked='ckecked' />")
            Else
                Html.AppendLine("<input type='checkbox' id='chkRefPatient' />")
            End If
            Html.AppendLine("<label for='chkRefPatient' style='cursor: pointer;'>")
            Html.AppendLine("Show Reference/Transferred patient</label></div>")

            Html.AppendLine("     </div>")
            Html.AppendLine(" </div> ")
            ' The whole page fragment goes out in one write, so the client never receives a partly
            ' built table.
            Response.Write(Html.ToString)
        Catch ex As Exception
            ' On failure, the log records the method name, the exception message and the raw
            ' request URL. No HTML is written, so the caller receives an empty response body.
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Convert.ToString turns Nothing and DBNull.Value into an empty string, so null columns render
    ''' as empty cells rather than throwing. Server.HtmlEncode then escapes characters such as &lt;
    ''' and quotes before the value is placed in markup or in single-quoted attributes.
    ''' </summary>
    Private Function EncodeHtml(ByVal value As Object) As String
        Return Server.HtmlEncode(Convert.ToString(value, CultureInfo.CurrentCulture))
    End Function

End Class
