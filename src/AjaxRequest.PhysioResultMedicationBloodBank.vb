Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Cylaza.Mediware.CAS.Domain
Imports SautinSoft

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    ''' <summary>
    ''' Builds the physiotherapy result panel for one patient visit. The request values VisitDate,
    ''' PT_NO and DoCode select the visit, and the first matching row's PHYSIOCODE drives three
    ''' further lookups. The output is a header table plus a jQuery ready-script that fills the
    ''' page's treatment, diagnosis, procedure and hidden fields. Nothing is written unless both the
    ''' visit lookup and the physiotherapy lookup return rows.
    ''' </summary>
    Private Sub LoadPhysioresultofPatient()
        Dim objPhyBll As New PhysiotherapyBLL()
        Dim dt As New DataTable()
        Dim dtPhysio As New DataTable()
        Dim strhtml As New StringBuilder()
        Dim gen As New GenFunction
        Dim Visitdate As DateTime
        Try
            Dim physiodate As String
            physiodate = Request("VisitDate")
            ' When VisitDate does not convert under dd/MM/yyyy, dt stays the empty table created
            ' above, so the row check below skips all output.
            If gen.ConvertToDate(physiodate, Visitdate, "dd/MM/yyyy") Then
                dt = objPhyBll.GetPhysiodetailsofpatient(Request("PT_NO"), Visitdate, Request("DoCode"))
            End If
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                Dim start_date As String
                Dim end_date As String
                Dim Startdate As DateTime
                Dim enddate As DateTime
                ' Only the first visit row is used; its PHYSIOCODE keys this header lookup and the
                ' diagnosis and procedure lookups further down.
                dtPhysio = objPhyBll.Physiotherapy(CStr(dt.Rows(0)("PHYSIOCODE")))
                If dtPhysio.Rows.Count > 0 Then
                    ' Each stored date is formatted to a dd/MM/yyyy string and converted back, so
                    ' the header shows only the day part; the return value of ConvertToDate is not
                    ' checked for these two dates.
                    start_date = gen.GetDateString(CDate(dtPhysio.Rows(0)("Phy_StartDate")), "dd/MM/yyyy")
                    gen.ConvertToDate(start_date, Startdate, "dd/MM/yyyy")
                    end_date = gen.GetDateString(CDate(dtPhysio.Rows(0)("Phy_EndDate")), "dd/MM/yyyy")
                    gen.ConvertToDate(end_date, enddate, "dd/MM/yyyy")
                    strhtml.AppendLine("<div>")
                    strhtml.AppendLine("<table style='width:104%;border:none;padding-left:5px;color:black;background-color:rgb(212, 212, 203);padding: 10px;' id='tblpatient' cellspacing='2' cellpadding='2' >")
                    strhtml.AppendLine("<tr><td><table><tr><td>Requested Doctor:</td><td><b>" & "Dr." & dtPhysio.Rows(0)("DOC_NAME").ToString & "</b></td></table></td>")
                    ' InvariantCulture keeps the slash in the pattern literal; under a culture
                    ' whose date separator is a dot, the current culture would render the same day
                    ' with dots instead.
                    strhtml.AppendLine("<td><table><tr><td>Start Date:</td><td><b>" & (Startdate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)) & "</b></td></tr></table></td>")
                    strhtml.AppendLine("<td><table><tr><td> End Date:</td><td><b>" & (enddate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)) & "</b></td></tr></table></td>")
                    strhtml.AppendLine("<td><table><tr><td> Result Entry Date:</td><td><b>" & (Visitdate.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)) & "</b></td></tr></table></td>")
                    strhtml.AppendLine("</tr></table>")
                    strhtml.AppendLine("<div>")

                    strhtml.AppendLine("</div>")
                    strhtml.AppendLine("<br />")
                    ' Everything from here to the closing tag is one script run on jQuery's
                    ' document ready, so the target elements must already exist on the page that
                    ' inserts this response.
                    strhtml.AppendLine("<script type='text/javascript'>  $(document).ready(function () { ")
                    Dim strPhycontent As String = IIf(IsDBNull(dtPhysio.Rows(0)("TREATMENT")) = False, dtPhysio.Rows(0)("TREATMENT").ToString, "")
                    strPhycontent = HttpUtility.HtmlEncode(strPhycontent)
                    ' HtmlEncode runs first so that .html() shows any markup in the treatment text
                    ' literally. Line endings are reduced to LF, and JavaScriptStringEncode then
                    ' escapes quotes and newlines so the text fits inside the single-quoted
                    ' literal below.
                    strPhycontent = HttpUtility.JavaScriptStringEncode(strPhycontent.Replace(vbCrLf, vbLf))
                    strhtml.AppendLine(" $('#txtTreatment').html('" & strPhycontent & "');")
                    If dtPhysio.Rows.Count = 0 Then
                        strhtml.AppendLine(" $('#txtTreatment').text('');")
                    End If
                    ' The visit serial and requesting doctor code of the header row are placed in
                    ' hidden inputs; they are read before dtPhysio is replaced by the diagnosis
                    ' lookup.
                    strhtml.AppendLine(" $('#hidVisitIPNo').val('" & dtPhysio.Rows(0)("VSC_SLNO").ToString & "');")
                    strhtml.AppendLine(" $('#hidReqDoctor').val('" & dtPhysio.Rows(0)("DO_CODE").ToString & "');")

                    dtPhysio = objPhyBll.GetPhysioTherapyDiagnosis(dt.Rows(0)("PHYSIOCODE"))
                    If dtPhysio IsNot Nothing AndAlso dtPhysio.Rows.Count > 0 Then
                        Dim strDiag As String = ""
                        ' Each diagnosis becomes its description, then its remarks in parentheses,
                        ' then a space and CRLF. Rows (Fever, mild) and (Cough, null) give
                        ' "Fever(mild) \r\nCough \r\n" after escaping. The result is set with
                        ' .text(), so no HTML encoding is applied.
                        For Each dr As DataRow In dtPhysio.Rows
                            If IsDBNull(dr("DIAG_DESC")) = False Then
                                strDiag = strDiag & dr("DIAG_DESC").ToString
                            End If
                            If IsDBNull(dr("PDC_REMARKS")) = False Then
                                strDiag = strDiag & "(" & dr("PDC_REMARKS") & ")"
                            End If
                            strDiag = strDiag & " " & vbCrLf
                        Next
                        strDiag = HttpUtility.JavaScriptStringEncode(strDiag)
                        strhtml.AppendLine(" $('#txtDiagnosis').text('" & strDiag & "');")
                    Else
                        strhtml.AppendLine(" $('#txtDiagnosis').text('');")
                    End If
                    ''procedure
                    dtPhysio = objPhyBll.GetPhysioTherapyProcedures(dt.Rows(0)("PHYSIOCODE"), Visitdate, 0, "", "", "")
                    If dtPhysio IsNot Nothing AndAlso dtPhysio.Rows.Count > 0 Then
                        Dim strProcedure As String = ""
                        ' Each procedure is appended as its description, optional remarks in
                        ' parentheses and a trailing comma, e.g. "Massage(10 min),Traction,". The
                        ' second script line below turns every comma into a newline, which also
                        ' splits any description or remark that itself contains a comma.
                        For Each dr As DataRow In dtPhysio.Rows
                            If IsDBNull(dr("PDC_DESC")) = False Then
                                strProcedure = strProcedure & dr("PDC_DESC").ToString
                            End If
                            If IsDBNull(dr("PHY_REMARKS")) = False Then
                                strProcedure = strProcedure & "(" & dr("PHY_REMARKS") & ")"
                            End If
                            strProcedure = strProcedure & ","
                        Next
                        ' The list is encoded for HTML and then for the JavaScript literal, the
                        ' same order as the treatment text, because it is set with .html().
                        strProcedure = HttpUtility.JavaScriptStringEncode(HttpUtility.HtmlEncode(strProcedure))
                        strhtml.AppendLine(" $('#txtProcedures').html('" & strProcedure & "');")
                        strhtml.AppendLine("$('#txtProcedures').html( $('#txtProcedures').html().split(',').join('\n'));")
                    Else
                        strhtml.AppendLine(" $('#txtProcedures').html('');")
                    End If

                    strhtml.AppendLine(" $('#titlephysio').html('Result & Advice Entry');")
                    strhtml.AppendLine(" $('#RptrPhysioResultEntry').show();")
                    ' PHYSIOCODE, the raw VisitDate request value and PHYCNT from the first visit
                    ' row go into hidden inputs; only the date, taken straight from the request,
                    ' passes through JavaScriptStringEncode.
                    strhtml.AppendLine(" $('#hidPhysioCode').val('" & dt.Rows(0)("PHYSIOCODE").ToString & "');")
                    strhtml.AppendLine(" $('#hidResultDate').val('" & HttpUtility.JavaScriptStringEncode(Request("VisitDate").ToString) & "');")
                    strhtml.AppendLine(" $('#hidphysiocnt').val('" & dt.Rows(0)("PHYCNT").ToString & "');")
                    strhtml.AppendLine(" });</script>")
                    ' The whole fragment is written in one call, and only on this path; every
                    ' other route through the method leaves the response body empty.
                    Response.Write(strhtml.ToString)
                End If
            End If
        Catch ex As Exception
            ' A failure is logged with the method name, message and raw URL and is not reported to
            ' the caller; since the write is the last step, nothing has been sent by then.
            gen.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , " & _
            "Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes an unordered list of medicines matching sWord for patient ptno. Each item calls the
    ''' page's InsertMedication with the medicine name and item code, and shows both with the search
    ''' word highlighted. An empty result writes an empty string.
    ''' </summary>
    Private Sub LoadMedication(ByVal ptno As String, ByVal sWord As String)
        Dim ObjNSMedication As New NSMedicationErrorFormBLL()
        Dim dt As New DataTable
        Dim strHTML As New StringBuilder()
        Try
            dt = ObjNSMedication.GetMedication(ptno, sWord)
            If dt.Rows.Count > 0 Then
                strHTML.AppendLine("<Ul>")
                For Each dr As DataRow In dt.Rows
                    ' Arguments of the onclick call are JavaScript-escaped first and
                    ' attribute-encoded second, matching the browser, which decodes the
                    ' double-quoted attribute before running the script. The visible text is
                    ' HTML-encoded before HighlightWord, so the search word is encoded too for its
                    ' matches to line up; a word containing & is compared as &amp;.
                    strHTML.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertMedication('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(dr("medicine").ToString)) & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(dr("itcode").ToString)) & "');"">" + GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("medicine").ToString), HttpUtility.HtmlEncode(sWord), "") & "<span style='color:gray;margin-left: 7px;'>(" + GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("itcode").ToString), HttpUtility.HtmlEncode(sWord), "") + ")</span></a></li>")
                Next
                strHTML.AppendLine("</Ul>")
            End If

            Response.Write(strHTML.ToString)
        Catch ex As Exception
            Dim gen As New GenFunction
            gen.AddToLogFile("Method : " & Reflection.MethodBase.GetCurrentMethod().Name & " , " & _
            "Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes a list of blood components for the space-separated filter. Each link calls
    ''' InsertBloodComponents with the component code and name, plus the escaped ctrlId as a third
    ''' argument when the request supplies one.
    ''' </summary>
    Private Sub NS_LoadBloodComponents(ByVal sFilter As String)
        Dim gen As New GenFunction
        Dim objdoc As New DoctorBLL
        Dim dt As New DataTable
        Dim strHTML As New StringBuilder()
        Dim strComp As String = ""
        Dim targetid As String = ""
        Dim objblood As New BloodBankBLL()
        Try
            dt = objblood.GetBloodComponents(sFilter)
            If Not IsNothing(Request("ctrlId")) Then
                ' ctrlId is JavaScript-escaped and then percent-encoded because it is placed
                ' inside a javascript: URL in href, which the browser URL-decodes before running.
                targetid = Uri.EscapeDataString(HttpUtility.JavaScriptStringEncode(Request("ctrlId")))
            End If
            If dt.Rows.Count > 0 Then
                strHTML.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                ' Splitting on single spaces yields empty entries for repeated or edge spaces, and
                ' the Length check skips them. With the filter "frozen plasma" each term is
                ' wrapped in turn, so fresh frozen plasma becomes fresh <<frozen>> <<plasma>>.
                Dim Sfilters As String() = sFilter.Split(New Char() {" "c})
                strComp = dr("BCC_COMPONENTNAME").ToString()
                For i As Integer = 0 To ((Sfilters.Count()) - 1)
                    If Sfilters(i).Length > 0 Then
                        strComp = GenFunction.HighlightWord(strComp, Sfilters(i), "<<{0}>>")
                    End If
                Next
                ' The << and >> markers are swapped for a red span only after all terms are
                ' marked, so a later term is matched against text that already holds markers but
                ' no tags. Any << or >> in the stored name is turned into tags as well.
                strComp = strComp.Replace("<<", "<span style='color:red'>")
                strComp = strComp.Replace(">>", "</span>")
                If Not String.IsNullOrEmpty(targetid) Then
                    strHTML.AppendLine("<li><a href=""javascript:InsertBloodComponents('" + dr("BC_CODE").ToString().Trim() + "','" + dr("BCC_COMPONENTNAME").ToString().Trim() + "','" + targetid + "');"">" + strComp + "</a></li>")
                Else
                    strHTML.AppendLine("<li><a href=""javascript:InsertBloodComponents('" + dr("BC_CODE").ToString().Trim() + "','" + dr("BCC_COMPONENTNAME").ToString().Trim() + "');"">" + strComp + "</a></li>")
                End If
            Next
            If dt.Rows.Count > 0 Then
                strHTML.AppendLine("</Ul>")
            End If

            Response.Write(strHTML.ToString)
        Catch ex As Exception

        Finally
            ' An exception skips the write and is not logged, so the caller gets an empty body; dt
            ' is disposed either way.
            dt.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Lists bags matching the filter for the trimmed patient and IP numbers and the session's
    ''' HoCode. Each link passes the final bag number, process date, expiry date and blood group to
    ''' InsertBagDetails, plus the encoded ctrlId when given. A missing Pt_No or IpNo makes Trim
    ''' throw inside the Try, so nothing is written.
    ''' </summary>
    Private Sub NS_LoadBagDetails(ByVal sFilter As String, ByVal Pt_No As String, ByVal IpNo As String)
        Dim gen As New GenFunction
        Dim objdoc As New DoctorBLL
        Dim dt As New DataTable
        Dim objnsblood As NSBloodTransfusionMonitoringBLL
        Dim strHTML As New StringBuilder()
        Dim bagNo As String = ""
        Dim targetid As String = ""
        Dim objblood As New BloodBankBLL()
        objnsblood = New NSBloodTransfusionMonitoringBLL()
        Try
            dt = objnsblood.GetBagDetails(sFilter, Pt_No.Trim(), IpNo.Trim(), Trim(CStr(Session("HoCode"))))
            If Not IsNothing(Request("ctrlId")) Then
                targetid = Uri.EscapeDataString(HttpUtility.JavaScriptStringEncode(Request("ctrlId")))
            End If
            If dt.Rows.Count > 0 Then
                strHTML.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                Dim Sfilters As String() = sFilter.Split(New Char() {" "c})
                bagNo = dr("BCSD_FINALBAGNO").ToString()
                For i As Integer = 0 To ((Sfilters.Count()) - 1)
                    If Sfilters(i).Length > 0 Then
                        bagNo = GenFunction.HighlightWord(bagNo, Sfilters(i), "<<{0}>>")
                    End If
                Next
                bagNo = bagNo.Replace("<<", "<span style='color:red'>")
                bagNo = bagNo.Replace(">>", "</span>")
                If Not String.IsNullOrEmpty(targetid) Then
                    ' The date and group columns go into the call in their default string form, so
                    ' their text depends on the stored type and the server culture.
                    strHTML.AppendLine("<li><a href=""javascript:InsertBagDetails('" + dr("BCSD_FINALBAGNO").ToString() & "','" & dr("BCSH_PROCESSDATE") & "','" & dr("BCSH_EXPIRYDATE") & "','" & dr("BLDGRP") & "','" & targetid & "');"">" & bagNo & "</a></li>")
                Else
                    strHTML.AppendLine("<li><a href=""javascript:InsertBagDetails('" + dr("BCSD_FINALBAGNO").ToString() & "','" & dr("BCSH_PROCESSDATE") & "','" & dr("BCSH_EXPIRYDATE") & "','" & dr("BLDGRP") & "');"">" & bagNo & "</a></li>")
                End If
            Next
            If dt.Rows.Count > 0 Then
                strHTML.AppendLine("</Ul>")
            End If

            Response.Write(strHTML.ToString)
        Catch ex As Exception

        Finally
            dt.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Lists bag numbers for reaction notes, filtered by sFilter and the session's HoCode; a
    ''' patient number that trims to empty is sent as an empty string. Links call InsertBagDetails
    ''' with the bag number alone, or with the encoded ctrlId as a second argument. A missing Pt_No
    ''' throws on Trim and leaves the response empty.
    ''' </summary>
    Private Sub NS_LoadBagNo(ByVal sFilter As String, ByVal Pt_No As String, ByVal IpNo As String)
        Dim gen As New GenFunction
        Dim objdoc As New DoctorBLL
        Dim dt As New DataTable
        Dim objnsblood As NSBloodTransfusionMonitoringBLL
        Dim strHTML As New StringBuilder()
        Dim bagNo As String = ""
        Dim targetid As String = ""
        Dim objblood As New BloodBankBLL()
        objnsblood = New NSBloodTransfusionMonitoringBLL()
        Try
            If Pt_No.Trim().Length > 0 Then
                dt = New BloodBankBLL().GetBagNumberListForReactionNotes(sFilter, Pt_No.Trim(), Trim(CStr(Session("HoCode"))))
            Else
                dt = New BloodBankBLL().GetBagNumberListForReactionNotes(sFilter, "", Trim(CStr(Session("HoCode"))))
            End If
            If Not IsNothing(Request("ctrlId")) Then
                targetid = Uri.EscapeDataString(HttpUtility.JavaScriptStringEncode(Request("ctrlId")))
            End If
            If dt.Rows.Count > 0 Then
                strHTML.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                Dim Sfilters As String() = sFilter.Split(New Char() {" "c})
                bagNo = dr("BCSD_FINALBAGNO").ToString()
                For i As Integer = 0 To ((Sfilters.Count()) - 1)
                    If Sfilters(i).Length > 0 Then
                        bagNo = GenFunction.HighlightWord(bagNo, Sfilters(i), "<<{0}>>")
                    End If
                Next
                bagNo = bagNo.Replace("<<", "<span style='color:red'>")
                bagNo = bagNo.Replace(">>", "</span>")
                If Not String.IsNullOrEmpty(targetid) Then
                    ' This call passes at most two arguments, unlike the five-value
                    ' InsertBagDetails call built by NS_LoadBagDetails.
                    strHTML.AppendLine("<li><a href=""javascript:InsertBagDetails('" + dr("BCSD_FINALBAGNO").ToString() + "','" + targetid + "');"">" + bagNo + "</a></li>")
                Else
                    strHTML.AppendLine("<li><a href=""javascript:InsertBagDetails('" + dr("BCSD_FINALBAGNO").ToString() + "');"">" + bagNo + "</a></li>")
                End If
            Next
            If dt.Rows.Count > 0 Then
                strHTML.AppendLine("</Ul>")
            End If

            Response.Write(strHTML.ToString)
        Catch ex As Exception

        Finally
            dt.Dispose()
        End Try
    End Sub

#End Region

End Class
