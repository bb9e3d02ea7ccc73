Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.IO
Imports System.Data
Imports System.Web.UI
Imports System.Xml.XPath
Imports System.Data.SqlClient
Imports System.Web.SessionState
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.Script.Serialization
Imports SautinSoft.RtfToHtml
Imports Cylaza.Mediware.CAS.Domain
Imports System.Text
Imports Cylaza.Mediware.CAS.Core
Imports System.Data.OleDb
Imports System.Web.Caching


Partial Class AjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Lists the implants whose description contains sWord as links that call InsertImplants,
    ''' wrapped in a ul. When nothing matches, an empty string is written. The whole list is written
    ''' only after it is built, so a failure part way through writes nothing and is only logged.
    ''' </summary>
    Private Sub EMR_GetImplants(ByVal sWord As String)

        Dim data As New DataTable
        Dim objPopData As New Cylaza.Mediware.CAS.Domain.OperationNotesBLL
        Dim sQueryStr As String

        Dim sAll As New StringBuilder

        Try
            ' The word is upper-cased and its single quotes are doubled before it goes inside the
            ' quoted LIKE pattern. For example, "o'neil" becomes like '%O''NEIL%'.
            sQueryStr = " and implant_DESC like '%" & sWord.ToUpper.Replace("'", "''") & "%'"

            data = objPopData.GetImplants(sQueryStr)
            ' The ul opens only when there are rows, matching the close further down, so an empty
            ' result gives an empty response.
            If data.Rows.Count > 0 Then
                sAll.AppendLine("<Ul>")
            End If

            ' A ctrlId in the request selects the three-argument InsertImplants call, which
            ' carries the id of the control to fill. Without it, the call gets only the
            ' description and the code.
            If Request("ctrlId") <> "" Then
                For Each item As DataRow In data.Rows

                    ' The description's single quotes are backslash-escaped so it stays one
                    ' JavaScript string literal. ctrlId is JavaScript-encoded first and
                    ' attribute-encoded second, because it sits in a script string inside a
                    ' double-quoted onclick attribute. The visible text gets sWord highlighted.
                    sAll.AppendLine("<li><a href='javascript:void(0)' onclick=" & ControlChars.Quote & "javascript:InsertImplants('" & item("implant_DESC").ToString.Replace("'", "\'") & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Request("ctrlId"))) & "','" & item("implant_CODE") & "');" & ControlChars.Quote & ">" & GenFunction.HighlightWord(item("implant_DESC").ToString, sWord, "") & "</a></li>")
                Next
            Else
                For Each item As DataRow In data.Rows

                    ' This is the same link as above, without the control id argument.
                    sAll.AppendLine("<li><a href='javascript:void(0)' onclick=" & ControlChars.Quote & "javascript:InsertImplants('" & item("implant_DESC").ToString.Replace("'", "\'") & "','" & item("implant_CODE") & "');" & ControlChars.Quote & ">" & GenFunction.HighlightWord(item("implant_DESC").ToString, sWord, "") & "</a></li>")

                Next
            End If

            If data.Rows.Count > 0 Then
                sAll.AppendLine("</Ul>")
            End If

            ' The built text is written in one go. Nothing reaches the response until every row
            ' has been formatted.
            Response.Write(sAll.ToString())


        Catch ex As Exception
            Dim objGenFun As New GenFunction
            ' Errors are only logged with the method name and the raw URL. The caller gets an
            ' empty response.
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub


    ''' <summary>
    ''' Lists the earlier operation notes that GetOperationDate returns for the patient, doctor and
    ''' opip. Each note is a link labelled with its date and doctor that calls InsertOPNotes with
    ''' the doctor name and the note code. The table and list wrapper appear only when there are
    ''' rows.
    ''' </summary>
    Private Sub EMR_GetPreviousOpNotes(ByVal Pt_no As String, ByVal DoCode As String, ByVal opip As String)

        Dim data As New DataTable
        Dim objPopData As New Cylaza.Mediware.CAS.Domain.OperationNotesBLL

        ' sWord stays empty, so HighlightWord below is given no search word.
        Dim sWord As String = ""

        Dim sAll As New StringBuilder

        Try

            data = objPopData.GetOperationDate(Pt_no, DoCode, opip, "")
            ' The header row and list are opened only when there are rows. The matching closes
            ' follow the loop under the same test.
            If data.Rows.Count > 0 Then
                sAll.AppendLine("<div width='100%'>")
                sAll.AppendLine("<Table width='100%'>")
                sAll.AppendLine("<tr><td width='20%'>Date     Doctor</td></tr>")
                sAll.AppendLine("<tr><td>")
                sAll.AppendLine("<Ul>")
            End If


            For Each item As DataRow In data.Rows

                ' The date is formatted with InvariantCulture, so the label reads dd/MM/yyyy
                ' whatever the server culture. The doctor name's single quotes are
                ' backslash-escaped for the script literal.
                sAll.AppendLine("<li><a href='javascript:void(0)' onclick=" & ControlChars.Quote & "javascript:InsertOPNotes('" & item("DOC_NAME").ToString.Replace("'", "\'") & "','" & item("OTNOTE_CODE") & "');" & ControlChars.Quote & ">" & CDate(item("OTD_DATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & " " & GenFunction.HighlightWord(item("DOC_NAME").ToString, sWord, "") & "</a></li>")

            Next

            If data.Rows.Count > 0 Then
                sAll.AppendLine("</Ul>")
                sAll.AppendLine("</td></tr>")
                sAll.AppendLine("</table>")
                sAll.AppendLine("</div>")
            End If

            Response.Write(sAll.ToString())


        Catch ex As Exception
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Builds the pending-investigation table for a patient and doctor. status 1 gives pending
    ''' investigations. Any other value gives results still to be viewed by the doctor, with an
    ''' extra Completed Date column. The date range comes from the FDate and TDate request fields,
    ''' and the settings are read for the request's DoCode, not the DoCode parameter.
    ''' </summary>
    Private Sub EMR_GetPendingInvestigation(ByVal Pt_no As String, ByVal DoCode As String, ByVal opip As String, ByVal status As Integer)

        'Investigation Pending List

        Dim data As New DataTable
        Dim ObjInvest As New Cylaza.Mediware.CAS.Domain.InvestigationBLL

        Dim sAll As New StringBuilder
        Dim objSetBll As Cylaza.Mediware.CAS.Domain.SettingsBLL
        Dim dFdate As DateTime
        Dim dTdate As DateTime
        Dim iCount As Integer = 0
        Dim iCount1 As Integer
        Dim reloadKey As String = ""
        Dim objGen As New GenFunction
        iCount = 0
        iCount1 = 0
        objSetBll = New Cylaza.Mediware.CAS.Domain.SettingsBLL
        Dim objDocDto As New Cylaza.Mediware.CAS.Core.DoctorSettingsDto
        Try

            ' The empty If bodies mean a failed conversion is ignored. The dates keep whatever
            ' ConvertToDate leaves in them.
            If objGen.ConvertToDate(Request("FDate"), dFdate, "dd/MM/yyyy") Then

            End If
            If objGen.ConvertToDate(Request("TDate"), dTdate, "dd/MM/yyyy") Then

            End If
            objDocDto = objSetBll.GetDoctorSettings(Request("DoCode"))


            data = ObjInvest.GetResults(DoCode, Pt_no, "", "", dFdate, dTdate, status, "", "", Nothing, "", Nothing, "ALL", "")
            ' From the reports screen, the table is wrapped in a dashboard div that is closed
            ' after the table. Result ALL shows a maximize icon. Otherwise the heading carries the
            ' from-date and a minimize icon.
            If Request("CallFrom") = "REPORTS" Then
                sAll.AppendLine("<div id='DivPend' class='TSDashBoard LGBorder LGShadow W48'>")
                If status = 1 Then
                    If Request("Result") = "ALL" Then
                        sAll.AppendLine("<h4>Pending Investigations <img src='../img/maximize16.png' border='0' class='FLR Pend' title='Maximize View'></h4>")
                    Else
                        sAll.AppendLine("<h4>Pending Investigations - " & dFdate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & " <img src='../img/minimize16.png' border='0' class='DocMaximize FLR' title='Minimize View'></h4>")
                    End If

                Else
                    If Request("Result") = "ALL" Then
                        sAll.AppendLine("<h4>Event Updated - Pending Result to be viewed by Doctor <img src='../img/maximize16.png' border='0' class='FLR Pend' title='Maximize View'></h4>")
                    Else
                        sAll.AppendLine("<h4>Event Updated - Pending Result to be viewed by Doctor - " & dFdate.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & " <img src='../img/minimize16.png' border='0' class='DocMaximize FLR' title='Minimize View'></h4>")
                    End If
                End If
            Else
                sAll.AppendLine("<div class='SubText' style='margin-left: 5px;'>Pending Investigations")
                sAll.AppendLine("</div>")

            End If

            ' The doctor's EnableTextSelection setting only adds the selectdashBoard class to the
            ' scrolling wrapper.
            If objDocDto.EnableTextSelection Then
                sAll.AppendLine("<div style='max-height: 150px;overflow-x: auto;width:100%;' class='selectdashBoard'>")
            Else
                sAll.AppendLine("<div style='max-height: 150px;overflow-x: auto;width:100%;'>")
            End If

            sAll.AppendLine("<table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable'>")
            ' The added Status column marks each row as Group, Sub or Single, so the branch below
            ' knows how to write it.
            data.Columns.Add("Status")
            sAll.AppendLine("<tr style='text-align:left;'>")
            sAll.AppendLine("<th align='center'>Sl#</th> ")
            sAll.AppendLine("<th style='white-space:pre-wrap;'>Procedure</th>")
            sAll.AppendLine("<th style='white-space:pre-wrap;'>Status</th>")
            sAll.AppendLine("<th style='white-space:pre-wrap;'>Prescribed Date</th>")
            sAll.AppendLine("<th style='white-space:pre-wrap;'>Billed Date</th>")
            ' This gives five columns when status is 1 and six otherwise. Each row type below pads
            ' its cells to match.
            If status <> 1 Then
                sAll.AppendLine("<th style='white-space:pre-wrap;'>Completed Date</th>")
            End If
            sAll.AppendLine("</tr>")
            If data.Rows.Count > 0 Then
                For Each item In data.Rows
                    ' reloadKey is pd_Code|pt_no|bmc_slno. A row whose key differs from the
                    ' previous row's key starts a new numbered entry, and a row with the same key
                    ' is a sub-item of it. Rows of one procedure must therefore come together,
                    ' since a key seen again later opens a new entry.
                    If reloadKey <> item("pd_Code") & "|" & item("pt_no") & "|" & item("bmc_slno").ToString Then
                        iCount = iCount + 1
                        ' A pd_Code that differs from the sub code makes a group. Its header row
                        ' gets the next serial number and the id "tr" & BMC_SLNO & pd_code, and
                        ' the sub counter restarts.
                        If item("pd_Code") <> item("TSC_PDCODESUB").ToString Then
                            item("Status") = "Group"
                            iCount1 = 0
                            sAll.AppendLine("<tr id='tr" & item("BMC_SLNO") & item("pd_code") & "'>")
                            sAll.AppendLine("<td>" & CStr(iCount))
                            sAll.AppendLine("<td style='font-weight:bold;white-space:pre-wrap;'>" & item("PDC_DESC") & "</td>")
                            sAll.AppendLine("<td style='white-space:pre-wrap;'>" & HttpUtility.HtmlEncode(item("result").ToString) & "</td>")
                            If Not IsDBNull(item("prd_date")) Then
                                sAll.AppendLine("<td style='white-space:pre-wrap;'>" & objGen.GetDateString(item("prd_date"), "dd/MM/yyyy hh:mm:ss tt") & "</td>")
                            Else
                                sAll.AppendLine("<td></td>")
                            End If
                            If Not IsDBNull(item("BMD_DATE")) Then
                                sAll.AppendLine("<td style='white-space:pre-wrap;'>" & objGen.GetDateString(item("BMD_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "</td>")
                            Else
                                sAll.AppendLine("<td></td>")
                            End If
                            If status <> 1 Then
                                sAll.AppendLine("<td></td>")
                            End If

                            sAll.AppendLine("</tr>")
                            ' Switching the header row to Sub makes the same row be written again
                            ' below as sub-item (1). For example, three rows A|P1|5 with sub codes
                            ' A1, A2 and A3 give header 1 with sub-items (1), (2) and (3).
                            item("Status") = "Sub"
                        Else
                            ' When pd_Code equals the sub code, the row is a plain single entry
                            ' with its own serial number.
                            item("Status") = "Single"
                            iCount1 = 0
                        End If
                    Else
                        item("Status") = "Sub"
                    End If
                    ' The key is updated only after the decision, so the next row is compared with
                    ' this one.
                    reloadKey = item("pd_Code") & "|" & item("pt_no") & "|" & item("bmc_slno").ToString
                    If item("Status") = "Sub" Then
                        iCount1 = iCount1 + 1
                        ' The class repeats the group header's id, which ties each sub-row to its
                        ' header.
                        sAll.AppendLine("<tr  class='tr" & item("BMC_SLNO") & item("pd_code") & "'>")
                        sAll.AppendLine("<td></td>")
                        sAll.AppendLine("<td style='white-space:pre-wrap;'>(" & CStr(iCount1) & ") &nbsp;&nbsp;" & item("SUBPDC_DESC") & "</td>")
                        sAll.AppendLine("<td style='white-space:pre-wrap;'>" & HttpUtility.HtmlEncode(item("result").ToString) & "</td>")
                        sAll.AppendLine("<td></td>")
                        If status <> 1 Then
                            sAll.AppendLine("<td></td>")
                        End If

                        ' The check date fills the last cell. That is under Billed Date when
                        ' status is 1, and under Completed Date otherwise, after the extra empty
                        ' cell.
                        If Not IsDBNull(item("tsd_checkdate")) Then
                            sAll.AppendLine("<td style='white-space:pre-wrap;'>" & objGen.GetDateString(item("tsd_checkdate"), "dd/MM/yyyy hh:mm:ss tt") & "</td>")
                        Else
                            sAll.AppendLine("<td></td>")
                        End If
                        sAll.AppendLine("</tr>")

                    Else
                        sAll.AppendLine("<tr>")
                        sAll.AppendLine("<td>" & CStr(iCount))
                        sAll.AppendLine("<td style='white-space:pre-wrap;'>" & item("SUBPDC_DESC") & "</td>")
                        sAll.AppendLine("<td style='white-space:pre-wrap;'>" & HttpUtility.HtmlEncode(item("result").ToString) & "</td>")
                        If Not IsDBNull(item("prd_date")) Then
                            sAll.AppendLine("<td style='white-space:pre-wrap;'>" & objGen.GetDateString(item("prd_date"), "dd/MM/yyyy hh:mm:ss tt") & "</td>")
                        Else
                            sAll.AppendLine("<td></td>")
                        End If
                        If Not IsDBNull(item("BMD_DATE")) Then
                            sAll.AppendLine("<td style='white-space:pre-wrap;'>" & objGen.GetDateString(item("BMD_DATE"), "dd/MM/yyyy hh:mm:ss tt") & "</td>")
                        Else
                            sAll.AppendLine("<td></td>")
                        End If


                        ' Single rows show the completed date only in the six-column layout.
                        If status <> 1 Then
                            If Not IsDBNull(item("tsd_checkdate")) Then
                                sAll.AppendLine("<td style='white-space:pre-wrap;'>" & objGen.GetDateString(item("tsd_checkdate"), "dd/MM/yyyy hh:mm:ss tt") & "</td>")
                            Else
                                sAll.AppendLine("<td></td>")
                            End If
                        End If
                        sAll.AppendLine("</tr>")
                    End If

                Next
            Else
                ' The colspan of 10 covers either column count.
                sAll.AppendLine("<tr>")
                sAll.AppendLine("<td colspan='10' style='text-align:center;'>No Results Found..</td>")
                sAll.AppendLine("</tr>")
            End If

            sAll.AppendLine("</table>")
            sAll.AppendLine("</div>")
            If Request("CallFrom") = "REPORTS" Then
                sAll.AppendLine("</div>")
            End If

            ' With no rows, the table built above, including its "No Results Found" row, is
            ' dropped and an empty string is written.
            If data.Rows.Count > 0 Then
                Response.Write(sAll.ToString())
            Else
                Response.Write("")
            End If

        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    'Medication
    Private Sub EMR_MedCategoryList(ByVal sWord As String)

        Dim data As New DataTable
        Dim objMed As New Cylaza.Mediware.CAS.Domain.MedicineBLL

        Dim sAll As New StringBuilder

        Try

            ' Only the search word is passed, upper-cased, to GetMedCategory.
            data = objMed.GetMedCategory(sWord.ToUpper)

            If data.Rows.Count > 0 Then
                sAll.AppendLine("<Ul>")
            End If

            For Each item As DataRow In data.Rows

                ' Here the link is a javascript: URL, which the browser percent-decodes before
                ' running. So after script encoding, % is written as %25, and attribute encoding
                ' follows. For example, "50% w/v" goes out as 50%25 w/v and arrives in
                ' InsertMedCategory as "50% w/v".
                sAll.AppendLine("<li><a href=" & ControlChars.Quote & "javascript:InsertMedCategory('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(item("MEDCATDESC").ToString).Replace("%", "%25")) & "','" & item("MEDCATCODE") & "');" & ControlChars.Quote & ">" & GenFunction.HighlightWord(item("MEDCATDESC").ToString, sWord, "") & "</a></li>")

            Next

            If data.Rows.Count > 0 Then
                sAll.AppendLine("</Ul>")
            End If

            ' As in the other lists, an empty match writes an empty string. Errors are only
            ' logged.
            Response.Write(sAll.ToString())


        Catch ex As Exception
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

End Class
