Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain

Partial Class AjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds an HTML grid of one patient's favourite-procedure results for a doctor. The grid has
    ''' one column per distinct alias_name and one row per distinct Bmd_coll value. It is written to
    ''' the response only when FavouriteProcResult returned rows. Any exception is logged through
    ''' AddToLogFile and nothing is written, so the caller receives an empty body.
    ''' </summary>
    Private Sub EMR_GetFavouriteProcResult(ByVal Pt_no As String, DoCode As String)
        Dim objResults As New LabResultBLL
        Dim dt As New DataTable
        Dim res As New System.Text.StringBuilder
        Dim intcnt As Integer = 0
        Dim prevCode As Integer = 0
        Dim rptname As String = ""
        Dim com As GenFunction = New GenFunction
        Try
            Dim blTest As Boolean = False
            dt = objResults.FavouriteProcResult(DoCode, Pt_no)

            res.AppendLine("<div class='SubText' style='margin-left: 5px;'>Normal Value Chart")
            res.AppendLine("</div>")

            res.AppendLine("<div>")
            res.AppendLine("<div id='divCharttable' style='overflow-x: auto;width:100%;'>")

            res.AppendLine("<table width='100%' border='0' cellspacing='1' cellpadding='4' class='CommonTable'>")
            res.AppendLine("<tr>")
            res.AppendLine("<th>Date</th>")

            ' The header cells here and the body cells below both walk testGroups by the same
            ' index j. Because of that, each result cell sits under the header of its own test.
            Dim testGroups = (From row In dt.Select("") Select row("alias_name")).Distinct()
            For i As Integer = 0 To testGroups.LongCount - 1
                res.AppendLine("<th>" & testGroups(i) & "</th>")
            Next
            res.AppendLine("</tr>")

            ' Each distinct collection time becomes one table row. For example, results drawn at
            ' two times for three tests give two rows, each with a Date cell followed by three
            ' result cells.
            Dim dateGroups = (From row In dt.Select("") Select row("Bmd_coll")).Distinct()
            For i As Integer = 0 To dateGroups.LongCount - 1
                res.AppendLine("<tr>")
                ' The date is formatted with the invariant culture as day/month/year with 12-hour
                ' time and AM/PM, so the text does not depend on the server's culture.
                res.AppendLine("<td>" & CDate(dateGroups(i)).ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & "</td>")

                'For each date, add results
                For j As Integer = 0 To testGroups.LongCount - 1
                    ' For each date and test pair, every row of dt is scanned for a match on both
                    ' values. blTest records whether any row matched; when none did, an empty td
                    ' is added so the later columns keep their places. Each matching row appends
                    ' its own td.
                    blTest = False
                    For Each dr As DataRow In dt.Select("")
                        If dr("Bmd_coll") = dateGroups(i) And dr("alias_name") = testGroups(j) Then
                            ' The result, PD_CODE and Alias_Name all go through EncodeAttr before
                            ' being placed in text or quoted attributes. The two hidden inputs
                            ' carry the code and name in the same cell as the visible result.
                            res.AppendLine("<td class='Procedure'>" & EncodeAttr(dr("Result")) & "")
                            res.AppendLine("<input type='hidden' id='hdnPdcode" & EncodeAttr(dr("PD_CODE")) & "' value='" & EncodeAttr(dr("PD_CODE")) & "'/>")
                            res.AppendLine("<input type='hidden' id='hdnDesc" & EncodeAttr(dr("Alias_Name")) & "' value='" & EncodeAttr(dr("Alias_Name")) & "'/></td>")
                            blTest = True
                        End If
                    Next
                    If blTest = False Then
                        res.AppendLine("<td></td>")
                    End If

                Next
                res.AppendLine("</tr>")
            Next

            res.AppendLine("</table>")
            res.AppendLine("</div>")
            res.AppendLine("</div>")
            ' The markup is always built, and with no rows it holds only the Date header. It is
            ' written only when rows exist, so an empty query yields an empty response.
            If dt.Rows.Count > 0 Then
                Me.Response.Write(res.ToString())
            Else
                Me.Response.Write("")
            End If
        Catch ex As Exception
            com.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Convert.ToString turns DBNull or Nothing into an empty string, and HtmlEncode then escapes
    ''' the text for element content or a quoted attribute.
    ''' </summary>
    Private Shared Function EncodeAttr(ByVal value As Object) As String
        Return System.Web.HttpUtility.HtmlEncode(Convert.ToString(value))
    End Function
    Private Shared Function EncodeJsArg(ByVal value As Object) As String
        Return System.Web.HttpUtility.HtmlEncode(System.Web.HttpUtility.JavaScriptStringEncode(Convert.ToString(value)))
    End Function
#Region "Diagnosis"
    ''' <summary>
    ''' Writes an autocomplete list of nurse procedures whose PDC_DESC contains the typed word,
    ''' asking LoadNurseProcedure for at most 200 rows. Each item is a link calling InsertNurseProc
    ''' with the word highlighted. When nothing matches, the list holds a single red "No item found"
    ''' item. Errors are logged and nothing is written.
    ''' </summary>
    Private Sub GetNurseProcedureList(ByVal sWord As String, Optional Type As String = "")
        Dim objCareDeskBLL As New CareDeskBLL()
        Dim dt As New DataTable
        Dim sb As New System.Text.StringBuilder
        Try

            Dim strWhere As String

            ' The filter is passed on as SQL text. The word is upper-cased and its single quotes
            ' doubled, so O'neil becomes O''NEIL inside the quoted LIKE literal.
            strWhere = " and PDC_DESC like '%" & sWord.ToUpper().Replace("'", "''") & "%'"
            dt = objCareDeskBLL.LoadNurseProcedure(strWhere, Type, 200)

            ' The two row-count checks share the work of opening and closing the list. With rows,
            ' the ul opens here and closes after the loop. With none, a complete one-item list is
            ' written below and the loops add nothing.
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If

            If dt.Rows.Count = 0 Then
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><span style='color:red'>No item found</span></li>")
                sb.AppendLine("</Ul>")
            End If
            Dim dr As DataRow
            ' When the request names a ctrlId, it is encoded and passed as a third argument to
            ' InsertNurseProc. Otherwise the two-argument call is emitted.
            If Request("ctrlId") <> "" Then
                For Each dr In dt.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=" & ControlChars.Quote & "javascript:InsertNurseProc('" & EncodeJsArg(dr("PDC_DESC")) & "','" & EncodeJsArg(dr("PD_CODE")) & "','" & EncodeJsArg(Request("ctrlId")) & "');" & ControlChars.Quote & ">" & GenFunction.HighlightWord(dr("PDC_DESC").ToString, sWord, "") & "</a></li>")
                Next
            Else
                For Each dr In dt.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=" & ControlChars.Quote & "javascript:InsertNurseProc('" & EncodeJsArg(dr("PDC_DESC")) & "','" & EncodeJsArg(dr("PD_CODE")) & "');" & ControlChars.Quote & ">" & GenFunction.HighlightWord(dr("PDC_DESC").ToString, sWord, "") & "</a></li>")
                Next

            End If
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If

            Me.Response.Write(sb.ToString())
        Catch ex As Exception
            Dim com As GenFunction = New GenFunction
            com.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Writes an autocomplete list of dosage descriptions for FMCode that match Filter. Each item
    ''' is a link calling InsertDosageDesc with the description and FMCode, and the filter text is
    ''' highlighted. When nothing matches, the list shows "No data found". Errors are logged.
    ''' </summary>
    Private Sub LoadDosageDesc(ByVal FMCode As String, ByVal Filter As String)
        Dim objMedBll As New MedicineBLL
        Dim dt As New DataTable
        Dim sb As New System.Text.StringBuilder
        Try
            dt = objMedBll.GetDosageDesc(FMCode, Filter, "")
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If

            If dt.Rows.Count = 0 Then
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><span style='color:red'>No data found</span></li>")
                sb.AppendLine("</Ul>")
            End If
            Dim dr As DataRow
            ' Both branches emit the same markup, so ctrlId does not change the output of this
            ' method.
            If Request("ctrlId") <> "" Then
                For Each dr In dt.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=" & ControlChars.Quote & "javascript:InsertDosageDesc('" & EncodeJsArg(dr("FSC_DESC")) & "','" & EncodeJsArg(FMCode) & "');" & ControlChars.Quote & ">" & GenFunction.HighlightWord(dr("FSC_DESC").ToString, Filter, "") & "</a></li>")
                Next
            Else
                For Each dr In dt.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=" & ControlChars.Quote & "javascript:InsertDosageDesc('" & EncodeJsArg(dr("FSC_DESC")) & "','" & EncodeJsArg(FMCode) & "');" & ControlChars.Quote & ">" & GenFunction.HighlightWord(dr("FSC_DESC").ToString, Filter, "") & "</a></li>")
                Next

            End If
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Me.Response.Write(sb.ToString())
        Catch ex As Exception
            Dim com As GenFunction = New GenFunction
            com.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    ''' <summary>
    ''' Returns the opening markup of an infection flag for the patient, or an empty string when
    ''' neither type is present. The CN check runs after the VL check, so a patient with both types
    ''' gets the Contagious class.
    ''' </summary>
    Private Function CheckPatientForInfectiousDisease(ByVal PtNo As String) As String
        Dim objInfBLL As New InfectiousDiseasesBLL
        Dim sResult As String = ""
        Dim dt As New DataTable
        dt = objInfBLL.GetPatientInfectedDiseaseTypes(PtNo)
        If dt.Select("DisType='VL'", "").Count > 0 Then
            sResult = "<div class='InfectionFlag' data-infdisptno='" + EncodeAttr(PtNo) + "'><img id='imgalert' class='Vulnerable'  src='../img/Diseases.png' alt='alert img' width='16px' >"
        End If
        If dt.Select("DisType='CN'", "").Count > 0 Then
            sResult = "<div class='InfectionFlag' data-infdisptno='" + EncodeAttr(PtNo) + "'><img id='imgalert' class='Vulnerable Contagious' src='../img/Diseases.png' alt='alert img' width='16px'>"
        End If
        Return sResult
    End Function
    ''' <summary>
    ''' Writes a table of the patient's infectious diseases. When none are found, "History Not
    ''' Found" is written unless sAlert is "Y"; the empty Result is then written in either case. On
    ''' any exception the text "No data found" is written and nothing is logged.
    ''' </summary>
    Private Sub GetPatientInfecDesceaseList(ByVal ptno As String, Optional ByVal sAlert As String = "")
        Dim objInfBLL As New InfectiousDiseasesBLL
        Dim dt As New DataTable
        Dim sNo As String = ""
        Try
            dt = objInfBLL.GetPatInfectiousDiseaseList(ptno, "", "")
            Dim Result As String = ""
            If dt.Rows.Count > 0 Then
                ' The header's patient number comes from the first row only. A DBNull value there
                ' gives an empty ID.
                If Not IsDBNull(dt.Rows(0)("PTNO")) Then
                    sNo = dt.Rows(0)("PTNO")
                Else
                    sNo = ""
                End If
                Result = "<div id='sample' ><h4 class='clshidehead' style='text-align: left;height: 5px;line-height: 5px;background-color: rgb(109, 105, 98);color: white;padding: 9px;margin-top: 0px;'>Diseases (Patient ID: " & sNo & ")</h4>"
                Result += "<div style='max-height:175px;overflow-y:auto;margin-top: -18px;' class='ClspatDisease'>"
                Result += " <table style='width: 100%;padding: 0px;margin-top:0px' class='CommonTable'>"
                Result += " <tr><th>Sl#</th><th>Infection</th><th>Start date</th><th>End date</th><th>Remarks</th></tr>"
                For Each dr As DataRow In dt.Rows
                    ' The serial number is the row's position in dt.Rows plus one, so numbering
                    ' starts at 1 in table order. Rows with DsType CN or VL get the matching icon,
                    ' and any other type gets none.
                    Result &= "<tr><td style='width:1px'>" & dt.Rows.IndexOf(dr) + 1 & "</td><td><span style='white-space: pre-wrap;' >" & dr("DsDesc") & "</span>"
                    If dr("DsType") = "CN" Then
                        Result += "<img id='imgalert' class='Vulnerable Contagious' title='Contagious' src='../img/Diseases.png' alt='alert img' style='float:right'>"
                    ElseIf dr("DsType") = "VL" Then
                        Result += "<img id='imgalert' class='Vulnerable' title='Vulnerable' src='../img/Diseases.png' alt='alert img' style='float:right'> "
                    Else
                        Result += ""
                    End If
                    Result += "</td>"
                    ' Null start and release dates render as empty cells, and other values use
                    ' their default string conversion. Only Remarks passes through EncodeAttr.
                    Result &= "<td>" & IIf(IsDBNull(dr("PtdStartDate")), "", dr("PtdStartDate")) & "</td>"
                    Result &= "<td>" & IIf(IsDBNull(dr("PtdReleaseDate")), "", dr("PtdReleaseDate")) & "</td>"
                    Result &= "<td style='white-space:pre-wrap;word-break: break-word;'>" & EncodeAttr(IIf(IsDBNull(dr("Remarks")), "", dr("Remarks"))) & "</td>"
                    Result += "</tr>"
                Next
                Result += "</div>"
                Result += "</table></div>"
            Else
                If sAlert <> "Y" Then
                    Me.Response.Write("History Not Found")
                End If
            End If
            Me.Response.Write(Result.ToString())
        Catch ex As Exception

            Me.Response.Write("No data found")
        End Try
    End Sub
#Region "Op Consulting"
    ''' <summary>
    ''' Writes a short reference summary for the visit, built from the first row only. The doctor
    ''' line is added only when Doctor is not null. Speciality follows after a comma and mhc_desc
    ''' goes on a new line, each only when not null. For example, doctor A with speciality B gives
    ''' "Reference from Dr. A ,B". With no rows the response is empty.
    ''' </summary>
    Private Sub GetReferenceDetails(ByVal ptno As String, ByVal VisitNo As String)
        Dim objOPBll As New OpConsultBLL()
        Dim dt As New DataTable()
        Dim com As GenFunction = New GenFunction()
        Try
            dt = objOPBll.GetReferenceDetails(ptno, VisitNo)
            Dim Result As String = ""
            If dt.Rows.Count > 0 Then
                If Not IsDBNull(dt.Rows(0)("Doctor")) Then
                    Result = "Reference from Dr. " & dt.Rows(0)("Doctor") & " "
                    If Not IsDBNull(dt.Rows(0)("SpecialityName")) Then Result &= "," & dt.Rows(0)("SpecialityName")
                    If Not IsDBNull(dt.Rows(0)("mhc_desc")) Then Result &= "<br />" & dt.Rows(0)("mhc_desc")
                End If
                If Not IsDBNull(dt.Rows(0)("CDate")) Then
                    ' The referral time is formatted by GetDateString as day/month/year with
                    ' hours, minutes and AM/PM.
                    Result += "<br />Referred on " + com.GetDateString(dt.Rows(0)("CDate"), "dd/MM/yyyy hh:mm tt")
                End If
            End If
            Me.Response.Write(Result.ToString())
        Catch ex As Exception
            Me.Response.Write("Ajax Request GetReferenceDetails " + ex.Message)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Writes a card describing a cancelled appointment, using the first row returned for ApBkSlNo.
    ''' The header shows the patient ID when ApBk_PtNo is present, and otherwise the patient name.
    ''' Exceptions write their message into the response.
    ''' </summary>
    Private Sub GetPatientCancelledAppointment(ByVal ApBkSlNo As String)
        Dim AppointmentBLL As New AppointmentBLL
        Dim dt As New DataTable
        Dim sNo As String = ""
        Dim com As GenFunction = New GenFunction()
        Dim appdate As Date
        Try
            com.ConvertToDate(Request("VisitDate"), appdate, "dd/MM/yyyy")
            dt = AppointmentBLL.GetCancelledAppointment(ApBkSlNo)
            If dt.Rows.Count > 0 Then
                If Not IsDBNull(dt.Rows(0)("ApBk_PtNo")) Then
                    sNo = dt.Rows(0)("ApBk_PtNo")
                Else
                    sNo = ""
                End If
            End If
            Dim Result As String = ""
            If dt.Rows.Count > 0 Then
                If sNo <> "" Then
                    Result = "<div><h4 style='text-align: left;height: 5px;line-height: 5px;background-color: rgb(109, 105, 98);color: white;padding: 9px;margin-top: 0px;'>Cancelled (Patient ID: " & sNo & ")</h4>"
                Else
                    Result = "<div><h4 style='text-align: left;height: 5px;line-height: 5px;background-color: rgb(109, 105, 98);color: white;padding: 9px;margin-top: 0px;'>Cancelled (Patient Name: " & dt.Rows(0)("ApBk_PtName") & ")</h4>"
                End If
                Result += "<div style='height:155px;overflow-y:auto;margin-top: -18px;'>"
                Result += " <table style='width: 100%;padding: 0px;margin-top:0px' class='CommonTable'>"
                ' "Booked By" falls back to EditedUser when CreatedUser is DBNull.
                Result += " <tr><th style='width:1px'>Booked By </th><td style='white-space:normal;'><span >" & If(Not IsDBNull(dt.Rows(0)("CreatedUser")), dt.Rows(0)("CreatedUser"), dt.Rows(0)("EditedUser")) & "</span></td></tr>"
                Result += " <tr><th style='width:1px'>Booked Time </th><td style='white-space:normal;'><span >" & dt.Rows(0)("ApBk_AppCreatedOn") & "</span></td></tr>"
                Result += " <tr><th style='width:1px'>Cancelled By </th><td style='white-space:normal;'><span >" & dt.Rows(0)("CancelledUser") & "</span></td></tr>"
                Result += " <tr><th style='width:1px'>Cancelled Time</th><td style='white-space:normal;'><span >" & dt.Rows(0)("ApBk_CancelledDate") & "</span></td></tr>"
                Result += " <tr><th style='width:1px'>Reason </th><td style='white-space:normal;'><span >" & EncodeAttr(dt.Rows(0)("ApBk_AppCancelRemark")) & "</span></td></tr>"
                Result += "</table></div>"
                Result += "</div>"
            End If
            Me.Response.Write(Result.ToString())
        Catch ex As Exception
            Me.Response.Write("AjaxRequest GetPatientCancelledAppointment " + ex.Message)
        End Try
    End Sub
#Region "OP Consulting"
    ''' <summary>
    ''' Writes a notes card for the patient's appointment. The VisitDate request value is parsed as
    ''' dd/MM/yyyy into appdate, which is passed with ptno and bkslno. Only the first row's
    ''' PTC_REMARKS is shown, HTML-encoded. No rows gives an empty response.
    ''' </summary>
    Private Sub GetPatientAppointNotes(ptno As String, bkslno As Double)
        Dim objOPBll As New OpConsultBLL()
        Dim dt As New DataTable()
        Dim sNo As String = ""
        Dim com As GenFunction = New GenFunction()
        Dim appdate As Date
        Try
            com.ConvertToDate(Request("VisitDate"), appdate, "dd/MM/yyyy")
            dt = objOPBll.GetPatientAppointmentNotes(ptno, appdate, bkslno)
            If dt.Rows.Count > 0 Then
                If Not IsDBNull(dt.Rows(0)("PT_NO")) Then
                    sNo = dt.Rows(0)("PT_NO")
                Else
                    sNo = ""
                End If
            End If
            Dim Result As String = ""
            If dt.Rows.Count > 0 Then
                Result = "<div><h4 style='text-align: left;height: 5px;line-height: 5px;background-color: rgb(109, 105, 98);color: white;padding: 9px;margin-top: 0px;'> Patient ID: " & sNo & "</h4>"
                Result += "<div style='overflow-y:auto;margin-top: -18px;'>"
                Result += " <table style='width: 100%;padding: 0px;margin-top:0px' class='CommonTable'>"
                Result += " <tr><th style='width:1px'>Notes:-</th></tr>"
                Result += "<tr><td style='white-space:normal;'><span >" & EncodeAttr(dt.Rows(0)("PTC_REMARKS")) & "</span></td></tr>"
                Result += "</table></div>"
                Result += "</div>"
            End If
            Me.Response.Write(Result.ToString())
        Catch ex As Exception
            Me.Response.Write("Ajax Request GetPatientAppointNotes " + ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Sets or clears a doctor's favourite flag on a diagnosis. Mode "0" marks it as favourite, and
    ''' any other value clears it. The response body is "1" or "0" depending on SaveFavourite. The
    ''' function returns True whenever no exception occurs, even when the save reports failure.
    ''' After an exception it writes the message and returns False.
    ''' </summary>
    Private Function EMR_DiagFav(ICD_CODE As String, DoCode As String, Version As String, Mode As String) As Boolean
        Dim DiagBLL As New DiagnosisBLL
        Dim objDiagDto As DiagnosisDto
        Dim lstDiagDto As New List(Of DiagnosisDto)
        objDiagDto = New DiagnosisDto
        Try
            If Mode = "0" Then
                objDiagDto.Favourite = True
            Else
                objDiagDto.Favourite = False
            End If

            ' The doctor code, ICD code and version are trimmed before saving. A Nothing argument
            ' throws here and is handled by the Catch block.
            objDiagDto.Do_Code = DoCode.Trim
            objDiagDto.ICD_Code = ICD_CODE.Trim
            objDiagDto.ICD_Version = Version.Trim
            lstDiagDto.Add(objDiagDto)
            If DiagBLL.SaveFavourite(lstDiagDto) Then
                Me.Response.Write("1")
            Else
                Me.Response.Write("0")
            End If
            Return True
        Catch ex As Exception
            Me.Response.Write("Ajax Request EMR_DiagFav " + ex.Message)
            Return False
        End Try
    End Function
#End Region
End Class
