Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Services

Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "EMR Screen"

    ''' <summary>
    ''' Reads the external admissions for one doctor over a date range, renders them as a table
    ''' followed by a summary panel of admitted and discharged counts, and writes the finished HTML
    ''' to the response in one call.
    ''' </summary>
    Private Sub EMR_GetEmpanelledAdmitList(ByVal DoCode As String, ByVal Screen As String, _
                                           ByVal FromDate As String, Optional ByVal ToDate As String = "")
        Dim objGenFun As New GenFunction
        Dim objSetting As New SettingsBLL
        Dim objOutPat As New OutPatientBLL
        Dim objAppoint As New AppointmentBLL
        Dim objHospDetails As New HospitalSettingsDto
        Dim objRefB As New ReferenceBLL
        Dim objInvst As New InvestigationBLL
        Dim objDoc As New DoctorBLL
        Dim PatInDt As New DataTable
        Dim AppDt As New DataTable
        Dim sBuilder As New Text.StringBuilder
        Dim dtFromDate As Date, dtToDate As Date
        Dim sAge As String, sExtraAck As String = ""
        Dim PatEmp As Integer = 0

        Try

            ' An empty FromDate, or one that fails to parse as day-first dd/MM/yyyy, falls back to
            ' today.
            If FromDate = "" Then
                dtFromDate = Date.Today
            Else
                If Not objGenFun.ConvertToDate(FromDate, dtFromDate, "dd/MM/yyyy") Then
                    dtFromDate = Date.Today
                End If
            End If

            ' When ToDate is empty or unparseable it takes the from date, which narrows the query
            ' to a single day.
            If ToDate = "" Then
                dtToDate = dtFromDate
            Else
                If Not objGenFun.ConvertToDate(ToDate, dtToDate, "dd/MM/yyyy") Then
                    dtToDate = dtFromDate
                End If
            End If

            ' The list is fetched with the two trailing filter arguments left empty. The hospital
            ' settings loaded next supply WebImagePath for the photo URLs.
            PatInDt = objOutPat.GetEmpanelledAdmitList(DoCode, dtFromDate, dtToDate, "", "")
            objHospDetails = objSetting.GetHospitalSettings
        
            sBuilder.AppendLine("<div id='DivDashBoardIP' class='LGShadow'>")
            sBuilder.AppendLine("   <h1>Todays External In-Patients</h1>")
            
            sBuilder.AppendLine("   	<div id='DivInPatListPending'>")
            sBuilder.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblEmpanelledAdmit'>")
            sBuilder.AppendLine("    <thead>")
            sBuilder.AppendLine("      <tr>")
            sBuilder.AppendLine("        <th align='left'>Sl#</th>")
            sBuilder.AppendLine("        <th align='left'>Admit Date</th>")
            sBuilder.AppendLine("        <th align='left'>Patient ID</th>")
            sBuilder.AppendLine("        <th align='left'>Patient Name</th>")
            sBuilder.AppendLine("        <th align='left'>Age/Gender</th>")
            sBuilder.AppendLine("        <th align='left'>Bed</th>")
            sBuilder.AppendLine("        <th align='left'>Nationality</th>")
            sBuilder.AppendLine("    <th align='left' title='External Doctor'>Ext. Doctor</th>")
            sBuilder.AppendLine("        <th align='left'>Status</th>")
            sBuilder.AppendLine("        <th style='width:1px'>" & "&nbsp;" & "</th>")
            sBuilder.AppendLine("        <th style='display:none' >" & "&nbsp;" & "</th>")
            sBuilder.AppendLine("      </tr>")
            sBuilder.AppendLine("     </thead>")
            sBuilder.AppendLine("     <tbody>")

            ' PatEmp serves both as the Sl# serial and as the test after the loop for an empty
            ' list.
            PatEmp = 0
            For Each r As DataRow In PatInDt.Rows
                PatEmp = PatEmp + 1
                sBuilder.AppendLine("<tr>")
                sBuilder.AppendLine("<td>" & PatEmp & "</td>")
                ' The admit time is formatted in 12-hour form with seconds and AM/PM. A null date
                ' leaves the cell empty so the columns stay aligned.
                If Not IsDBNull(r("EAD_ADMDATE")) Then
                    sBuilder.AppendLine("<td>" & objGenFun.GetDateString(CDate(r("EAD_ADMDATE")), "dd/MM/yyyy hh:mm:ss tt") & "</td>")
                Else
                    sBuilder.AppendLine("<td></td>")
                End If

                sBuilder.AppendLine("<td>" & HtmlText(r("PT_NO")) & "</td>")
                sBuilder.AppendLine("<td style='font-weight:bold;vertical-align:middle;' class='PInfoTd' valign='middle'>")
                ' A null photo shows the stock image. Otherwise src is WebImagePath +
                ' "/PatientPhoto/" + file, so path "P" and file "a.jpg" give
                ' "P/PatientPhoto/a.jpg".
                If IsDBNull(r("PATIENTPHOTO")) Then
                    sBuilder.AppendLine("<img src='../img/nophoto.png' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                Else
                    sBuilder.AppendLine("<img src='" & objHospDetails.WebImagePath & "/PatientPhoto/" & _
                                        HtmlText(r("PATIENTPHOTO")) & "' style='width:20px;vertical-align: middle;' id='imgPatient'/>")
                End If

                ' Dots are removed from the alias before ". " is appended, so "Mr." and "Mr" both
                ' come out as "Mr. ".
                sBuilder.AppendLine("<span class='spnPatientName'>" & HtmlText(r("sac_alias").ToString.Replace(".", "")) & ". " & HtmlText(r("PATIENTNAME")) & "</span></td>")

                ' Each age part appears only when it is non-null and positive. AndAlso ensures the
                ' > 0 test never runs on DBNull. For 0 years, 3 months and 10 days the text is "3M
                ' 10D". If every part is zero, the cell holds only " / " and the gender.
                sAge = ""
                If Not IsDBNull(r("PTN_YEARAGE")) AndAlso r("PTN_YEARAGE") > 0 Then
                    sAge = "<span style='color:orangered;'>" & r("PTN_YEARAGE") & "</span>" & "Y "
                End If
                If Not IsDBNull(r("MONTHAGE")) AndAlso r("MONTHAGE") > 0 Then
                    sAge = sAge & "<span style='color:orangered;'>" & r("MONTHAGE") & "</span>" & "M "
                End If
                If Not IsDBNull(r("DAYAGE")) AndAlso r("DAYAGE") > 0 Then
                    sAge = sAge & "<span style='color:orangered;'>" & r("DAYAGE") & "</span>" & "D"
                End If

                sBuilder.AppendLine("<td>" & sAge & " / " & GetGender(CStr(r("PTC_SEX"))) & "</td>")
                sBuilder.AppendLine("<td>" & HtmlText(r("EAC_BED")) & "</td>")
                sBuilder.AppendLine("<td>" & HtmlText(r("Nationality")) & "</td>")
                sBuilder.AppendLine("<td>" & HtmlText(r("DOC_NAME")) & "</td>")

                ' Status depends only on EAD_DISC: null means Admitted, and any value means
                ' Discharged. The summary counts below use the same split.
                If IsDBNull(r("EAD_DISC")) Then
                    sBuilder.AppendLine("<td>" & "Admitted" & "</td>")
                Else
                    sBuilder.AppendLine("<td>" & "Discharged" & "</td>")
                End If

                ' sExtraAck collects the row's data- attributes. They are placed on the hidden
                ' PLink image in the last cell, where client script can read the visit, patient
                ' and doctor keys.
                sExtraAck = "data-visitno='" & HtmlText(r("vsc_slno")) & "' "
                sExtraAck = sExtraAck & "data-ptno='" & HtmlText(r("PT_NO")) & "' "
                sExtraAck = sExtraAck & "data-docode='" & HtmlText(r("do_Code")) & "' "
                sExtraAck = sExtraAck & "data-refdocode='" & HtmlText(r("EAC_REFDOCODE")) & "' "
                sExtraAck = sExtraAck & "data-extslno='" & HtmlText(r("EAC_SLNO")) & "' "
                sExtraAck = sExtraAck & "data-extadmn='" & HtmlText(r("EAC_STATUS")) & "' "
                ' data-admitdate uses the same format as the visible Admit Date cell. For a null
                ' date it is present but empty.
                If Not IsDBNull(r("EAD_ADMDATE")) Then
                    sExtraAck = sExtraAck & "data-admitdate='" & objGenFun.GetDateString(CDate(r("EAD_ADMDATE")), "dd/MM/yyyy hh:mm:ss tt") & "' "
                Else
                    sExtraAck = sExtraAck & "data-admitdate='' "
                End If
                sExtraAck = sExtraAck & "data-cvslno='" & HtmlText(r("vsc_slno")) & "' "

                Dim infectionFlag As String = ""

                ' A status of VL adds the Vulnerable image, and CN adds both the Vulnerable and
                ' Contagious classes. Any other value, or null, leaves the flag cell empty. The
                ' patient number is repeated in data-infdisptno.
                If Not IsDBNull(r("InfectStatus")) Then
                    Dim str = ""
                    If Not IsDBNull(r("PT_NO")) Then
                        str = HtmlText(r("PT_NO"))
                    End If

                    If r("InfectStatus") = "VL" Then
                        infectionFlag = "<div class='InfectionFlag' data-infdisptno='" + str + "'><img id='imgalert' class='Vulnerable'  src='../img/Diseases.png' alt='alert img' width='16px' >"
                    End If
                    If r("InfectStatus") = "CN" Then
                        infectionFlag = "<div class='InfectionFlag' data-infdisptno='" + str + "'><img id='imgalert' class='Vulnerable Contagious' src='../img/Diseases.png' alt='alert img' width='16px'>"
                    End If
                End If
                sBuilder.AppendLine("<td style='width:1px'>" + infectionFlag + "</td>")

                sBuilder.AppendLine("<td style='display:none'><img src='../Img/ico-search2.png' class='PLink' " & sExtraAck & " title='View Patient Record'></td>")
                ' The attribute string is cleared so the next row starts with nothing carried
                ' over.
                sExtraAck = ""
                sBuilder.AppendLine("</tr>")
            Next

            ' With no rows, one centred message row is written in place of an empty body.
            If PatEmp = 0 Then
                sBuilder.AppendLine("<tr>")
                sBuilder.AppendLine("<td colspan='13' style='text-align:center'>" & "External Admission Not Found!" & "</td>")
                sBuilder.AppendLine("</tr>")
            End If

            sBuilder.AppendLine("        </tbody></table>")

            Dim sType As String = ""


            sBuilder.AppendLine("         <div id='DivRightSummary' class='LGShadow'>                  ")
            sBuilder.AppendLine("         <div id='DivSummaryCap'><img id='imgSummExpand' src='../img/Hide.png' alt='' style='top: 200px;position: absolute;left: -3px;'/></div>   ")
            sBuilder.AppendLine(" 	<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
            sBuilder.AppendLine("      <!-- Summary Values and Notes -->                               ")
            sBuilder.AppendLine("     <div class='SummaryMain'>                                        ")
            Dim Pat As Integer
            ' DataTable.Select filters on EAD_DISC with the same null test the Status column uses,
            ' so the two counts add up to the row count. For 5 rows with 2 discharge dates, the
            ' panel shows 3 and 2.
            Pat = (From s In PatInDt.Select("EAD_DISC is null") Select s).Count
            sBuilder.AppendLine("     	<div class='SummaryCount'>" & Pat & "</div>")
            sBuilder.AppendLine("         <div class='SummaryNote'>" & "Admitted Patients" & "</div>          ")

            Pat = (From s In PatInDt.Select("EAD_DISC is not null") Select s).Count
            sBuilder.AppendLine("     	<div class='SummaryCount'>" & Pat & "</div>")
            sBuilder.AppendLine("         <div class='SummaryNote'>" & "Discharged Patients" & "</div>          ")

            sBuilder.AppendLine("    </div>")
            sBuilder.AppendLine(" </div> ")
            sBuilder.AppendLine(" </div> ")
            ' Output is written only once the whole string is built, so an exception earlier means
            ' this method writes nothing.
            Response.Write(sBuilder.ToString())
        Catch ex As Exception
            ' The exception is logged with the method name, message and raw URL and then
            ' swallowed, so the client sees no error status.
            objGenFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Looks up dictionary words matching the typed fragment and writes them as a list of links.
    ''' Each link calls the client InsertWord function to put the chosen word into the given control
    ''' at the cursor.
    ''' </summary>
    Private Sub EMR_Dictionary(ByVal sWord As String, ByVal sControlId As String, ByVal CurPos As Integer)
        Dim objGenFun As New GenFunction
        Dim objEmrItemBll As New EMRItemBLL
        Dim RecDt As New DataTable
        Dim sBuilder As New Text.StringBuilder
        Try
            ' Single quotes are doubled before the fragment is passed, as SQL string literals
            ' expect. The second argument passed is 10.
            RecDt = objEmrItemBll.GetDictionaryWords(sWord.Replace("'", "''"), 10)
            ' The ul wrapper is written only when rows exist, so no matches produce an empty
            ' response.
            If RecDt.Rows.Count > 0 Then
                sBuilder.AppendLine("<Ul>")
            End If
            For Each r As DataRow In RecDt.Rows
                ' InsertWord receives the word, the control id, CurPos and the typed fragment's
                ' length. For example, "fev" typed at position 12 passes 12,3. The visible text is
                ' HTML-encoded and then has the fragment highlighted.
                sBuilder.AppendLine("<li><a href=""javascript:InsertWord('" & JsArgument(r("mdc_word").ToString) & "','" & JsArgument(sControlId) & "'," & CurPos & "," & sWord.Length & ");"">" & GenFunction.HighlightWord(HtmlText(r("mdc_word")), HtmlText(sWord), "") & "</a></li>")
            Next
            If RecDt.Rows.Count > 0 Then
                sBuilder.AppendLine("</Ul>")
            End If
            Response.Write(sBuilder.ToString)

        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Works like EMR_Dictionary, but it lists templates of the given type for the fragment,
    ''' prefixes each keyword with a red slash, and stores each template's description in a hidden
    ''' div.
    ''' </summary>
    Private Sub EMR_Templates(ByVal TemplateType As String, ByVal sWord As String, ByVal sControlId As String, ByVal CurPos As Integer)
        Dim objGenFun As New GenFunction
        Dim objEmrItemBll As New EMRItemBLL
        Dim RecDt As New DataTable
        Dim sBuilder As New Text.StringBuilder
        Dim iCount As Integer
        Try
            RecDt = objEmrItemBll.GetTemplatesByType(TemplateType, sWord)
            If RecDt.Rows.Count > 0 Then
                sBuilder.AppendLine("<Ul>")
            End If
            For Each r As DataRow In RecDt.Rows
                ' iCount starts at 0, so the hidden divs are KeyId1, KeyId2 and so on. These ids
                ' are unique within one response, and each is passed to InsertWord as the fifth
                ' argument.
                iCount = iCount + 1
                sBuilder.AppendLine("<li><div id='KeyId" & iCount & "' style='display:none'>" & HtmlText(r("TMC_DESC")) & "</div><a href=""javascript:InsertWord('" & JsArgument(r("TMC_KEYWORD").ToString) _
                                    & "','" & JsArgument(sControlId) & "'," & CurPos & "," & sWord.Length & ",'" & "KeyId" & iCount & "');"">" _
                                    & "<span style='color:red'>/</span>" & GenFunction.HighlightWord(HtmlText(r("TMC_KEYWORD")), HtmlText(sWord), "") & "</a></li>")
            Next
            If RecDt.Rows.Count > 0 Then
                sBuilder.AppendLine("</Ul>")
            End If
            Response.Write(sBuilder.ToString)
        Catch ex As Exception
            objGenFun.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Prepares text for a single-quoted JavaScript string inside a double-quoted javascript: href.
    ''' The order matters. JavaScriptStringEncode escapes quotes and backslashes first. Each %
    ''' becomes %25 because a javascript: URL is percent-decoded before it runs, so "50%" reaches
    ''' the script as "50%". HtmlAttributeEncode then applies last, because the browser decodes
    ''' attribute entities before anything else.
    ''' </summary>
    Private Shared Function JsArgument(ByVal value As String) As String
        Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(value).Replace("%", "%25"))
    End Function
#End Region

End Class
