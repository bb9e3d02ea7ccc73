Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Script.Services
Imports System.Web.UI.WebResources
Imports System.Data
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext
Imports System.Web.Script.Serialization
Imports System.Security.Cryptography
Imports System.Text
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Web.HttpServerUtility
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain

Imports ClsProcesSurgery

Partial Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "Emr & Summary"

    ''' <summary>
    ''' HEAD OF THE DEPTS
    ''' </summary>
    ''' <param name="Spcode"></param>
    ''' <param name="sFilter"></param>
    ''' <remarks></remarks>
    Private Sub EMR_GetHeadofDepartment(ByVal Spcode As String, ByVal sFilter As String)
        ' Used only by the Catch block, to log failures.
        Dim oGen As New GenFunction
        Dim oDoctor As New DoctorBLL
        Dim dtHeadofDepartment As New DataTable
        Dim builder As New StringBuilder
        Dim sName As String = ""
        Dim strHod As String = ""

        Try
            ' Spcode and sFilter are passed to the query unchanged. sFilter is also reused below
            ' to pick the words to highlight in each name.
            dtHeadofDepartment = oDoctor.EMR_GetDepartmentHead(Spcode, sFilter)

            ' Request.Item looks in the query string, form, cookies and server variables. When
            ' ctrlId is absent, strHod stays an empty string and each link uses the six-argument
            ' form of InsertHeadOfDepartment.
            If Not IsNothing(Request.Item("ctrlId")) Then
                strHod = Request.Item("ctrlId")
            End If
            ' The list is opened only when rows exist, and the close at the end uses the same
            ' test, so the tags always pair up. With zero rows an empty string is written.
            If dtHeadofDepartment.Rows.Count > 0 Then
                builder.AppendLine("<Ul>")
            End If

            For Each dr As DataRow In dtHeadofDepartment.Rows
                ' Splitting on single spaces gives empty entries where spaces repeat. For example,
                ' "ann  lee" gives "ann", "", "lee", and the length test below skips the empty
                ' one.
                Dim sFilterArr As String() = sFilter.Split(" "c)

                ' The name is HTML-encoded before highlighting, and each filter word is encoded
                ' the same way, so matches compare encoded text. For example, "A&B" becomes
                ' "A&amp;B", and the word "&B" becomes "&amp;B" and still matches.
                sName = System.Web.HttpUtility.HtmlEncode(dr("DOC_NAME").ToString())
                For strLoop1 As Integer = 0 To sFilterArr.Count - 1
                    If sFilterArr(strLoop1).Length > 0 Then
                        ' The "<<{0}>>" pattern marks matches with double angle brackets. Because
                        ' the name was encoded first, any real < or > in it is already &lt; or
                        ' &gt;, so only the markers are left for the replacements below.
                        sName = GenFunction.HighlightWord(sName, System.Web.HttpUtility.HtmlEncode(sFilterArr(strLoop1)), "<<{0}>>")
                    End If
                Next
                ' The markers are replaced once, after every word has been applied. For example,
                ' "<<Ann>>" becomes "<span style='color:red'>Ann</span>".
                sName = sName.Replace("<<", "<span style='color:red'>")
                sName = sName.Replace(">>", "</span>")

                ' The control id is the seventh argument. It is JavaScript-string-encoded, %
                ' becomes %25, and the result is attribute-encoded for the double-quoted href. The
                ' %25 step is needed because a javascript: URL is percent-decoded before it runs,
                ' and a bare % would start an escape.
                If Not String.IsNullOrEmpty(strHod) Then
                    ' The six row values are trimmed and each goes through JsArgForHref. The
                    ' visible link text is the encoded, highlighted sName, not the raw DOC_NAME.
                    builder.AppendLine("<li><a href=""javascript:InsertHeadOfDepartment('" & JsArgForHref(dr("DO_CODE").ToString.Trim) & "','" & JsArgForHref(dr("DOC_NAME").ToString.Trim) & "','" & JsArgForHref(dr("DOC_MOBILE").ToString.Trim) & "','" & JsArgForHref(dr("DOC_EMAIL").ToString.Trim) & "','" & JsArgForHref(dr("DOC_QUAL").ToString.Trim) & "','" & JsArgForHref(dr("DOC_REGNO").ToString.Trim) & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(strHod).Replace("%", "%25")) & "');"">" + sName + "</a></li>")
                Else
                    builder.AppendLine("<li><a href=""javascript:InsertHeadOfDepartment('" & JsArgForHref(dr("DO_CODE").ToString.Trim) & "','" & JsArgForHref(dr("DOC_NAME").ToString.Trim) & "','" & JsArgForHref(dr("DOC_MOBILE").ToString.Trim) & "','" & JsArgForHref(dr("DOC_EMAIL").ToString.Trim) & "','" & JsArgForHref(dr("DOC_QUAL").ToString.Trim) & "','" & JsArgForHref(dr("DOC_REGNO").ToString.Trim) & "');"">" + sName + "</a></li>")
                End If

            Next

            If dtHeadofDepartment.Rows.Count > 0 Then
                builder.AppendLine("</Ul>")
            End If

            Response.Write(builder.ToString())

        Catch ex As Exception
            ' The HTML is written only after the loop, so an exception anywhere in the Try sends
            ' an empty response. The failure is only logged.
            oGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        Finally
            ' This runs on success and on failure. If the query throws, the variable still holds
            ' the DataTable created at its declaration.
            dtHeadofDepartment.Dispose()
        End Try
    End Sub

#End Region

#Region "Blood Bank"

    ''' <summary>
    ''' Writes a list of discard reasons that match sWord. Each item links to InsertDiscardReason
    ''' with the description first and the code second.
    ''' </summary>
    Private Sub GetDiscardReason(ByVal sWord As String)
        Dim oGen As New GenFunction
        Dim oBloodbank As New BloodBankBLL
        Dim dt As New DataTable
        Dim builder As New StringBuilder
        Try
            ' Zero rows skip both list tags, so the response body is empty.
            dt = oBloodbank.GetDiscardReason(sWord)
            If dt.Rows.Count > 0 Then
                builder.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                ' Both values go through JsArgForHref. The shown description and the search word
                ' are both HTML-encoded before HighlightWord, so they compare in encoded form.
                ' Unlike the department list, an empty pattern is passed and no marker replacement
                ' follows.
                builder.AppendLine("<li><a href=""javascript:InsertDiscardReason('" & JsArgForHref(dr("RSC_DESC").ToString()) & "','" & JsArgForHref(dr("RS_CODE").ToString()) & "');"">" & GenFunction.HighlightWord(System.Web.HttpUtility.HtmlEncode(dr("RSC_DESC").ToString()), System.Web.HttpUtility.HtmlEncode(sWord), "") & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                builder.AppendLine("</Ul>")
            End If
            Response.Write(builder.ToString())

        Catch ex As Exception
            ' As in the department list, the builder is written only at the end of the Try. A
            ' failure therefore writes nothing and is only logged.
            oGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

#Region "Laundry"

    ''' <summary>
    ''' Writes &lt;option&gt; tags for a select element. The outlets come from the HoCode session
    ''' value that LD_SetMHCode stores, so that call must happen earlier in the session for the list
    ''' to match. There is no Try block, so exceptions go to the caller.
    ''' </summary>
    Public Sub SetLaundryOutlets(ByVal mhcode As String)
        Dim dt As New DataTable()
        Dim sb As New StringBuilder()
        Dim oTheatre As New TheaterBLL()

        ' Session returns Nothing for a missing key, and VB's Trim turns Nothing into an empty
        ' string. A missing HoCode therefore reaches Getoutlets as "".
        dt = oTheatre.Getoutlets("U", Trim(Session("HoCode")))

        ' The placeholder with value 0 always comes first. An empty outlet list still yields this
        ' one option.
        sb.AppendLine("<Option value=0>----Select------</Option>")

        If dt.Rows.Count > 0 Then
            For Each dr As DataRow In dt.Rows
                sb.AppendLine("<Option value=" & dr("OU_CODE").ToString & ">" & dr("OUC_DESC").ToString & "</Option>")
            Next
        End If

        ' Response.Write with an object writes its ToString, which here is the built text.
        Response.Write(sb)

    End Sub

    ''' <summary>
    ''' Stores the hospital code, outlet code and outlet name in session state, replacing any
    ''' earlier values under the same keys. It returns MHCode unchanged. SetLaundryOutlets reads the
    ''' HoCode stored here.
    ''' </summary>
    Private Function LD_SetMHCode(ByVal MHCode As String, ByVal CNRCode As String, ByVal countername As String) As String
        Session.Add("HoCode", MHCode)
        Session.Add("OutletCode", CNRCode)
        Session.Add("OutletName", countername)
        Return MHCode
    End Function

#End Region


#Region "Diet Panel"

    ''' <summary>
    ''' Builds up to three sections in one builder: a diet details table, an NPO list and a
    ''' stop-diet table. Each section appears only when its query returns rows. Everything is
    ''' written once at the end, and with no Try block an exception writes nothing and goes to the
    ''' caller.
    ''' </summary>
    Private Sub DT_LoadDietSummary(ByVal sPatientNo As String, ByVal VisitIpNo As String, ByVal OPIP As String)

        Dim oClsFn As New ClassDbFunctions
        Dim oEmrBll As New EMRItemBLL
        Dim ds As New DataTable
        Dim tblhtml As New StringBuilder()
        Dim tblhtml1 As New StringBuilder()
        Dim sUnits As String = ""
        Dim oConsultDto As New OpConsultDto
        Dim oConsultBLL As New OpConsultBLL
        Dim oSettingsDto As New HospitalSettingsDto()
        Dim oSettBl As New SettingsBLL()
        Dim iLine As Integer = 0


        Dim iLabCount As Integer = 0

        Dim strLoadTime As String = ""
        Dim strDose As String = ""

        Dim oDynBLL As New DynBLL()
        Dim dtString As New DataTable()
        Dim dtstring1 As New DataTable()


        Dim bIssave As Boolean

        Dim oPatDBkng As New InPatDietBookingDto()
        Dim oBLLPatDBkng As New InPatDietBookingBLL()

        Dim dt As New DataTable()
        Dim dts As New DataTable()
        Dim oInpatdietbookingbll As New InPatDietBookingBLL()
        Dim oGen As New GenFunction()

        oPatDBkng.PatientNo = sPatientNo
        oPatDBkng.InPatNo = VisitIpNo

        ' The master query returns one row per diet booking. The loop below fetches each booking's
        ' detail rows by its DietSlno.
        dtString = oBLLPatDBkng.LoadDietmasterDetails(oPatDBkng)

        ' Both Nothing and zero rows skip the whole diet table, heading included.
        If dtString IsNot Nothing AndAlso dtString.Rows.Count > 0 Then
            tblhtml.AppendLine("<div class='SubText'> DIET DETAILS </div><br />")

            tblhtml.AppendLine("<table id='tblDiet' class='TableData FS12 TableDataHover' style='width:100%;' cellspacing='0' cellpadding='5'>")
            tblhtml.AppendLine("<tr>")
            tblhtml.AppendLine("<th class='TableHead' style='font-weight:bold;text-align: left;line-height: 20px;'>Date</th>")
            tblhtml.AppendLine("<th class='TableHead'  style='font-weight:bold;text-align: left;line-height: 20px;'>Sl#</th>")
            tblhtml.AppendLine("<th class='TableHead'  style='font-weight:bold;width:25%;text-align: left;line-height: 20px;'>Diet Group</th>")
            tblhtml.AppendLine("<th class='TableHead'  style='font-weight:bold;text-align: left;line-height: 20px;'>Supply Time</th>")
            tblhtml.AppendLine("<th class='TableHead'  style='font-weight:bold;text-align: left;line-height: 20px;'>Diet Type</th>")
            tblhtml.AppendLine("<th class='TableHead'  style='font-weight:bold;text-align: left;line-height: 20px;'>Extra food</th>")
            tblhtml.AppendLine("<th class='TableHead'  style='font-weight:bold;text-align: left;line-height: 20px;'>Status</th>")
            tblhtml.AppendLine("<th class='TableHead'  style='font-weight:bold;text-align: left;line-height: 20px;'>Approved</th>")

            tblhtml.AppendLine("</tr>")
            ' LoopIndex is set once, outside the booking loop, so serial numbers continue across
            ' bookings. For example, bookings with 3 and 2 detail rows are numbered 1 to 5.
            Dim LoopIndex As Integer = 1
            Dim strHead As String = ""
            Dim dgCode As String = ""
            Dim ddDate As String = ""
            Dim strSupplyTimeCode As String = ""
            Dim strDietSlno As String = ""
            For Each dr As DataRow In dtString.Rows
                ' One detail query is made for each booking.
                dtstring1 = oBLLPatDBkng.LoadDietDetails(dr("DietSlno"))
                If dtstring1 IsNot Nothing AndAlso dtstring1.Rows.Count > 0 Then
                    For Each drrow As DataRow In dtstring1.Rows
                        '' Booked From Date '''
                        If Not IsDBNull(drrow("DBDDATE")) AndAlso strDietSlno <> dr("DIETSLNO") Then
                            ' A date header row is reached for a dated detail row whose booking
                            ' differs from the previous row's booking. strDietSlno is updated
                            ' after every detail row, even an undated one. So if a booking's first
                            ' detail row has no date, its later rows get no header either.
                            tblhtml.AppendLine("<tr class='DataRow'>")
                            tblhtml.AppendLine("<td class='TableData'   style='background-color:rgb(234, 225, 232);font-weight:bold;'> " & IIf(IsDBNull(drrow("DBDDATE")), "", drrow("DBDDATE")) & "</td>")
                            ' The NPO rows are reloaded for each date header, with the same three
                            ' arguments, and loaded once more for the NPO section below.
                            dt = oInpatdietbookingbll.LoadNpoDetails(sPatientNo, VisitIpNo, OPIP)
                            If dt.Rows.Count > 0 Then
                                For Each dra As DataRow In dt.Rows
                                    If Not IsDBNull(dra("SDD_DATE")) Then
                                        ' Both dates are formatted to dd/MM/yyyy text and parsed
                                        ' back, so the comparison below uses only the calendar
                                        ' day. For example, 10:30 and 00:00 on the same day
                                        ' compare equal.
                                        Dim sLoopDate As String = oGen.GetDateString(CDate(dra("SDD_DATE")), "dd/MM/yyyy")
                                        Dim strLoopDate As Date
                                        oGen.ConvertToDate(sLoopDate, strLoopDate, "dd/MM/yyyy")

                                        Dim sFromdate As String = oGen.GetDateString(CDate(dr("BOOKEDFROMDATE")), "dd/MM/yyyy")
                                        Dim strFromdate As Date
                                        oGen.ConvertToDate(sFromdate, strFromdate, "dd/MM/yyyy")
                                        If strFromdate = strLoopDate Then
                                            ' For a cancelled booking, an NPO flag of Y or F shows
                                            ' a started message. For an uncancelled booking with a
                                            ' restart flag of Y, the message is STOPPED. Exit For
                                            ' stops at the first NPO row that matches, so at most
                                            ' one status cell is written per header.
                                            If (dr("DBC_CANCEL") = "C" AndAlso Not IsDBNull(dra("SDC_NPO")) AndAlso (dra("SDC_NPO") = "Y" Or dra("SDC_NPO") = "F")) Then
                                                If dra("SDC_NPO") = "Y" Then
                                                    tblhtml.AppendLine("<td colspan='6' >&nbsp; <span style=color:red;font-weight:bold;>NPO  STARTED</span></td>")
                                                ElseIf dra("SDC_NPO") = "F" Then
                                                    tblhtml.AppendLine("<td colspan='6' >&nbsp; <span style=color:red;font-weight:bold;>NO FOOD STARTED</span></td>")
                                                End If
                                                Exit For
                                            ElseIf dr("DBC_CANCEL") = "N" AndAlso Not IsDBNull(dra("SDC_RESTART")) AndAlso dra("SDC_RESTART") = "Y" Then
                                                tblhtml.AppendLine("<td colspan='6' >&nbsp; <span style=color:red;font-weight:bold;>STOPPED</span></td>")
                                                Exit For
                                            End If
                                        End If
                                    End If
                                Next
                            End If

                            ' This empty seven-column cell is added whether or not a status cell
                            ' was written above.
                            tblhtml.AppendLine("<td colspan='7' ></td>")
                            tblhtml.AppendLine("</tr>")
                            ' On a header row, the diet group line comes from this block. The
                            ' ElseIf below handles group changes only on rows without a header.
                            If Not IsDBNull(drrow("DGC_DESC")) Then
                                tblhtml.AppendLine("<tr class='DataRow'>")
                                tblhtml.AppendLine("<td></td>")
                                tblhtml.AppendLine("<td></td>")
                                tblhtml.AppendLine("<td colspan='6' class='TableData'   style='font-weight:bold;'>" & IIf(IsDBNull(drrow("DGC_DESC")), "", drrow("DGC_DESC")) & "</td>")
                                tblhtml.AppendLine("</tr>")
                            End If
                        ElseIf Not IsDBNull(drrow("dg_code")) AndAlso strHead <> drrow("dg_code") Then
                            ' A group line is written when the group code differs from the
                            ' previous detail row's code. An empty previous code (the start, or a
                            ' DBNull) differs from any real code.
                            tblhtml.AppendLine("<tr class='DataRow'>")
                            tblhtml.AppendLine("<td></td>")
                            tblhtml.AppendLine("<td></td>")
                            tblhtml.AppendLine("<td colspan='6' class='TableData'   style='font-weight:bold;'>" & IIf(IsDBNull(drrow("DGC_DESC")), "", drrow("DGC_DESC")) & "</td>")
                            tblhtml.AppendLine("</tr>")

                        End If
                        ' Each detail row fills the eight header columns. The date and diet group
                        ' cells stay blank because those values appear in the header and group
                        ' rows above.
                        tblhtml.AppendLine("<tr class='DataRow'>")
                        tblhtml.AppendLine("<td></td>")
                        tblhtml.AppendLine("<td class='TableData'><label id='IndxClass'>" & LoopIndex & "</label></td>")
                        tblhtml.AppendLine("<td></td>")
                        tblhtml.AppendLine("<td class='TableData'>" & IIf(IsDBNull(drrow("csc_desc")), "", drrow("csc_desc")) & "</td>")
                        tblhtml.AppendLine("<td class='TableData'>" & IIf(IsDBNull(drrow("dtc_desc")), "", drrow("dtc_desc")) & "</td>")
                        tblhtml.AppendLine("<td class='TableData'>" & IIf(IsDBNull(drrow("fic_desc")), "", drrow("fic_desc")) & "</td>")
                        ' Stop is checked before cancel, so a row flagged both ways shows Stopped.
                        If drrow("DBC_STOP") = "Y" Then
                            tblhtml.AppendLine("<td class='TableData' style='text-align: left;'>Stopped</td>")
                        ElseIf drrow("DBC_CANCEL") = "C" Then
                            tblhtml.AppendLine("<td class='TableData' style='text-align: left;'>Cancelled</td>")
                        Else
                            tblhtml.AppendLine("<td class='TableData'></td>")
                        End If
                        ' Only an exact "Y" shows Yes. DBNull or any other value shows No.
                        If Not IsDBNull(drrow("Approved")) AndAlso drrow("Approved") = "Y" Then
                            tblhtml.AppendLine("<td class='TableData'>Yes</td>")
                        Else
                            tblhtml.AppendLine("<td class='TableData'>No</td>")
                        End If
                        tblhtml.AppendLine("</tr>")
                        LoopIndex = LoopIndex + 1
                        ' DBNull becomes "" here, so the next row's real code counts as a change
                        ' and gets a group line.
                        strHead = IIf(IsDBNull(drrow("DG_CODE")), "", drrow("DG_CODE"))
                        ddDate = IIf(IsDBNull(drrow("DBDDATE")), "", drrow("DBDDATE"))
                        strSupplyTimeCode = IIf(IsDBNull(drrow("CS_CODE")), "", drrow("CS_CODE"))
                        strDietSlno = IIf(IsDBNull(dr("DIETSLNO")), "", dr("DIETSLNO"))


                    Next
                End If

            Next
            tblhtml.AppendLine("</table>")
        End If
        '''''''''''''''''''''''''''' NPO STARTED '''''''''''''''
        Dim oBLLNpo As New NPODto()
        Dim bllDiagnosis As New DiagnosisBLL()
        Dim dBkngBll As New InPatDietBookingBLL()
        Dim IsDischarge As Boolean = False

        ' Same arguments as the per-header lookup above, through a new BLL instance.
        dt = dBkngBll.LoadNpoDetails(sPatientNo, VisitIpNo, OPIP)

        Dim LoopIndex1 As Integer = 1
        If dt.Rows.Count > 0 Then
            tblhtml.AppendLine("<div class='SubText'> NPO DETAILS </div><br />")
            tblhtml.AppendLine("<div style='font-weight: bold;'>")
            ' Each NPO row adds a line break. A started line follows for SDC_NPO = "Y", and a
            ' stopped line for SDC_RESTART = "Y", so a row with both shows both lines. An "F" row,
            ' shown above as NO FOOD STARTED, adds only the break here.
            For Each dra As DataRow In dt.Rows
                tblhtml.AppendLine(" </br>")
                If Not IsDBNull(dra("SDC_NPO")) AndAlso dra("SDC_NPO") = "Y" Then
                    ' SDD_DATE is concatenated without a format string, unlike the dd/MM/yyyy used
                    ' for the comparison above.
                    tblhtml.AppendLine("<b> &nbsp; NPO STARTED ON :</b> " & dra("SDD_DATE"))
                    tblhtml.AppendLine(" </br>")

                End If
                If Not IsDBNull(dra("SDC_RESTART")) AndAlso dra("SDC_RESTART") = "Y" Then
                    tblhtml.AppendLine("<b> &nbsp; NPO STOPPED ON :</b> " & dra("SDD_DATE"))
                    tblhtml.AppendLine(" </br>")

                End If
            Next
            tblhtml.AppendLine("</div>")
        End If

        '' STOP DIET SUMMARY ''
        Dim dtDietStop As New DataTable()
        ' The stop-diet rows are queried with the same patient, visit and OP/IP arguments as the
        ' NPO rows.
        dtDietStop = dBkngBll.LoadDietStopDetails(sPatientNo, VisitIpNo, OPIP)

        Dim intIdx As Integer = 1
        If dtDietStop.Rows.Count > 0 Then
            tblhtml.AppendLine("<div class='SubText'> STOP DIET DETAILS </div><br />")
            tblhtml.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;'>")

            tblhtml.AppendLine("<tr>")
            tblhtml.AppendLine("<td class='TableHead'><b>Sl#</b></td>")
            tblhtml.AppendLine("<td class='TableHead'><b>Booking Date</b></td>")
            tblhtml.AppendLine("<td class='TableHead'><b>Type</b></td>")
            tblhtml.AppendLine("<td class='TableHead'><b>Diet Type</b></td>")
            tblhtml.AppendLine("<td class='TableHead'><b>Supply Time</b></td>")
            tblhtml.AppendLine("</tr>")

            ' The counter is reset to 0 and raised before each row is written, so numbering starts
            ' at 1.
            intIdx = 0
            For Each dr As DataRow In dtDietStop.Rows

                intIdx = intIdx + 1

                tblhtml.AppendLine("<tr>")
                tblhtml.AppendLine("<td class='TableData'>" & intIdx & "</td>")
                tblhtml.AppendLine("<td class='TableData'>")
                If Not IsDBNull(dr("DBD_DATE")) Then
                    ' DBD_DATE is written as stored, with no formatting, and a DBNull leaves the
                    ' cell empty.
                    tblhtml.AppendLine(dr("DBD_DATE"))
                End If
                tblhtml.AppendLine("</td>")
                If Not IsDBNull(dr("DBC_TYPE")) Then
                    tblhtml.AppendLine("<td class='TableData'> " & dr("DBC_TYPE") & " </td>")
                Else
                    tblhtml.AppendLine("<td class='TableData'></td>")
                End If

                If Not IsDBNull(dr("DTC_DESC")) Then
                    tblhtml.AppendLine("<td class='TableData'> " & dr("DTC_DESC") & " </td>")
                Else
                    tblhtml.AppendLine("<td class='TableData'></td>")
                End If
                If Not IsDBNull(dr("CSC_DESC")) Then
                    tblhtml.AppendLine("<td class='TableData'> " & dr("CSC_DESC") & " </td>")
                Else
                    tblhtml.AppendLine("<td class='TableData'></td>")
                End If
                ' A sixth, empty cell follows the five headed columns.
                tblhtml.AppendLine("<td class='TableData'>")
                tblhtml.AppendLine("</td>")
                tblhtml.AppendLine("</tr>")
            Next
            tblhtml.AppendLine("</table>")
            tblhtml.AppendLine("</div>")
        End If

        ' The only write for the whole summary. With no rows in any of the three queries, the
        ' response is empty.
        Response.Write(tblhtml.ToString())
    End Sub

#End Region

End Class
