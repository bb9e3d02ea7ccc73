' Builds HTML fragments for the verbal order and CSSD remarks screens of this page class, and
' records a chosen bill counter in session state. The two lookup handlers follow the same path:
' fetch a DataTable from a business-layer class, emit a `<Ul>` list whose items call the
' client-side InsertDoctor or InsertRemarks function, and write that list straight to the
' response. LoadVerbalOrder instead returns one string with a bordered block per verbal order row,
' covering its header, instructions, prescriptions, investigations and approval. Exceptions are
' logged through GenFunction.AddToLogFile in the doctor lookup and in LoadVerbalOrder; the other
' two methods have no handler.
Imports System.Reflection
Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Services
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Collections.Generic
Imports System.Linq
Imports System.Data
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Text
Imports System.Data.SqlClient
Imports System.Web.Script.Serialization
Imports System.IO

Imports System

Imports SautinSoft
Imports System.Net.Mime

Partial Public Class AjaxRequest
   Inherits System.Web.UI.Page

#Region "Verbal Order"


   ''' <summary>
   ''' Writes an autocomplete list of doctors returned by GetDoctorList for DoCode and sWord.
   ''' Nothing is returned to the caller. The output goes directly to Response, so the client
   ''' receives only this fragment.
   ''' </summary>
   Private Sub NS_GetDoctorListVerbal(ByVal DoCode As String, Optional ByVal sWord As String = "")
      Dim dtDoctor As New DataTable
      Dim _IPVerbalOrderBLL As New IPVerbalOrderBLL()
      Dim sb As New Text.StringBuilder
      Dim dr As DataRow
      Dim oGenFun As GenFunction

      Try
         dtDoctor = _IPVerbalOrderBLL.GetDoctorList(DoCode, sWord)

         If dtDoctor.Rows.Count > 0 Then
            sb.AppendLine("<Ul>")
            For Each dr In dtDoctor.Rows

               ' The name and code sit inside a JavaScript string literal that itself sits inside
               ' an HTML attribute. They are therefore JavaScript-escaped first and
               ' attribute-encoded second. The visible name is HTML-encoded before it reaches
               ' HighlightWord, so any markup HighlightWord adds around sWord is not escaped
               ' again.
               sb.AppendLine("<li><a href=""javascript:void(0)"" onclick=""javascript:InsertDoctor('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Convert.ToString(dr("DOC_NAME")))) & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Convert.ToString(dr("DO_CODE")))) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("DOC_NAME").ToString()), sWord) & "</a></li>")

            Next
            sb.AppendLine("</Ul>")
         Else
            ' An empty result still produces a one-item list, so the client always gets a list to
            ' display.
            sb.AppendLine("<Ul>")
            sb.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")
            sb.AppendLine("</Ul>")
         End If
         ' The list is written only after it is fully built. On an exception nothing is written
         ' and the failure goes only to the log.
         Response.Write(sb.ToString())
      Catch ex As Exception

         oGenFun = New GenFunction

         ' The log entry carries the method name, found through reflection, and the raw request
         ' URL, so each failure can be traced to the request that caused it.
         oGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)


      End Try
   End Sub
   ''' <summary>
   ''' Looks up BillCounter in the full bill counter table and stores its outlet code, code and
   ''' description in session. A code that matches no row leaves drBillCounter as Nothing before it
   ''' is indexed, so callers must pass an existing BC_CODE.
   ''' </summary>
   Private Sub RAD_SetBillCounterAndOutLet(ByVal BillCounter As String)
      Dim dtBillCounter As DataTable
      Dim BLLSettings As New SettingsBLL()
      Dim drBillCounter As DataRow

      dtBillCounter = New DataTable()

      dtBillCounter = BLLSettings.GetBillCounter()
      ' Single quotes are doubled for the DataTable.Select filter syntax; for example A'B becomes
      ' BC_CODE='A''B'. FirstOrDefault takes the first match if the code is duplicated.
      drBillCounter = (From row In dtBillCounter.Select("BC_CODE='" & Replace(BillCounter, "'", "''") & "'")).FirstOrDefault()
      ' Session.Add replaces any existing value under the same key, so a new selection overwrites
      ' the previous outlet and counter.
      Session.Add("OutletCode", drBillCounter("OU_CODE"))
      Session.Add("BillCounterCode", BillCounter)
      Session.Add("BillCounterName", drBillCounter("BCC_DESC"))

   End Sub
#End Region

#Region "Load Verbal Order"

   ''' <summary>
   ''' Returns the HTML for every verbal order that Load_VerbalOrder finds for docode, IP_No,
   ''' IPdDate and CallType. AutoDrugSChedule "N" adds a Period column to the prescription table.
   ''' Any other value drops that column from both the header and the rows, which keeps the column
   ''' counts aligned.
   ''' </summary>
   Public Function LoadVerbalOrder(ByVal ptno As String, ByVal IP_No As String, ByVal docode As String, ByVal IPdDate As Date, Optional ByVal CallType As String = "", Optional ByVal AutoDrugSChedule As String = "N") As String
      Dim _InPatientBLL As InPatientBLL = New InPatientBLL()
      Dim dtPat As DataTable = New DataTable()
      Dim dtPresc As DataTable = New DataTable()
      Dim dtInves As DataTable = New DataTable()
      Dim htmlstr As String = ""
      Dim oGenFun As GenFunction = New GenFunction()
      Dim dt1 As DataTable = New DataTable()
      Dim str1 As String = ""
      Dim dt As DataTable = New DataTable()
      Dim _IPVerbalOrderBLL As New IPVerbalOrderBLL()
      Dim vonslno As Integer
      Dim strstatus As String
      Dim ogenfnc As New GenFunction()
      Dim dtInvestigation As DataTable = New DataTable()
      Dim _IPInvestigationBLL As IPInvestigationBLL
      Dim Sprc As String = 0
      vonslno = 0
      Try


         ' Each row of dt is one verbal order and becomes one outer bordered div, opened here and
         ' closed at the end of the loop body.
         dt = _IPVerbalOrderBLL.Load_VerbalOrder(docode, 0, IP_No, IPdDate, CallType)
         Dim _IPPrescriptionBLL As IPPrescriptionBLL
         If dt.Rows.Count > 0 Then
            For Each vonrow In dt.Rows
               htmlstr = htmlstr & "<div width='100%' style='border: 1px solid rgb(181, 225, 255);margin-top: 10px;'>"
               htmlstr = htmlstr & "<div width='100%' style='background: linear-gradient(rgb(246, 255, 240), rgb(185, 219, 182));background-color: #E2F5CE;'>"
               htmlstr = htmlstr & "<table width='100%' class='TableData'>"
               htmlstr = htmlstr & "<tr>"
               htmlstr = htmlstr & "<td>Call Date </td>"
               htmlstr = htmlstr & "<td>:</td>"
               ' The call date uses an invariant-culture 12-hour format, so 14:05:09 renders as
               ' 02:05:09 PM whatever the server culture is.
               htmlstr = htmlstr & "<td style='font-weight: bold;'>" & CDate(vonrow("VOD_CALLDATE")).ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & " </td>"
               htmlstr = htmlstr & "<td style='width: 14%;'>Informed Doctor </td>"
               htmlstr = htmlstr & "<td>:</td>"
               htmlstr = htmlstr & "<td style='font-weight: bold;'>Dr. " & HttpUtility.HtmlEncode(Convert.ToString(vonrow("CALLEDDOCTOR"))) & " </td>"
               htmlstr = htmlstr & "<td style='width: 4%;'>Nurse </td>"
               htmlstr = htmlstr & "<td>:</td>"
               htmlstr = htmlstr & "<td style='font-weight: bold;'>" & HttpUtility.HtmlEncode(Convert.ToString(vonrow("CALLEDNURSE"))) & " </td>"
               ' Verified orders get an extra cell with an icon. When the patient has an outlet
               ' whose nurse parameters enable VERBALORDEREYEWITNESS, the icon is the eye image
               ' titled Eyewitness. When the outlet exists but that flag is off, it is the
               ' priority image titled Double Verified. With no outlet it is the same priority
               ' image titled Verified. The outlet and parameters are read again for every
               ' verified row.
               If vonrow("DblVerified") = "Y" Then
                  Dim VerbalImage As String = ""
                  Dim objNurseStationDto As New Cylaza.Mediware.CAS.Core.NurseStationDto()
                  Dim ObjNursestationBll As New NurseStationBLL()
                  Dim strOutletCode As String = _IPVerbalOrderBLL.GetPatientOutlet(IP_No)
                  If Not String.IsNullOrEmpty(strOutletCode) Then
                     objNurseStationDto = ObjNursestationBll.GetNurseParam(strOutletCode)
                     If objNurseStationDto.VERBALORDEREYEWITNESS Then
                        VerbalImage = "<img src='../img/Eye16.png' style='width:16px;height:16px;vertical-align: bottom;' title='Eyewitness'>"
                     Else
                        VerbalImage = "<img src='../img/Priority01.png' style='width:16px;height:16px;vertical-align: bottom;' title='Double Verified'>"
                     End If
                  Else
                     VerbalImage = "<img src='../img/Priority01.png' style='width:16px;height:16px;vertical-align: bottom;' title='Verified'>"
                  End If

                  htmlstr = htmlstr & "<td>" & VerbalImage & " Verified By:<span style='font-weight: bold'> " & HttpUtility.HtmlEncode(Convert.ToString(vonrow("DblVerifUserName"))) & "</span></td>"

               End If
               htmlstr = htmlstr & "</tr>"
               htmlstr = htmlstr & "</table>"
               htmlstr = htmlstr & "</div>"
               htmlstr = htmlstr & "<div width='100%' style='padding:10px;'>"
               htmlstr = htmlstr & "<table width='100%' class='TableData'>"
               htmlstr = htmlstr & "<tr>"
               htmlstr = htmlstr & "<td>Instructions</td>"
               htmlstr = htmlstr & "<td>:</td>"
               htmlstr = htmlstr & "<td colspan='7' style='word-break:break-word;'>" & HttpUtility.HtmlEncode(Convert.ToString(vonrow("VOC_INSTRCTIONS"))) & "</td>"
               htmlstr = htmlstr & "</tr>"
               htmlstr = htmlstr & "</table>"
               htmlstr = htmlstr & "</div>"
               _IPPrescriptionBLL = New IPPrescriptionBLL()
               Dim slnoval As Integer = 0
               Dim dosageval As Double = 0.0
               Dim statusval As String = ""
               ' dtPresc is cleared on each pass, so an order without a positive Von_Slno cannot
               ' show the previous order's prescriptions. Val returns 0 for a non-numeric value,
               ' which also skips the load.
               dtPresc = Nothing
               If (Val(vonrow("Von_Slno")) > 0) Then
                  dtPresc = _IPPrescriptionBLL.LoadPrescription(0, vonrow("ip_no"), "", "", vonrow("Von_Slno"), "N", "N")
               End If
               If Not dtPresc Is Nothing Then
                  If dtPresc.Rows.Count > 0 Then
                     htmlstr = htmlstr & "<div style='width: 100%' class='SixtyPerW LGBorder LGShadow '>"
                     htmlstr = htmlstr & "<div class='DashContent' style='margin-bottom: 0px;' >"
                     htmlstr = htmlstr & "<table class='TableData FS11 TableDataHover' style='width: 100%;'>"
                     htmlstr = htmlstr & "<tr>"
                     htmlstr = htmlstr & "<td class='TableHead'>Sl#</td>"
                     htmlstr = htmlstr & "<td class='TableHead'>Medicine</td>"
                     htmlstr = htmlstr & "<td class='TableHead'>Dosage</td>"
                     htmlstr = htmlstr & "<td class='TableHead'>Frequency</td>"
                     htmlstr = htmlstr & "<td class='TableHead'>Route</td>"
                     If AutoDrugSChedule = "N" Then
                        htmlstr = htmlstr & "<td class='TableHead'>Period</td>"
                     End If
                     htmlstr = htmlstr & "<td class='TableHead'>Remarks</td>"
                     htmlstr = htmlstr & "<td class='TableHead'>Status</td>"
                     htmlstr = htmlstr & "</tr>"
                     slnoval = 0
                     For Each Presc As DataRow In dtPresc.Rows
                        slnoval = slnoval + 1
                        ' Val reads the leading number of the dosage, so "2.5 ml" shows as 2.5. A
                        ' null dosage shows as 0.
                        If Not IsDBNull(Presc("Dosage")) Then
                           dosageval = Val(Presc("Dosage"))
                        Else
                           dosageval = 0
                        End If
                        htmlstr = htmlstr & "<tr>"
                        htmlstr = htmlstr & "<td class='TableData'>" & slnoval & "</td>"
                        ' Generic and medicine names are converted to proper case before HTML
                        ' encoding, giving "Paracetamol (Crocin)" style text.
                        htmlstr = htmlstr & "<td class='TableData'>" & HttpUtility.HtmlEncode(StrConv(Presc("GenericName"), VbStrConv.ProperCase)) & " (" & HttpUtility.HtmlEncode(StrConv(Presc("MedicineName"), VbStrConv.ProperCase)) & ")</td>"
                        htmlstr = htmlstr & "<td class='TableData' style='text-align:center'>" & dosageval & " </td>"
                        ' Null Frequency, Route, Period and Remarks values are turned into empty
                        ' strings before encoding, so those cells render blank rather than
                        ' failing.
                        htmlstr = htmlstr & "<td class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(Presc("Frequency")), "", Presc("Frequency")))) & "</td>"
                        htmlstr = htmlstr & "<td class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(Presc("Route")), "", Presc("Route")))) & "</td>"
                        If AutoDrugSChedule = "N" Then
                           htmlstr = htmlstr & "<td class='TableData' style='text-align:center'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(Presc("Period")), "", Presc("Period")))) & " day(s)</td>"
                        End If
                        htmlstr = htmlstr & "<td class='TableData'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(Presc("Remarks")), "", Presc("Remarks")))) & "</td>"
                        ' Status codes 1, 2 and 3 map to Stop, Continue and Stop After Course; any
                        ' other value leaves the cell empty. These fixed labels need no encoding.
                        If Presc("Status") = 1 Then
                           strstatus = "Stop"
                        ElseIf Presc("Status") = 2 Then
                           strstatus = "Continue"
                        ElseIf Presc("Status") = 3 Then
                           strstatus = "Stop After Course"
                        Else
                           strstatus = ""
                        End If
                        htmlstr = htmlstr & "<td class='TableData'>" & strstatus & "</td>"
                        htmlstr = htmlstr & "</tr>"
                     Next
                     htmlstr = htmlstr & "</table></div></div>"
                  End If
               End If
               ' Investigations are loaded for every order, whether or not prescriptions were
               ' loaded for it.
               _IPInvestigationBLL = New IPInvestigationBLL()
               dtInvestigation = New DataTable
               Dim strTempType = ""
               Dim strTempProcName = ""
               dtInvestigation = _IPInvestigationBLL.LoadInvestigationsForVerbalOrder(vonrow("Von_Slno"), vonrow("IP_NO"))
               ' The table header is emitted only when rows exist. The matching closing tags
               ' further down use the same test, so the HTML stays balanced.
               If dtInvestigation.Rows.Count > 0 Then
                  htmlstr = htmlstr & "<div style='width: 100%;' class='LGBorder LGShadow'>"
                  htmlstr = htmlstr & "<h4 style='background-color: #ECECEC;color: #262626;font-size: 12px;line-height: 14px;padding: 5px;margin-top: 0px;'>Investigation Orders</h4>"
                  htmlstr = htmlstr & "<div class='DashContent' style='margin-bottom: 0px;' >"
                  htmlstr = htmlstr & "<br/>"
                  htmlstr = htmlstr & "<table class='TableData' style='width:100%;'>"
                  htmlstr = htmlstr & "<tr>"
                  htmlstr = htmlstr & "<th class='TableHead' align='left' style='width:5px;'>Sl#</th>"
                  htmlstr = htmlstr & "<th class='TableHead' align='left;'  style='text-align:left;' >Time</th>"
                  htmlstr = htmlstr & "<th class='TableHead' align='left;'  style='text-align:left;' >Description</th>"
                  htmlstr = htmlstr & "<th class='TableHead' align='left' style='' >Remarks</th>"
                  htmlstr = htmlstr & "</tr>"
               End If
               Dim strType As String = ""
               Dim inumber As Integer = 0
               Dim strDate As DateTime
               ' Sorting by PROCNAME puts the rows of each group next to each other, which the
               ' header logic below relies on. Within a group the newest request comes first.
               Dim result() As Data.DataRow = dtInvestigation.Select("", "PROCNAME Asc,ReqDate desc")

               For Each InvestRow As DataRow In result
                  If Not IsDBNull(InvestRow("PROCNAME")) Then
                     ' A group header row is emitted whenever PROCNAME differs from the previous
                     ' group. PROCEDURE and TREATMENT are relabelled; other names are shown as
                     ' they are. Rows with a null PROCNAME emit no header.
                     If InvestRow("PROCNAME") <> strTempType Then
                        strTempType = InvestRow("PROCNAME")
                        htmlstr = htmlstr & "<tr>"
                        If InvestRow("PROCNAME") = "PROCEDURE" Then
                           strTempProcName = "INVESTIGATIVE PROCEDURE"
                        ElseIf InvestRow("PROCNAME") = "TREATMENT" Then
                           strTempProcName = "TREATMENT PROCEDURE"
                        Else
                           strTempProcName = InvestRow("PROCNAME")
                        End If

                        htmlstr = htmlstr & "<td class='TableData' style='color:#000203;font-weight:bold;text-align:left;padding:5px;box-shadow: 1px 1px 1px 1px rgb(174, 215, 235);' colspan='4' >" & HttpUtility.HtmlEncode(strTempProcName) & "</td>"
                        htmlstr = htmlstr & "</tr>"
                        htmlstr = htmlstr & "<tr><td></td></tr>"
                     End If
                  End If
                  ' The serial number runs across all groups of this order rather than restarting
                  ' per group. It does restart for each verbal order, because inumber is declared
                  ' inside the loop.
                  inumber = inumber + 1
                  htmlstr = htmlstr & "<tr>"
                  htmlstr = htmlstr & "<td class='TableData'>" & inumber & "</td>"
                  ' The request date is parsed with the dd/MM/yyyy hh:mm:ss tt pattern into
                  ' strDate, and only its time of day is rendered in the Time column.
                  ogenfnc.ConvertToDate(InvestRow("ReqDate"), strDate, "dd/MM/yyyy hh:mm:ss tt")
                  htmlstr = htmlstr & "<td class='TableData' style='text-align:left;'>" & strDate.ToString("hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) & "</td>"
                  htmlstr = htmlstr & "<td class='TableData' style='text-align:left;'>" & HttpUtility.HtmlEncode(StrConv(InvestRow("Description"), VbStrConv.ProperCase)) & "</td>"
                  htmlstr = htmlstr & "<td class='TableData' style='word-break:break-word;'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(InvestRow("Remarks")), "", InvestRow("Remarks")))) & "</td>"
                  htmlstr = htmlstr & "</tr>"
               Next
               If dtInvestigation.Rows.Count > 0 Then
                  htmlstr = htmlstr & "</table>"
               End If
               If dtInvestigation.Rows.Count > 0 Then
                  htmlstr = htmlstr & "</div>"
                  htmlstr = htmlstr & "</div>"
               End If
               ' The approval block, with the approving doctor and remarks, appears only when
               ' VOC_APPROVED is "Y".
               If (vonrow("VOC_APPROVED") = "Y") Then
                  htmlstr = htmlstr & "<div width='100%'>"
                  htmlstr = htmlstr & "<table width='100%' class='TableData'>"
                  htmlstr = htmlstr & "<tr>"
                  htmlstr = htmlstr & "<td width='15%' >Approved Doctor </td>"
                  htmlstr = htmlstr & "<td>:</td>"
                  htmlstr = htmlstr & "<td style='font-weight: bold;'>Dr. " & HttpUtility.HtmlEncode(Convert.ToString(vonrow("ApprDr"))) & " </td>"
                  htmlstr = htmlstr & "</tr><tr>"
                  htmlstr = htmlstr & "<td style='width: 4%;'>Remarks </td>"
                  htmlstr = htmlstr & "<td>:</td>"
                  htmlstr = htmlstr & "<td style='word-break:break-word;'>" & HttpUtility.HtmlEncode(Convert.ToString(vonrow("VOC_APPRREMARKS"))) & " </td>"
                  htmlstr = htmlstr & "</tr>"
                  htmlstr = htmlstr & "</table></div>"
               End If
               ' Closes the outer bordered div that was opened at the start of this order's block.
               htmlstr = htmlstr & "</div>"
            Next
         End If
         ' When no orders are found, the result is an empty string.
         Return htmlstr
      Catch ex As Exception
         ' After logging, the function exits without a Return, so the caller receives Nothing
         ' instead of partial HTML.
         oGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
      End Try
   End Function

#End Region


   ''' <summary>
   ''' Get Remarks list for CSSD
   ''' </summary>
   Private Sub RAD_GetRemarks(ByVal sWord As String)

      ' Writes a case-insensitive "contains" search over all CSSD remarks, formatted as the same
      ' kind of autocomplete list used for doctors.
      Dim BLLCssd As New CssdBLL()
      Dim _dtRemarks As New DataTable()
      Dim filterCondition As String = ""
      Dim sb As New System.Text.StringBuilder()
      Dim drArray As DataRow()


      ' The full remarks table is fetched once, and matching is done in memory with
      ' DataTable.Select.
      _dtRemarks = BLLCssd.GetRemarks()
      ' Turning CaseSensitive off makes the LIKE comparison below ignore case, so "dres" also
      ' matches "Dressing".
      _dtRemarks.CaseSensitive = False
      ' Quotes are doubled for the filter expression, so dr's becomes REMARKS LIKE '%dr''s%'. An
      ' empty sWord gives '%%', which matches every remark that is not null.
      filterCondition = "REMARKS LIKE '%" & Replace(sWord, "'", "''") & "%'"
      drArray = _dtRemarks.Select(filterCondition)

      If drArray.Count > 0 Then

         sb.AppendLine("<Ul>")

         For Each dr As DataRow In drArray

            ' The remark text and REMARKS_KEY go to InsertRemarks with the same two-step encoding
            ' used for doctors. The visible text is encoded before HighlightWord marks sWord in
            ' it.
            sb.AppendLine("<li><a href=""javascript:void(0)"" onclick=""javascript:InsertRemarks('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Convert.ToString(dr("REMARKS")))) & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Convert.ToString(dr("REMARKS_KEY")))) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("REMARKS").ToString()), sWord) & "</a></li>")

         Next

         sb.AppendLine("</Ul>")

      Else

         sb.AppendLine("<Ul>")

         sb.AppendLine("<li><a><span style='color:red'>No Data Found</span></a><li>")

         sb.AppendLine("</Ul>")

      End If


      ' With no try block here, an exception from GetRemarks or Select leaves the method before
      ' anything is written.
      Response.Write(sb.ToString())

   End Sub


End Class
