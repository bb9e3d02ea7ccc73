Imports System.Text
Imports System.Web
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core

Partial Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Builds the nurse-assessment view for one patient as HTML and writes it to the response in
    ''' one piece. Header boxes come first: report counts, allergies, next of kin and immunizations.
    ''' Then one block is added for each nurse entry saved on the requested EntryDate, followed by
    ''' the ER medication and infusion tables. Alongside its parameters it reads pt_no, VisitNo,
    ''' DoCode, EntryDate, CModule and EntryFrom from the request and hocode from the session. Some
    ''' lookups use sPatientNo and others use the request's pt_no, so callers must keep the two in
    ''' step.
    ''' </summary>
    Private Sub EMR_NursesAssessment(ByVal sPatientNo As String, ByVal sDoctor As String, ByVal sOpnKey As String, ByVal Mhcode As String)

        Dim oClsDbFunctions As New ClassDbFunctions
        Dim oGenebFun As New GenFunction
        Dim oEmrItemBll As New Cylaza.Mediware.CAS.Domain.EMRItemBLL
        Dim dtTempForm As New DataTable
        Dim sbData As New Text.StringBuilder
        Dim sbDataQa As New Text.StringBuilder
        ' Hospital settings are read once at the start of the Try. The only value used from them
        ' is the default temperature unit, which labels the temperature vital of every form.
        Dim hsDet As New Cylaza.Mediware.CAS.Core.HospitalSettingsDto
        Dim objSettingsBll As New Cylaza.Mediware.CAS.Domain.SettingsBLL
        Dim objVitalsBLL As New Cylaza.Mediware.CAS.Domain.VitalsBLL
        ' Holds the pain-detail rows of the current form. The same variable is later reused for
        ' that form's functional-scoring rows, so the pain table must be fully rendered before the
        ' second query replaces it.
        Dim dtPainAssNurse As New DataTable
        Dim objDynBll As New Cylaza.Mediware.CAS.Domain.DynBLL
        Dim dtCurrInfo As New DataTable
        Dim objCareDeskBLL As New Cylaza.Mediware.CAS.Domain.CareDeskBLL
        ' Filled once per form with that form's nursing-report rows, just before the Nursing
        ' Report box is built.
        Dim dtReports As DataTable
        ' Becomes True once any nurse entry enters the form loop. At the end it decides whether
        ' one extra closing div is written after the spacing breaks.
        Dim blnNewAss As Boolean
        ' Acts as a 0/1 flag meaning that something worth showing was rendered. The allergy box
        ' sets it to 1, and each form resets it to 0 at its start. Every section that adds a box
        ' sets it back to 1, and the final empty check reads whatever value is left at that point.
        Dim ipCount As Integer = 0
        Try
            ' The settings call runs inside the Try, so a failure here ends in the catch block
            ' before any HTML is built.
            hsDet = objSettingsBll.GetHospitalSettings()
            Dim sb_Td As String
            sb_Td = String.Empty
            Dim objcaresdto As New Cylaza.Mediware.CAS.Core.CareDeskSettingsDto
            Dim objcaresbll As New Cylaza.Mediware.CAS.Domain.CareDeskSettingsBLL
            ' Care-desk settings for the session's hospital. They supply the pain-scale choice,
            ' which picks the scale image and the marker offsets, and the optional headings for
            ' the current and past medicine-history boxes.
            objcaresdto = objcaresbll.GetCareDeskSettings(Session("hocode"))
            ' Each returned row is one form type with its record count for this patient. The O
            ' argument is passed as given, and the rows drive the Report/Treatment box only.
            dtCurrInfo = objDynBll.GetDynFormCount(sPatientNo, "O")
            ' The Report/Treatment box is built only when the count query returns rows. Inside the
            ' loop, rows with a count of 0 are skipped, so the box can end up showing only its
            ' heading.
            If dtCurrInfo.Rows.Count > 0 Then
                ' The Page value in each link defaults to CD and is replaced by the CModule
                ' request value when one is sent. For example, CModule=OP gives Page=OP.
                Dim Cmodule As String = "CD"
                If Request("CModule") <> "" Then
                    Cmodule = Request("CModule")
                End If

                ' Opens the dashboard wrapper and its content div. Both are closed after the
                ' article, so the three opening tags here must stay matched with the three closing
                ' lines after the loop.
                sbData.AppendLine("<div class='TSDashBoard ThirtyPerW   W98'>")
                sbData.AppendLine("<h4 >Report/Treatment </h4>")
                sbData.AppendLine("<div class='DashContent' style='margin-bottom: 0px;' >")
                sbData.AppendLine("<article>")
                For Each drTempInfo As DataRow In dtCurrInfo.Rows
                    If drTempInfo("cnt") <> 0 Then
                        ' The request's pt_no, the row's Ck_code and the page value are each
                        ' URL-encoded on their own. The whole link is then HTML-encoded so it can
                        ' sit inside the single-quoted data-url attribute. The caption is the form
                        ' name in proper case, so "PAIN CHART" becomes "Pain Chart", and it is
                        ' HTML-encoded after the case change.
                        sbData.AppendLine("<div class='ClsDyn' data-url='" & HttpUtility.HtmlEncode("../pr/patientrecord.aspx?pt_no=" & HttpUtility.UrlEncode(Convert.ToString(Request("pt_no"))) & "&Ck_Code=" & HttpUtility.UrlEncode(Convert.ToString(drTempInfo("Ck_code"))) & "&Page=" & HttpUtility.UrlEncode(Cmodule)) & "' style='float: left;padding-right: 10px;cursor:pointer;padding-left: 10px;'>" & HttpUtility.HtmlEncode(StrConv(Convert.ToString(drTempInfo("CKL_NAME")), VbStrConv.ProperCase)) & "")
                        ' The count sits in a rounded span. The same radius is repeated with
                        ' vendor prefixes so every browser engine draws the bubble the same way.
                        sbData.AppendLine("<span class='SubText' style='border-radius:20px;")
                        sbData.AppendLine("-webkit-border-radius: 20px;")
                        sbData.AppendLine("-moz-border-radius: 20px;")
                        sbData.AppendLine("-o-border-radius:20px;padding: 5px;line-height: 10px;'>")

                        ' The raw count closes the bubble span, and the same line closes the
                        ' form's clickable div opened above.
                        sbData.AppendLine(drTempInfo("cnt") & "</span> </div>")
                    End If
                Next

                sbData.AppendLine("</article>")

                sbData.AppendLine("</div>")
                sbData.AppendLine("</div>")
            End If

            ' Shared row counter for numbered lists. Every list that uses it sets it again before
            ' starting, so numbering never carries over from one section to the next.
            Dim iRowNo As Integer = 1
            Dim objAllergBLL As New Cylaza.Mediware.CAS.Domain.AllergiesBLL
            Dim dtOtherAlgy As New DataTable
            Dim dtAlrg As New DataTable
            ' The three lookups pass the same patient and second argument and differ only in the
            ' type. D feeds the drug list, X feeds the grouped other allergies, and the empty type
            ' feeds the single summary line read at the end of the box.
            dtAlrg = objAllergBLL.RetrieveAsDt(sPatientNo, 50, "D")
            dtOtherAlgy = objAllergBLL.RetrieveAsDt(sPatientNo, 50, "X")
            Dim dtOtherAlergy As New DataTable
            dtOtherAlergy = objAllergBLL.RetrieveAsDt(sPatientNo, 50, "")
            ' The Allergies box appears when any of the three lookups returns rows. Opening it
            ' sets the content flag, which matters only when no form loop runs later.
            If dtAlrg.Rows.Count > 0 OrElse dtOtherAlgy.Rows.Count > 0 OrElse dtOtherAlergy.Rows.Count > 0 Then
                sbData.AppendLine("<div class='W40 FLM10  '>")
                sbData.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                sbData.AppendLine("<tr><td  class='PrintSubTitle' style='background: rgb(239, 145, 83);color: white !important;padding: 0px 7px 0px 6px !important;'>Allergies</td></tr>")
                ipCount = 1
                sb_Td = String.Empty
                ' Drug rows are numbered from 1 by the loop index. The generic name, plus the
                ' medicine item in parentheses when that is not null, is proper-cased as one
                ' string. So generic "AMOXICILLIN" with item "CAP 500" gives "1.Amoxicillin (Cap
                ' 500) ". Non-null remarks follow on a second line and are HTML-encoded.
                For i As Integer = 0 To dtAlrg.Rows.Count - 1
                    sb_Td = sb_Td & "<tr><td class='TableData' >" & (i + 1) & "." & StrConv(dtAlrg.Rows(i)("GenericName") & IIf(IsDBNull(dtAlrg.Rows(i)("MedicineItem")), "", " (" & dtAlrg.Rows(i)("MedicineItem") & ") "), VbStrConv.ProperCase) & ""
                    If Not IsDBNull(dtAlrg.Rows(i)("REMARKS")) Then
                        sb_Td = sb_Td & "<br /><label style='color:Black;word-break: break-word;'> Remarks :" & HttpUtility.HtmlEncode(Convert.ToString(dtAlrg.Rows(i)("REMARKS"))) & "</label>"
                    End If
                    sb_Td = sb_Td & "</td></tr>"
                Next

                ' The Drug Allergies subtitle and its rows are written only when the drug loop
                ' produced at least one row, so an empty D lookup leaves no subtitle.
                If sb_Td <> String.Empty Then
                    sbData.AppendLine("<tr><td  class='PrintSubTitle'>Drug Allergies</td></tr>")
                    sbData.AppendLine(sb_Td)
                End If

                ' The X rows are printed in five passes, one for each ALLERGYTYPE code in the
                ' fixed order E, F, P, S, O. Each pass restarts numbering at 1 and takes its
                ' subtitle from the ALGYTYPE of its first matching row. A group with no rows gets
                ' neither subtitle nor items, and rows carrying any other type code are not shown
                ' at all.
                If dtOtherAlgy.Rows.Count > 0 Then
                    sb_Td = String.Empty
                    iRowNo = 1
                    For Each dr As DataRow In dtOtherAlgy.Rows
                        If dr("ALLERGYTYPE") = "E" Then
                            If iRowNo = 1 Then
                                sbData.AppendLine("<tr><td  class='PrintSubTitle'>" & dr("ALGYTYPE") & "</td></tr>")
                            End If
                            sb_Td = sb_Td & "<tr><td class='TableData' >" & iRowNo & ". " & StrConv(dr("OtherAllergy"), VbStrConv.ProperCase) & "</td></tr>"
                            iRowNo += 1
                        End If
                    Next
                    sbData.AppendLine(sb_Td)

                    ' Same pass for type F. The row text is emptied and the counter reset first,
                    ' so the previous group's rows are not written again and numbering starts
                    ' over.
                    sb_Td = String.Empty
                    iRowNo = 1
                    For Each dr As DataRow In dtOtherAlgy.Rows
                        If dr("ALLERGYTYPE") = "F" Then
                            If iRowNo = 1 Then
                                sbData.AppendLine("<tr><td  class='PrintSubTitle'>" & dr("ALGYTYPE") & "</td></tr>")
                            End If
                            sb_Td = sb_Td & "<tr><td class='TableData' >" & iRowNo & ". " & StrConv(dr("OtherAllergy"), VbStrConv.ProperCase) & "</td></tr>"
                            iRowNo += 1
                        End If
                    Next
                    sbData.AppendLine(sb_Td)

                    ' Type P pass, built exactly like the two before it. The group subtitle is
                    ' written straight to the main builder and its numbered rows after the pass.
                    sb_Td = String.Empty
                    iRowNo = 1
                    For Each dr As DataRow In dtOtherAlgy.Rows
                        If dr("ALLERGYTYPE") = "P" Then
                            If iRowNo = 1 Then
                                sbData.AppendLine("<tr><td  class='PrintSubTitle'>" & dr("ALGYTYPE") & "</td></tr>")
                            End If
                            sb_Td = sb_Td & "<tr><td class='TableData' >" & iRowNo & ". " & StrConv(dr("OtherAllergy"), VbStrConv.ProperCase) & "</td></tr>"
                            iRowNo += 1
                        End If
                    Next
                    sbData.AppendLine(sb_Td)
                    ' Type S pass, again with the row text and counter reset before scanning all X
                    ' rows.
                    sb_Td = String.Empty
                    iRowNo = 1
                    For Each dr As DataRow In dtOtherAlgy.Rows
                        If dr("ALLERGYTYPE") = "S" Then
                            If iRowNo = 1 Then
                                sbData.AppendLine("<tr><td  class='PrintSubTitle'>" & dr("ALGYTYPE") & "</td></tr>")
                            End If
                            sb_Td = sb_Td & "<tr><td class='TableData' >" & iRowNo & ". " & StrConv(dr("OtherAllergy"), VbStrConv.ProperCase) & "</td></tr>"
                            iRowNo += 1
                        End If
                    Next
                    sbData.AppendLine(sb_Td)
                    ' Type O pass, the last of the fixed groups. Any X row whose type is none of
                    ' E, F, P, S or O never matches a pass and is not rendered.
                    sb_Td = String.Empty
                    iRowNo = 1
                    For Each dr As DataRow In dtOtherAlgy.Rows
                        If dr("ALLERGYTYPE") = "O" Then
                            If iRowNo = 1 Then
                                sbData.AppendLine("<tr><td  class='PrintSubTitle'>" & dr("ALGYTYPE") & "</td></tr>")
                            End If
                            sb_Td = sb_Td & "<tr><td class='TableData' >" & iRowNo & ". " & StrConv(dr("OtherAllergy"), VbStrConv.ProperCase) & "</td></tr>"
                            iRowNo += 1
                        End If
                    Next
                    sbData.AppendLine(sb_Td)
                End If


                ' Only the first row of the untyped lookup is used. Its OTHERALLERGY text is
                ' compared in upper case, so "nka" and "NKA" both become the No Known Allergies
                ' row. Any other text is appended as it stands, without a row wrapper of its own.
                If Not dtOtherAlergy Is Nothing Then
                    If dtOtherAlergy.Rows.Count > 0 Then
                        sb_Td = String.Empty
                        If dtOtherAlergy.Rows(0)("OTHERALLERGY").ToString.ToUpper = "NKA" Then
                            sb_Td = sb_Td & "<tr><td class='TableData' >No Known Allergies</td></tr>"
                        Else
                            sb_Td = sb_Td & dtOtherAlergy.Rows(0)("OTHERALLERGY")
                        End If

                        If sb_Td <> String.Empty Then
                            sbData.AppendLine(sb_Td)
                        End If
                    End If
                End If


                ' Closes the allergy table and its floated div, both opened when the box started.
                sbData.AppendLine("</table>")
                sbData.AppendLine("</div>")
            End If

            Dim dt_N_O_K As New DataTable

            ' Next-of-kin details are looked up by the request's pt_no and VisitNo rather than by
            ' the patient number parameter. Only the first returned row is shown.
            dt_N_O_K = objCareDeskBLL.GetPatientKinDetails(Request("pt_no"), Request("VisitNo"))

            If dt_N_O_K.Rows.Count > 0 Then
                sbData.AppendLine("<div class='W40 FLM10  '>")
                sbData.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                ' Each field adds its subtitle and value only when it is not null, so a row with
                ' both fields null still leaves an empty box with a table. The contact person is
                ' HTML-encoded. The number is written as stored.
                If Not IsDBNull(dt_N_O_K.Rows(0)("ContactPerson")) Then
                    sbData.AppendLine("<tr><td  class='PrintSubTitle'>Next of Kin</td></tr>")
                    sbData.AppendLine("<tr><td >" & HttpUtility.HtmlEncode(Convert.ToString(dt_N_O_K.Rows(0)("ContactPerson"))) & "</td></tr>")
                End If

                If Not IsDBNull(dt_N_O_K.Rows(0)("ContactNo")) Then
                    sbData.AppendLine("<tr><td  class='PrintSubTitle'>Next of Kin Mobile#</td></tr>")
                    sbData.AppendLine("<tr><td >" & dt_N_O_K.Rows(0)("ContactNo") & "</td></tr>")
                End If

                sbData.AppendLine("</table>")
                sbData.AppendLine("</div>")

            End If


            Dim objImmBLL As New Cylaza.Mediware.CAS.Domain.ImmunizationBLL
            Dim dtImmune As New DataTable
            ' Immunizations are loaded for the request's patient number and the doctor passed in.
            ' The remaining arguments are fixed values.
            dtImmune = objImmBLL.LoadImmunization(Request("Pt_no"), "", False, True, "", sDoctor)
            If dtImmune.Rows.Count > 0 Then
                ' The Immunization box carries a minimize icon whose DocMaximize class is handled
                ' on the client side.
                sbData.AppendLine("<div class='TSDashBoard SixtyPerW   W98'>")
                sbData.AppendLine("<h4>Immunization <img src='../img/minimize16.png' border='0' class='DocMaximize FLR' title='Minimize View'></h4>")

                sbData.AppendLine("<div class='DashContent' style='margin-bottom: 0px;' >")
                ' This repeats the outer count test, so it always holds here. The table and both
                ' wrapper closings sit inside it and depend on it.
                If dtImmune.Rows.Count > 0 Then
                    sbData.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;'>")
                    sbData.AppendLine("<tr>")
                    sbData.AppendLine("<td class='TableHead'>Sl#</td>")
                    sbData.AppendLine("<td class='TableHead'>Given Date</td>")
                    sbData.AppendLine("<td class='TableHead'>Vaccine</td>")
                    sbData.AppendLine("<td class='TableHead'>Start Due Date</td>")
                    sbData.AppendLine("<td class='TableHead'>End Due Date</td>")
                    sbData.AppendLine("<td class='TableHead'>Remarks</td>")
                    sbData.AppendLine("</tr>")
                    ' The counter starts at 0 and is bumped before each row is written, so the Sl#
                    ' column runs 1, 2, 3 for three vaccines.
                    iRowNo = 0

                    For Each dr As DataRow In dtImmune.Rows
                        iRowNo += 1
                        sbData.AppendLine("<tr>")
                        sbData.AppendLine("<td class='TableData'>" & iRowNo & "</td>")
                        sbData.AppendLine("<td class='TableData'>")

                        ' A null given date leaves an empty cell. Non-null values go through the
                        ' default string conversion, so their format follows the stored type and
                        ' the server culture rather than a fixed pattern.
                        If Not IsDBNull(dr("given_date")) Then
                            sbData.AppendLine(dr("given_date"))
                        End If

                        sbData.AppendLine("</td>")
                        sbData.AppendLine("<td class='TableData'>")

                        ' Concatenating with an empty string turns a null vaccine name into an
                        ' empty cell instead of raising an error. The remarks cell further on uses
                        ' the same pattern.
                        sbData.AppendLine(dr("VACCINATION") & "")


                        sbData.AppendLine("</td>")
                        sbData.AppendLine("<td class='TableData'>")

                        ' Start and end due dates follow the same rule as the given date: blank
                        ' when null, otherwise written in their default string form.
                        If Not IsDBNull(dr("Due_DATE")) Then
                            sbData.AppendLine(dr("Due_DATE"))
                        End If
                        sbData.AppendLine("</td>")

                        sbData.AppendLine("<td class='TableData'>")
                        If Not IsDBNull(dr("END_DueDATE")) Then
                            sbData.AppendLine(dr("END_DueDATE"))
                        End If
                        sbData.AppendLine("</td>")

                        sbData.AppendLine("<td class='TableData'>")
                        sbData.AppendLine(dr("given_remarks") & "")
                        sbData.AppendLine("</td>")

                        sbData.AppendLine("</tr>")

                    Next
                    sbData.AppendLine("</table>")
                    sbData.AppendLine("</div>")
                    sbData.AppendLine("</div>")
                End If

            End If

            ' With a blank EntryDate, the header boxes built so far are written together with the
            ' no-data message and the method returns. That skips the form loop, the ER tables and
            ' the final empty check. When EntryDate is missing from the request altogether,
            ' Request returns Nothing and ToString throws, which lands in the catch block.
            If Request("EntryDate").ToString = "" Then
                sbData.AppendLine("<div id='divNoData'>There is no Nurses Assessment available.</div>")
                Response.Write(sbData.ToString)
                Exit Sub
            End If

            Dim dtEncou As Date
            ' EntryDate must parse as dd/MM/yyyy. If it does not, control goes to the Else branch
            ' near the end, and no nurse entries or ER tables are loaded.
            If oGenebFun.ConvertToDate(Request("EntryDate"), dtEncou, "dd/MM/yyyy") = True Then
                ' Entries are fetched for the request's patient number, the parsed date, the
                ' doctor and Mhcode. When none are found, the method takes the same early exit as
                ' a blank EntryDate, writing the header boxes and the message.
                dtTempForm = objVitalsBLL.GetNursesEntry(Request("pt_no"), dtEncou, sDoctor, Mhcode)
                If dtTempForm.Rows.Count = 0 Then
                    sbData.AppendLine("<div id='divNoData'>There is no Nurses Assessment available.</div>")
                    Response.Write(sbData.ToString)
                    Exit Sub
                End If


                ' Each row is one saved assessment. Its heading and body are built in their own
                ' builders and are copied into the main output only if at least one section of
                ' that form rendered.
                For tempFormCount As Integer = 0 To dtTempForm.Rows.Count - 1

                    ' Resetting here lets each form decide its own visibility. A form whose
                    ' sections all come out empty is dropped without affecting the forms before
                    ' it.
                    ipCount = 0 'reset ipcout before new form
                    ' VB creates a separate new builder for each name in this declaration. Both
                    ' are created afresh on every pass, so nothing from the previous form leaks
                    ' in.
                    Dim sbDataAss, sbDataHead As New StringBuilder
                    blnNewAss = True
                    ' The first form's heading is written bare. Later headings are wrapped in a
                    ' clear:both div so they start below the floated boxes of the previous form.
                    ' The entry time uses the invariant 12-hour pattern, so 14:05:09 shows as
                    ' 02:05:09 PM after the day/month/year part.
                    If tempFormCount = 0 Then
                        sbDataHead.AppendLine("<h3 class='SubText' style='display: block !important;'> " & CDate(dtTempForm.Rows(tempFormCount)("ent_date")).ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & "<label style='float:right;'> By :" & dtTempForm(tempFormCount)("USC_NAME").ToString & "</label></h3>")
                    Else
                        sbDataHead.AppendLine("<div style='clear:both;'><h3 class='SubText'  style='display: block !important;' > " & CDate(dtTempForm.Rows(tempFormCount)("ent_date")).ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & "<label style='float:right;'> by :" & dtTempForm(tempFormCount)("USC_NAME").ToString & "</label></h3></div>")
                    End If

                    ' Clears the floats before this form's boxes so they start on a fresh line
                    ' under the heading.
                    sbDataAss.AppendLine("<div class='clear'/>")


                    ' The whole first box is built only when NURSE_NOTES is not null. That box
                    ' holds complaints, notes, past and family history and general information, so
                    ' a form with a complaint but null notes shows none of these.
                    Dim blnNurseNotesNull As Boolean = IIf(IsDBNull(dtTempForm(tempFormCount)("NURSE_NOTES")) = True, True, False)
                    If blnNurseNotesNull = False Then
                        sbDataAss.AppendLine("<div class='W40 FLM10  '>")
                        sbDataAss.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                        ' Opening this box counts as content even if every field inside it turns
                        ' out empty.
                        ipCount = 1

                        'Chief Complaint
                        sb_Td = IIf(IsDBNull(dtTempForm(tempFormCount)("NAC_COMPLAINT")) = True, "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;' >" & dtTempForm(tempFormCount)("NAC_COMPLAINT") & "</td></tr>")

                        ' The Chief Complaints subtitle appears only when the complaint column is
                        ' not null. The same subtitle-then-row pattern repeats for each text field
                        ' in this box.
                        If sb_Td <> String.Empty Then
                            sbDataAss.AppendLine("<tr><td  class='PrintSubTitle'>Chief Complaints</td></tr>")
                            sbDataAss.AppendLine(sb_Td)
                        End If

                        'nursing notes

                        sb_Td = String.Empty

                        ' Nursing notes are HTML-encoded and keep their line breaks through
                        ' pre-wrap styling.
                        sb_Td = IIf(IsDBNull(dtTempForm(tempFormCount)("NURSE_NOTES")) = True, "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;' >" & HttpUtility.HtmlEncode(Convert.ToString(dtTempForm(tempFormCount)("NURSE_NOTES"))) & "</td></tr>")

                        If sb_Td <> String.Empty Then
                            sbDataAss.AppendLine("<tr><td  class='PrintSubTitle'>Nursing Notes</td></tr>")
                            sbDataAss.AppendLine(sb_Td)
                        End If

                        'past history
                        sb_Td = String.Empty

                        ' Past history is shown whenever it is not null, written with the same
                        ' pre-wrap styling as the notes.
                        sb_Td = IIf(IsDBNull(dtTempForm(tempFormCount)("PASTHISTORY")) = True, "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;' >" & dtTempForm(tempFormCount)("PASTHISTORY") & "</td></tr>")

                        If sb_Td <> String.Empty Then
                            sbDataAss.AppendLine("<tr><td  class='PrintSubTitle'>Past History</td></tr>")
                            sbDataAss.AppendLine(sb_Td)
                        End If

                        'family history
                        sb_Td = String.Empty
                        sb_Td = IIf(IsDBNull(dtTempForm(tempFormCount)("nac_famhistory")) = True, "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;' >" & dtTempForm(tempFormCount)("nac_famhistory") & "</td></tr>")

                        If sb_Td <> String.Empty Then
                            sbDataAss.AppendLine("<tr><td  class='PrintSubTitle'>Family History</td></tr>")
                            sbDataAss.AppendLine(sb_Td)
                        End If
                        sb_Td = String.Empty
                        Dim Arrivals As String = String.Empty
                        ' Arrival codes map to fixed labels, and O takes the free text in
                        ' OPC_MODE_ARRIVAL. Any other code, including null, gives no row. The
                        ' general-information rows collect in sb_Td and go into a nested table
                        ' only if at least one was added.
                        If dtTempForm.Rows(tempFormCount)("MODE_ARRIVAL").ToString() = "A" Then
                            Arrivals = "Ambulatory"
                        ElseIf dtTempForm.Rows(tempFormCount)("MODE_ARRIVAL").ToString() = "S" Then
                            Arrivals = "Stretcher"
                        ElseIf dtTempForm.Rows(tempFormCount)("MODE_ARRIVAL").ToString() = "W" Then
                            Arrivals = "Wheel Chair"
                        ElseIf dtTempForm.Rows(tempFormCount)("MODE_ARRIVAL").ToString() = "C" Then
                            Arrivals = "Carried"
                        ElseIf dtTempForm.Rows(tempFormCount)("MODE_ARRIVAL").ToString() = "O" Then
                            Arrivals = dtTempForm.Rows(tempFormCount)("OPC_MODE_ARRIVAL").ToString()
                        Else
                            Arrivals = String.Empty
                        End If
                        If Not Arrivals = String.Empty Then
                            sb_Td = sb_Td & "</tr><td>Mode of Arrival:</td><td><b>" & Arrivals & "</b></td></tr>"
                        End If
                        Arrivals = String.Empty
                        ' Companion codes follow the same pattern. S, P and R get fixed labels and
                        ' O reads OPC_ACCOMPANIED.
                        If dtTempForm.Rows(tempFormCount)("ACCOMPANIED").ToString() = "S" Then
                            Arrivals = "Spouse"
                        ElseIf dtTempForm.Rows(tempFormCount)("ACCOMPANIED").ToString() = "P" Then
                            Arrivals = "Parent"
                        ElseIf dtTempForm.Rows(tempFormCount)("ACCOMPANIED").ToString() = "R" Then
                            Arrivals = "Relative"
                        ElseIf dtTempForm.Rows(tempFormCount)("ACCOMPANIED").ToString() = "O" Then
                            Arrivals = dtTempForm.Rows(tempFormCount)("OPC_ACCOMPANIED").ToString
                        Else
                            Arrivals = String.Empty
                        End If
                        If Not Arrivals = String.Empty Then
                            sb_Td = sb_Td & "<tr><td>Accompanied By:</td><td><b>" & Arrivals & "</b></td></tr>"
                        End If
                        Arrivals = String.Empty
                        ' N maps to No, but the row is written only for Yes, so a No answer leaves
                        ' no trace in the view.
                        If dtTempForm.Rows(tempFormCount)("NAN_WAITINGINFORMED").ToString() = "Y" Then
                            Arrivals = "Yes"
                        ElseIf dtTempForm.Rows(tempFormCount)("NAN_WAITINGINFORMED").ToString() = "N" Then
                            Arrivals = "No"
                        Else
                            Arrivals = String.Empty
                        End If
                        If Arrivals = "Yes" Then
                            sb_Td = sb_Td & "<tr><td>Waiting Time Informed:</td><td><b>" & Arrivals & "</b></td></tr>"
                        End If
                        Arrivals = String.Empty
                        ' Any non-empty waiting-time text is shown exactly as stored, with no unit
                        ' added.
                        If Not dtTempForm.Rows(tempFormCount)("NAN_WAITINGTIME").ToString() = "" Then
                            Arrivals = dtTempForm.Rows(tempFormCount)("NAN_WAITINGTIME").ToString()
                        Else
                            Arrivals = String.Empty
                        End If
                        If Not Arrivals = String.Empty Then
                            sb_Td = sb_Td & "<tr><td>Expected Waiting Time:</td><td><b>" & Arrivals & "</b></td></tr>"
                        End If

                        ' The General Information subtitle and its nested table are added only
                        ' when at least one of the four items produced a row.
                        If sb_Td <> String.Empty Then
                            sbDataAss.AppendLine("<tr><td class='PrintSubTitle'>General Information</td></tr>")
                            sbDataAss.AppendLine("<tr><td><table>" & sb_Td & "</table></td></tr>")
                        End If

                        sbDataAss.AppendLine("</table>")
                        sbDataAss.AppendLine("</div>")
                    End If

                    ' From here, each vital adds a two-cell row only when Val of its text is
                    ' non-zero. Val reads the leading number and returns 0 for empty or
                    ' non-numeric text, so "98.6" is shown while an empty, null or 0 value is
                    ' skipped. Temperature is labelled F when the hospital setting is F and C for
                    ' any other setting.
                    sb_Td = String.Empty
                    'vital start


                    sb_Td = sb_Td & If(Val(dtTempForm.Rows(tempFormCount)("Temperature").ToString) <> 0, "<tr><td style='background-color: #E7E4E4;'>Temperature</td><td style=''>" & _
                                "    <b style='padding-left:0.5cm;'> " & dtTempForm(tempFormCount)("Temperature").ToString & "</b><sup>o</sup>" & IIf(hsDet.DefaultUnitOfTemp = "F", "F", "C") & "</td></tr>", "")


                    sb_Td = sb_Td & If(Val(dtTempForm.Rows(tempFormCount)("OPN_PULSE").ToString) <> 0, "<tr><td style='background-color: #E7E4E4;'>Pulse</td><td style='' >" & _
                                                "  <b style='padding-left:0.5cm;'> " & dtTempForm(tempFormCount)("OPN_PULSE").ToString & "/min </b></td></tr>", "")

                    sb_Td = sb_Td & If(Val(dtTempForm.Rows(tempFormCount)("OPN_RESPIRATION").ToString) <> 0, "<tr><td style='background-color: #E7E4E4;'>Respiration</td><td style='' >" & _
                            "  <b style='padding-left:0.5cm;'> " & dtTempForm(tempFormCount)("OPN_RESPIRATION").ToString & "/min </b></td></tr>", "")
                    ' Blood pressure is gated on the systolic value only. The diastolic value is
                    ' printed as stored, so an SBP of 120 with an empty DBP shows "120 /  mm Hg".
                    sb_Td = sb_Td & If(Val(dtTempForm.Rows(tempFormCount)("OPN_SBP").ToString) = 0, "", "<tr><td style='background-color: #E7E4E4;'>Blood Pressure</td><td style=''>" & _
                            "  <b style='padding-left:0.5cm;'> " & dtTempForm(tempFormCount)("OPN_SBP").ToString & " / " & dtTempForm(tempFormCount)("OPN_DBP").ToString & " mm Hg </b></td></tr>")
                    sb_Td = sb_Td & If(Val(dtTempForm.Rows(tempFormCount)("OPN_WEIGHT").ToString) <> 0, "<tr><td style='background-color: #E7E4E4;'>Weight</td><td style=''>" & _
                       "  <b style='padding-left:0.5cm;'> " & dtTempForm(tempFormCount)("OPN_WEIGHT").ToString & " kg </b></td></tr>", "")

                    sb_Td = sb_Td & If(Val(dtTempForm.Rows(tempFormCount)("OPN_HEIGHT").ToString) <> 0, "<tr><td style='background-color: #E7E4E4;'>Height</td><td style='' >" & _
                             "  <b style='padding-left:0.5cm;'> " & dtTempForm(tempFormCount)("OPN_HEIGHT").ToString & " cm </b></td></tr>", "")

                    ' BMI and BSA are shown as stored with their units. Nothing here recomputes
                    ' them from weight and height.
                    sb_Td = sb_Td & If(Val(dtTempForm.Rows(tempFormCount)("BMI").ToString) <> 0, "<tr><td style='background-color: #E7E4E4;'>BMI</td><td style='' >" & _
                              "  <b style='padding-left:0.5cm;'> " & dtTempForm(tempFormCount)("BMI").ToString & " kg/m<sup>2</sup> </b></td></tr>", "")

                    sb_Td = sb_Td & If(Val(dtTempForm.Rows(tempFormCount)("NAN_BSA").ToString) <> 0, "<tr><td style='background-color: #E7E4E4;'>BSA</td><td style='' >" & _
                           "  <b style='padding-left:0.5cm;'> " & dtTempForm(tempFormCount)("NAN_BSA").ToString & " m<sup>2</sup> </b></td></tr>", "")

                    sb_Td = sb_Td & If(Val(dtTempForm.Rows(tempFormCount)("HR").ToString) <> 0, "<tr><td style='background-color: #E7E4E4;'>HR</td><td style='' >" & _
                       "  <b style='padding-left:0.5cm;'> " & dtTempForm(tempFormCount)("HR").ToString & "/min </b></td></tr>", "")

                    sb_Td = sb_Td & If(Val(dtTempForm.Rows(tempFormCount)("HC").ToString) <> 0, "<tr><td style='background-color: #E7E4E4;'>Head Circum</td><td style='' >" & _
                       "  <b style='padding-left:0.5cm;'> " & dtTempForm(tempFormCount)("HC").ToString & " cm </b></td></tr>", "")

                    sb_Td = sb_Td & If(Val(dtTempForm.Rows(tempFormCount)("OPN_BIRTHWEIGHT").ToString) <> 0, "<tr><td style='background-color: #E7E4E4;'>Birth Weight</td><td style='' >" & _
                      "  <b style='padding-left:0.5cm;'> " & dtTempForm(tempFormCount)("OPN_BIRTHWEIGHT").ToString & " kg </b></td></tr>", "")

                    sb_Td = sb_Td & If(Val(dtTempForm.Rows(tempFormCount)("WC").ToString) <> 0, "<tr><td style='background-color: #E7E4E4;'>Waist Circum</td><td style='' >" & _
                         "  <b style='padding-left:0.5cm;'> " & dtTempForm(tempFormCount)("WC").ToString & " cm </b></td></tr>", "")

                    sb_Td = sb_Td & If(Val(dtTempForm.Rows(tempFormCount)("HIP_CIRC").ToString) <> 0, "<tr><td style='background-color: #E7E4E4;'>Hip Circum</td><td style='' >" & _
                         "  <b style='padding-left:0.5cm;'> " & dtTempForm(tempFormCount)("HIP_CIRC").ToString & " cm </b></td></tr>", "")

                    sb_Td = sb_Td & If(Val(dtTempForm.Rows(tempFormCount)("MIDARM_CIRC").ToString) <> 0, "<tr><td style='background-color: #E7E4E4;'>Mid-Arm Circum</td><td style='' >" & _
                         "  <b style='padding-left:0.5cm;'> " & dtTempForm(tempFormCount)("MIDARM_CIRC").ToString & " cm </b></td></tr>", "")

                    sb_Td = sb_Td & If(Val(dtTempForm.Rows(tempFormCount)("HEADNECK_CIRC").ToString) <> 0, "<tr><td style='background-color: #E7E4E4;'>Head Neck Circum</td><td style='' >" & _
                         "  <b style='padding-left:0.5cm;'> " & dtTempForm(tempFormCount)("HEADNECK_CIRC").ToString & " cm </b></td></tr>", "")

                    sb_Td = sb_Td & If(Val(dtTempForm.Rows(tempFormCount)("SPO2").ToString) <> 0, "<tr><td style='background-color: #E7E4E4;'>SpO<sub>2</sub></td><td style='' >" & _
                        "  <b style='padding-left:0.5cm;'> " & dtTempForm(tempFormCount)("SPO2").ToString & " % </b></td></tr>", "")

                    sb_Td = sb_Td & If(Val(dtTempForm.Rows(tempFormCount)("CRT").ToString) <> 0, "<tr><td style='background-color: #E7E4E4;'>CRT</td><td style='' >" & _
                          "  <b style='padding-left:0.5cm;'>" & dtTempForm(tempFormCount)("CRT").ToString & " sec </b></td></tr>", "")

                    sb_Td = sb_Td & If(Val(dtTempForm.Rows(tempFormCount)("BLOOD_GLUCOSE").ToString) <> 0, "<tr><td style='background-color: #E7E4E4;'>BG Level</td><td style='' >" & _
                           "  <b style='padding-left:0.5cm;'>" & dtTempForm(tempFormCount)("BLOOD_GLUCOSE").ToString & " mg/dl </b></td></tr>", "")

                    ' Pain score and EWS are rounded to whole numbers with Format "0", so a stored
                    ' 3.6 shows as 4.
                    sb_Td = sb_Td & If(Val(dtTempForm.Rows(tempFormCount)("PAINSCORE_VITAL").ToString) <> 0, "<tr><td style='background-color: #E7E4E4;'>Pain Score</td><td style='' >" & _
                          "  <b style='padding-left:0.5cm;'>" & Format(Val(dtTempForm(tempFormCount)("PAINSCORE_VITAL").ToString), "0") & " </b></td></tr>", "")

                    sb_Td = sb_Td & If(Val(dtTempForm.Rows(tempFormCount)("NAC_EWS").ToString) <> 0, "<tr><td style='background-color: #E7E4E4;'>EWS</td><td style='' >" & _
                           "  <b style='padding-left:0.5cm;'>" & Format(Val(dtTempForm(tempFormCount)("NAC_EWS").ToString), "0") & " </b></td></tr>", "")

                    ' The vitals box is added only when at least one vital passed its non-zero
                    ' test, and adding it marks the form as having content.
                    If sb_Td <> String.Empty Then
                        sbDataAss.AppendLine("<div class='W40 FLM10   '>")
                        sbDataAss.AppendLine("<table style='width:100%;border:none;'cellspacing='0' cellpadding='5' class='TableData'>")
                        sbDataAss.AppendLine("<tr style='height: 26px;'><td  class='PrintSubTitle'>Vitals Information</td></tr>")
                        sbDataAss.AppendLine("<tr><td><table style='border:1px solid #dcdbdb;' cellspacing='0' cellpadding='5' class='TableData' >" & sb_Td & "<table></td></tr></table>")
                        sbDataAss.AppendLine("</table>")
                        sbDataAss.AppendLine("</div>")
                        ipCount = 1
                    End If

                    sb_Td = String.Empty

                    'Psychological
                    sb_Td = sb_Td & IIf(dtTempForm.Rows(tempFormCount)("CHANGE_BEHAVIOUR").ToString = "Y", "Change in behaviour,", "")
                    ' From here, each psychological flag set to Y adds its label followed by a
                    ' comma, and a flag with any other value adds nothing.
                    sb_Td = sb_Td & IIf(dtTempForm.Rows(tempFormCount)("HYPERACTIVE").ToString = "Y", " Hyperactive,", "")
                    sb_Td = sb_Td & IIf(dtTempForm.Rows(tempFormCount)("PSYCHO_NONE").ToString = "Y", "No problem found,", "")
                    sb_Td = sb_Td & IIf(dtTempForm.Rows(tempFormCount)("WITHDRAWN").ToString = "Y", " Withdrawn,", "")
                    sb_Td = sb_Td & IIf(dtTempForm.Rows(tempFormCount)("DEPRESSION").ToString = "Y", " Depression,", "")
                    sb_Td = sb_Td & IIf(dtTempForm.Rows(tempFormCount)("SCHOOL_ANX").ToString = "Y", " School Anxiety, ", "")

                    sb_Td = sb_Td & IIf(dtTempForm.Rows(tempFormCount)("NERVOUS").ToString = "Y", " Nervousness,", "")
                    sb_Td = sb_Td & IIf(dtTempForm.Rows(tempFormCount)("ANX").ToString = "Y", " Anxiety, ", "")
                    sb_Td = sb_Td & IIf(dtTempForm.Rows(tempFormCount)("UNCOOP").ToString = "Y", " Uncooperative,", "")
                    sb_Td = sb_Td & IIf(dtTempForm.Rows(tempFormCount)("ANGRY").ToString = "Y", " Angry, ", "")
                    sb_Td = sb_Td & IIf(dtTempForm.Rows(tempFormCount)("AGITATED").ToString = "Y", " Agitated,", "")
                    sb_Td = sb_Td & IIf(dtTempForm.Rows(tempFormCount)("COMBATIVE").ToString = "Y", " Combative,", "")

                    sb_Td = sb_Td & IIf(dtTempForm.Rows(tempFormCount)("AGGRESSIVE").ToString = "Y", " Aggressive,", "")
                    sb_Td = sb_Td & IIf(dtTempForm.Rows(tempFormCount)("COMMUNICATE").ToString = "Y", " Communicating Well,", "")
                    sb_Td = sb_Td & IIf(dtTempForm.Rows(tempFormCount)("CRYING").ToString = "Y", " Crying, ", "")
                    sb_Td = sb_Td & IIf(dtTempForm.Rows(tempFormCount)("IRRITABLE").ToString = "Y", " Irritable,", "")
                    ' OTHER writes whatever text OPC_PHY_OTHER holds, followed by the same
                    ' trailing comma.
                    sb_Td = sb_Td & IIf(dtTempForm.Rows(tempFormCount)("OTHER").ToString = "Y", dtTempForm.Rows(tempFormCount)("OPC_PHY_OTHER").ToString & ",", "")

                    If sb_Td <> String.Empty Then
                        sbDataAss.AppendLine("<div class='W40 FLM10   '>")
                        sbDataAss.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                        sbDataAss.AppendLine("<tr><td class='PrintSubTitle'>Psychological</td></tr>")
                        ' Only the last character is cut off. For Hyperactive plus Angry the text
                        ' is " Hyperactive, Angry, ", so the trailing space is removed and the
                        ' final comma stays. For Hyperactive alone, the comma itself is removed.
                        ' Substring is safe here because the text is known to be non-empty.
                        sbDataAss.AppendLine("<tr><td style='white-space: pre-wrap;' >" & sb_Td.Substring(0, sb_Td.Length - 1) & "</td></tr>")

                        sbDataAss.AppendLine("</table>")
                        sbDataAss.AppendLine("</div>")
                        ipCount = 1
                    End If

                    sb_Td = String.Empty
                    'Social


                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("OPC_LIVING").ToString <> "", "<tr><td>Living with</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("OPC_LIVING") & "</b></td></tr>", "")
                    ' Social rows show text fields when they are non-empty and counts when Val is
                    ' non-zero, each as a label and value pair.
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("OPC_RELATION").ToString <> "", "<tr><td>Relationship</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("OPC_RELATION") & "</b></td></tr>", "")
                    sb_Td = sb_Td & If(Val(dtTempForm.Rows(tempFormCount)("OPN_NO_PEOPLE").ToString) <> 0, "<tr><td>No. of people living with</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("OPN_NO_PEOPLE") & "</b></td></tr>", "")
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("OPC_FATHER").ToString <> "", "<tr><td>Father's job</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("OPC_FATHER") & "</b></td></tr>", "")

                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("SMOKING").ToString() = "Y", "<tr><td>Smoking</td><td>:<b>Yes</b></td></tr>", "")
                    sb_Td = sb_Td & If(Val(dtTempForm.Rows(tempFormCount)("NO_SIG").ToString) <> 0, "<tr><td>Number of Cigarette/Day</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("NO_SIG") & "</b></td></tr>", "")

                    ' A Y in QUIT adds both a Quit row and a When row. The When value is printed
                    ' as stored, so a null date gives an empty value after the colon.
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("QUIT").ToString = "Y", "<tr><td>Quit</td><td>:<b>Yes</b></td></tr>", "")
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("QUIT").ToString = "Y", "<tr><td>When</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("QUIT_WHEN") & "</b></td></tr>", "")
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("ALCOHOL").ToString() = "Y", "<tr><td>Alcoholic</td><td>:<b>Yes</b></td></tr>", "")
                    sb_Td = sb_Td & If(Val(dtTempForm.Rows(tempFormCount)("NO_ALCOHOL").ToString) <> 0, "<tr><td>Number of ml/Day</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("NO_ALCOHOL") & "</b></td></tr>", "")
                    ' Stopping alcohol follows the same two-row pattern as quitting smoking: a Yes
                    ' row and a When row printed from ALCOHOLQUIT_WHEN.
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("ALCOHOLQUIT").ToString() = "Y", "<tr><td>Stopped</td><td>:<b>Yes</b></td></tr>", "")
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("ALCOHOLQUIT").ToString = "Y", "<tr><td>When</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("ALCOHOLQUIT_WHEN") & "</b></td></tr>", "")
                    ' A null JOB gives no row. Y shows Employed and any other value shows
                    ' Unemployed.
                    If Not IsDBNull(dtTempForm.Rows(tempFormCount)("JOB")) Then
                        If dtTempForm.Rows(tempFormCount)("JOB") = "Y" Then
                            sb_Td = sb_Td & "<tr><td>Job</td><td>:<b>Employed</b></td></tr>"
                        Else
                            sb_Td = sb_Td & "<tr><td>Job</td><td>:<b>Unemployed</b></td></tr>"
                        End If
                    End If
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("EDUCATION").ToString() = "Y", "<tr><td>Education Needed</td><td>:<b>Yes</b></td></tr>", "")
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("INSURANCE").ToString() = "Y", "<tr><td>Insurance</td><td>:<b>Yes</b></td></tr>", "")

                    ' The Social box is added only when at least one social row was produced.
                    If sb_Td <> String.Empty Then
                        sbDataAss.AppendLine("<div class='W40 FLM10  '>")
                        sbDataAss.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                        sbDataAss.AppendLine("<tr><td class='PrintSubTitle'>Social</td></tr>")
                        sbDataAss.AppendLine("<tr><td><table>" & sb_Td & "</table></td></tr>")
                        sbDataAss.AppendLine("</table>")
                        sbDataAss.AppendLine("</div>")
                        ipCount = 1
                    End If

                    sb_Td = String.Empty

                    'Pain Assessment


                    If dtTempForm(tempFormCount)("PAIN").ToString = "Y" Then
                        ' Y and N give a yes or no statement about pain, and any other value adds
                        ' nothing.
                        sb_Td = sb_Td & "<tr><td colspan='2'>Patient expresses or exhibits presence of pain &nbsp&nbsp:Yes</td></tr>"
                    ElseIf dtTempForm(tempFormCount)("PAIN").ToString = "N" Then
                        sb_Td = sb_Td & "<tr><td colspan='2'>Patient expresses or exhibits presence of pain &nbsp&nbsp:No</td></tr>"
                    Else
                        sb_Td = sb_Td & ""
                    End If


                    ' Any non-empty score adds the score row and a scale image chosen by the
                    ' care-desk setting. A disabled ticked checkbox is then placed under the image
                    ' with a left margin set by the scale. The W scale places only even scores 0
                    ' to 10, so 6 sits at 51%. The other scale places every whole score 0 to 10,
                    ' so 6 sits at 56%. Any other score text gets the image but no marker.
                    If dtTempForm(tempFormCount)("PAIN_SCORE").ToString <> "" Then
                        sb_Td = sb_Td & "<tr><td>Pain Score:  " & dtTempForm(tempFormCount)("PAIN_SCORE").ToString & "</td><td></td></tr>"
                        sb_Td = sb_Td & "<tr><td colspan='2'><div align='centre'><img id='imgpainlevels' src=" & IIf(objcaresdto.PAINSCALE = "W", "../img/PainScore.jpg", "../img/UPainScore.jpg") & " style='max-width:98%;' /></div></td></tr>"
                        If objcaresdto.PAINSCALE = "W" Then
                            If dtTempForm(tempFormCount)("PAIN_SCORE").ToString = "0" Then
                                sb_Td = sb_Td & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:6%' disabled /></td></tr>"
                            ElseIf dtTempForm(tempFormCount)("PAIN_SCORE").ToString = "2" Then
                                sb_Td = sb_Td & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:21%' disabled /></td></tr>"
                            ElseIf dtTempForm(tempFormCount)("PAIN_SCORE").ToString = "4" Then
                                sb_Td = sb_Td & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:36%' disabled /></td></tr>"
                            ElseIf dtTempForm(tempFormCount)("PAIN_SCORE").ToString = "6" Then
                                sb_Td = sb_Td & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:51%' disabled /></td></tr>"
                            ElseIf dtTempForm(tempFormCount)("PAIN_SCORE").ToString = "8" Then
                                sb_Td = sb_Td & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:66%' disabled /></td></tr>"
                            ElseIf dtTempForm(tempFormCount)("PAIN_SCORE").ToString = "10" Then
                                sb_Td = sb_Td & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:80%' disabled /></td></tr>"
                            End If
                        Else
                            If dtTempForm(tempFormCount)("PAIN_SCORE").ToString = "0" Then
                                sb_Td = sb_Td & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:19%' disabled /></td></tr>"
                            ElseIf dtTempForm(tempFormCount)("PAIN_SCORE").ToString = "1" Then
                                sb_Td = sb_Td & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:25%' disabled /></td></tr>"
                            ElseIf dtTempForm(tempFormCount)("PAIN_SCORE").ToString = "2" Then
                                sb_Td = sb_Td & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:31%' disabled /></td></tr>"
                            ElseIf dtTempForm(tempFormCount)("PAIN_SCORE").ToString = "3" Then
                                sb_Td = sb_Td & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:37%' disabled /></td></tr>"
                            ElseIf dtTempForm(tempFormCount)("PAIN_SCORE").ToString = "4" Then
                                sb_Td = sb_Td & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:44%' disabled /></td></tr>"
                            ElseIf dtTempForm(tempFormCount)("PAIN_SCORE").ToString = "5" Then
                                sb_Td = sb_Td & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:50%' disabled /></td></tr>"
                            ElseIf dtTempForm(tempFormCount)("PAIN_SCORE").ToString = "6" Then
                                sb_Td = sb_Td & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:56%' disabled /></td></tr>"
                            ElseIf dtTempForm(tempFormCount)("PAIN_SCORE").ToString = "7" Then
                                sb_Td = sb_Td & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:63%' disabled /></td></tr>"
                            ElseIf dtTempForm(tempFormCount)("PAIN_SCORE").ToString = "8" Then
                                sb_Td = sb_Td & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:69%' disabled /></td></tr>"
                            ElseIf dtTempForm(tempFormCount)("PAIN_SCORE").ToString = "9" Then
                                sb_Td = sb_Td & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:75%' disabled /></td></tr>"
                            ElseIf dtTempForm(tempFormCount)("PAIN_SCORE").ToString = "10" Then
                                sb_Td = sb_Td & "<tr><td colspan='2'><input type='checkbox' checked='checked' style='margin-left:81%' disabled /></td></tr>"
                            End If
                        End If
                    End If

                    ' With RADIATION set to Y, the remark is shown when present and a plain Yes
                    ' otherwise.
                    If dtTempForm(tempFormCount)("RADIATION").ToString() = "Y" Then
                        sb_Td = sb_Td & If(dtTempForm(tempFormCount)("RADIATION_REMARK").ToString <> "", "<tr><td>Radiation</td><td>:" & dtTempForm.Rows(tempFormCount)("RADIATION_REMARK") & "</td></tr>", "<tr><td>Radiation</td><td>:Yes</td></tr>")
                    End If
                    ' Records whether the Pain Assessment box has been opened. That box is left
                    ' without its closing div so the pain-detail table can be placed inside it.
                    ' The matching closing tag is written in one of the two branches after the
                    ' detail query.
                    Dim PainAssAndFunAss As Boolean = False
                    If sb_Td <> String.Empty Then
                        PainAssAndFunAss = True

                        sbDataAss.AppendLine("<div class='W60 FLM10'>")
                        sbDataAss.AppendLine("<table style='width:100%;border:none;'cellspacing='0' cellpadding='5' class='TableData'>")
                        sbDataAss.AppendLine("<tr><td class='PrintSubTitle'>Pain Assessment</td></tr>")
                        sbDataAss.AppendLine("<tr><td><table>" & sb_Td & "</table></td></tr>")
                        sbDataAss.AppendLine("</table>")
                        ipCount = 1
                    End If

                    ' Detail rows are keyed by the form's NA_CODE and NA_slno.
                    dtPainAssNurse = objVitalsBLL.GetNursesPainAssessment(dtTempForm.Rows(tempFormCount)("NA_CODE"), dtTempForm.Rows(tempFormCount)("NA_slno"))

                    sb_Td = String.Empty
                    ' Rows are numbered from 1 by the loop index. The Character column comes from
                    ' a separate lookup made once per row with that row's NCH_CODE. A null
                    ' radiation gives an empty cell.
                    For i As Integer = 0 To dtPainAssNurse.Rows.Count - 1

                        sb_Td = sb_Td & "<tr><td class='TableData' >" & (i + 1) & " </td>"
                        sb_Td = sb_Td & "<td class='TableData' >" & dtPainAssNurse.Rows(i)("NP_LOCATION").ToString() & "</td>"
                        sb_Td = sb_Td & "<td class='TableData' >" & dtPainAssNurse.Rows(i)("NP_INTENSITY").ToString() & "</td>"
                        sb_Td = sb_Td & "<td class='TableData' >" & objVitalsBLL.GetNursesCharacterAssessment(dtPainAssNurse.Rows(i)("NCH_CODE").ToString()).ToString() & "</td>"
                        sb_Td = sb_Td & "<td class='TableData' >" & dtPainAssNurse.Rows(i)("NP_FREQ").ToString() & "</td>"
                        sb_Td = sb_Td & "<td class='TableData' >" & dtPainAssNurse.Rows(i)("NP_DURATION").ToString() & "</td>"
                        If Not IsDBNull(dtPainAssNurse.Rows(i)("NP_RADIATION")) Then
                            sb_Td = sb_Td & "<td class='TableData' >" & dtPainAssNurse.Rows(i)("NP_RADIATION").ToString() & "</td>"
                        Else
                            sb_Td = sb_Td & "<td class='TableData'></td>"
                        End If
                        sb_Td = sb_Td & "</tr>"
                    Next

                    ' When detail rows exist, a fresh box is opened only if the summary box is not
                    ' already open, and the subtitle is added only in that case. The closing div
                    ' written after the table then closes whichever box is open.
                    If sb_Td <> String.Empty Then
                        If PainAssAndFunAss = False Then
                            sbDataAss.AppendLine("<div class='W40 FLM10  '>")
                        End If

                        sbDataAss.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                        If dtTempForm.Rows(tempFormCount)("RADIATION").ToString() <> "Y" Then
                            If PainAssAndFunAss = False Then
                                sbDataAss.AppendLine("<tr><td class='PrintSubTitle'>Pain Assessment</td></tr>")
                            End If

                        End If
                        ' The detail table uses fixed layout with set column widths, so long
                        ' location or intensity text wraps inside its column instead of widening
                        ' the table.
                        sbDataAss.AppendLine("<tr><td><div class='DashContent  ' style='margin-top:0px;' ><table class='TableData FS11 TableDataHover' style='width:100%;table-layout: fixed'>")
                        sbDataAss.AppendLine("<tr><td class='TableHead' style='width:5%' >Sl#</td><td class='TableHead' style='width:23%;word-wrap: break-word;' >Location</td><td class='TableHead' style='width:15%;    word-wrap: break-word;' >Intensity</td><td class='TableHead' style='width:15%;    word-wrap: break-word;' >Character</td><td class='TableHead' style='width:15%;    word-wrap: break-word;' >Frequency</td><td class='TableHead' style='width:15%;    word-wrap: break-word;'>Duration</td><td class='TableHead' style='width:15%;    word-wrap: break-word;' >Radiation</td></tr>")
                        sbDataAss.AppendLine(sb_Td & "</table></div></td></tr>")
                        sbDataAss.AppendLine("</table>")
                        sbDataAss.AppendLine("</div>")
                        ipCount = 1
                    ElseIf PainAssAndFunAss = True Then
                        sbDataAss.AppendLine("</div>")
                    End If

                    'Nutritional
                    sb_Td = String.Empty

                    ' Nutritional rows: Y flags give Yes rows, and special diet shows its
                    ' specification text when present and Yes otherwise.
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("NORMAL_DIET").ToString = "Y", "<tr><td>Normal Diet</td><td>:<b>Yes</b></td></tr>", "")
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("SPECIAL_DIET").ToString = "Y", "<tr><td>Special diet/tube feeding, specify</td><td>:<b>" & IIf(dtTempForm.Rows(tempFormCount)("OPC_SPECIAL_DIET").ToString <> "", dtTempForm(tempFormCount)("OPC_SPECIAL_DIET").ToString, "Yes") & "</b></td></tr>", "")
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("BMI_RANGE").ToString = "Y", "<tr><td>BMI < 8 or > 30</td><td>:<b>Yes</b></td></tr>", "")
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("BREAST_FEED").ToString = "Y", "<tr><td>Breast Feeding</td><td>:<b>Yes</b></td></tr>", "")
                    ' Breast-feeding frequency is shown only with the Y flag. Duration, and the
                    ' bottle and tube detail fields below, appear whenever they are not null,
                    ' whatever their parent flag says.
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("BREAST_FEED").ToString = "Y", "<tr><td style='padding-left: 25px;' >Frequency</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("BREAST_FREQ") & "</b></td></tr>", "")
                    sb_Td = sb_Td & If(Not IsDBNull(dtTempForm.Rows(tempFormCount)("BREAST_DURATION")), "<tr><td style='padding-left: 25px;' >Duration</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("BREAST_DURATION") & "</b></td></tr>", "")
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("BREAST_SOLIDS").ToString = "Y", "<tr><td>Solids</td><td>:<b>Yes</b></td></tr>", "")
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("BOTTLE_FORMULA").ToString = "Y", "<tr><td>Bottle Feeding</td><td>:<b>Yes</b></td></tr>", "")
                    sb_Td = sb_Td & If(Not IsDBNull(dtTempForm.Rows(tempFormCount)("BOTTLE_TYPE")), "<tr><td  style='padding-left: 25px;'>Formula</td><td >:<b>" & dtTempForm.Rows(tempFormCount)("BOTTLE_TYPE") & "</b></td></tr>", "")
                    sb_Td = sb_Td & If(Not IsDBNull(dtTempForm.Rows(tempFormCount)("BOTTLE_AMOUNT")), "<tr><td  style='padding-left: 25px;' >Amount</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("BOTTLE_AMOUNT") & "</b></td></tr>", "")
                    sb_Td = sb_Td & If(Not IsDBNull(dtTempForm.Rows(tempFormCount)("BOTTLE_FRQ")), "<tr><td  style='padding-left: 25px;'>Frequency</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("BOTTLE_FRQ") & "</b></td></tr>", "")

                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("TUBE_FEED").ToString = "Y", "<tr><td>Tube Feeding</td><td>:<b>Yes</b></td></tr>", "")
                    sb_Td = sb_Td & If(Not IsDBNull(dtTempForm.Rows(tempFormCount)("TUBE_FORMULA")), "<tr><td  style='padding-left: 25px;'>Formula Type</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("TUBE_FORMULA") & "</b></td></tr>", "")
                    sb_Td = sb_Td & If(Not IsDBNull(dtTempForm.Rows(tempFormCount)("TUBE_AMOUNT")), "<tr><td  style='padding-left: 25px;'>Amount</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("TUBE_AMOUNT") & "</b></td></tr>", "")
                    sb_Td = sb_Td & If(Not IsDBNull(dtTempForm.Rows(tempFormCount)("TUVE_FREQ")), "<tr><td  style='padding-left: 25px;'>Frequency</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("TUVE_FREQ") & "</b></td></tr>", "")
                    ' Food type shows Vegetarian for V and Non-Vegetarian for any other non-null
                    ' value. Null gives no row.
                    sb_Td = sb_Td & If(Not IsDBNull(dtTempForm.Rows(tempFormCount)("NAC_VEGNONVEG")), "<tr><td>Food Type</td><td>:<b>" & IIf(dtTempForm.Rows(tempFormCount)("NAC_VEGNONVEG") = "V", "Vegetarian", "Non-Vegetarian") & "</b></td></tr>", "")

                    ' The Nutritional Screening box is added only when at least one row was
                    ' produced.
                    If sb_Td <> String.Empty Then
                        sbDataAss.AppendLine("<div class='W40 FLM10  '>")
                        sbDataAss.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                        sbDataAss.AppendLine("<tr><td class='PrintSubTitle'>Nutritional Screening</td></tr>")
                        sbDataAss.AppendLine("<tr><td><table>" & sb_Td & "</table></td></tr>")
                        sbDataAss.AppendLine("</table>")
                        sbDataAss.AppendLine("</div>")
                        ipCount = 1
                    End If

                    ' Dependency rows for the functional box are collected next. Items under Needs
                    ' Supervision and Musculoskeletal are indented with left padding.
                    sb_Td = String.Empty

                    'Functional Assessment

                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("SELF_CARE").ToString = "Y", "<tr><td>Self Caring</td><td>:<b>Yes</b></td></tr>", "")
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("SUPERVISION").ToString = "Y", "<tr><td>Needs Supervision/Totally Dependent in</td><td>:<b>Yes</b></td></tr>", "")
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("FEEDING").ToString = "Y", "<tr><td  style='padding-left: 25px;'>Feeding</td><td>:<b>Yes</b></td></tr>", "")
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("TOILRTING").ToString = "Y", "<tr><td  style='padding-left: 25px;'>Toileting</td><td>:<b>Yes</b></td></tr>", "")
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("HYGIENE").ToString = "Y", "<tr><td  style='padding-left: 25px;'>Hygiene</td><td>:<b>Yes</b></td></tr>", "")
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("AMBUTATION").ToString = "Y", "<tr><td  style='padding-left: 25px;'>Ambulation</td><td>:<b>Yes</b></td></tr>", "")
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("MUSCULO").ToString = "Y", "<tr><td>Musculoskeletal</td><td>:<b>Yes</b></td></tr>", "")
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("DEFORMITIES").ToString = "Y", "<tr><td  style='padding-left: 25px;'>Deformities</td><td>:<b>Yes</b></td></tr>", "")
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("AMPUTEE").ToString = "Y", "<tr><td  style='padding-left: 25px;'>Amputee</td><td>:<b>Yes</b></td></tr>", "")
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("CONTRACTA").ToString = "Y", "<tr><td  style='padding-left: 25px;'>Contractures</td><td>:<b>Yes</b></td></tr>", "")
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("BEDRIDDEN").ToString = "Y", "<tr><td  style='padding-left: 25px;'>Bedridden</td><td>:<b>Yes</b></td></tr>", "")


                    Dim functionalassessment As String = String.Empty

                    Dim AssistDevice As String = ""
                    ' There are two layouts. When any dependency row exists, the assistive-device
                    ' rows and the screening rows follow it in one nested table. Otherwise the
                    ' device rows and the screening rows are laid out on their own in the Else
                    ' branch.
                    If sb_Td <> String.Empty Then


                        ' In this branch the device rows are built first and placed ahead of the
                        ' screening rows, so they come straight after the dependency rows.
                        AssistDevice = AssistDevice & If(dtTempForm.Rows(tempFormCount)("ASSIST_NONE").ToString = "Y", "<tr><td  style='padding-left: 25px;'>None</td><td><b></b></td></tr>", "")
                        AssistDevice = AssistDevice & If(dtTempForm.Rows(tempFormCount)("ASSIST_USE").ToString = "Y", "<tr><td  style='padding-left: 25px;'>Uses any Assistive device</td><td>:<b>Yes</b></td></tr>", "")

                        ' Screening rows show Yes, plus the specify text after a comma when
                        ' present. So NUTRI_SPECIFY "poor appetite" gives ":Yes,poor appetite".
                        functionalassessment = AssistDevice & functionalassessment & If(dtTempForm.Rows(tempFormCount)("NUTRI_SCREEN").ToString = "Y", "<tr><td style='width:20%'>Changes in Nutritonal Status</td><td style='white-space: pre-wrap;word-wrap: break-word;'>:<b>Yes</b>" & If(dtTempForm.Rows(tempFormCount)("NUTRI_SPECIFY").ToString <> "", "," & dtTempForm(tempFormCount)("NUTRI_SPECIFY").ToString, ""), "") & "</td></tr>"
                        functionalassessment = functionalassessment & If(dtTempForm.Rows(tempFormCount)("FUNCT_SCREEN").ToString = "Y", "<tr><td style='width:20%'>Changes in Functional Status</td><td style='white-space: pre-wrap;word-wrap: break-word;'>:<b>Yes</b>" & If(dtTempForm.Rows(tempFormCount)("FUNCT_SPECIFY").ToString <> "", "," & dtTempForm(tempFormCount)("FUNCT_SPECIFY").ToString, ""), "") & "</td></tr>"


                        If functionalassessment <> String.Empty Then
                            sbDataAss.AppendLine("<div class='W40 FLM10  '>")
                            sbDataAss.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                            sbDataAss.AppendLine("<tr><td class='PrintSubTitle'>Functional Assessment</td></tr>")
                            ' The caption row is added at the end of the dependency rows. That
                            ' places it directly above the device rows that start
                            ' functionalassessment.
                            If AssistDevice <> "" Then
                                sb_Td = sb_Td & "<tr><td>Uses any Assisting Equipments</td><td></td></tr>"
                            End If

                            sbDataAss.AppendLine("<tr><td><table>" & sb_Td & functionalassessment & "</table></td></tr>")
                            sbDataAss.AppendLine("</table>")
                            sbDataAss.AppendLine("</div>")
                            ipCount = 1
                        Else
                            sbDataAss.AppendLine("<div class='W40 FLM10  '>")

                            sbDataAss.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                            sbDataAss.AppendLine("<tr><td class='PrintSubTitle'>Functional Assessment</td></tr>")
                            sbDataAss.AppendLine("<tr><td><table>" & sb_Td & "</table></td></tr>")

                        End If
                        sbDataAss.AppendLine("</table>")
                        sbDataAss.AppendLine("</div>")
                        ipCount = 1
                    Else
                        ' Without dependency rows, the device rows are checked first. If any
                        ' exist, they head the box under their own caption.
                        functionalassessment = functionalassessment & If(dtTempForm.Rows(tempFormCount)("ASSIST_NONE").ToString = "Y", "<tr><td  style='padding-left: 25px;'>None</td><td><b></b></td></tr>", "")
                        functionalassessment = functionalassessment & If(dtTempForm.Rows(tempFormCount)("ASSIST_USE").ToString = "Y", "<tr><td  style='padding-left: 25px;'>Uses any Assistive Device</td><td>:<b>Yes</b></td></tr>", "")

                        If functionalassessment <> String.Empty Then
                            sbDataAss.AppendLine("<div class='W40 FLM10  '>")

                            sbDataAss.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                            sbDataAss.AppendLine("<tr><td class='PrintSubTitle'>Functional Assessment</td></tr>")
                            sb_Td = sb_Td & "<tr><td>Uses any Assistive Equipment</td><td></td></tr>"

                            sbDataAss.AppendLine("<tr><td><table>" & sb_Td & functionalassessment & "</table></td></tr>")

                            ' Emptied so the screening rows go into a second nested table of their
                            ' own inside the same box.
                            functionalassessment = String.Empty

                            functionalassessment = functionalassessment & If(dtTempForm.Rows(tempFormCount)("NUTRI_SCREEN").ToString = "Y", "<tr><td  >Changes in Nutritonal Status</td><td>:<b>Yes</b>" & If(dtTempForm.Rows(tempFormCount)("NUTRI_SPECIFY").ToString <> "", "," & dtTempForm(tempFormCount)("NUTRI_SPECIFY").ToString, "") & "</td></tr>", "")
                            functionalassessment = functionalassessment & If(dtTempForm.Rows(tempFormCount)("FUNCT_SCREEN").ToString = "Y", "<tr><td  >Changes in Functional Status</td><td>:<b>Yes</b>" & If(dtTempForm.Rows(tempFormCount)("FUNCT_SPECIFY").ToString <> "", "," & dtTempForm(tempFormCount)("FUNCT_SPECIFY").ToString, "") & "</td></tr>", "")

                            If functionalassessment <> String.Empty Then

                                sbDataAss.AppendLine("<tr><td><table>" & functionalassessment & "</table></td  ></tr>")
                            End If
                            ipCount = 1
                            sbDataAss.AppendLine("</table>")
                            sbDataAss.AppendLine("</div>")

                        Else
                            ' With neither dependency nor device rows, a box is made only when a
                            ' screening flag is Y.
                            functionalassessment = functionalassessment & If(dtTempForm.Rows(tempFormCount)("NUTRI_SCREEN").ToString = "Y", "<tr><td  >Changes in Nutritonal Status</td><td>:<b>Yes</b>" & If(dtTempForm.Rows(tempFormCount)("NUTRI_SPECIFY").ToString <> "", "," & dtTempForm(tempFormCount)("NUTRI_SPECIFY").ToString, "") & "</td></tr>", "")
                            functionalassessment = functionalassessment & If(dtTempForm.Rows(tempFormCount)("FUNCT_SCREEN").ToString = "Y", "<tr><td  >Changes in Functional Status</td><td>:<b>Yes</b>" & If(dtTempForm.Rows(tempFormCount)("FUNCT_SPECIFY").ToString <> "", "," & dtTempForm(tempFormCount)("FUNCT_SPECIFY").ToString, "") & "</td></tr>", "")

                            If functionalassessment <> String.Empty Then
                                sbDataAss.AppendLine("<div class='W40 FLM10  '>")

                                sbDataAss.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                                sbDataAss.AppendLine("<tr><td class='PrintSubTitle'>Functional Assessment</td></tr>")
                                sbDataAss.AppendLine("<tr><td  ><table>" & functionalassessment & "</table></td  ></tr>")
                                ipCount = 1
                                sbDataAss.AppendLine("</table>")
                                sbDataAss.AppendLine("</div>")
                            End If
                        End If
                    End If

                    ' The pediatric scoring rows reuse the pain-detail table variable. Their
                    ' serial numbers come from the data's SLNO column instead of the loop index.
                    dtPainAssNurse = objVitalsBLL.GetNursesFunctionalAssessment(dtTempForm.Rows(tempFormCount)("NA_CODE"), dtTempForm.Rows(tempFormCount)("NA_slno"))

                    sb_Td = String.Empty
                    For i As Integer = 0 To dtPainAssNurse.Rows.Count - 1
                        sb_Td = sb_Td & "<tr><td class='TableData' >" & dtPainAssNurse.Rows(i)("SLNO").ToString & " </td><td class='TableData' >" & dtPainAssNurse.Rows(i)("NC_DESC").ToString & "</td><td class='TableData' >" & dtPainAssNurse.Rows(i)("NF_SCORE").ToString & "</td><td class='TableData' >" & dtPainAssNurse.Rows(i)("NF_DESC").ToString & "</td></tr>"
                    Next

                    If sb_Td <> String.Empty Then
                        ' The Assessment-Pediatric box appears only when the scoring query
                        ' returned rows, showing category, score and description for each.
                        sbDataAss.AppendLine("<div class='W40 FLM10  '>")
                        sbDataAss.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                        sbDataAss.AppendLine("<tr><td class='PrintSubTitle'>Assessment-Pediatric</td></tr>")
                        sbDataAss.AppendLine("<tr><td><div class='DashContent  ' style='margin-top:0px;' ><table class='TableData FS11 TableDataHover' style='width:100%;' >")
                        sbDataAss.AppendLine("<tr><td class='TableHead' >Sl#</td><td class='TableHead' >Category</td><td class='TableHead' >Score</td><td class='TableHead' >Description </td></tr>")
                        sbDataAss.AppendLine(sb_Td & "</table></div></td></tr>")
                        sbDataAss.AppendLine("</table>")
                        sbDataAss.AppendLine("</div>")
                        ipCount = 1
                    End If



                    'sb current medication and past medication
                    Dim sb_Td_Med As String
                    ' Current medication goes into sb_Td with the immunization, tetanus and other
                    ' flags. Past medication is kept apart in sb_Td_Med so it can get its own
                    ' heading.
                    sb_Td_Med = String.Empty
                    sb_Td = String.Empty
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("MEDICATION").ToString = "", "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;' >" & dtTempForm(tempFormCount)("MEDICATION").ToString & "</td></tr>")
                    sb_Td_Med = sb_Td_Med & If(dtTempForm.Rows(tempFormCount)("NAC_PASTMEDICATION").ToString = "", "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;' >" & dtTempForm(tempFormCount)("NAC_PASTMEDICATION").ToString & "</td></tr>")

                    ' Y, N and U map to Yes, No and Unknown, and any other value adds nothing.
                    If dtTempForm.Rows(tempFormCount)("IMMUN_UPTODATE").ToString = "Y" Then
                        sb_Td = sb_Td & "<tr><td  >Immunization Upto Date:<b> Yes</b> </td></tr>"
                    ElseIf dtTempForm.Rows(tempFormCount)("IMMUN_UPTODATE").ToString = "N" Then
                        sb_Td = sb_Td & "<tr><td  >Immunization Upto Date: <b>No</b> </td></tr>"
                    ElseIf dtTempForm.Rows(tempFormCount)("IMMUN_UPTODATE").ToString = "U" Then
                        sb_Td = sb_Td & "<tr><td  >Immunization Upto Date: <b>Unknown</b> </td></tr>"
                    End If

                    ' A Y adds the tetanus date formatted dd/MM/yyyy. CDate on a null date throws,
                    ' which ends in the catch block and replaces the whole output with the failure
                    ' text. An N is shown as Unknown.
                    If dtTempForm.Rows(tempFormCount)("TETANUS").ToString = "Y" Then
                        sb_Td = sb_Td & "<tr><td  >Last Tetanus: <b>Yes</b></td></tr><tr><td  >Tetanus Date" & " :<b>" & CDate(dtTempForm.Rows(tempFormCount)("TETANUS_DATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "</b></td></tr>"
                    ElseIf dtTempForm.Rows(tempFormCount)("TETANUS").ToString = "N" Then
                        sb_Td = sb_Td & "<tr><td  >Last Tetanus:<b>Unknown</b> </td></tr>"
                    End If

                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("VIAGRA").ToString() = "Y", "<tr><td>Viagra use:<b>Yes</b></td><td></td></tr>", "")

                    ' The box appears when either the current or the past text exists. Or
                    ' evaluates both sides, which changes nothing here because both are plain
                    ' string tests.
                    If sb_Td <> String.Empty Or sb_Td_Med <> String.Empty Then
                        sbDataAss.AppendLine("<div class='W40 FLM10  '>")
                        sbDataAss.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                        ' The heading comes from the care-desk setting when it is non-blank after
                        ' trimming, and a fixed default is used otherwise.
                        If Not IsNothing(objcaresdto) Then
                            If Not String.IsNullOrEmpty(objcaresdto.MedHistHead.Trim()) Then
                                sbDataAss.AppendLine("<tr><td class='PrintSubTitle'>" & objcaresdto.MedHistHead.Trim() & "</td></tr>")
                            Else
                                sbDataAss.AppendLine("<tr><td class='PrintSubTitle'>Medicine History</td></tr>")
                            End If
                        Else
                            sbDataAss.AppendLine("<tr><td class='PrintSubTitle'>Medicine History</td></tr>")
                        End If

                        sbDataAss.AppendLine("<tr><td><table>" & sb_Td & "</table></td></tr>")


                        ' The past-medication heading is written only when past text exists, but
                        ' the nested table for it is appended either way.
                        If Not IsNothing(objcaresdto) Then
                            If sb_Td_Med <> String.Empty Then
                                If Not String.IsNullOrEmpty(objcaresdto.PastMedHistHead.Trim()) Then
                                    sbDataAss.AppendLine("<tr><td class='PrintSubTitle'>" & objcaresdto.PastMedHistHead.Trim() & "</td></tr>")
                                Else
                                    sbDataAss.AppendLine("<tr><td class='PrintSubTitle'>Past Medicine History</td></tr>")
                                End If
                            End If
                        End If

                        sbDataAss.AppendLine("<tr><td><table>" & sb_Td_Med & "</table></td></tr>")
                        sbDataAss.AppendLine("</table>")
                        sbDataAss.AppendLine("</div>")
                        ipCount = 1
                    End If

                    sb_Td = String.Empty

                    'Procedures
                    If Not IsDBNull(dtTempForm.Rows(tempFormCount)("NA_slno")) Then
                        Dim dtProc As New DataTable
                        Dim ipPrcSlno As Integer = 1
                        ' Procedures are read by the form's NA_slno only when that value is not
                        ' null.
                        dtProc = objCareDeskBLL.GetNurseProc(dtTempForm.Rows(tempFormCount)("NA_slno"))

                        If Not IsNothing(dtProc) Then
                            If dtProc.Rows.Count > 0 Then
                                sb_Td = sb_Td & "<tr><td colspan='2'>"
                                sb_Td = sb_Td & "<table style='width:100%' cellspacing='0' cellpadding='5' class='TableData'>"
                                sb_Td = sb_Td & "<tbody>"
                                For Each drProc As DataRow In dtProc.Rows
                                    If Not IsDBNull(drProc("PDC_DESC")) Then
                                        sb_Td = sb_Td & "<tr><td style='width:2%'>" & ipPrcSlno & ".</td><td style='word-wrap:break-word;width:98%;'>" & drProc("PDC_DESC") & "</td></tr>"


                                    End If
                                    ' The serial advances for every row, including rows with a
                                    ' null description that are not printed. So rows A, null, B
                                    ' are numbered 1 and 3.
                                    ipPrcSlno = ipPrcSlno + 1
                                Next

                                sb_Td = sb_Td & "</tbody></table></td></tr>"
                            End If
                        End If
                    End If
                    If sb_Td <> String.Empty Then
                        ' The Procedures box uses a fixed-layout nested table so long descriptions
                        ' wrap within the 98% column.
                        sbDataAss.AppendLine("<div class='W40 FLM10  '>")
                        sbDataAss.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                        sbDataAss.AppendLine("<tr><td class='PrintSubTitle'>Procedures</td></tr>")
                        sbDataAss.AppendLine("<tr><td><table style='width:90%;table-layout:fixed;'>" & sb_Td & "</table></td></tr>")
                        sbDataAss.AppendLine("</table>")
                        sbDataAss.AppendLine("</div>")
                        ipCount = 1
                    End If

                    sb_Td = String.Empty

                    ' For each milestone, code 2 means Met and 3 means Not Met. Any other value
                    ' adds no row.
                    If dtTempForm.Rows(tempFormCount)("SOCIAL_SMILE").ToString = "2" Then
                        sb_Td = sb_Td & "<tr><td>Social smile (4-8 weeks)</td><td>:Met</td></tr>"
                    ElseIf dtTempForm.Rows(tempFormCount)("SOCIAL_SMILE").ToString = "3" Then
                        sb_Td = sb_Td & "<tr><td>Social smile (4-8 weeks)</td><td>:Not Met</td></tr>"
                    End If

                    If dtTempForm.Rows(tempFormCount)("TEETH").ToString = "2" Then
                        sb_Td = sb_Td & "<tr><td>Teething start (4-7 months)</td><td>:Met</td></tr>"
                    ElseIf dtTempForm.Rows(tempFormCount)("TEETH").ToString = "3" Then
                        sb_Td = sb_Td & "<tr><td>Teething start (4-7 months)</td><td>:Not Met</td></tr>"
                    End If

                    If dtTempForm.Rows(tempFormCount)("SAT").ToString = "2" Then
                        sb_Td = sb_Td & "<tr><td>Sat alone unsupported (7-10months)</td><td>:Met</td></tr>"
                    ElseIf dtTempForm.Rows(tempFormCount)("SAT").ToString = "3" Then
                        sb_Td = sb_Td & "<tr><td>Sat alone unsupported (7-10months)</td><td>:Not Met</td></tr>"
                    End If

                    If dtTempForm.Rows(tempFormCount)("WALK").ToString = "2" Then
                        sb_Td = sb_Td & "<tr><td>Walked alone (12-18 months)</td><td>:Met</td></tr>"
                    ElseIf dtTempForm.Rows(tempFormCount)("WALK").ToString = "3" Then
                        sb_Td = sb_Td & "<tr><td>Walked alone (12-18 months)</td><td>:Not Met</td></tr>"
                    End If

                    If dtTempForm.Rows(tempFormCount)("WORDS").ToString = "2" Then
                        sb_Td = sb_Td & "<tr><td>Used words (12-18 months)</td><td>:Met</td></tr>"
                    ElseIf dtTempForm.Rows(tempFormCount)("WORDS").ToString = "3" Then
                        sb_Td = sb_Td & "<tr><td>Used words (12-18 months)</td><td>:Not Met</td></tr>"
                    End If

                    If dtTempForm.Rows(tempFormCount)("SENTENCE").ToString = "2" Then
                        sb_Td = sb_Td & "<tr><td>Used sentences (18-24 months)</td><td>:Met</td></tr>"
                    ElseIf dtTempForm.Rows(tempFormCount)("SENTENCE").ToString = "3" Then
                        sb_Td = sb_Td & "<tr><td>Used sentences (18-24 months)</td><td>:Not Met</td></tr>"
                    End If

                    If dtTempForm.Rows(tempFormCount)("TOILET").ToString = "2" Then
                        sb_Td = sb_Td & "<tr><td>Toilet training ( 18-24 months)</td><td>:Met</td></tr>"
                    ElseIf dtTempForm.Rows(tempFormCount)("TOILET").ToString = "3" Then
                        sb_Td = sb_Td & "<tr><td>Toilet training ( 18-24 months)</td><td>:Not Met</td></tr>"
                    End If

                    If sb_Td <> String.Empty Then
                        sbDataAss.AppendLine("<div class='W40 FLM10  '>")
                        sbDataAss.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                        sbDataAss.AppendLine("<tr><td class='PrintSubTitle'>Growth And Development</td></tr>")
                        ' The milestone table starts with its MileStone and Status header row,
                        ' followed by the collected rows.
                        sbDataAss.AppendLine("<tr><td><table><tr><td><b>MileStone<b/></td><td><b>Status<b/></td></tr>" & sb_Td & "</table></td></tr>")
                        sbDataAss.AppendLine("</table>")
                        sbDataAss.AppendLine("</div>")
                        ipCount = 1
                    End If

                    sb_Td = String.Empty

                    ' This flag gets a box of its own with an empty header row in place of a
                    ' subtitle.
                    sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("NAC_VisitWithIn42TO75").ToString = "Y", "<tr><td>Visit Within 42/75 Hours</td><td>:<b>Yes</b></td></tr>", "")

                    If sb_Td <> String.Empty Then
                        sbDataAss.AppendLine("<div class='W40 FLM10  '>")
                        sbDataAss.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>")
                        sbDataAss.AppendLine("<tr><td><b></b></td><td></td></tr>")
                        sbDataAss.AppendLine("<tr><td><table>" & sb_Td & "</table></td></tr>")
                        sbDataAss.AppendLine("</table>")
                        sbDataAss.AppendLine("</div>")
                        ipCount = 1
                    End If
                    ' From here on, the respiration, breath sound, LMP, diabetic and neurological
                    ' boxes are built as complete divs inside sb_Td rather than written to the
                    ' form body. They are later wrapped by the Emergency Registration box together
                    ' with the ER rows, so they appear inside it whether or not EntryFrom is CD.
                    Dim RespiRation As String = ""
                    'Respiration
                    sb_Td = String.Empty
                    Dim triageName As String = String.Empty
                    Dim triageDate As Object = dtTempForm.Rows(tempFormCount)("TRIAGE_DATE")
                    Dim triageCate As String = dtTempForm.Rows(tempFormCount)("TRIAGE").ToString
                    ' The triage date is shown in the invariant 12-hour pattern when it is not
                    ' null.
                    RespiRation = RespiRation & If(Not IsDBNull(dtTempForm.Rows(tempFormCount)("TRIAGE_DATE")), "<tr><td>Triage Date</td><td>:<b>" & CDate(dtTempForm.Rows(tempFormCount)("TRIAGE_DATE")).ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & "</b></td></tr>", "")

                    Dim objCas As New Cylaza.Mediware.CAS.Domain.CASettingsBLL
                    Dim dtTriageData As New DataTable
                    ' The triage master is loaded again for every form. When it has rows, the name
                    ' comes from the row whose TriageDefault equals the form's TRIAGE code, and
                    ' the last match wins. The fixed letter mappings below are used only when the
                    ' master is empty.
                    dtTriageData = objCas.LoadTriageMaster("")

                    If (dtTriageData.Rows.Count > 0) Then
                        For Each drTri As DataRow In dtTriageData.Rows
                            If (drTri("TriageDefault") = dtTempForm.Rows(tempFormCount)("TRIAGE").ToString) Then
                                triageName = drTri("TriageName")
                            End If
                        Next
                    Else
                        If dtTempForm.Rows(tempFormCount)("TRIAGE").ToString = "E" Then

                            triageName = "Expectant"
                        ElseIf dtTempForm.Rows(tempFormCount)("TRIAGE").ToString = "U" Then
                            triageName = "Urgent"
                        ElseIf dtTempForm.Rows(tempFormCount)("TRIAGE").ToString = "L" Then
                            triageName = "Less-urgent"
                        ElseIf dtTempForm.Rows(tempFormCount)("TRIAGE").ToString = "N" Then
                            triageName = "Non-urgent"
                        ElseIf dtTempForm.Rows(tempFormCount)("TRIAGE").ToString = "I" Then
                            triageName = "Immediate"
                        ElseIf dtTempForm.Rows(tempFormCount)("TRIAGE").ToString = "O" Then
                            triageName = "Observation"
                        ElseIf dtTempForm.Rows(tempFormCount)("TRIAGE").ToString = "W" Then
                            triageName = "Wait"
                        ElseIf dtTempForm.Rows(tempFormCount)("TRIAGE").ToString = "D" Then
                            triageName = "Dismiss"
                        ElseIf dtTempForm.Rows(tempFormCount)("TRIAGE").ToString = "R" Then
                            triageName = "Resistant"
                        End If
                    End If

                    ' The category row is added only when a name was found by either route.
                    If triageName <> "" Then
                        RespiRation = RespiRation & If(Not IsDBNull(dtTempForm.Rows(tempFormCount)("TRIAGE")), "<tr><td>Triage Category</td><td>:<b>" & triageName & "</b></td></tr>", "")
                    End If

                    triageName = String.Empty
                    ' triageName is reused here for the breathing type. O shows the free text in
                    ' RESP_REMARKS.
                    If dtTempForm.Rows(tempFormCount)("RESP_TYPE").ToString = "N" Then

                        triageName = "Normal"
                    ElseIf dtTempForm.Rows(tempFormCount)("RESP_TYPE").ToString = "S" Then
                        triageName = "Stridor"
                    ElseIf dtTempForm.Rows(tempFormCount)("RESP_TYPE").ToString = "L" Then
                        triageName = "Laboured"
                    ElseIf dtTempForm.Rows(tempFormCount)("RESP_TYPE").ToString = "D" Then
                        triageName = "Dyspnoea"
                    ElseIf dtTempForm.Rows(tempFormCount)("RESP_TYPE").ToString = "O" Then
                        triageName = dtTempForm.Rows(tempFormCount)("RESP_REMARKS").ToString
                    End If
                    If triageName <> String.Empty Then
                        RespiRation = RespiRation & "<tr><td>Respiration</td><td>:<b>" & triageName & "</b></td></tr>"
                    End If
                    ' PEFR is shown in L/min when Val of the stored value is non-zero.
                    RespiRation = RespiRation & If(Val(dtTempForm.Rows(tempFormCount)("RESP_PEFR").ToString) <> 0, "<tr><td>PEFR</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("RESP_PEFR") & "</b> L/min</td></tr>", "")


                    ' The respiration box is added to sb_Td only when at least one of date,
                    ' category, type or PEFR produced a row.
                    If RespiRation <> String.Empty Then

                        sb_Td = sb_Td & "<div class='W40 FLM10  '>"
                        sb_Td = sb_Td & "<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>"
                        sb_Td = sb_Td & "<tr><td class='PrintSubTitle'><b>Respiration</b></td><td></td></tr>"
                        sb_Td = sb_Td & "<tr><td><table>" & RespiRation & "</table></td></tr>"

                        sb_Td = sb_Td & "</table>"
                        sb_Td = sb_Td & "</div>"

                        ipCount = 1
                    End If

                    'Breathsound
                    Dim BreathSound As String = ""
                    ' The Normal row appears for Y. Right and left findings appear whenever they
                    ' are not null.
                    BreathSound = BreathSound & If(dtTempForm.Rows(tempFormCount)("BREATH_NORMAL").ToString = "Y", "<tr><td>Normal</td><td>:Yes</td></tr>", "")
                    BreathSound = BreathSound & If(Not IsDBNull(dtTempForm.Rows(tempFormCount)("BREATH_RIGHT")), "<tr><td>Right</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("BREATH_RIGHT") & "</b></td></tr>", "")
                    BreathSound = BreathSound & If(Not IsDBNull(dtTempForm.Rows(tempFormCount)("BREATH_LEFT")), "<tr><td>Left</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("BREATH_LEFT") & "</b></td></tr>", "")

                    If BreathSound <> String.Empty Then
                        sb_Td = sb_Td & "<div class='W40 FLM10  '>"
                        sb_Td = sb_Td & "<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>"
                        sb_Td = sb_Td & "<tr><td class='PrintSubTitle'>Breath Sounds</td><td></td></tr>"
                        sb_Td = sb_Td & "<tr><td><table>" & BreathSound & "</table></td></tr>"

                        sb_Td = sb_Td & "</table>"
                        sb_Td = sb_Td & "</div>"
                        ipCount = 1
                    End If
                    'PregnantDetails
                    Dim LmpDetails As String = ""
                    ' The LMP box holds the date when not null, the weeks when non-zero, and the
                    ' remarks when LMP_OTHER is Y.
                    LmpDetails = LmpDetails & If(Not IsDBNull(dtTempForm.Rows(tempFormCount)("LMP_DATE")), "<tr><td>Date</td><td>:<b>" & CDate(dtTempForm.Rows(tempFormCount)("LMP_DATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "</b></td></tr>", "")
                    LmpDetails = LmpDetails & If(Val(dtTempForm.Rows(tempFormCount)("LMP_WEEKS").ToString) <> 0, "<tr><td>Pregnant (Wks)</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("LMP_WEEKS") & "</b></td></tr>", "")
                    LmpDetails = LmpDetails & If(dtTempForm.Rows(tempFormCount)("LMP_OTHER").ToString = "Y", "<tr><td>Other</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("LMP_REMARKS") & "</b></td></tr>", "")

                    If LmpDetails <> String.Empty Then
                        sb_Td = sb_Td & "<div class='W40 FLM10  '>"
                        sb_Td = sb_Td & "<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>"
                        sb_Td = sb_Td & "<tr><td class='PrintSubTitle'>LMP Details</td><td></td></tr>"
                        sb_Td = sb_Td & "<tr><td><table>" & LmpDetails & "</table></td></tr>"

                        sb_Td = sb_Td & "</table>"
                        sb_Td = sb_Td & "</div>"
                        ipCount = 1
                    End If

                    'DiabeticSelfcare
                    Dim DiabeticCare As String = ""

                    ' Each diabetic item is gated on Val of its code being non-zero and shows the
                    ' matching description text.
                    DiabeticCare = DiabeticCare & If(Val(dtTempForm.Rows(tempFormCount)("BG_CODE").ToString) <> 0, "<tr><td>BG Meter</td><td style='width:70%;word-wrap: break-word;'>:<b>" & dtTempForm.Rows(tempFormCount)("BG_DESC").ToString & "</b></td></tr>", "")
                    DiabeticCare = DiabeticCare & If(Val(dtTempForm.Rows(tempFormCount)("INJ_CODE").ToString) <> 0, "<tr><td>Inj Device</td><td style='width:70%;word-wrap: break-word;'>:<b>" & dtTempForm.Rows(tempFormCount)("INJ_DESC").ToString & "</b></td></tr>", "")

                    DiabeticCare = DiabeticCare & If(Val(dtTempForm.Rows(tempFormCount)("NEE_CODE").ToString) <> 0, "<tr><td>Needle</td><td style='width:70%;word-wrap: break-word;'>:<b>" & dtTempForm.Rows(tempFormCount)("NEE_DESC").ToString & "</b></td></tr>", "")
                    DiabeticCare = DiabeticCare & If(Val(dtTempForm.Rows(tempFormCount)("IN_CODE").ToString) <> 0, "<tr><td>Infiltrate</td><td style='width:70%;word-wrap: break-word;'>:<b>" & dtTempForm.Rows(tempFormCount)("IN_DESC").ToString & "</b></td></tr>", "")

                    If DiabeticCare <> String.Empty Then
                        sb_Td = sb_Td & "<div class='W40 FLM10  '>"
                        sb_Td = sb_Td & "<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>"
                        sb_Td = sb_Td & "<tr><td class='PrintSubTitle'>Diabetic Self Care</td><td></td></tr>"
                        sb_Td = sb_Td & "<tr><td><table style='width: 100%;table-layout: fixed;'>" & DiabeticCare & "</table></td></tr>"

                        sb_Td = sb_Td & "</table>"
                        sb_Td = sb_Td & "</div>"
                        ipCount = 1
                    End If

                    ' The four response flags each add a Yes row. The change flags are gathered
                    ' separately so they can sit under their own subheading.
                    Dim NeuroAssessment As String = ""
                    'Neurological assessment
                    NeuroAssessment = NeuroAssessment & If(dtTempForm.Rows(tempFormCount)("NEURO_ALERT").ToString = "Y", "<tr><td>Alert</td><td>:<b>Yes</b></td></tr>", "")
                    NeuroAssessment = NeuroAssessment & If(dtTempForm.Rows(tempFormCount)("NEURO_PAIN").ToString = "Y", "<tr><td>Responds to pain</td><td>:<b>Yes</b></td></tr>", "")
                    NeuroAssessment = NeuroAssessment & If(dtTempForm.Rows(tempFormCount)("NEURO_VOICE").ToString = "Y", "<tr><td>Responds to voice</td><td>:<b>Yes</b></td></tr>", "")
                    NeuroAssessment = NeuroAssessment & If(dtTempForm.Rows(tempFormCount)("NEURO_UNRESPONSE").ToString = "Y", "<tr><td>Unresponsive</td><td>:<b>Yes</b></td></tr>", "")
                    Dim NeuChange As String = ""
                    NeuChange = NeuChange & If(dtTempForm.Rows(tempFormCount)("CHANGE_VISION").ToString = "Y", "<tr><td>Vision</td><td>:<b>Yes</b></td></tr>", "")
                    NeuChange = NeuChange & If(dtTempForm.Rows(tempFormCount)("CHANGE_HEARING").ToString = "Y", "<tr><td>Hearing</td><td>:<b>Yes</b></td></tr>", "")
                    NeuChange = NeuChange & If(dtTempForm.Rows(tempFormCount)("CHANGE_SPEAKING").ToString = "Y", "<tr><td>Speaking</td><td>:<b>Yes</b></td></tr>", "")
                    NeuChange = NeuChange & If(dtTempForm.Rows(tempFormCount)("CHANGE_AMBULATION").ToString = "Y", "<tr><td>Ambulation</td><td>:<b>Yes</b></td></tr>", "")
                    NeuChange = NeuChange & If(dtTempForm.Rows(tempFormCount)("CHANGE_OTHER").ToString = "Y", "<tr><td>Other</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("CHANGE_REMARKS") & "</b></td></tr>", "")

                    ' The "Changes noted in" subheading and its rows are added only when at least
                    ' one change flag produced a row.
                    If NeuChange.Trim() <> "" Then
                        NeuroAssessment = NeuroAssessment & "<tr><td><b>Changes noted in:</b></td></tr>"
                        NeuroAssessment = NeuroAssessment & NeuChange
                    End If

                    'GCS: eye opening, motor response, verbal response
                    Dim nac_eye_open As String = ""
                    ' The three GCS parts map each trimmed code to a label and show both. Eye code
                    ' "3" gives "To Call - 3" and motor code "6" gives "Obeying - 6". Codes
                    ' outside each list give no row.
                    nac_eye_open = String.Empty
                    triageName = String.Empty
                    If dtTempForm.Rows(tempFormCount)("NAN_EyeOpening").ToString.Trim = "1" Then
                        triageName = "None"
                    ElseIf dtTempForm.Rows(tempFormCount)("NAN_EyeOpening").ToString.Trim = "2" Then
                        triageName = "To Pain"
                    ElseIf dtTempForm.Rows(tempFormCount)("NAN_EyeOpening").ToString.Trim = "3" Then
                        triageName = "To Call"
                    ElseIf dtTempForm.Rows(tempFormCount)("NAN_EyeOpening").ToString.Trim = "4" Then
                        triageName = "Spontaneous"
                    End If
                    If triageName <> "" Then
                        nac_eye_open = nac_eye_open & If(IsDBNull(dtTempForm.Rows(tempFormCount)("NAN_EyeOpening")), "", "<tr><td>Eye Opening</td><td>:<b>" & triageName & "</b></td><td><b>-</b></td><td><b>" & dtTempForm.Rows(tempFormCount)("NAN_EyeOpening").ToString.Trim & "</b></td></tr>")
                    End If

                    triageName = String.Empty
                    If dtTempForm.Rows(tempFormCount)("NAN_MotorResponse").ToString.Trim = "1" Then
                        triageName = "None"
                    ElseIf dtTempForm.Rows(tempFormCount)("NAN_MotorResponse").ToString.Trim = "2" Then
                        triageName = "Deceretrate"
                    ElseIf dtTempForm.Rows(tempFormCount)("NAN_MotorResponse").ToString.Trim = "3" Then
                        triageName = "Decorticate"
                    ElseIf dtTempForm.Rows(tempFormCount)("NAN_MotorResponse").ToString.Trim = "4" Then
                        triageName = "Withdrawal To Pain"
                    ElseIf dtTempForm.Rows(tempFormCount)("NAN_MotorResponse").ToString.Trim = "5" Then
                        triageName = "Localising Pain"
                    ElseIf dtTempForm.Rows(tempFormCount)("NAN_MotorResponse").ToString.Trim = "6" Then
                        triageName = "Obeying"
                    End If
                    If triageName <> "" Then
                        nac_eye_open = nac_eye_open & If(IsDBNull(dtTempForm.Rows(tempFormCount)("NAN_MotorResponse")), "", "<tr><td>Motor Response</td><td>:<b>" & triageName & "</b></td><td><b>-</b></td><td><b>" & dtTempForm.Rows(tempFormCount)("NAN_MotorResponse").ToString.Trim & "</b></td></tr>")
                    End If

                    triageName = String.Empty
                    If dtTempForm.Rows(tempFormCount)("NAN_VerbalResponse").ToString.Trim = "1" Then
                        triageName = "None"
                    ElseIf dtTempForm.Rows(tempFormCount)("NAN_VerbalResponse").ToString.Trim = "2" Then
                        triageName = "Incoprehensible Sounds"
                    ElseIf dtTempForm.Rows(tempFormCount)("NAN_VerbalResponse").ToString.Trim = "3" Then
                        triageName = "Inappropriate Words"
                    ElseIf dtTempForm.Rows(tempFormCount)("NAN_VerbalResponse").ToString.Trim = "4" Then
                        triageName = "Confused"
                    ElseIf dtTempForm.Rows(tempFormCount)("NAN_VerbalResponse").ToString.Trim = "5" Then
                        triageName = "Oriented"
                    End If
                    If triageName <> "" Then
                        nac_eye_open = nac_eye_open & If(IsDBNull(dtTempForm.Rows(tempFormCount)("NAN_VerbalResponse")), "", "<tr><td>Verbal Response</td><td>:<b>" & triageName & "</b></td><td><b>-</b></td><td><b>" & dtTempForm.Rows(tempFormCount)("NAN_VerbalResponse").ToString.Trim & "</b></td></tr>")
                    End If


                    ' The total is shown over 15 when Val of NEURO_GCS is non-zero. The GCS
                    ' subheading appears if any of the four rows was added.
                    nac_eye_open = nac_eye_open & If(Val(dtTempForm.Rows(tempFormCount)("NEURO_GCS").ToString) <> 0, "<tr><td>GCS</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("NEURO_GCS") & "/15</b></td></tr>", "")

                    If nac_eye_open <> String.Empty Then
                        NeuroAssessment = NeuroAssessment & "<tr><td><b>GCS:</b></td></tr>"
                        NeuroAssessment = NeuroAssessment & nac_eye_open
                    End If


                    ' The Neurological Assessment box collects the response rows, the change rows
                    ' and the GCS rows and is appended to sb_Td like the boxes before it.
                    If NeuroAssessment <> String.Empty Then
                        sb_Td = sb_Td & "<div class='W40 FLM10  '>"
                        sb_Td = sb_Td & "<table style='width:100%;border:none;' cellspacing='0' cellpadding='5' class='TableData'>"
                        sb_Td = sb_Td & "<tr><td class='PrintSubTitle'><b>Neurological Assessment</b></td><td></td></tr>"
                        sb_Td = sb_Td & "<tr><td><table>" & NeuroAssessment & "</table></td></tr>"
                        sb_Td = sb_Td & "</table>"
                        sb_Td = sb_Td & "</div>"
                        ipCount = 1
                    End If


                    ' Only requests with EntryFrom=CD add the ER rows. Their times use an
                    ' invariant 24-hour pattern, so 14:05 stays 14:05 after the date part.
                    If Request("EntryFrom") = "CD" Then
                        If Not IsDBNull(dtTempForm.Rows(tempFormCount)("NAD_AttendDateTime")) Then
                            sb_Td = sb_Td & If(Not IsDBNull(dtTempForm.Rows(tempFormCount)("NAD_AttendDateTime")), "<tr><td>Examined Time</td><td>:<b>" & CDate(dtTempForm.Rows(tempFormCount)("NAD_AttendDateTime")).ToString("dd/MM/yyyy HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "</b></td></tr>", "")
                        End If
                        If Not IsDBNull(dtTempForm.Rows(tempFormCount)("NAD_INFORMDATE")) Then
                            sb_Td = sb_Td & If(Not IsDBNull(dtTempForm.Rows(tempFormCount)("NAD_INFORMDATE")), "<tr><td>Informed Time</td><td>:<b>" & CDate(dtTempForm.Rows(tempFormCount)("NAD_INFORMDATE")).ToString("dd/MM/yyyy HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "</b></td></tr>", "")
                        End If
                        Dim objCANBLL As New Cylaza.Mediware.CAS.Domain.CANewRegistrationBLL
                        Dim dtdo As New DataTable


                        ' The attending doctor's name comes from loading the CD doctor list and
                        ' filtering it with a row filter on DO_CODE. The code is placed between
                        ' single quotes in the filter text, and the first match's DOC_NAME is
                        ' shown.
                        If Not IsDBNull(dtTempForm.Rows(tempFormCount)("NAC_AttendDocode")) Then
                            dtdo = objCANBLL.GetDoctors("", "CD")
                            dtdo = New DataView(dtdo, "DO_CODE='" & dtTempForm(tempFormCount)("NAC_AttendDocode") & "'", "", DataViewRowState.CurrentRows).ToTable

                            If dtdo.Rows.Count > 0 AndAlso dtdo.Rows(0)("DOC_NAME") <> "" Then

                            End If
                            If dtdo.Rows.Count > 0 Then
                                sb_Td = sb_Td & If(Not IsDBNull(dtdo.Rows(0)("DOC_NAME")), "<tr><td>Doctor</td><td>:<b>" & dtdo.Rows(0)("DOC_NAME").ToString & "</b></td></tr>", "")
                            End If

                        End If

                        Dim objNurseStationBLL As New Cylaza.Mediware.CAS.Domain.NurseStationBLL
                        Dim dtnur, dtnur2 As New DataTable


                        ' The triage nurse is resolved the same way, from the full nurse list
                        ' filtered by NR_SLNO. The list is loaded again for the ER nurse further
                        ' on.
                        If Not IsDBNull(dtTempForm.Rows(tempFormCount)("NAC_TRIAGENURSE")) Then
                            dtnur = objNurseStationBLL.GetNurses("")
                            dtnur = New DataView(dtnur, "NR_SLNO='" & dtTempForm(tempFormCount)("NAC_TRIAGENURSE") & "'", "", DataViewRowState.CurrentRows).ToTable

                            If dtnur.Rows.Count > 0 AndAlso dtnur.Rows(0)("NR_NAME") <> "" Then

                            End If
                            If dtnur.Rows.Count > 0 Then
                                sb_Td = sb_Td & If(Not IsDBNull(dtnur.Rows(0)("NR_NAME")), "<tr><td>Triage Nurse</td><td>:<b>" & dtnur.Rows(0)("NR_NAME").ToString & "</b></td></tr>", "")
                            End If

                        End If


                        ' Each nurse is followed by a Time row, shown only when its date column is
                        ' not null.
                        If Not IsDBNull(dtTempForm.Rows(tempFormCount)("NAD_TRIAGENURSEDATE")) Then
                            sb_Td = sb_Td & If(Not IsDBNull(dtTempForm.Rows(tempFormCount)("NAD_TRIAGENURSEDATE")), "<tr><td>Time</td><td>:<b>" & CDate(dtTempForm.Rows(tempFormCount)("NAD_TRIAGENURSEDATE")).ToString("dd/MM/yyyy HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "</b></td></tr>", "")
                        End If


                        If Not IsDBNull(dtTempForm.Rows(tempFormCount)("NAC_ERNURSERECEIVED")) Then
                            dtnur2 = objNurseStationBLL.GetNurses("")
                            dtnur2 = New DataView(dtnur2, "NR_SLNO='" & dtTempForm(tempFormCount)("NAC_ERNURSERECEIVED") & "'", "", DataViewRowState.CurrentRows).ToTable

                            If dtnur2.Rows.Count > 0 AndAlso dtnur2.Rows(0)("NR_NAME") <> "" Then

                            End If
                            If dtnur2.Rows.Count > 0 Then
                                sb_Td = sb_Td & If(Not IsDBNull(dtnur2.Rows(0)("NR_NAME")), "<tr><td>ER Nurse Received</td><td>:<b>" & dtnur2.Rows(0)("NR_NAME").ToString & "</b></td></tr>", "")
                            End If

                        End If
                        If Not IsDBNull(dtTempForm.Rows(tempFormCount)("NAD_ERNURSEDATE")) Then
                            sb_Td = sb_Td & If(Not IsDBNull(dtTempForm.Rows(tempFormCount)("NAD_ERNURSEDATE")), "<tr><td>Time</td><td>:<b>" & CDate(dtTempForm.Rows(tempFormCount)("NAD_ERNURSEDATE")).ToString("dd/MM/yyyy HH:mm", System.Globalization.CultureInfo.InvariantCulture) & "</b></td></tr>", "")
                        End If
                        Dim sbEmer As String = ""
                        ' The file-request row appears for Y, and the location row appears when it
                        ' is not null. Both go into a nested table of their own after the ER rows.
                        If Not IsDBNull(dtTempForm.Rows(tempFormCount)("FILE_REQUEST")) Then
                            If dtTempForm.Rows(tempFormCount)("FILE_REQUEST") = "Y" Then
                                sbEmer = sbEmer & "<tr><td>File Requested</td><td>:<b>Yes</b></td></tr>"
                            End If
                        End If
                        sbEmer = sbEmer & If(Not IsDBNull(dtTempForm.Rows(tempFormCount)("NAC_LOCATION")), "<tr><td>Location</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("NAC_LOCATION").ToString & "</b></td></tr>", "")


                        If sbEmer <> "" Then

                            sb_Td = sb_Td & "<table>" & sbEmer & "</table>"

                        End If

                    End If

                    ' Wraps everything collected in sb_Td: the clinical boxes built above and, for
                    ' CD requests, the ER rows.
                    If sb_Td <> String.Empty Then
                        sbDataAss.AppendLine("<div class='W40 FLM10 '>")
                        sbDataAss.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='0'>")
                        sbDataAss.AppendLine("<tr><td class='PrintSubTitle'>Emergency Registration(ER)</td></tr>")
                        sbDataAss.AppendLine("<tr><td><table>" & sb_Td & "</table></td></tr>")
                        sbDataAss.AppendLine("</table>")
                        sbDataAss.AppendLine("</div>")
                        ipCount = 1
                    End If

                    sbDataAss.AppendLine("<div class='clear'/>")

                    'LMP Details
                    sb_Td = String.Empty
                    ' VB's And binds tighter than Or, so the test reads as "any of gravida,
                    ' abortion, alive or para holds text other than 0". Gravida "2" with the rest
                    ' empty qualifies, while all four empty or 0 skip the box. The leading sb_Td
                    ' check always holds after the reset.
                    If sb_Td = String.Empty AndAlso (Not dtTempForm.Rows(tempFormCount)("NAN_GRAVIDA").ToString = "" And Not dtTempForm.Rows(tempFormCount)("NAN_GRAVIDA").ToString = "0" Or _
                                                     Not dtTempForm.Rows(tempFormCount)("NAN_ABORTION").ToString = "" And Not dtTempForm.Rows(tempFormCount)("NAN_ABORTION").ToString = "0" Or _
                                                     Not dtTempForm.Rows(tempFormCount)("NAC_ALIVE").ToString = "" And Not dtTempForm.Rows(tempFormCount)("NAC_ALIVE").ToString = "0" Or _
                                                     Not dtTempForm.Rows(tempFormCount)("NAN_PARA").ToString = "" And Not dtTempForm.Rows(tempFormCount)("NAN_PARA").ToString = "0") Then
                        ' The date row starts sb_Td, and each following row depends on a column
                        ' being non-empty. Once the box qualifies, a stored 0 in such a column is
                        ' still printed.
                        sb_Td = If(Not IsDBNull(dtTempForm.Rows(tempFormCount)("LMP_DATE")), "<tr><td>Date</td><td>:<b>" & CDate(dtTempForm.Rows(tempFormCount)("LMP_DATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "</b></td></tr>", "")
                        sb_Td = sb_Td & If(Not dtTempForm.Rows(tempFormCount)("NAN_GRAVIDA").ToString = "", "<tr><td>Para</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("NAN_PARA") & "</b></td></tr>", "")
                        sb_Td = sb_Td & If(Not dtTempForm.Rows(tempFormCount)("NAN_PARA").ToString = "", "<tr><td>Gravida</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("NAN_GRAVIDA") & "</b></td></tr>", "")

                        sb_Td = sb_Td & If(Not dtTempForm.Rows(tempFormCount)("NAN_ABORTION").ToString = "", "<tr><td>Abortion</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("NAN_ABORTION") & "</b></td></tr>", "")
                        sb_Td = sb_Td & If(Not dtTempForm.Rows(tempFormCount)("NAC_ALIVE").ToString = "", "<tr><td>N/A</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("NAC_ALIVE") & "</b></td></tr>", "")
                        If sb_Td <> String.Empty Then
                            sbDataAss.AppendLine("<div class='W40 FLM10 '>")
                            sbDataAss.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='0'>")
                            sbDataAss.AppendLine("<tr><td class='PrintSubTitle'>LMP Details</td></tr>")
                            sbDataAss.AppendLine("<tr><td style='padding-top:5px;'><table>" & sb_Td & "</table></td></tr>")
                            sbDataAss.AppendLine("</table>")
                            sbDataAss.AppendLine("</div>")
                            ipCount = 1
                        End If
                    End If

                    sbDataAss.AppendLine("<div class='clear'/>")
                    sb_Td = String.Empty

                    'Investigations
                    sbDataAss.AppendLine("<div class='clear'/>")

                    sb_Td = String.Empty
                    If sb_Td = String.Empty Then
                        ' The five free-text investigation fields each add a bold label and a
                        ' value row when non-empty. Line breaks in the text are kept by pre-wrap.
                        sb_Td = If(dtTempForm.Rows(tempFormCount)("NAC_LAB").ToString <> "", "<tr><td style='vertical-align: text-top;font-weight: bold;'>Laboratory</td><td style='white-space: pre-wrap;word-wrap: break-word;'>:" & dtTempForm.Rows(tempFormCount)("NAC_LAB") & "</td></tr>", "")
                        sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("NAC_XRAY").ToString <> "", "<tr><td style='vertical-align: text-top;font-weight: bold;'>Radiology</td><td style='white-space: pre-wrap;word-wrap: break-word;'>:" & dtTempForm.Rows(tempFormCount)("NAC_XRAY") & "</td></tr>", "")
                        sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("NAC_ECG").ToString <> "", "<tr><td style='vertical-align: text-top;font-weight: bold;'>ECG</td><td style='white-space: pre-wrap;word-wrap: break-word;'>:" & dtTempForm.Rows(tempFormCount)("NAC_ECG") & "</td></tr>", "")
                        sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("NAC_REFERAL").ToString <> "", "<tr><td style='vertical-align: text-top;font-weight: bold;'>Refferal</td><td style='white-space: pre-wrap;word-wrap: break-word;'>:" & dtTempForm.Rows(tempFormCount)("NAC_REFERAL") & "</td></tr>", "")
                        sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("NAC_OTHERS").ToString <> "", "<tr><td style='vertical-align: text-top;font-weight: bold;'>Others</td><td style='white-space: pre-wrap;word-wrap: break-word;'>:" & dtTempForm.Rows(tempFormCount)("NAC_OTHERS") & "</td></tr>", "")
                        If sb_Td <> String.Empty Then
                            sbDataAss.AppendLine("<div class='W90 FLM10 '>")
                            sbDataAss.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='0'>")
                            sbDataAss.AppendLine("<tr><td class='PrintSubTitle'>Investigations</td></tr>")
                            sbDataAss.AppendLine("<tr><td style='padding-top:5px;'><table>" & sb_Td & "</table></td></tr>")
                            sbDataAss.AppendLine("</table>")
                            sbDataAss.AppendLine("</div>")
                            ipCount = 1
                        End If
                    End If

                    'NursingReport
                    sbDataAss.AppendLine("<div class='clear'/>")
                    ' Nursing-report rows for this form are read by NA_CODE and NA_slno and
                    ' numbered from 1. The time column shows NRD_DATE in its default string form.
                    dtReports = objVitalsBLL.GetNursesReport(dtTempForm.Rows(tempFormCount)("NA_CODE"), dtTempForm.Rows(tempFormCount)("NA_slno"))
                    sb_Td = String.Empty

                    For i As Integer = 0 To dtReports.Rows.Count - 1
                        sb_Td = sb_Td & "<tr><td class='TableData' >" & (i + 1) & " </td>"
                        sb_Td = sb_Td & "<td class='TableData' >" & dtReports.Rows(i)("NRD_DATE").ToString() & "</td>"
                        sb_Td = sb_Td & "<td class='TableData' >" & dtReports.Rows(i)("NRC_DESC").ToString() & "</td>"
                        sb_Td = sb_Td & "<td class='TableData' >" & dtReports.Rows(i)("USC_NAME").ToString() & "</td>"
                        sb_Td = sb_Td & "</tr>"
                    Next

                    If sb_Td <> String.Empty Then
                        sbDataAss.AppendLine("<div class='W90 FLM10 '>")
                        sbDataAss.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='0'>")
                        sbDataAss.AppendLine("<tr><td class='PrintSubTitle'>Nursing Report</td></tr>")
                        sbDataAss.AppendLine("<tr><td><div class='DashContent ' style='margin-top:0px;' ><table class='TableData FS11 TableDataHover' style='width:100%;table-layout: fixed'>")
                        sbDataAss.AppendLine("<tr><td class='TableHead' style='width:5%' >Sl#</td><td class='TableHead' style='width:15%;word-wrap: break-word;' >Time</td><td class='TableHead' style='width:60%;    word-wrap: break-word;' >Nursing Notes</td><td class='TableHead' style='width:15%;    word-wrap: break-word;' >User</td></tr>")
                        sbDataAss.AppendLine(sb_Td & "</table></div></td></tr>")
                        sbDataAss.AppendLine("</table>")
                        sbDataAss.AppendLine("</div>")
                        ipCount = 1
                    End If

                    'AdmissionDischargeDetails
                    sbDataAss.AppendLine("<div class='clear'/>")
                    sb_Td = String.Empty
                    If sb_Td = String.Empty Then
                        ' The LWBS flag adds a subheading row when it is Y.
                        If dtTempForm.Rows(tempFormCount)("NAC_LWBS").ToString = "Y" Then
                            sb_Td = sb_Td & "<tr><td ><div class='SubText'>Left Without Being Seen</div></td></tr>"
                        End If
                        ' A non-empty admission target adds an Admission subheading followed by
                        ' the target and time rows.
                        If dtTempForm.Rows(tempFormCount)("NAC_ADMISSIONTO").ToString <> "" Then
                            sb_Td = "<tr><td ><div class='SubText'>Admission</div></td></tr>"
                            sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("NAC_ADMISSIONTO").ToString <> "", "<tr><td>Admission To</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("NAC_ADMISSIONTO") & "</b></td></tr>", "")
                            sb_Td = sb_Td & If(dtTempForm.Rows(tempFormCount)("NAD_ADMDISTIME").ToString <> "", "<tr><td>Admission Time</td><td>:<b>" & dtTempForm.Rows(tempFormCount)("NAD_ADMDISTIME") & "</b></td></tr>", "")
                        End If
                        If dtTempForm.Rows(tempFormCount)("NAC_DISCHARGETO").ToString <> "" Then
                            sb_Td = sb_Td & "<tr><td ><div class='SubText'>Discharge</div></td></tr>"

                            Dim disTo As String = String.Empty
                            ' Discharge-to codes map to labels, with the literal value Others kept
                            ' as a word. The discharge-by label is appended after a comma, so H
                            ' with R gives "Home, Relative". A by-code with an unknown to-code
                            ' gives just the by label.
                            If dtTempForm.Rows(tempFormCount)("NAC_DISCHARGETO").ToString() = "H" Then
                                disTo = "Home"
                            ElseIf dtTempForm.Rows(tempFormCount)("NAC_DISCHARGETO").ToString() = "S" Then
                                disTo = "Self"
                            ElseIf dtTempForm.Rows(tempFormCount)("NAC_DISCHARGETO").ToString() = "O" Then
                                disTo = "Other Hospital"
                            ElseIf dtTempForm.Rows(tempFormCount)("NAC_DISCHARGETO").ToString() = "R" Then
                                disTo = "Relative"
                            ElseIf dtTempForm.Rows(tempFormCount)("NAC_DISCHARGETO").ToString() = "A" Then
                                disTo = "Ambulance"
                            ElseIf dtTempForm.Rows(tempFormCount)("NAC_DISCHARGETO").ToString() = "L" Then
                                disTo = "Left without being seen(LWBS)"
                            ElseIf dtTempForm.Rows(tempFormCount)("NAC_DISCHARGETO").ToString() = "Others" Then
                                disTo = "Others"
                            Else
                                disTo = String.Empty
                            End If
                            Dim disBy As String = String.Empty
                            If dtTempForm.Rows(tempFormCount)("NAC_ERDISCHARGEBY").ToString() = "S" Then
                                disBy = "Self"
                            ElseIf dtTempForm.Rows(tempFormCount)("NAC_ERDISCHARGEBY").ToString() = "R" Then
                                disBy = "Relative"
                            ElseIf dtTempForm.Rows(tempFormCount)("NAC_ERDISCHARGEBY").ToString() = "A" Then
                                disBy = "Ambulance"
                            Else
                                disBy = String.Empty
                            End If

                            If disBy <> String.Empty Then
                                disTo = If(disTo <> String.Empty, disTo & ", ", "") & disBy
                            End If
                            If disTo <> String.Empty Then
                                sb_Td = sb_Td & "</tr><td>Discharge To:</td><td><b>" & disTo & "</b></td></tr>"
                            End If
                        End If
                        ' Prescription, sick leave and attested each show Yes or No for Y or N,
                        ' and nothing for any other value.
                        If dtTempForm.Rows(tempFormCount)("NAC_PRESCRIPTION").ToString = "Y" Then
                            sb_Td = sb_Td & "<tr><td>Prescription:</td><td><b>Yes</b></td></tr>"
                        ElseIf dtTempForm.Rows(tempFormCount)("NAC_PRESCRIPTION").ToString = "N" Then
                            sb_Td = sb_Td & "<tr><td>Prescription:</td><td><b>No</b></td></tr>"
                        End If
                        If dtTempForm.Rows(tempFormCount)("NAC_SICKLEAVE").ToString = "Y" Then
                            sb_Td = sb_Td & "<tr><td>Sick Leave:</td><td><b>Yes</b></td></tr>"
                        ElseIf dtTempForm.Rows(tempFormCount)("NAC_SICKLEAVE").ToString = "N" Then
                            sb_Td = sb_Td & "<tr><td>Sick Leave:</td><td><b>No</b></td></tr>"
                        End If
                        If dtTempForm.Rows(tempFormCount)("NAC_ATTESTED").ToString = "Y" Then
                            sb_Td = sb_Td & "<tr><td>Attested:</td><td><b>Yes</b></td></tr>"
                        ElseIf dtTempForm.Rows(tempFormCount)("NAC_ATTESTED").ToString = "N" Then
                            sb_Td = sb_Td & "<tr><td>Attested:</td><td><b>No</b></td></tr>"
                        End If
                        ' When instructions were given, the instruction code maps to a fixed
                        ' label, and the literal Others is kept as a word. Unknown codes add no
                        ' instruction row.
                        If dtTempForm.Rows(tempFormCount)("NAC_INSTRUCTIONGIVEN").ToString = "Y" Then
                            sb_Td = sb_Td & "<tr><td>Instruction Given:</td><td><b>Yes</b></td></tr>"
                            Dim Instruc As String = String.Empty
                            If dtTempForm.Rows(tempFormCount)("NAC_INSTRUCTIONS").ToString() = "H" Then
                                Instruc = "Head Injury"
                            ElseIf dtTempForm.Rows(tempFormCount)("NAC_INSTRUCTIONS").ToString() = "C" Then
                                Instruc = "Cast Care"
                            ElseIf dtTempForm.Rows(tempFormCount)("NAC_INSTRUCTIONS").ToString() = "D" Then
                                Instruc = "Diarrhoea & Vomiting"
                            ElseIf dtTempForm.Rows(tempFormCount)("NAC_INSTRUCTIONS").ToString() = "W" Then
                                Instruc = "Wound Care/ Sutures"
                            ElseIf dtTempForm.Rows(tempFormCount)("NAC_INSTRUCTIONS").ToString() = "Others" Then
                                Instruc = "Others"
                            Else
                                Instruc = String.Empty
                            End If
                            If Instruc <> String.Empty Then
                                sb_Td = sb_Td & "</tr><td>Instructions:</td><td><b>" & Instruc & "</b></td></tr>"
                            End If
                        ElseIf dtTempForm.Rows(tempFormCount)("NAC_INSTRUCTIONGIVEN").ToString() = "N" Then
                            sb_Td = sb_Td & "<tr><td>Instruction Given:</td><td><b>No</b></td></tr>"
                        End If

                        If sb_Td <> String.Empty Then
                            sbDataAss.AppendLine("<div class='W40 FLM10 '>")
                            sbDataAss.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='0'>")
                            sbDataAss.AppendLine("<tr><td class='PrintSubTitle'>Admission/ Discharge Details</td></tr>")
                            sbDataAss.AppendLine("<tr><td style='padding-top:5px;'><table>" & sb_Td & "</table></td></tr>")
                            sbDataAss.AppendLine("</table>")
                            sbDataAss.AppendLine("</div>")
                            ipCount = 1
                        End If

                    End If

                    ' The form's heading and body are kept only when one of its sections set the
                    ' flag. Otherwise both builders are discarded with the loop pass.
                    If ipCount = 1 Then
                        sbData.Append(sbDataHead.ToString() + sbDataAss.ToString())
                    End If

                Next

                sb_Td = String.Empty

                Dim dtOpOpDto As New Cylaza.Mediware.CAS.Core.OpConsultDto
                Dim objOpoP As New Cylaza.Mediware.CAS.Domain.OpConsultBLL
                Dim dtInjTable As DateTime
                ' The ER consultation is looked up once, after all forms, by the request's
                ' VisitNo, pt_no and DoCode. Its key feeds both ER tables below.
                dtOpOpDto = objOpoP.GetOpConsultation(Request("VisitNo"), Request("pt_no"), Request("DoCode"), "N")

                Dim strPRESC_By As String = ""

                ' The returned HTML goes into a block headed by dtInjTable and strPRESC_By as they
                ' stand after the call. If the call leaves dtInjTable untouched, its default date
                ' and time are shown.
                sb_Td = GetERMedicationsTable(dtOpOpDto.OpnKey, dtInjTable, strPRESC_By)


                If sb_Td <> String.Empty Then
                    Dim sbD As New Text.StringBuilder
                    ' The heading uses the same invariant 12-hour pattern as the form headings,
                    ' and clear:both starts the block below the floated form boxes.
                    sbD.AppendLine("<div style='clear:both;'><h3 class='SubText'>" & dtInjTable.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & "<label> By:" & strPRESC_By & " </label></h3></div>")
                    sbD.AppendLine("<div class='W90 FLM10  '>")
                    sbD.AppendLine("<div class='PrintSubTitle'>Emergency Medicine Given</div>")
                    sbD.AppendLine("<div class='clear'></div><div class='SubText'>Medication Details</div>")

                    sbD.AppendLine(sb_Td)
                    sbD.AppendLine("</div>")

                    sbData.Append(sbD.ToString())
                End If

                sb_Td = ""

                ' The infusion table uses the same consultation key with no date and an empty
                ' third argument. Its block follows the medication block.
                sb_Td = GetERInfusionTable(dtOpOpDto.OpnKey, Nothing, "")
                If sb_Td <> String.Empty Then
                    sbData.AppendLine("<div style='clear:both;'/><div class='W90 FLM10  '>")
                    sbData.AppendLine("<div class='SubText'>ER Infusion Details</div>")
                    sbData.AppendLine(sb_Td)
                    sbData.AppendLine("</div>")
                End If
            Else
                sbData.AppendLine("<div class='DashContent' ID='divChart' style='width:auto;'>")
            End If

            ' Spacing breaks are added in every path that reaches this point, before the closing
            ' div and the empty check.
            sbData.AppendLine("<br /><br /><br />")
            If blnNewAss = True Then sbData.AppendLine("</div>")
            ' The value left by the last form processed decides this, or the allergy box's value
            ' when the loop did not run. When it is 0, everything built so far is discarded for
            ' the no-data message, including header boxes and ER tables.
            If ipCount = 0 Then
                sbData.Clear()
                sbData.AppendLine("<div id='divNoData'>There is no Nurses Assessment available.</div>")
            End If
            ' This is the only write on the normal path, so the client receives either the full
            ' fragment or the no-data message, never a partial build.
            Response.Write(sbData.ToString)
        Catch ex As Exception
            ' On any exception the partial HTML is dropped, because every write happens just
            ' before leaving the Try. The log entry carries the method name, the message and the
            ' raw URL, and the client gets a fixed failure text.
            Dim ObjGenFunion As New GenFunction
            ObjGenFunion.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            Response.Write("Failed to load EMR_NursesAssessment .")
        End Try
    End Sub

End Class
