' Builds the HTML for an emergency-room discharge summary and writes it straight to the response.
' The main discharge record from CareDeskBLL drives the whole output; if it has no row, a single
' "no summary" message is written instead. Arrival time comes from the ER assessment nurse note
' and LoadArrivalDate. The diagnoses, infusions and medications hang off an OPN_KEY looked up from
' the request's doctor, patient and visit values. Everything is gathered in one StringBuilder and
' written once at the end, so a failure partway through sends only the error text.
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Data
Imports System.IO
Imports System.Text
Imports System.Globalization
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
#Region "Web Methods"
    ''' <summary>
    ''' Writes sections in a fixed order: arrival and discharge times, reason for admission,
    ''' co-morbids, diagnoses, findings, infusion and medication tables, discharge condition,
    ''' follow-up and instruction flags, then other instructions. A text section is emitted only
    ''' when its column is not DBNull. Every free-text value passes through HtmlEncode before it
    ''' reaches the markup. The visit parameter and Session("HoCode") select the discharge record.
    ''' The arrival lookup and the OPN_KEY lookup read their patient, doctor and visit values from
    ''' Request fields instead.
    ''' </summary>
    Private Sub EMR_ERDischargeSummary(ByVal sPatientNo As String, ByVal sDoctor As String, ByVal visitno As String)
        Dim dbfunctions As New ClassDbFunctions()
        Dim objGen As New GenFunction
        Dim dt As New DataTable
        Dim sBuf As New StringBuilder
        Dim sOptValue As New StringBuilder
        Dim dtHsp As New HospitalSettingsDto()
        Dim objBLLSettings As New Cylaza.Mediware.CAS.Domain.SettingsBLL()
        Dim objBLLdyn As New Cylaza.Mediware.CAS.Domain.DynBLL()
        Dim dtAdm As New DataTable
        Dim iRowCount As Integer = 0
        Dim objBLLctrldsk As New Cylaza.Mediware.CAS.Domain.CareDeskBLL
        Dim dtDisch As New DataTable
        Dim strTmp As String = ""
        ' Stays at the current time unless the nurse-note block below supplies an entry date. It
        ' is then passed as is to LoadArrivalDate.
        Dim dtArrivalTime As DateTime = Date.Now()
        ' Serial of the ER assessment nurse note. It remains 0 when there is no note or its
        ' NA_SLNO is null, and is passed to LoadArrivalDate either way.
        Dim nasl As Integer = 0
        Dim sLocation As String = ""
        Dim sHTML As String = String.Empty
        Dim StrcondIDSB As New StringBuilder()
        Dim StrICDSB As New StringBuilder()
        Dim objBLLDiag As DiagnosisBLL
        Dim dtDiag As DataTable
        Dim objBLLDoc As DoctorBLL
        Dim opnkey As Integer = 0
        Dim dtInfusion, dtMedication As DataTable
        Dim objPresBLL As PrescriptionBLL
        Dim blnprintprincipal As Boolean = False
        Dim sAdminAllowedValue As String
        Dim opdarsl As Integer
        Dim sVal As String
        Dim drow As DataRow
        Dim UserPro As DataTable
        Dim objUserProBLL As UserProfileBLL
        Dim dr1 As DataRow
        Dim dtuser As DataTable
        Dim objUserProBLL1 As UserProfileBLL
        Dim dr As DataRow
        Try
            dtHsp = objBLLSettings.GetHospitalSettings()
            ' Only row 0 of this table is read below. Every ODC_ column referenced later must
            ' exist in it, or indexing throws and the catch block writes the failure message.
            dtDisch = objBLLctrldsk.loadERDischargeSummary(sDoctor, sPatientNo, visitno, Session("HoCode"))
            If dtDisch.Rows.Count > 0 Then
                ' Looks up the ERASSESSMENT nurse note so its serial number and entry date can
                ' feed the arrival-time lookup.
                Dim dtOTNote As DataTable = objBLLctrldsk.GetNurseNotes(sPatientNo, visitno, "ERASSESSMENT")
                If dtOTNote.Rows.Count > 0 Then
                    If Not IsDBNull(dtOTNote.Rows(0)("NA_SLNO")) Then
                        nasl = dtOTNote.Rows(0)("NA_SLNO")
                    End If
                    If Not IsDBNull(dtOTNote.Rows(0)("ENT_DATE")) Then
                        ' Formats the entry date as dd/MM/yyyy HH:mm:ss text, then hands that text
                        ' and dtArrivalTime to ConvertToDate using the same pattern. Both calls
                        ' must keep the same pattern.
                        strTmp = objGen.GetDateString(dtOTNote.Rows(0)("ENT_DATE"), "dd/MM/yyyy HH:mm:ss")
                        objGen.ConvertToDate(strTmp, dtArrivalTime, "dd/MM/yyyy HH:mm:ss")
                    End If
                End If
                ' sLocation is still an empty string here, and nasl is 0 when no nurse note was
                ' found.
                Dim dtArrival As DataTable = objBLLctrldsk.LoadArrivalDate(dtArrivalTime, nasl, sLocation, Request("pt_no"), Request("DoCode"), visitno, "ERASSESSMENT")
                If Not dtArrival Is Nothing AndAlso dtArrival.Rows.Count > 0 Then
                    drow = dtArrival.Rows(0)
                    ' Prefers the recorded NAD_ARRIVALTIME. The two fallback branches below build
                    ' the same heading from the visitdate request value plus the current clock
                    ' time.
                    If Not IsDBNull(drow("NAD_ARRIVALTIME")) Then
                        sOptValue.AppendLine("<h3 class='SubText' > ER Arrival Date and Time " & objGen.GetDateString(drow("NAD_ARRIVALTIME"), "dd/MM/yyyy HH:mm:ss"))
                        If Not IsDBNull(dtDisch.Rows(0)("ODC_DISDATE")) Then
                            ' The discharge time is formatted with InvariantCulture so the
                            ' dd/MM/yyyy layout does not shift with the server's culture. For
                            ' example, 5 March 14:07 prints as 05/03/2025 14:07:00 for that year.
                            sOptValue.AppendLine("&nbsp;&nbsp;&nbsp; Discharge Date and Time " & CDate(dtDisch.Rows(0)("ODC_DISDATE")).ToString("dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture))
                        End If
                        sOptValue.AppendLine("</h3>")
                    Else
                        ' Fallback heading: the visitdate request value is HTML-encoded. It is
                        ' followed by the server's current time, not a stored time.
                        sOptValue.AppendLine("<h3 class='SubText' > ER Arrival Date and Time " & HttpUtility.HtmlEncode(Request("visitdate")) & " " & DateTime.Now.ToString("HH:mm:ss"))
                        If Not IsDBNull(dtDisch.Rows(0)("ODC_DISDATE")) Then
                            sOptValue.AppendLine("&nbsp;&nbsp;&nbsp; Discharge Date and Time " & CDate(dtDisch.Rows(0)("ODC_DISDATE")).ToString("dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture))
                        End If
                        sOptValue.AppendLine("</h3>")
                    End If
                Else
                    ' Same fallback as above, used when LoadArrivalDate returns Nothing or no
                    ' rows.
                    sOptValue.AppendLine("<h3 class='SubText' > ER Arrival Date and Time " & HttpUtility.HtmlEncode(Request("visitdate")) & " " & DateTime.Now.ToString("HH:mm:ss"))
                    If Not IsDBNull(dtDisch.Rows(0)("ODC_DISDATE")) Then
                        sOptValue.AppendLine("&nbsp;&nbsp;&nbsp; Discharge Date and Time " & CDate(dtDisch.Rows(0)("ODC_DISDATE")).ToString("dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture))
                    End If
                    sOptValue.AppendLine("</h3>")
                End If
                sOptValue.AppendLine("<div class='clear'/>")
                ' Opens the bordered container and the table that every later section appends rows
                ' to.
                sOptValue.AppendLine("<div class='FLM10 LGBorder LGShadow' style='    width: 97.5%;'>")
                sOptValue.AppendLine("<table style='width:100%;border:none;' cellspacing='0' cellpadding='0'>")
                ' IIf evaluates both branches before choosing. The encode path therefore also runs
                ' on DBNull, which works only because DBNull.ToString() yields an empty string.
                ' Anything placed in that branch must tolerate a null column. The same pattern
                ' repeats for the other free-text sections.
                sHTML = IIf(IsDBNull(dtDisch.Rows(0)("ODC_ADMISSIONREASON")), "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & HttpUtility.HtmlEncode(dtDisch.Rows(0)("ODC_ADMISSIONREASON").ToString()) & "</td></tr>")

                ' The section title row is added only when the content row was built, so an empty
                ' column hides its whole section.
                If sHTML <> String.Empty Then
                    sOptValue.AppendLine("<tr><td  style='text-transform: capitalize !important;'><span  class='SubText'>Reason for Admission</span></td></tr>")
                    sOptValue.AppendLine(sHTML)
                End If

                sHTML = String.Empty

                sHTML = IIf(IsDBNull(dtDisch.Rows(0)("ODC_COMORBID")), "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & HttpUtility.HtmlEncode(dtDisch.Rows(0)("ODC_COMORBID").ToString()) & "</td></tr>")

                If sHTML <> String.Empty Then
                    sOptValue.AppendLine("<tr><td  style='text-transform: capitalize !important;'><span  class='SubText'>Co- morbid (s)</span></td></tr>")
                    sOptValue.AppendLine(sHTML)
                End If

                Dim sDiag As String = String.Empty
                ' Reset to 0 so a missing or null OPN_KEY leaves it 0. That value skips the
                ' infusion and medication loads below.
                opdarsl = 0
                objPresBLL = New PrescriptionBLL()
                objBLLDoc = New DoctorBLL
                Dim dtk As DataTable = objBLLDoc.GetOpnKey(Request("DoCode"), Request("ptno"), Request("visitno"), Session("HoCode"))
                If dtk.Rows.Count > 0 Then
                    If Not IsDBNull(dtk.Rows(0)("OPN_KEY")) Then
                        ' Val turns the key into a number and yields 0 for text that does not
                        ' start with digits, which again disables the ER infusion and medication
                        ' loads.
                        opdarsl = Val(dtk.Rows(0)("OPN_KEY"))
                    End If
                End If
                objBLLDiag = New DiagnosisBLL()
                blnprintprincipal = False
                ' The diagnosis query runs with opdarsl even when it is 0.
                dtDiag = objBLLDiag.LoadDiagnosis(sPatientNo, opdarsl, "", "")
                If dtDiag.Rows.Count > 0 Then
                    Dim icdsl As Integer = 1
                    ' Sorting by ICD_LEVEL puts level 1 rows before level 2 rows. For levels 1, 2,
                    ' 2 the output is "Principal Diagnosis", the first code, "Secondary
                    ' Diagnosis", then both secondary codes. The flag keeps the secondary heading
                    ' to one occurrence, while each level 1 row gets its own principal heading.
                    For Each dr In dtDiag.Select("", "ICD_LEVEL")
                        If dr("ICD_LEVEL") = 2 And blnprintprincipal = False Then
                            blnprintprincipal = True
                            sDiag = sDiag & "<div class='SubText'> Secondary Diagnosis </div><br />"
                        ElseIf dr("ICD_LEVEL") = 1 Then
                            sDiag = sDiag & "<div class='SubText'> Principal Diagnosis </div><br />"
                        End If

                        sDiag = sDiag & "<article>"
                        ' Only ICD_TYPE 1 rows open the bold tag and prefix. Every row writes the
                        ' closing tag after its code.
                        If dr("ICD_TYPE") = 1 Then
                            sDiag = sDiag & "<b>? "
                        End If

                        sAdminAllowedValue = ""

                        ' Code and description are encoded separately. sAdminAllowedValue is
                        ' always empty at this point, so it adds nothing to the article.
                        sDiag = sDiag & HttpUtility.HtmlEncode(dr("ICD_CODE").ToString()) & "</b> - " & HttpUtility.HtmlEncode(dr("ICD_DESC").ToString()) & sAdminAllowedValue & " </article>"

                    Next
                    sOptValue.AppendLine("<tr><td>")
                    sOptValue.AppendLine(sDiag)
                    sOptValue.AppendLine("</td></tr>")
                End If

                sHTML = String.Empty
                sHTML = IIf(IsDBNull(dtDisch.Rows(0)("ODC_FINDINGS")), "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & HttpUtility.HtmlEncode(dtDisch.Rows(0)("ODC_FINDINGS").ToString()) & "</td></tr>")

                If sHTML <> String.Empty Then
                    sOptValue.AppendLine("<tr><td  style='text-transform: capitalize !important;'><span class='SubText'>Significant Findings (Significant History & Physical Exam and Investigation Results)</span> </td></tr>")
                    sOptValue.AppendLine(sHTML)
                End If

                sHTML = String.Empty
                dtInfusion = New DataTable()
                dtMedication = New DataTable()
                ' Both tables stay empty, not Nothing, when there is no OPN_KEY. That lets the
                ' Rows.Count checks below run without null checks.
                If opdarsl > 0 Then
                    dtInfusion = objPresBLL.LoadERInfusions(opdarsl)
                    dtMedication = objPresBLL.LoadERMedications(opdarsl)
                End If
                ' One shared heading covers both tables. It appears if either infusions or
                ' medications exist.
                If (dtInfusion.Rows.Count > 0 Or dtMedication.Rows.Count > 0) Then
                    sOptValue.AppendLine("<tr><td style='text-transform: capitalize !important;'><span class='SubText'>Summary of procedure and Treatment</span></td></tr>")
                End If

                If dtInfusion.Rows.Count > 0 Then


                    ' The header defines ten columns. Each data row below must add exactly ten
                    ' cells in the same order. A null value writes an &nbsp; cell so later columns
                    ' stay aligned.
                    sHTML = " <tr>"
                    sHTML += "<th style='text-align: left;' class='TableHead'>Date</th>"
                    sHTML += "<th style='text-align: left;' class='TableHead'>Time</th>"
                    sHTML += "<th style='text-align: left;' class='TableHead'>Fluid Type</th>"
                    sHTML += "<th style='text-align: left;' class='TableHead'>INF. Time</th>"
                    sHTML += "<th style='text-align: left;' class='TableHead'>Additives</th>"
                    sHTML += "<th style='text-align: left;' class='TableHead'>Doctor</th>"
                    sHTML += "<th style='text-align: left;' class='TableHead'>Start Time</th>"
                    sHTML += "<th style='text-align: left;' class='TableHead'>End Time</th>"
                    sHTML += "<th style='text-align: left;' class='TableHead'>Given by</th>"
                    sHTML += "<th style='text-align: left;' class='TableHead'>Reviewed By</th>"
                    sHTML += "</tr>"

                    ' Each infusion row must emit cells in the header's order. The user-lookup
                    ' columns also fall back to an empty cell when the code matches no profile.
                    For Each dr1 In dtInfusion.Rows
                        sHTML += "<tr>"

                        If Not IsDBNull(dr1("OrderDate")) Then
                            sHTML += "<td style='text-align: left;'>" & HttpUtility.HtmlEncode(dr1("OrderDate").ToString()) & "</td>"
                        Else
                            sHTML += "<td>&nbsp;</td>"
                        End If

                        If Not IsDBNull(dr1("OrderTime")) Then
                            sHTML += "<td style='text-align: left;'>" & HttpUtility.HtmlEncode(dr1("OrderTime").ToString()) & "</td>"
                        Else
                            sHTML += "<td>&nbsp;</td>"
                        End If

                        If Not IsDBNull(dr1("FluidName")) Then
                            sHTML += "<td style='text-align: left;'>" & HttpUtility.HtmlEncode(dr1("FluidName").ToString()) & "</td>"
                        Else
                            sHTML += "<td>&nbsp;</td>"
                        End If
                        If Not IsDBNull(dr1("InfTime")) Then
                            sHTML += "<td style='text-align: left;'>" & HttpUtility.HtmlEncode(dr1("InfTime").ToString()) & "</td>"
                        Else
                            sHTML += "<td>&nbsp;</td>"
                        End If

                        If Not IsDBNull(dr1("Additives")) Then
                            sHTML += "<td style='text-align: left;'>" & HttpUtility.HtmlEncode(dr1("Additives").ToString()) & "</td>"
                        Else
                            sHTML += "<td>&nbsp;</td>"
                        End If

                        If Not IsDBNull(dr1("OrderedDRName")) Then
                            sHTML += "<td style='text-align: left;'>" & HttpUtility.HtmlEncode(dr1("OrderedDRName").ToString()) & "</td>"
                        Else
                            sHTML += "<td>&nbsp;</td>"
                        End If

                        If Not IsDBNull(dr1("StartTime")) Then
                            sHTML += "<td style='text-align: left;'>" & HttpUtility.HtmlEncode(dr1("StartTime").ToString()) & "</td>"
                        Else
                            sHTML += "<td>&nbsp;</td>"
                        End If

                        If Not IsDBNull(dr1("EndTime")) Then
                            sHTML += "<td style='text-align: left;'>" & HttpUtility.HtmlEncode(dr1("EndTime").ToString()) & "</td>"
                        Else
                            sHTML += "<td>&nbsp;</td>"
                        End If

                        ' A new profile BLL per row; each row can issue up to two user lookups,
                        ' one for GivenBy and one for CheckedBy.
                        objUserProBLL = New UserProfileBLL()
                        UserPro = New DataTable()

                        If Not IsDBNull(dr1("GivenBy")) Then
                            ' The user code is trimmed and single quotes are doubled before it is
                            ' placed inside the quoted filter string. For example, O'NEIL becomes
                            ' O''NEIL inside A.US_CODE = '...'.
                            UserPro = objUserProBLL.GetDatatable("A.US_CODE = '" & dr1("GivenBy").ToString().Trim().Replace("'", "''") & "'")
                            If UserPro.Rows.Count > 0 Then
                                sHTML += "<td style='text-align: left;'>" & HttpUtility.HtmlEncode(UserPro.Rows(0)("UserName").ToString()) & "</td>"
                            Else
                                sHTML += "<td>&nbsp;</td>"
                            End If
                        Else
                            sHTML += "<td>&nbsp;</td>"
                        End If

                        ' Reuses the same lookup with the CheckedBy code. The result fills the
                        ' Reviewed By column, again showing the profile's UserName rather than the
                        ' raw code.
                        If Not IsDBNull(dr1("CheckedBy")) Then
                            UserPro = objUserProBLL.GetDatatable("A.US_CODE = '" & dr1("CheckedBy").ToString().Trim().Replace("'", "''") & "'")
                            If UserPro.Rows.Count > 0 Then
                                sHTML += "<td style='text-align: left;'>" & HttpUtility.HtmlEncode(UserPro.Rows(0)("UserName").ToString()) & "</td>"
                            Else
                                sHTML += "<td>&nbsp;</td>"
                            End If
                        Else
                            sHTML += "<td>&nbsp;</td>"
                        End If
                        sHTML += "</tr>"
                    Next

                    sOptValue.AppendLine("<tr><td><div class='FLM10 LGBorder LGShadow' style='    width: 97.5%;'>")
                    sOptValue.AppendLine("<span class='SubText' style='text-transform: capitalize !important;'>Infusion Details</span>")

                    ' The accumulated header and data rows are wrapped in their own nested table
                    ' inside a single cell of the outer summary table.
                    sOptValue.AppendLine("<table style='width:100%;'>" & sHTML)
                    sOptValue.AppendLine("</table>")
                    sOptValue.AppendLine("</div></td></tr>")

                End If

                sHTML = String.Empty
                ' Checks opdarsl again although dtMedication is already empty when it is 0. Both
                ' conditions must hold for the medication table to appear.
                If opdarsl > 0 Then
                    sBuf.Clear()
                    If dtMedication.Rows.Count > 0 Then

                        ' Nine header columns. Each data row below must add exactly nine cells in
                        ' this order, using an &nbsp; cell for missing values.
                        sHTML = " <tr>"
                        sHTML += "<th style='text-align: left;' class='TableHead'>Time ordered</th>"
                        sHTML += "<th style='text-align: left;' class='TableHead'>Medication</th>"
                        sHTML += "<th style='text-align: left;' class='TableHead'>Dose</th>"
                        sHTML += "<th style='text-align: left;' class='TableHead'>Unit</th>"
                        sHTML += "<th style='text-align: left;' class='TableHead'>Route</th>"
                        sHTML += "<th style='text-align: left;' class='TableHead'>Ordered by</th>"
                        sHTML += "<th style='text-align: left;' class='TableHead'>Time given</th>"
                        sHTML += "<th style='text-align: left;' class='TableHead'>Given by</th>"
                        sHTML += "<th style='text-align: left;' class='TableHead'>Reviewed by</th>"
                        sHTML += "</tr>"

                        For Each dr1 In dtMedication.Rows
                            sHTML += "<tr>"

                            If Not IsDBNull(dr1("EditTime")) Then
                                ' EditTime is the only medication value converted with CDate and
                                ' formatted with InvariantCulture. The other columns print their
                                ' raw ToString text.
                                sHTML += "<td style='text-align: left;'>" & CDate(dr1("EditTime")).ToString("dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture) & "</td>"
                            Else
                                sHTML += "<td>&nbsp;</td>"
                            End If

                            If Not IsDBNull(dr1("FullMedicineName")) Then
                                ' Proper-cased before encoding; for example, PARACETAMOL TABLET
                                ' prints as Paracetamol Tablet.
                                sHTML += "<td style='text-align: left;'>" & HttpUtility.HtmlEncode(StrConv(dr1("FullMedicineName").ToString(), vbProperCase)) & "</td>"
                            Else
                                sHTML += "<td>&nbsp;</td>"
                            End If
                            If Not IsDBNull(dr1("Dosage")) Then
                                sHTML += "<td style='text-align: left;'>" & HttpUtility.HtmlEncode(dr1("Dosage").ToString()) & "</td>"
                            Else
                                sHTML += "<td>&nbsp;</td>"
                            End If
                            If Not IsDBNull(dr1("UOM")) Then
                                sHTML += "<td style='text-align: left;'>" & HttpUtility.HtmlEncode(dr1("UOM").ToString()) & "</td>"
                            Else
                                sHTML += "<td>&nbsp;</td>"
                            End If


                            If Not IsDBNull(dr1("Route")) Then
                                sHTML += "<td style='text-align: left;'>" & HttpUtility.HtmlEncode(dr1("Route").ToString()) & "</td>"
                            Else
                                sHTML += "<td>&nbsp;</td>"
                            End If


                            If Not IsDBNull(dr1("OrderedDoc")) Then
                                sHTML += "<td style='text-align: left;'>" & HttpUtility.HtmlEncode(StrConv(dr1("OrderedDoc").ToString(), vbProperCase)) & "</td>" 'StrConv() is used to make the start first letter as Uppercase or Capitalized(Proper Case).
                            Else
                                sHTML += "<td>&nbsp;</td>"
                            End If
                            ' Time given is written as the column's raw string, unlike Time
                            ' ordered, which is reformatted above.
                            If Not IsDBNull(dr1("GivenTime")) Then
                                sHTML = sHTML & "<td style='text-align: left;'>" & HttpUtility.HtmlEncode(dr1("GivenTime").ToString()) & "</td>"
                            Else
                                sHTML += "<td>&nbsp;</td>"
                            End If


                            ' Same user-code lookup pattern as the infusion table. A code with no
                            ' matching profile, or a null code, yields an empty cell.
                            objUserProBLL1 = New UserProfileBLL()
                            dtuser = New DataTable()


                            If Not IsDBNull(dr1("GivenBy")) Then
                                dtuser = objUserProBLL1.GetDatatable("A.US_CODE = '" & dr1("GivenBy").ToString().Trim().Replace("'", "''") & "'")
                                If dtuser.Rows.Count > 0 Then
                                    sHTML += "<td style='text-align: left;'>" & HttpUtility.HtmlEncode(dtuser.Rows(0)("UserName").ToString()) & "</td>"
                                Else
                                    sHTML += "<td>&nbsp;</td>"
                                End If
                            Else
                                sHTML += "<td>&nbsp;</td>"
                            End If

                            If Not IsDBNull(dr1("CheckedBy")) Then
                                dtuser = objUserProBLL1.GetDatatable("A.US_CODE = '" & dr1("CheckedBy").ToString().Trim().Replace("'", "''") & "'")
                                If dtuser.Rows.Count > 0 Then
                                    sHTML += "<td style='text-align: left;'>" & HttpUtility.HtmlEncode(dtuser.Rows(0)("UserName").ToString()) & "</td>"
                                Else
                                    sHTML += "<td>&nbsp;</td>"
                                End If
                            Else
                                sHTML += "<td>&nbsp;</td>"
                            End If
                            sHTML += "</tr>"
                        Next

                        sOptValue.AppendLine("<tr><td><div class='FLM10 LGBorder LGShadow' style='    width: 97.5%;'>")
                        sOptValue.AppendLine("<span class='SubText' style='text-transform: capitalize !important;'>Medication Details</span>")

                        sOptValue.AppendLine("<table style='width:100%;' >" & sHTML)
                        sOptValue.AppendLine("</table>")
                        sOptValue.AppendLine("</div></td></tr>")

                    End If
                End If

                sHTML = String.Empty

                ' Same null-tolerant IIf pattern as the earlier text sections. It is used here for
                ' the condition on discharge.
                sHTML = IIf(IsDBNull(dtDisch.Rows(0)("ODC_DISCHARGECONDITION")), "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & HttpUtility.HtmlEncode(dtDisch.Rows(0)("ODC_DISCHARGECONDITION").ToString()) & "</td></tr>")

                If sHTML <> String.Empty Then
                    sOptValue.AppendLine("<tr><td style='text-transform: capitalize !important;'><span class='SubText'> Condition on Discharge</span></td></tr>")
                    sOptValue.AppendLine(sHTML)
                End If

                sHTML = String.Empty


                sVal = String.Empty
                ' Maps the flag: "Y" to Yes, "N" to No, and null or any other value to NA. sVal is
                ' therefore never empty after this block, so the follow-up row is always written.
                If Not IsDBNull(dtDisch.Rows(0)("ODC_FOLLOWUPAPPREQ")) AndAlso dtDisch.Rows(0)("ODC_FOLLOWUPAPPREQ").ToString() = "Y" Then
                    sVal = "Yes"
                ElseIf Not IsDBNull(dtDisch.Rows(0)("ODC_FOLLOWUPAPPREQ")) AndAlso dtDisch.Rows(0)("ODC_FOLLOWUPAPPREQ").ToString() = "N" Then
                    sVal = "No"
                Else
                    sVal = "NA"
                End If

                If sVal <> String.Empty Then
                    sHTML += "<tr><td><b>Follow-up appointment required : </b></td><td><b>" & sVal & "</b></td></tr>"
                End If

                ' This heading row is appended unconditionally. As a result, the instructions box
                ' below is always emitted whenever a discharge record exists.
                sHTML += "<tr><td colspan='2'  style='text-transform: capitalize !important;'><span class='SubText'>Discharge Instructions</span></td></tr>"

                sVal = String.Empty
                ' Same Y/N/NA mapping as the follow-up flag, applied to the medication instruction
                ' column.
                If Not IsDBNull(dtDisch.Rows(0)("ODC_MEDICATIONINSTRUCTION")) AndAlso dtDisch.Rows(0)("ODC_MEDICATIONINSTRUCTION").ToString() = "Y" Then
                    sVal = "Yes"
                ElseIf Not IsDBNull(dtDisch.Rows(0)("ODC_MEDICATIONINSTRUCTION")) AndAlso dtDisch.Rows(0)("ODC_MEDICATIONINSTRUCTION").ToString() = "N" Then
                    sVal = "No"
                Else
                    sVal = "NA"
                End If

                If sVal <> String.Empty Then
                    sHTML += "<tr><td>Instructions on medication  </td><td><b>" & sVal & "</b></td></tr>"
                End If
                sVal = String.Empty
                ' Same Y/N/NA mapping, applied to the diet instruction column.
                If Not IsDBNull(dtDisch.Rows(0)("ODC_DIETINSTRUCTION")) AndAlso dtDisch.Rows(0)("ODC_DIETINSTRUCTION").ToString() = "Y" Then
                    sVal = "Yes"
                ElseIf Not IsDBNull(dtDisch.Rows(0)("ODC_DIETINSTRUCTION")) AndAlso dtDisch.Rows(0)("ODC_DIETINSTRUCTION").ToString() = "N" Then
                    sVal = "No"
                Else
                    sVal = "NA"
                End If

                If sVal <> String.Empty Then
                    sHTML += "<tr><td>Instruction on Diet  </td><td><b>" & sVal & "</b></td></tr>"
                End If

                sVal = String.Empty
                ' Same Y/N/NA mapping, applied to the home-care instruction column.
                If Not IsDBNull(dtDisch.Rows(0)("ODC_HOMECAREINSTRUCTION")) AndAlso dtDisch.Rows(0)("ODC_HOMECAREINSTRUCTION").ToString() = "Y" Then
                    sVal = "Yes"
                ElseIf Not IsDBNull(dtDisch.Rows(0)("ODC_HOMECAREINSTRUCTION")) AndAlso dtDisch.Rows(0)("ODC_HOMECAREINSTRUCTION").ToString() = "N" Then
                    sVal = "No"
                Else
                    sVal = "NA"
                End If

                If sVal <> String.Empty Then
                    sHTML += "<tr><td>Home care instructions given  </td><td><b>" & sVal & "</b></td></tr>"
                End If

                sVal = String.Empty
                ' Stored code "1" shows Own Transport and "4" shows Ambulance. Any other code, and
                ' a null column, shows Others.
                If Not IsDBNull(dtDisch.Rows(0)("ODC_TRANSPORTATIONMODE")) AndAlso dtDisch.Rows(0)("ODC_TRANSPORTATIONMODE").ToString() = "1" Then
                    sVal = "Own Transport"
                ElseIf Not IsDBNull(dtDisch.Rows(0)("ODC_TRANSPORTATIONMODE")) AndAlso dtDisch.Rows(0)("ODC_TRANSPORTATIONMODE").ToString() = "4" Then
                    sVal = "Ambulance"
                Else
                    sVal = "Others"
                End If

                If sVal <> String.Empty Then
                    sHTML += "<tr><td>Mode of Transportation  </td><td><b>" & sVal & "</b></td></tr>"
                    ' The free-text description row is added whenever ODC_Transportationothdesc is
                    ' not null, independent of which mode was chosen. It uses the same IIf
                    ' pattern, which relies on DBNull.ToString() being empty.
                    sHTML &= IIf(IsDBNull(dtDisch.Rows(0)("ODC_Transportationothdesc")), "", "<tr><td></td><td><b>Others:" & HttpUtility.HtmlEncode(dtDisch.Rows(0)("ODC_Transportationothdesc").ToString()) & "</b></td></tr>")
                End If

                If sHTML <> String.Empty Then
                    ' The flags go into a separate narrow bordered table inside one cell of the
                    ' outer summary table.
                    sOptValue.AppendLine("<tr><td><div class='W40 FLM10 LGBorder LGShadow'><table>" & sHTML & "</table></div>")
                    sOptValue.AppendLine("  </td></tr>")
                End If

                sHTML = String.Empty
                ' Same null-tolerant pattern for the last section, the other instructions.
                sHTML = IIf(IsDBNull(dtDisch.Rows(0)("ODC_OTHERINSTRUCTION")), "", "<tr><td style='white-space: pre-wrap;word-wrap: break-word;    padding-top: 5px;' >" & HttpUtility.HtmlEncode(dtDisch.Rows(0)("ODC_OTHERINSTRUCTION").ToString()) & "</td></tr>")

                If sHTML <> String.Empty Then
                    sOptValue.AppendLine("<tr><td style='text-transform: capitalize !important;'><span class='SubText'>Other Instructions</span></td></tr>")
                    sOptValue.AppendLine(sHTML)
                End If

            Else
                ' Written when the discharge lookup returns no rows. The arrival, diagnosis and
                ' treatment queries are then skipped entirely.
                sOptValue.Append("<div class='cssNoContent'>There is no ER Discharge Summary available.</div>")
            End If
            ' The single write of the whole fragment. An exception at any earlier point means none
            ' of the partial markup reaches the client.
            Response.Write(sOptValue.ToString())
        Catch ex As Exception
            ' Logs the method name, the exception message and the request's raw URL. The client
            ' receives only the fixed failure text.
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Response.Write("Failed to load EMR_DischargeSummary .")
        End Try
    End Sub
#End Region
End Class
