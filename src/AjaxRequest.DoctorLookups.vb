Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.IO
Imports System.Web
Imports System.Web.HttpContext

Partial Class AjaxRequest
    Inherits System.Web.UI.Page



#Region "Appointment"


#Region "Doctor Leave"

    ''' <summary>
    ''' Builds a SQL filter from the typed word and the optional request values dpcode, dptype and
    ''' reqdate, then passes it to GetDeptWiseAvailDoctors. It writes the matching doctors to the
    ''' response as an HTML list of clickable names. Each fragment begins with " AND " so any
    ''' combination can be chained: sWord "ra" plus dpcode "D1" gives " AND DOCTOR.DOC_NAME like
    ''' '%RA%'  AND department.dp_code='D1' ".
    ''' </summary>
    Private Sub EMR_DeptWiseDoctorList(ByVal sWord As String)
        Dim objDoctorBLL As New Cylaza.Mediware.CAS.Domain.DoctorBLL
        Dim dt As New DataTable()
        Dim sb As New Text.StringBuilder()
        Dim sCondition As String = ""

        Try

            ' A Nothing sWord throws here; the catch below logs it and nothing is written to the
            ' response.
            If sWord.Length > 0 Then
                ' The word is upper-cased and its single quotes are doubled so it stays inside the
                ' SQL literal. The % on both sides matches it anywhere in the name.
                sCondition = " AND DOCTOR.DOC_NAME like '%" & sWord.ToUpper().Replace("'", "''") & "%' "
            End If
            If Not (String.IsNullOrEmpty(Request("dpcode"))) Then

                sCondition &= " AND department.dp_code='" & Request("dpcode").Replace("'", "''") & "' "
            End If
            If Not (String.IsNullOrEmpty(Request("dptype"))) Then

                sCondition &= " AND department.DPC_DPTYPE='" & Request("dptype").Replace("'", "''") & "' "
            End If

            If Not (String.IsNullOrEmpty(Request("reqdate"))) Then

                ' The date must be in dd/MM/yyyy form, because both subqueries below parse it with
                ' that TO_DATE mask.
                Dim sReqDate As String = Request("reqdate").Replace("'", "''")

                ' Drops any doctor who has a DOCLEAVE row on the requested date.
                sCondition &= " AND DOCTOR.DO_CODE NOT IN (SELECT DO_CODE FROM DOCLEAVE WHERE DO_DATE=TO_DATE('" & sReqDate & "','dd/MM/yyyy')) "

                ' Drops doctors for the session's hospital code whose Doc_NonCon text contains the
                ' date's abbreviated weekday name from TO_CHAR 'DY'. For example, if the date is a
                ' Monday it yields MON, so a Doc_NonCon of 'SAT,MON' removes that doctor.
                sCondition &= " AND DOCTOR.DO_CODE NOT IN (select Do_Code from VW_DOCTOR where  mh_code ='" & Session("HoCode") & "' and upper(Doc_NonCon) like '%'|| to_char(to_date('" & sReqDate & "','dd/MM/yyyy'), 'DY')||'%')"

            End If

            dt = objDoctorBLL.GetDeptWiseAvailDoctors(sCondition)

            ' The list is opened only when rows exist; an empty result is handled by the else
            ' branch at the end.
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            ' When the caller supplies ctrlId, it is JavaScript-encoded, then attribute-encoded,
            ' and passed as InsertDoctor's second argument. Otherwise InsertDoctor gets only the
            ' name and the code.
            If Request("ctrlId") <> "" Then
                For Each drow As DataRow In dt.Rows
                    ' Single quotes in the doctor name are backslash-escaped so they cannot close
                    ' the JavaScript string. HighlightWord marks sWord only in the visible link
                    ' text.
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & drow("DocName").ToString().Replace("'", "\'") & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Request("ctrlId"))) & "','" & drow("DoCode") & "');"">" & GenFunction.HighlightWord(drow("DocName").ToString(), sWord, "") & "</a></li>")
                Next
            Else
                For Each drow As DataRow In dt.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & "" & drow("DocName").ToString().Replace("'", "\'") & "','" & "" & drow("DoCode") & "');"">" & GenFunction.HighlightWord(drow("DocName").ToString(), sWord, "") & "</a></li>")
                Next
            End If

            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            Else
                ' Unlike the other lookups in this file, an empty result here still writes a
                ' one-item list showing a red "No Data Found".
                sb.AppendLine("<Ul>")
                sb.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim objGenFun As New GenFunction
            ' The error is logged and not rethrown. Because Response.Write is the last step in the
            ' Try, a failure leaves the response empty.
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub
    ''' <summary>
    ''' Applies the same name and department filter scoped to MhCode, then calls
    ''' GetDeptWiseAvailDoctorsRefReq with the parsed request date. Its rows also carry
    ''' DepartmentName, shown in gray, and LeaveDay and NonConsultDay flags, which drive the
    ''' next-consult-date search below.
    ''' </summary>
    Private Sub EMR_DeptWiseDoctorListRefReq(ByVal sWord As String, ByVal MhCode As String, Optional ByVal ReqType As String = "")
        Dim objGen As New GenFunction
        Dim objDoctorBLL As New Cylaza.Mediware.CAS.Domain.DoctorBLL
        Dim dt As New DataTable()
        Dim sb As New Text.StringBuilder()
        Dim sCondition As String = ""
        Dim ConsultDate As Date
        Dim ReqDate As Date
        Dim sReqDate As String
        Try

            If sWord.Length > 0 Then
                sCondition = " AND DOCTOR.DOC_NAME like '%" & sWord.ToUpper().Replace("'", "''") & "%' "
            End If
            If Not (String.IsNullOrEmpty(Request("dpcode"))) Then

                sCondition &= " AND department.dp_code='" & Request("dpcode").Replace("'", "''") & "' "
            End If

            ' The leave and non-consult exclusions apply only when reqdate is given, ReqType is
            ' not "A", and CheckConsultday is not "Y". With CheckConsultday "Y" these doctors stay
            ' in the list and are labelled with a later date instead.
            If (Not String.IsNullOrEmpty(Request("reqdate"))) And (ReqType <> "A") And (Request("CheckConsultday") <> "Y") Then
                sReqDate = Request("reqdate").Replace("'", "''")
                sCondition &= " AND DOCTOR.DO_CODE NOT IN (SELECT DO_CODE FROM DOCLEAVE WHERE DO_DATE=TO_DATE('" & sReqDate & "','dd/MM/yyyy')) "
                sCondition &= " AND DOCTOR.DO_CODE NOT IN (select Do_Code from VW_DOCTOR where  mh_code ='" & Replace(MhCode, "'", "''") & "' and upper(Doc_NonCon) like '%'|| to_char(to_date('" & sReqDate & "','dd/MM/yyyy'), 'DY')||'%')"
            End If
            ' When reqdate is missing or ReqType is "A", ReqDate keeps its default Date value.
            ' That value is what the DateTime.MinValue test in the loop checks.
            If (Not String.IsNullOrEmpty(Request("reqdate"))) And (ReqType <> "A") Then
                objGen.ConvertToDate(Request("reqdate"), ReqDate, "dd/MM/yyyy")
            End If
            dt = objDoctorBLL.GetDeptWiseAvailDoctorsRefReq(sCondition, MhCode, ReqDate)

            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            ' The ctrlId branch shows doctors with their department only and never runs the
            ' consult-date search.
            If Request("ctrlId") <> "" Then
                For Each drow As DataRow In dt.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & drow("DocName").ToString().Replace("'", "\'") & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Request("ctrlId"))) & "','" & drow("DoCode") & "');"">" & GenFunction.HighlightWord(drow("DocName").ToString(), sWord, "") & "<span style='color:gray;margin-left:5px;'>[" & drow("DepartmentName").ToString() & "]</span>" & "</a></li>")
                Next
            Else
                Dim WeekCount As Integer
                Dim IsConsultDayChange As Boolean
                Dim sDocCondition As String
                Dim dtConsult As DataTable
                For Each drow As DataRow In dt.Rows
                    ' Both values are reset for every doctor so one doctor's search result does
                    ' not carry into the next row.
                    WeekCount = 1
                    IsConsultDayChange = False
                    If (ReqDate <> DateTime.MinValue) And (Request("CheckConsultday") = "Y") Then
                        ConsultDate = ReqDate
                        ' The search runs only when a date was parsed, CheckConsultday is "Y", and
                        ' this row flags the doctor as on leave or non-consulting.
                        If drow("LeaveDay") = "Y" Or drow("NonConsultDay") = "Y" Then
                            ' Narrows each re-query to this doctor's code on top of the existing
                            ' filter.
                            sDocCondition = sCondition & " AND DOCTOR.DO_CODE='" & drow("docode") & "' "
                            ' Moves forward one day per pass and re-queries. It stops at the first
                            ' day whose row has neither flag set, leaving ConsultDate on that day.
                            ' Trace: WeekCount starts at 1 and rises after each busy day, so seven
                            ' busy days bring it to 8. An eighth busy day then exits with
                            ' WeekCount 8, so at most eight following days are checked.
                            Do
                                IsConsultDayChange = True
                                ConsultDate = ConsultDate.AddDays(1)

                                dtConsult = objDoctorBLL.GetDeptWiseAvailDoctorsRefReq(sDocCondition, MhCode, ConsultDate)
                                ' An empty re-query result counts as available and ends the search
                                ' on that day.
                                If (dtConsult.Rows.Count > 0) AndAlso (dtConsult.Rows(0)("LeaveDay") = "Y" Or dtConsult.Rows(0)("NonConsultDay") = "Y") Then
                                    IsConsultDayChange = True
                                    If WeekCount > 7 Then
                                        Exit Do
                                    End If
                                    WeekCount = WeekCount + 1
                                Else
                                    Exit Do
                                End If
                            Loop
                        End If
                    End If
                    ' InsertDoctor's third argument is the found date in dd/MM/yyyy form only when
                    ' the search ran; otherwise it is empty. The red label reads "Leave for Next 7
                    ' Days" whenever WeekCount passed 7, which happens once the first seven
                    ' following days were all busy. Otherwise a moved date shows "Next Consult
                    ' date".
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & drow("DocName").ToString().Replace("'", "\'") & "','" & drow("DoCode") & "','" & IIf(IsConsultDayChange = True, ConsultDate.ToString("dd/MM/yyyy"), "") & "');"">" & GenFunction.HighlightWord(drow("DocName").ToString(), sWord, "") & "<span style='color:gray;margin-left:5px;'>[" & drow("DepartmentName").ToString() & "]</span>" & IIf(WeekCount > 7, "<span style='color:red;'>Leave for Next 7 Days</span>", IIf(IsConsultDayChange = True, "<span style='color:red;'>Next Consult date : " & ConsultDate.ToString("dd/MM/yyyy") & "</span>", "")) & "</a></li>")

                Next
            End If

            ' An empty result writes an empty string here; no "No Data Found" item is produced.
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

#End Region

#End Region




#Region "Physiotherapy"
    ''' <summary>
    ''' Passes sWord unchanged to GetReffDoctors with an empty second argument; no SQL is built in
    ''' this method. The output has the same list shape as the doctor lookups, and an empty result
    ''' writes nothing.
    ''' </summary>
    Private Sub EMR_ExternalDoctorList(ByVal sWord As String)
        Dim objSummary As New Cylaza.Mediware.CAS.Domain.DischargeSummaryBLL
        Dim dt As New DataTable()
        Dim sb As New Text.StringBuilder()
        Dim sCondition As String = ""

        Try

            dt = objSummary.GetReffDoctors(sWord, "")

            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            If Request("ctrlId") <> "" Then
                For Each drow As DataRow In dt.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & drow("DocName").ToString().Replace("'", "\'") & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Request("ctrlId"))) & "','" & drow("DoCode") & "');"">" & GenFunction.HighlightWord(drow("DocName").ToString(), sWord, "") & "</a></li>")
                Next
            Else
                For Each drow As DataRow In dt.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & drow("DocName").ToString().Replace("'", "\'") & "','" & drow("DoCode") & "');"">" & GenFunction.HighlightWord(drow("DocName").ToString(), sWord, "") & "</a></li>")
                Next
            End If

            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Lists session descriptions from Loadsessionlist. Each item calls InsertSession with PSC_DESC
    ''' and PSN_SLNO, plus the encoded ctrlId in the middle when one is supplied.
    ''' </summary>
    Private Sub EMR_Physession(ByVal sWord As String)
        Dim objSession As New Cylaza.Mediware.CAS.Domain.PhysiotherapyScheduleBLL
        Dim dt As New DataTable()
        Dim sb As New Text.StringBuilder()
        Dim sCondition As String = ""

        Try

            dt = objSession.Loadsessionlist(sWord)

            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            If Request("ctrlId") <> "" Then
                For Each drow As DataRow In dt.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertSession('" & drow("PSC_DESC").ToString().Replace("'", "\'") & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Request("ctrlId"))) & "','" & drow("PSN_SLNO") & "');"">" & GenFunction.HighlightWord(drow("PSC_DESC").ToString(), sWord, "") & "</a></li>")
                Next
            Else
                For Each drow As DataRow In dt.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertSession('" & drow("PSC_DESC").ToString().Replace("'", "\'") & "','" & drow("PSN_SLNO") & "');"">" & GenFunction.HighlightWord(drow("PSC_DESC").ToString(), sWord, "") & "</a></li>")
                Next
            End If

            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Lists call-status values matching sWord. Every item passes the request's Status value,
    ''' encoded, as the second argument to InsertStatus; there is no ctrlId variant.
    ''' </summary>
    Private Sub NS_GetCallStatus(ByVal sWord As String)
        Dim objNS As New Cylaza.Mediware.CAS.Domain.NSDoctorCallSheduleBLL
        Dim dt As New DataTable()
        Dim sb As New Text.StringBuilder()
        Try
            dt = objNS.GetDoctorCallStatus(sWord)
            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            For Each drow As DataRow In dt.Rows
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertStatus('" & drow("CALLSTATUS").ToString().Replace("'", "\'") & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Request("Status"))) & "');"">" & GenFunction.HighlightWord(drow("CALLSTATUS").ToString(), sWord, "") & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the fragments above, this condition has no leading AND. An empty sWord passes an
    ''' empty condition to GetDatatable.
    ''' </summary>
    Private Sub EMR_GetDoctorAndDepartmentList(ByVal sWord As String)
        Dim objDoctorBLL As New Cylaza.Mediware.CAS.Domain.DoctorBLL
        Dim dt As New DataTable()
        Dim sb As New Text.StringBuilder()
        Dim sCondition As String = ""

        Try

            If sWord.Length > 0 Then
                sCondition = " DOC_NAME like '%" & sWord.ToUpper().Replace("'", "''") & "%' "
            End If
            dt = objDoctorBLL.GetDatatable(sCondition, "", "", "")


            If dt.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If
            ' Here InsertDoctor receives the name, code, department description and department
            ' code, with ctrlId last rather than second as in the other doctor lookups.
            If Request("ctrlId") <> "" Then
                For Each drow As DataRow In dt.Rows
                    ' The department description is JavaScript- and attribute-encoded, while the
                    ' name only has its single quotes backslash-escaped.
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & drow("DocName").ToString().Replace("'", "\'") & "','" & drow("DoCode") & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(drow("DPC_DESC").ToString())) & "','" & drow("DepartmentCode") & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Request("ctrlId"))) & "');"">" & GenFunction.HighlightWord(drow("DocName").ToString(), sWord, "") & "</a></li>")
                Next
            Else
                For Each drow As DataRow In dt.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDoctor('" & drow("DocName").ToString().Replace("'", "\'") & "','" & drow("DoCode") & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(drow("DPC_DESC").ToString())) & "','" & drow("DepartmentCode") & "');"">" & GenFunction.HighlightWord(drow("DocName").ToString(), sWord, "") & "</a></li>")
                Next
            End If

            If dt.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If
            Response.Write(sb.ToString())
        Catch ex As Exception
            Dim objGenFun As New GenFunction
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodInfo.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

End Class
