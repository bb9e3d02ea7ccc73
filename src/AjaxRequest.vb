' Builds HTML fragments for AJAX calls and writes each one straight to the response. One fragment
' is a physiotherapy result-entry header, followed by a jQuery ready script that fills the
' treatment, diagnosis and procedures boxes. Another is an inpatient admission list, and another
' is a list of immunization remark suggestions whose links call InsertWord. Each method queries a
' business-layer object, collects markup in a StringBuilder and calls Response.Write once at the
' end. When an exception occurs, the methods either log it or write a fixed message, and the
' partial markup is discarded. JsArgForHref prepares values for use inside a javascript: href.
Imports Cylaza.Mediware.CAS.Domain
Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Reads PhysioCode, Resultdate, SessionNo, Pt_No and OPIP from the request. The same dt
    ''' variable is reused for three queries in turn: header, diagnosis, then procedures. The header
    ''' table is emitted only when the first query returns rows, but the script block and its final
    ''' show() are always emitted.
    ''' </summary>
    Private Sub EMR_PhysioTherapyDet()
        Dim _ClsDb As New ClassDbFunctions

        Dim _GenFxn As New GenFunction
        Dim _BllPhy As New Cylaza.Mediware.CAS.Domain.PhysiotherapyBLL
        Dim dt As DataTable = New DataTable
        Dim sbPhyInfo As New Text.StringBuilder
        Dim sbJS As New Text.StringBuilder
        Try
            Dim sToDate As Date
            Dim sFrmDateTime As String
            Dim sToDateTime As String
            Dim sNxTime As String = String.Empty
            Dim dFrmDateTime, dToDateTime As Date
            Dim sFromDate As String
            Dim sHour As String
            Dim sMin As String
            Dim sTime As String
            Dim sAmpm As String
            sbPhyInfo.AppendLine("<div style='width:95%'>")
            ' Only the first row is read. Every header field, and the treatment text below, comes
            ' from row 0.
            dt = _BllPhy.Physiotherapy(Request("PhysioCode"))
            If (dt.Rows.Count > 0) Then


                sbPhyInfo.AppendLine("<div>")
                sbPhyInfo.AppendLine("<table style='width:104%;border:none;padding-left:5px;color:black;background-color:rgb(212, 212, 203);padding: 10px;' id='tblpatient' cellspacing='2' cellpadding='2' >")
                sbPhyInfo.AppendLine("<tr><td><table><tr><td>Patient ID:</td><td><b>" + System.Web.HttpUtility.HtmlEncode(dt.Rows(0)("Pt_No").ToString) + "</b></td></tr></table></td>")
                sbPhyInfo.AppendLine("<td><table><tr><td>Name:</td><td><b>" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dt.Rows(0)("SAC_ALIAS")) = True, "", dt.Rows(0)("SAC_ALIAS")))) & " " & System.Web.HttpUtility.HtmlEncode(dt.Rows(0)("PTC_PTNAME").ToString()) & "</b></td></tr></table></td>")
                sbPhyInfo.AppendLine("<td><table><tr><td> Age:</td><td><b>" + System.Web.HttpUtility.HtmlEncode(dt.Rows(0)("PTN_YEARAGE").ToString) + "</b></td> <td> Yrs </td>")
                sbPhyInfo.AppendLine("<td><b> " + System.Web.HttpUtility.HtmlEncode(dt.Rows(0)("PTN_MONTHAGE").ToString) + "</b></td> <td> Months </td>")
                sbPhyInfo.AppendLine("<td><b> " + System.Web.HttpUtility.HtmlEncode(dt.Rows(0)("PTN_DAYAGE").ToString) + "</b></td><td>  Days </td></tr></table></td>")
                sbPhyInfo.AppendLine("<td><table><tr><td>Gender:</td><td><b>" + System.Web.HttpUtility.HtmlEncode(dt.Rows(0)("SEX").ToString) + "</b></td></tr></table></td></tr>")
                sbPhyInfo.AppendLine("<tr><td><table><tr><td>Requested Doctor:</td><td><b>" + System.Web.HttpUtility.HtmlEncode(dt.Rows(0)("DOC_NAME").ToString) + "</b></td></table></td>")
                ' A null start or end date makes CDate throw, so control jumps to the catch block
                ' and nothing is written. Otherwise the date is formatted to dd/MM/yyyy text and
                ' parsed back into dFrmDateTime.
                Dim _FrmDate As String = CDate(dt.Rows(0)("PHY_STARTDATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                _GenFxn.ConvertToDate(_FrmDate, dFrmDateTime, "dd/MM/yyyy")

                Dim _ToDate As String = CDate(dt.Rows(0)("Phy_EndDate")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                _GenFxn.ConvertToDate(_ToDate, dToDateTime, "dd/MM/yyyy")

                sToDateTime = ""

                ' The requested result date is parsed as dd/MM/yyyy. It is shown in the header and
                ' also passed as the date filter to the procedures query below.
                _GenFxn.ConvertToDate(Request("Resultdate"), sToDate, "dd/MM/yyyy")
                sbPhyInfo.AppendLine("<td><table><tr><td>Start Date:</td><td><b>" + dFrmDateTime.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) + "</b></td></tr></table></td>")
                sbPhyInfo.AppendLine("<td><table><tr><td> End Date:</td><td><b>" + dToDateTime.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) + "</b></td></tr></table></td>")
                sbPhyInfo.AppendLine("<td><table><tr><td> Result Entry Date:</td><td><b>" + sToDate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) + "</b></td></tr></table></td>")
                sbPhyInfo.AppendLine("</tr></table>")
                sbPhyInfo.AppendLine("<div>")
                sbPhyInfo.AppendLine("</div>")
            End If
            sbPhyInfo.AppendLine("<br />")
            ' The script runs on document ready and fills elements that already exist in the host
            ' page, so those ids must be present there.
            sbPhyInfo.AppendLine("<script type='text/javascript'>  $(document).ready(function () { ")
            Dim TREATMENTCMPLT As String = ""
            If dt.Rows.Count > 0 Then
                TREATMENTCMPLT = IIf(IsDBNull(dt.Rows(0)("TREATMENT")) = False, dt.Rows(0)("TREATMENT").ToString(), "")
            End If
            ' The text is HTML-encoded because .html() parses markup. It is then
            ' JavaScript-string-encoded because it sits inside a single-quoted literal. CRLF is
            ' reduced to LF first, so a line "a" CRLF "b" ends up in the script as a\nb.
            TREATMENTCMPLT = System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.HtmlEncode(TREATMENTCMPLT).Replace(vbCrLf, vbLf))
            sbPhyInfo.AppendLine(" $('#txtTreatment').html('" + TREATMENTCMPLT + "');")
            ' With no rows, TREATMENTCMPLT is already empty and the line above has cleared the
            ' box; this line clears it again.
            If dt.Rows.Count = 0 Then
                sbPhyInfo.AppendLine(" $('#txtTreatment').html('');")
            End If

            dt = _BllPhy.GetPhysioTherapyDiagnosis(Request("PhysioCode"))
            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                Dim ST1 As String = ""
                ' Each row adds its description, then its remarks in parentheses, then a comma. A
                ' row with both values null still adds a lone comma, so empty entries such as ",,"
                ' can appear mid-list. TrimEnd removes only the commas at the end.
                For Each R As DataRow In dt.Rows
                    If Not IsDBNull(R("DIAG_DESC")) Then
                        ST1 = ST1 & R("DIAG_DESC").ToString
                    End If
                    If Not IsDBNull(R("PDC_REMARKS")) Then
                        ST1 = ST1 & "(" & R("PDC_REMARKS") & ")"
                    End If
                    ST1 = ST1 & ","
                Next
                sbPhyInfo.AppendLine(" $('#txtDiagnosis').text('');")
                ' Everything except letters, digits, spaces, commas and - / # ( ) is removed, and the
                ' trailing comma is trimmed. "Low back pain(acute),Sciatica," becomes "Low back
                ' pain(acute),Sciatica". This also keeps quotes and backslashes out of the script literal.
                Dim _str = System.Text.RegularExpressions.Regex.Replace(ST1, "[^A-Za-z0-9\-/#(), ]", "").TrimEnd(","c)

                ' .text() inserts the value as plain text, and the regex has already removed
                ' quotes, so the single-quoted literal cannot close early.
                sbPhyInfo.AppendLine(" $('#txtDiagnosis').text('" & _str & "');")
            Else
                sbPhyInfo.AppendLine(" $('#txtDiagnosis').text('');")
            End If

            ' Procedures are filtered by the parsed result date and by the session, patient and
            ' OPIP values taken straight from the request.
            dt = _BllPhy.GetPhysioTherapyProcedures(Request("PhysioCode"), sToDate, Request("SessionNo"), "", Request("Pt_No"), Request("OPIP"))

            If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                Dim ST1 As String = ""
                For Each R As DataRow In dt.Rows
                    If Not IsDBNull(R("PDC_DESC")) Then
                        ST1 = ST1 & R("PDC_DESC").ToString
                    End If
                    If Not IsDBNull(R("PHY_REMARKS")) Then
                        ST1 = ST1 & "(" & R("PHY_REMARKS") & ")"
                    End If
                    ST1 = ST1 & ","
                Next
                ' Commas and spaces are kept here too; the next script line splits on the commas.
                Dim _str = System.Text.RegularExpressions.Regex.Replace(ST1, "[^A-Za-z0-9\-/#(), ]", "")

                ' The allowed characters include no angle brackets or quotes, so .html() receives
                ' no tags and the literal stays intact.
                sbPhyInfo.AppendLine(" $('#txtProcedures').html('" & _str & "');")
                ' Each comma becomes a line break. "Ultrasound(10 min),TENS," shows as two lines
                ' followed by a trailing newline.
                sbPhyInfo.AppendLine("$('#txtProcedures').html( $('#txtProcedures').html().split(',').join('\n'));")

            Else
                sbPhyInfo.AppendLine(" $('#txtProcedures').html('');")
            End If

            ' These two lines run whether or not any query returned rows.
            sbPhyInfo.AppendLine(" $('#titlephysio').html('Result & Advice Entry');")
            sbPhyInfo.AppendLine(" $('#RptrPhysioResultEntry').show();")
            sbPhyInfo.AppendLine(" });</script>")
            Response.Write(sbPhyInfo.ToString())
        Catch ex As Exception
            ' The log entry records the method name, the message and the raw URL. Nothing from
            ' this method reaches the response, because Response.Write happens only at the end of
            ' the Try block.
            _GenFxn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub
    ''' <summary>
    ''' Writes one li per admission row returned for IP_NO, and only the first li gets the
    ''' MenuActive class. Keys are carried in data attributes for client script. An empty result
    ''' writes a single "No data Found" item and exits early.
    ''' </summary>
    Private Sub EMR_IPAdmissionList(IP_NO As String)
        Dim cfn As New Cylaza.Mediware.CAS.Domain.IPConsultBLL()
        Dim _clsBLLInPatient As New InPatientBLL

        Dim iCount As Integer
        Dim _GenFn As New GenFunction
        Dim dt As New DataTable
        Dim _StringBuilder As New System.Text.StringBuilder
        Dim sCylazaDate As String
        Dim _Voucher_Att As String = ""
        Dim sDataAttValues, sAdmDateValue As String
        sDataAttValues = ""
        sCylazaDate = ""
        Try
            dt = cfn.EMR_IPAdmitList(IP_NO, "", "", 0)
            If dt.Rows.Count = 0 Then
                _StringBuilder.AppendLine("<ul style='padding: 0px;margin-top: 0px;margin-bottom: 0px;'>")
                _StringBuilder.AppendLine(" <li>No data Found")
                _StringBuilder.AppendLine("</li>")
                _StringBuilder.AppendLine("</ul>")
                Response.Write(_StringBuilder.ToString)
                Exit Sub
            End If
            _StringBuilder.AppendLine("<ul style='padding: 0px;margin-top: 0px;margin-bottom: 0px;'>")

            For iCount = 0 To dt.Rows.Count - 1
                ' Reset on each row so attributes from the previous row are not carried into this
                ' one.
                sDataAttValues = ""
                ' The data attribute holds the visit date as dd/MM/yyyy, while the visible span
                ' (set below) uses dd MMM yyyy. Client code reading data-visitdate gets the
                ' numeric form.
                sDataAttValues = sDataAttValues & " data-visitdate='" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(If(IsDBNull(dt.Rows(iCount)("VSD_DATE")) = True, "", _GenFn.GetDateString(CDate(dt.Rows(iCount)("VSD_DATE")), "dd/MM/yyyy")))) & "'"
                sDataAttValues = sDataAttValues & " data-opnkey='" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dt.Rows(iCount)("OPN_KEY")) = True, "", dt.Rows(iCount)("OPN_KEY")))) & "'"
                sDataAttValues = sDataAttValues & " data-docode='" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dt.Rows(iCount)("DO_CODE")) = True, "", dt.Rows(iCount)("DO_CODE")))) & "'"
                sDataAttValues = sDataAttValues & " data-ptno='" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dt.Rows(iCount)("PT_NO")) = True, "", dt.Rows(iCount)("PT_NO")))) & "'"
                ' data-ipno is taken from the row's VSC_SLNO column, not from the IP_NO argument.
                sDataAttValues = sDataAttValues & " data-ipno='" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dt.Rows(iCount)("VSC_SLNO")) = True, "", dt.Rows(iCount)("VSC_SLNO")))) & "'"

                If iCount = 0 Then

                    _StringBuilder.AppendLine(" <li class='MenuActive' " & sDataAttValues & ">")
                Else
                    _StringBuilder.AppendLine(" <li " & sDataAttValues & ">")
                End If

                If Not IsDBNull(dt.Rows(iCount)("VSD_DATE")) Then
                    sCylazaDate = _GenFn.GetDateString(CDate(dt.Rows(iCount)("VSD_DATE")), "dd MMM yyyy")
                Else
                    sCylazaDate = ""
                End If
                If Not IsDBNull(dt.Rows(iCount)("AdmitDate")) Then
                    sAdmDateValue = _GenFn.GetDateString(CDate(dt.Rows(iCount)("AdmitDate")), "dd MMM yyyy")
                Else
                    sAdmDateValue = ""
                End If

                ' Both dates are written for each row. The admission date span starts hidden with
                ' display:none, so client script can swap the two by class.
                _StringBuilder.AppendLine("<span class='DClass' style='width: 100px; display: inline-block;'>" + System.Web.HttpUtility.HtmlEncode(sCylazaDate) + "</span><span class='AdmClass' style='width: 100px; display: none;'>" + System.Web.HttpUtility.HtmlEncode(sAdmDateValue) + "</span> ")
                ' Convert.ToString turns a DBNull DO_CODE into an empty string, so the hidden
                ' input's value is blank rather than the call throwing.
                _StringBuilder.AppendLine("<span class='DDClass' style='width: 40%; display: inline-block;'>" & "Dr. " & System.Web.HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dt.Rows(iCount)("DOC_NAME")) = True, "", dt.Rows(iCount)("DOC_NAME")))) & "</span> <input type='hidden' id='hdnIPVisitDoCode' value='" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(dt.Rows(iCount)("DO_CODE"))) & "'/>")

                If Not IsDBNull(dt.Rows(iCount)("MHC_DESC")) Then
                    _StringBuilder.AppendLine("<span>Hospital/Clinic :</span><span class='MHClass'>" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dt.Rows(iCount)("MHC_DESC")) = True, "", dt.Rows(iCount)("MHC_DESC")))) & "</span> ")
                Else
                    _StringBuilder.AppendLine("<span class='MHClass'></span>")
                End If
                _StringBuilder.AppendLine("</li>")
            Next
            _StringBuilder.AppendLine("</ul>")
            Response.Write(_StringBuilder.ToString)
        Catch ex As Exception
            ' On failure, a fixed message is written in place of the list, and any partly built
            ' items are dropped.
            Response.Write("Failed to laod EMR_IPVisitList.")
        End Try
    End Sub
    ''' <summary>
    ''' Lists stored remarks for ImmnSlno that match the typed word sWord. Each link passes the
    ''' remark, the target control id, the cursor position CurPos and the typed word's length to
    ''' InsertWord. When no rows come back, the Ul tags are skipped and an empty string is written.
    ''' </summary>
    Private Sub EMR_GetImmnRemarks(ByVal ImmnSlno As String, ByVal sWord As String, ByVal sControlId As String, ByVal CurPos As Integer)
        Dim _BLLIMMN As New ImmunizationBLL
        Dim _DataTable As New DataTable
        Dim _StringBuilder As New System.Text.StringBuilder
        Dim drow As DataRow
        Dim IsNumeric As Boolean = False
        Try
            _DataTable = _BLLIMMN.GetImmnRemarks(ImmnSlno, sWord)
            If _DataTable.Rows.Count > 0 Then _StringBuilder.AppendLine("<Ul>")

            For Each drow In _DataTable.Rows

                ' The remark and the search word are HTML-encoded the same way before
                ' HighlightWord. This keeps them comparable: an "&" in both becomes &amp; in both.
                ' The href arguments go through JsArgForHref instead.
                _StringBuilder.AppendLine("<li><a href=""javascript:InsertWord('" & JsArgForHref(drow("imm_remarks").ToString()) & "','" & JsArgForHref(sControlId) & "'," & CurPos & "," & sWord.Length & ");"">" & GenFunction.HighlightWord(System.Web.HttpUtility.HtmlEncode(drow("imm_remarks").ToString()), System.Web.HttpUtility.HtmlEncode(sWord), "") & "</a></li>")
            Next
            If _DataTable.Rows.Count > 0 Then _StringBuilder.AppendLine("</Ul>")
            Response.Write(_StringBuilder.ToString())
        Catch ex As Exception
            Dim _GenFunction As New GenFunction

            _GenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")

        End Try
    End Sub
    Private Shared Function JsArgForHref(ByVal sValue As String) As String
        Dim sJs As String = System.Web.HttpUtility.JavaScriptStringEncode(If(sValue, "")).Replace("%", "\u0025")
        Return System.Web.HttpUtility.HtmlAttributeEncode(sJs)
    End Function

End Class
