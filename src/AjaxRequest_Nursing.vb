Imports System.Web
Imports System.Web.UI
Imports System.Reflection
Imports System.Net.Mail
Imports System.Text
Imports System.Data.SqlClient

Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Sysatro.CAS.CrossCutting
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.UI.WebControls
Imports Cylaza.Sysatro.Security
Imports System.IO

Partial Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "Laboratory Result"
    Private Function LoadLabResult(hidFdte As String, hidTdte As String) As Boolean
        Dim BllLabResult As New LabResultBLL()
        Dim dtLabResult As New DataTable
        Dim objgen As New GenFunction()
        Dim dtHistopath As New DataTable
        Dim dtGtt As New DataTable
        Dim dtDifferent As New DataTable
        Dim dtNormalValue As New DataTable
        Dim dtMicrobiology As New DataTable
        Dim dtFormat As New DataTable
        Dim datFdte, datTdte As Date
        Dim iResult As Integer = 1
        Dim rowResult As DataRow()
        Dim rowNormal As DataRow()
        Dim rowHistopath As DataRow()
        Dim BMD_DATE As DateTime
        Dim BMD_COLL As Date
        Dim iResultRow As Integer
        Dim iCNT As Integer
        Dim blnGroupVisible As Boolean = False
        Dim rowHidden As DataRow()
        Dim PdCode As String = ""
        Dim iRow As Integer = 0
        Dim dtReportDetail As New DataTable
        Dim BllHospital As New HospitalBLL()
        Dim strHTML As String = ""
        Dim strconstr As String = ""
        Dim newconstr As New StringBuilder()
        Dim newstr As String = ""
        Dim strPdHEADER As String = ""
        Dim strPrevPdCode As String = ""
        Dim strCurPdCode As String = ""
        Dim strSampleTime As String
        Dim UrineResult As Boolean = False
        Dim iNormalRow As Integer
        Dim strstool As String
        Dim strsem As String
        Dim tempresult As String
        Dim dtUrine As New DataTable
        Dim ProvisionalResultTitle As String = ""
        Dim ProvisionalResultTitleclass As String = ""
        Dim ProvisionalResultTitled As Boolean = False


        Try

            If hidFdte <> "" And hidTdte <> "" Then
                If objgen.ConvertToDate(hidFdte, datFdte, "dd/MM/yyyy") = True Then
                End If
                If objgen.ConvertToDate(hidTdte, datTdte, "dd/MM/yyyy") = True Then
                End If

                If datTdte = datFdte Then
                End If

                dtLabResult = BllLabResult.GetLabResults(Request.Item("PT_NO"), datFdte, datTdte, "", "", "", "", "", "N", 0, "", 0, "")
                rowResult = dtLabResult.Select("", "PGN_ORDER,PG_CODE,PDN_ORDER,PD_CODE,PDC_REPTYPE")

            End If

            If dtLabResult.Rows.Count > 0 Then

                strHTML = strHTML & "<div class='TSDashBoard W98 LGBorder LGShadow' style=' box-shadow: 2px 2px 2px 2px rgb(153, 146, 146);'>"

                If Request.Item("Result") = "ALL" Then
                    strHTML = strHTML & "<h4>Investigation Result <img src='../img/minimize16.png' border='0' class='DocMaximize FLR' title='Minimize View' /></h4>"

                Else
                    strHTML = strHTML & "<h4>Investigation Result - " & datFdte.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) & " <img src='../img/minimize16.png' border='0' class='DocMaximize FLR' title='Minimize View' /></h4>"

                End If

                strHTML = strHTML & "<div style='max-height: 200px;overflow-x: auto;width:100%;'>"

                If Not IsDBNull(dtLabResult.Rows(0).Item("DoctorViewRemarks")) Or Not IsDBNull(dtLabResult.Rows(0).Item("PatientInformRemarks")) Then

                    strHTML = strHTML & "<div style='right:10px; width:50%; float:right;margin-top:-10px'>"


                    If Not IsDBNull(dtLabResult.Rows(0).Item("DoctorViewRemarks")) Then

                        strHTML = strHTML & "    <span class='TLabel'>Doctor Viewed Remarks</span> "

                        strHTML = strHTML & "    <span class='TValue'>" & HttpUtility.HtmlEncode(Trim(dtLabResult.Rows(0).Item("DoctorViewRemarks"))) & "</span> "

                    End If


                    If Not IsDBNull(dtLabResult.Rows(0).Item("PatientInformRemarks")) Then

                        If (strHTML.Length > 0) Then
                            strHTML = strHTML & "<br/>"
                        End If

                        strHTML = strHTML & "    <span class='TLabel'>Patient Informed Remarks</span> "

                        strHTML = strHTML & "    <span class='TValue'>" & HttpUtility.HtmlEncode(Trim(dtLabResult.Rows(0).Item("PatientInformRemarks"))) & "</span> "

                    End If

                    strHTML = strHTML & "</div>"

                End If


                For iResultRow = 0 To rowResult.Length - 1
                    If rowResult(iResultRow).Item("TSC_CHECKED") = "P" Then
                        ProvisionalResultTitle = "<span class='Provisional' title='Provisional Result'>P</span>"
                        ProvisionalResultTitleclass = "class='ProvisionalColor' title='Provisional Result' "
                        ProvisionalResultTitled = True
                    Else
                        ProvisionalResultTitle = ""
                        ProvisionalResultTitleclass = ""
                    End If

                    Select Case (rowResult(iResultRow).Item("PDC_REPTYPE").ToString)

                        Case "I", "N", "X", "H", "J", "K", "M", "C", "G", "D", "P", "L", "F", "R", "S", "Y", "E", "U"

                            strCurPdCode = rowResult(iResultRow).Item("PD_CODE")

                            PdCode = rowResult(iResultRow).Item("PD_CODE")

                            If strPdHEADER <> PdCode Then
                                strHTML = strHTML & NIXString(iRow)
                                rowHidden = dtLabResult.Select("TSC_RESULTHIDE='Y' and do_code<>'" & Replace(Request("docode"), "'", "''") & "' and PDC_REPTYPE='N' and PGC_DESC='" & Replace((rowResult(iResultRow).Item("PGC_DESC")).ToString, "'", "''") & "'", "", DataViewRowState.CurrentRows)
                                If rowHidden.Length > 0 And Request.Item("Module") = "WE" Then
                                    Dim rowShown() As DataRow
                                    rowShown = dtLabResult.Select("TSC_RESULTHIDE='N' and do_code<>'" & Replace(Request("docode"), "'", "''") & "' and PDC_REPTYPE='N' and PGC_DESC='" & Replace((rowResult(iResultRow).Item("PGC_DESC")).ToString, "'", "''") & "'", "", DataViewRowState.CurrentRows)
                                    If rowShown.Length > 0 Then
                                        blnGroupVisible = True
                                    Else
                                        blnGroupVisible = False
                                    End If

                                Else
                                    blnGroupVisible = True

                                End If

                                If blnGroupVisible = True Then
                                    strHTML = strHTML & "<div  id='DivGroup' class='SubText' >" & (rowResult(iResultRow).Item("PGC_DESC")).ToString & "</div><br>"

                                End If

                            End If

                            If blnGroupVisible = True AndAlso strPrevPdCode <> strCurPdCode AndAlso rowResult(iResultRow).Item("PD_CODE") <> rowResult(iResultRow).Item("tsc_pdcodesub") Then
                                strHTML = strHTML & NIXString(iRow)
                                strHTML = strHTML & "<div  id='DivItem' class='Items'>" & (rowResult(iResultRow).Item("TESTGROUPDESC")).ToString & "</div>"
                            End If

                            Select Case (rowResult(iResultRow).Item("PDC_REPTYPE"))


                                Case "I", "N", "X"


                                    If (strPrevPdCode <> strCurPdCode Or iRow = 0) Then
                                        strHTML = strHTML & "<div id='LabTable' class='InnTable'>"
                                        strHTML = strHTML & "<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'>"
                                        strHTML = strHTML & "<tbody>"

                                        If blnGroupVisible = True Then
                                            strHTML = strHTML & "<tr> <td class='TableHead' width='20%'>Date</td>"

                                            strHTML = strHTML & "<td class='TableHead' width='30%'>Test Name</td>"
                                            strHTML = strHTML & "<td width='10%' class='TableHead'>Result</td><td width='15%' class='TableHead'>Normal Value</td><td width='10%' class='TableHead'>Unit</td><td width='20%' class='TableHead'>Remarks</td><td width='15%' class='TableHead'>Advice</td></tr>"

                                        End If

                                    End If


                                    If Request.Item("Module") = "WE" And rowResult(iResultRow).Item("TSC_RESULTHIDE") = "Y" And rowResult(iResultRow).Item("DO_CODE") <> Request("docode") Then

                                    Else
                                        blnGroupVisible = True
                                        BMD_DATE = rowResult(iResultRow).Item("BMD_DATE")
                                        strHTML = strHTML & "<tr " & ProvisionalResultTitleclass & "><td class='TableData' >" & objgen.GetDateString(BMD_DATE) & "</td>"

                                        strHTML = strHTML & "<td class='TableData' nowrap='" & "" & "'>" & rowResult(iResultRow).Item("PDC_PRINT") & "</td>"

                                        If rowResult(iResultRow).Item("TSC_RESULTHIDE") = "N" Or Request.Item("Module") = "WE" Then
                                            If Not IsDBNull(rowResult(iResultRow).Item("TSC_RESULT")) And rowResult(iResultRow).Item("TSC_RESULT").ToString.Trim <> "" Then

                                                strHTML = strHTML & "<td  class='TableData FB'>" & ProvisionalResultTitle & "" & HttpUtility.HtmlEncode(rowResult(iResultRow).Item("TSC_RESULT").ToString) & " " & IIf(IsDBNull(rowResult(iResultRow).Item("tsc_resultsymbol")), "", rowResult(iResultRow).Item("tsc_resultsymbol")) & "</td>"

                                            ElseIf Not IsDBNull(rowResult(iResultRow).Item("TSN_RESULT")) And rowResult(iResultRow).Item("TSN_RESULT").ToString.Trim <> "" Then

                                                If IsNumeric(rowResult(iResultRow).Item("TSN_FROM_NORM")) And IsNumeric(rowResult(iResultRow).Item("TSN_TO_NORM")) Then

                                                    If rowResult(iResultRow).Item("TSN_RESULT") < rowResult(iResultRow).Item("TSN_FROM_NORM") Or rowResult(iResultRow).Item("TSN_RESULT") > rowResult(iResultRow).Item("TSN_TO_NORM") Then
                                                        strHTML = strHTML & "<td  class='TableData FB'>" & ProvisionalResultTitle & "<span style='color:red'>" & Val(rowResult(iResultRow).Item("TSN_RESULT")) & "  " & IIf(IsDBNull(rowResult(iResultRow).Item("tsc_resultsymbol")), "", rowResult(iResultRow).Item("tsc_resultsymbol")) & "</span></td>"
                                                    Else
                                                        strHTML = strHTML & "<td  class='TableData FB'>" & ProvisionalResultTitle & "" & Val(rowResult(iResultRow).Item("TSN_RESULT")) & "  " & IIf(IsDBNull(rowResult(iResultRow).Item("tsc_resultsymbol")), "", rowResult(iResultRow).Item("tsc_resultsymbol")) & "</td>"

                                                    End If

                                                Else
                                                    strHTML = strHTML & "<td  class='TableData FB'>" & ProvisionalResultTitle & "" & Val(rowResult(iResultRow).Item("TSN_RESULT")) & "  " & IIf(IsDBNull(rowResult(iResultRow).Item("tsc_resultsymbol")), "", rowResult(iResultRow).Item("tsc_resultsymbol")) & "</td>"

                                                End If
                                            Else
                                                strHTML = strHTML & "<td  class='TableData FB'></td>"
                                            End If

                                        Else


                                            strHTML = strHTML & "<td  class='TableData FB' title='Restricted Result'><img src=../img/hidden.png></td>"
                                        End If

                                        If rowResult(iResultRow).Item("PDC_REPTYPE") = "I" Then


                                            dtNormalValue = BllLabResult.GetNormalValue(rowResult(iResultRow).Item("BMC_SLNO"), "")
                                            strHTML = strHTML & "<td class='TableData'  >"
                                            iResult = 1
                                            rowNormal = dtNormalValue.Select("BMC_CNT=" & rowResult(iResultRow).Item("BMC_CNT").ToString, "", DataViewRowState.CurrentRows)


                                            For iNormalRow = 0 To rowNormal.Length - 1

                                                If rowNormal(iNormalRow).Item("PDC_REPTYPE").ToString = "I" Then
                                                    If iResult >= 2 Then
                                                        strHTML = strHTML & " <br/> "
                                                    End If

                                                    If Trim(rowNormal(iNormalRow).Item("IMM_NORMVAL_DESC").ToString) <> "" Then
                                                        strHTML = strHTML & IIf(IsDBNull(rowNormal(iNormalRow).Item("IMM_NORMVAL_DESC")), "", rowNormal(iNormalRow).Item("IMM_NORMVAL_DESC") & " ")
                                                    End If
                                                    If rowNormal(iNormalRow).Item("IMM_NORMVAL_from") > 0 And rowNormal(iNormalRow).Item("IMM_NORMVAL_to") > 0 Then
                                                        strHTML = strHTML & rowNormal(iNormalRow).Item("IMM_NORMVAL_from")
                                                        strHTML = strHTML & " - "
                                                        strHTML = strHTML & rowNormal(iNormalRow).Item("IMM_NORMVAL_to")
                                                    ElseIf rowNormal(iNormalRow).Item("IMM_NORMVAL_from") > 0 And rowNormal(iNormalRow).Item("IMM_NORMVAL_to") = 0 Then
                                                        strHTML = strHTML & rowNormal(iNormalRow).Item("IMM_NORMVAL_from")
                                                    ElseIf rowNormal(iNormalRow).Item("IMM_NORMVAL_from") = 0 And rowNormal(iNormalRow).Item("IMM_NORMVAL_to") > 0 Then
                                                        strHTML = strHTML & rowNormal(iNormalRow).Item("IMM_NORMVAL_to")
                                                    End If

                                                    iResult += 1
                                                End If

                                            Next
                                            strHTML = strHTML & "</td>"
                                        Else

                                            If Not IsDBNull(rowResult(iResultRow).Item("TSC_RESULT")) And rowResult(iResultRow).Item("TSC_RESULT").ToString.Trim <> "" Then
                                                strHTML = strHTML & "<td class='TableData'>" & IIf(IsDBNull(rowResult(iResultRow).Item("TSC_NORMAL")), "", (rowResult(iResultRow).Item("TSC_NORMAL"))) & "</td>"

                                            ElseIf Not IsDBNull(rowResult(iResultRow).Item("TSN_RESULT")) And rowResult(iResultRow).Item("TSN_RESULT").ToString.Trim <> "" Then
                                                If IsNumeric(rowResult(iResultRow).Item("TSN_FROM_NORM")) And IsNumeric(rowResult(iResultRow).Item("TSN_TO_NORM")) Then
                                                    If rowResult(iResultRow).Item("TSN_TO_NORM") >= 0 Then
                                                        If rowResult(iResultRow).Item("TSN_FROM_NORM") = 0 Then
                                                            strHTML = strHTML & "<td class='TableData'>0"
                                                        Else
                                                            strHTML = strHTML & "<td class='TableData'>" & Format((rowResult(iResultRow).Item("TSN_FROM_NORM")), "###0.##")
                                                        End If

                                                        strHTML = strHTML & "-" & Format((rowResult(iResultRow).Item("TSN_TO_NORM")), "###0.##") & "</td>"
                                                    Else
                                                        strHTML = strHTML & "<td class='TableData'>" & Format((rowResult(iResultRow).Item("TSN_TO_NORM")), "###0.##") & "</td>"

                                                    End If

                                                Else
                                                    strHTML = strHTML & "<td class='TableData'></td>"

                                                End If

                                            Else
                                                strHTML = strHTML & "<td class='TableData'></td>"
                                            End If

                                        End If

                                        strHTML = strHTML & "<td class='TableData'>" & rowResult(iResultRow).Item("TSC_UNITS") & "      </td>" & "<td class='TableData TValue '>" & HttpUtility.HtmlEncode(rowResult(iResultRow).Item("TESTREMARKS").ToString) & "</td>" & "<td class='TableData TValue '>" & HttpUtility.HtmlEncode(rowResult(iResultRow).Item("tsc_advice").ToString) & "</td></tr>"
                                    End If


                                    iRow = (iRow + 1)

                                Case "H", "J", "K"
                                    strHTML = strHTML & NIXString(iRow)

                                    newconstr.Clear()
                                    newconstr.Append("")

                                    rowHistopath = BllLabResult.GetHistopathology(rowResult(iResultRow).Item("BMC_SLNO"), "").Select("TSC_MAIN_PDCODESUB='" & rowResult(iResultRow).Item("PD_CODE") & "'")

                                    If rowHistopath.Count > 0 Then
                                        dtHistopath = rowHistopath.CopyToDataTable
                                    Else
                                        dtHistopath = New DataTable
                                    End If
                                    For iCNT = 0 To dtHistopath.Rows.Count - 1


                                        newconstr.Append(Categorize(strPdHEADER, PdCode, rowResult(iResultRow).Item("PGC_DESC"), rowResult(iResultRow).Item("BMD_DATE"), rowResult(iResultRow).Item("PDC_PRINT")))

                                        newconstr.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'>")
                                        newconstr.Append("<tbody>")
                                        newconstr.Append("<tr>" & "<td class='TableData'>Specimen#:" & dtHistopath.Rows(iCNT).Item("HPC_SPECIMEN") & "</td>")
                                        newconstr.Append("<td class='TableData'>Received Date:" & objgen.GetDateString(dtHistopath.Rows(iCNT).Item("HPD_RECVD"), "dd/MM/yyyy") & "</td>")
                                        newconstr.Append("<td class='TableData'>Reported Date:" & objgen.GetDateString(dtHistopath.Rows(iCNT).Item("HPD_REPORTON"), "dd/MM/yyyy") & "</td></tr></tbody></table>")

                                        newconstr.Append("<div class='ReportHeader'>Type of Specimen:</div></br>")
                                        newconstr.Append("<div><article>" & dtHistopath.Rows(iCNT).Item("HPC_SITETAKEN") & "</article></div>")

                                        newconstr.Append("<div class='ReportHeader'>Clinical Details:</div></br>")
                                        newconstr.Append("<div ><article>" & dtHistopath.Rows(iCNT).Item("HPC_CLINICAL") & "</article></div>")


                                        newconstr.Append("<div class='ReportHeader'>Provisional Clinical Diagonosis:</div></br>")
                                        newconstr.Append("<div><article>" & dtHistopath.Rows(iCNT).Item("HPC_DIAGNOSIS") & "</article></div>")

                                        newconstr.Append("<div class='ReportHeader'>Gross Description:</div></br>")
                                        newconstr.Append("<div ><article>" & dtHistopath.Rows(iCNT).Item("HPC_HISTORY") & "</article></div>")

                                        newconstr.Append("<div class='ReportHeader'>Microscopic Description:</div></br>")
                                        newconstr.Append("<div ><article>" & dtHistopath.Rows(iCNT).Item("HPC_MICROSCOPIC") & "</article></div>")

                                        newconstr.Append("<div class='ReportHeader'>Diagonosis:</div></br>")
                                        newconstr.Append("<div><article>" & dtHistopath.Rows(iCNT).Item("HPC_DIAGNOSIS") & "</article></div>")

                                        newconstr.Append("<div class='ReportHeader'>Comment:</div></br>")
                                        newconstr.Append("<div ><article>" & dtHistopath.Rows(iCNT).Item("HDC_COMMENT") & "</article></div>")



                                    Next

                                    strHTML = strHTML & newconstr.ToString

                                Case "M", "C"
                                    strHTML = strHTML & NIXString(iRow)
                                    dtMicrobiology = BllLabResult.GetMicrobiology(rowResult(iResultRow).Item("BMC_SLNO"), rowResult(iResultRow).Item("BMC_CNT").ToString)
                                    newconstr.Clear()
                                    newconstr.Append("")

                                    If dtMicrobiology.Rows.Count > 0 Then
                                        newconstr.Append(Categorize(strPdHEADER, PdCode, rowResult(iResultRow).Item("PGC_DESC"), rowResult(iResultRow).Item("BMD_DATE"), rowResult(iResultRow).Item("PDC_PRINT")))

                                        newconstr.Append("<div class='ReportHeader'>Investigation:</div>" & dtMicrobiology.Rows(0).Item("MIC_DESC") & "</br>")
                                        newconstr.Append("<div class='ReportHeader'>Specimen:</div>" & dtMicrobiology.Rows(0).Item("SMC_DESC") & "</br>")

                                        newconstr.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'>")
                                        newconstr.Append("<tbody>")
                                        newconstr.Append("<tr>" & "<td class='TableHead'>Organism Isolated: </td>" & "<td class='TableHead'>Growth/colony/ml:</td><tr/>")

                                        newconstr.Append("<tr>" & "<td class='TableData'>1." & dtMicrobiology.Rows(0).Item("ORC_DESC1") & " </td>" & "<td class='TableData'>1." & dtMicrobiology.Rows(0).Item("GRC_DESC1") & "</td><tr/>")

                                        newconstr.Append("<tr>" & "<td class='TableData'>2." & dtMicrobiology.Rows(0).Item("ORC_DESC2") & " </td>" & "<td class='TableData'>2." & dtMicrobiology.Rows(0).Item("GRC_DESC2") & "</td><tr/>")

                                        newconstr.Append("<tr>" & "<td class='TableData'>3." & dtMicrobiology.Rows(0).Item("ORC_DESC3") & " </td>" & "<td class='TableData'>3." & dtMicrobiology.Rows(0).Item("GRC_DESC3") & "</td><tr/>")

                                        newconstr.Append("<tr>" & "<td class='TableData'>4." & dtMicrobiology.Rows(0).Item("ORC_DESC4") & " </td>" & "<td class='TableData'>4." & dtMicrobiology.Rows(0).Item("GRC_DESC4") & "</td><tr/>")
                                        newconstr.Append("</tbody></table>")

                                        newconstr.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>ANTIBIOTIC SENSITIVITY</b></h4>")

                                        newconstr.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'>")
                                        newconstr.Append("<tbody>")
                                        newconstr.Append("<tr>" & "<td class='TableHead' width='40%'>Antibiotics </td>" & "<td class='TableHead' colspan='4' width='40%' align='center'>Sensitivity</td>" & "<td class='TableHead' width='20%'>Min. Zone</td></tr>")
                                    End If

                                    For iCNT = 0 To dtMicrobiology.Rows.Count - 1

                                        newconstr.Append("<tr>" & "<td class='TableData'>" & dtMicrobiology.Rows(iCNT).Item("ANC_DESC") & " </td>" & "<td class='TableData'>" & dtMicrobiology.Rows(iCNT).Item("MRC_SEN1") & "</td>")

                                        newconstr.Append("<td class='TableData'>" & dtMicrobiology.Rows(iCNT).Item("MRC_SEN2") & "</td>" & "<td class='TableData'>" & dtMicrobiology.Rows(iCNT).Item("MRC_SEN3") & "</td>")

                                        newconstr.Append("<td class='TableData'>" & dtMicrobiology.Rows(iCNT).Item("MRC_SEN4") & "</td>" & "<td class='TableData'>" & dtMicrobiology.Rows(iCNT).Item("ANC_MINIMUM") & "</td></tr>")
                                    Next
                                    If dtMicrobiology.Rows.Count > 0 Then
                                        newconstr.Append("</tbody></table>")
                                        newconstr.Append("<span style='color:red'>*</span><span> S - Sensitive R - Resistant I - Intermediate MS - Moderately sensitive<span></br>")
                                    End If
                                    strHTML = strHTML & newconstr.ToString

                                Case "G"
                                    strHTML = strHTML & NIXString(iRow)
                                    dtGtt = BllLabResult.GetGlucoseToleranceTest(rowResult(iResultRow).Item("BMC_SLNO"), rowResult(iResultRow).Item("BMC_CNT").ToString)
                                    newconstr.Clear()
                                    newconstr.Append("")

                                    If dtGtt.Rows.Count > 0 Then
                                        newconstr.Append(Categorize(strPdHEADER, PdCode, rowResult(iResultRow).Item("PGC_DESC"), rowResult(iResultRow).Item("BMD_DATE"), rowResult(iResultRow).Item("PDC_PRINT")))

                                        BMD_COLL = dtGtt.Rows(0).Item("BMD_COLL")
                                        ' Change 12 hours ampm
                                        strSampleTime = BMD_COLL.ToString("hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)
                                        newconstr.Append("<div class='ReportHeader'>Sample Date:</div>" & objgen.GetDateString(dtGtt.Rows(0).Item("BMD_COLL"), "dd/MM/yyyy") & "</br>")

                                        newconstr.Append("<div class='ReportHeader'>Time:</div>" & strSampleTime & "</br>")
                                        newconstr.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>GTT Report</b></h4>")


                                        newconstr.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'>")
                                        newconstr.Append("<tbody>")
                                        newconstr.Append("<tr>" & "<td class='' width='30%'> </td>" & "<td class='' colspan='2' width='10%' align='center'>Blood Glouse</td>" & "<td class=''  width='10%' align='center'></td>" & "<td class='' colspan='2' width='10%' align='center'>Urine Glouse</td></tr>")
                                        newconstr.Append("<tr>" & "<td class='TableHead' > Test</td>" & "<td class='TableHead'  align='right'>Result</td>" & "<td class='TableHead'  align='left'>Unit</td><td class='TableHead'  align='center'>Normal</td>" & "<td class='TableHead' align='right'>Result</td></td>" & "<td class='TableHead' align='left'>Unit</td></tr>")

                                    End If

                                    For iCNT = 0 To dtGtt.Rows.Count - 1

                                        newconstr.Append("<tr>" & "<td class='TableData'>" & dtGtt.Rows(iCNT).Item("gtc_desc") & " </td>")

                                        newconstr.Append("<td class='TableData' align='right'>" & dtGtt.Rows(iCNT).Item("GTC_FAST") & "</td>" & "<td class='TableData' align='left'>" & dtGtt.Rows(iCNT).Item("GTC_UNIT") & "</td>")

                                        newconstr.Append("<td class='TableData' align='center'>" & dtGtt.Rows(iCNT).Item("GTC_NORMAL") & "</td>" & "<td class='TableData' align='right'>" & dtGtt.Rows(iCNT).Item("GTC_URINE") & "</td>")

                                        newconstr.Append("<td class='TableData' align='left'>" & dtGtt.Rows(iCNT).Item("gtc_urunit") & "</td></tr>")
                                    Next

                                    strHTML = strHTML & newconstr.ToString

                                Case "D"
                                    strHTML = strHTML & NIXString(iRow)
                                    dtDifferent = BllLabResult.GetDifferentialCountResult(rowResult(iResultRow).Item("BMC_SLNO"), rowResult(iResultRow).Item("BMC_CNT").ToString)
                                    newconstr.Clear()
                                    newconstr.Append("")

                                    If dtDifferent.Rows.Count > 0 Then
                                        newconstr.Append(Categorize(strPdHEADER, PdCode, rowResult(iResultRow).Item("PGC_DESC"), rowResult(iResultRow).Item("BMD_DATE"), rowResult(iResultRow).Item("PDC_PRINT")))


                                        newconstr.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'>")
                                        newconstr.Append("<tbody>")
                                        newconstr.Append("<tr>" & "<td class='TableHead' width='10%'  align='right'>Neutro</td>")
                                        newconstr.Append("<td class='TableHead'  width='10%' align='right'>Lymph</td>")
                                        newconstr.Append("<td class='TableHead'  width='10%' align='right'>Eosin</td>")
                                        newconstr.Append("<td class='TableHead'  width='10%' align='right'>Mono</td>")
                                        newconstr.Append("<td class='TableHead'  width='10%' align='right'>Baso</td>")
                                        newconstr.Append("<td class='TableHead'  width='10%' align='right'>Blast</td>")
                                        newconstr.Append("<td class='TableHead'  width='10%' align='right'>P.Myelo</td>")
                                        newconstr.Append("<td class='TableHead'  width='10%' align='right'>Myelo</td>")
                                        newconstr.Append("<td class='TableHead'  width='10%' align='right'>Mmyelo</td>")
                                        newconstr.Append("<td class='TableHead'  width='10%' align='left'>Others</td></tr>")
                                    End If

                                    For iCNT = 0 To dtDifferent.Rows.Count - 1

                                        newconstr.Append("<tr><td class='TableData' align='right'>" & dtDifferent.Rows(iCNT).Item("dcc_neutro") & " </td>")


                                        newconstr.Append("<td class='TableData' align='right'>" & dtDifferent.Rows(iCNT).Item("dcc_lymph") & "</td>")
                                        newconstr.Append("<td class='TableData' align='right'>" & dtDifferent.Rows(iCNT).Item("dcc_eosin") & "</td>")
                                        newconstr.Append("<td class='TableData' align='right'>" & dtDifferent.Rows(iCNT).Item("dcc_mono") & "</td>")
                                        newconstr.Append("<td class='TableData' align='right'>" & dtDifferent.Rows(iCNT).Item("dcc_baso") & "</td>")
                                        newconstr.Append("<td class='TableData' align='right'>" & dtDifferent.Rows(iCNT).Item("dcc_blast") & "</td>")
                                        newconstr.Append("<td class='TableData' align='right'>" & dtDifferent.Rows(iCNT).Item("dcc_pmyelo") & "</td>")
                                        newconstr.Append("<td class='TableData' align='right'>" & dtDifferent.Rows(iCNT).Item("dcc_myelo") & "</td>")
                                        newconstr.Append("<td class='TableData' align='right'>" & dtDifferent.Rows(iCNT).Item("dcc_mmyelo") & "</td>")
                                        newconstr.Append("<td class='TableData' align='left'>" & dtDifferent.Rows(iCNT).Item("dcc_others") & "</td></tr>")
                                    Next
                                    If dtDifferent.Rows.Count > 0 Then
                                        newconstr.Append("</tbody></table>")
                                    End If
                                    strHTML = strHTML & newconstr.ToString

                                Case "P"
                                    strHTML = strHTML & NIXString(iRow)
                                    dtMicrobiology = BllLabResult.GetMicrobiology(rowResult(iResultRow).Item("BMC_SLNO"), rowResult(iResultRow).Item("BMC_CNT").ToString)
                                    newconstr.Clear()
                                    newconstr.Append("")
                                    If dtMicrobiology.Rows.Count > 0 Then
                                        newconstr.Append(Categorize(strPdHEADER, PdCode, rowResult(iResultRow).Item("PGC_DESC"), rowResult(iResultRow).Item("BMD_DATE"), rowResult(iResultRow).Item("PDC_PRINT")))

                                        newconstr.Append("<div class='ReportHeader'>Investigation:</div>" & dtMicrobiology.Rows(0).Item("MIC_DESC") & "</br>")
                                        newconstr.Append("<div class='ReportHeader'>Specimen:</div>" & dtMicrobiology.Rows(0).Item("SMC_DESC") & "</br>")

                                        newconstr.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>ANTIBIOTIC SENSITIVITY</b></h4>")

                                        newconstr.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'>")
                                        newconstr.Append("<tbody>")
                                        newconstr.Append("<tr>" & "<td class='TableHead' width='10%'>Antibiotics Taken </td>" & "<td class='TableHead' width='40%'>Antibiotics </td>" & "<td class='TableHead'  width='20%' align='right'>Doze</td><td class='TableHead' align='right' width='20%'>Duration</td></tr>")
                                    End If

                                    For iCNT = 0 To dtMicrobiology.Rows.Count - 1

                                        newconstr.Append("<tr>" & "<td class='TableData'>" & dtMicrobiology.Rows(iCNT).Item("MRC_ANTITAKEN") & " </td>" & "<td class='TableData'>" & dtMicrobiology.Rows(iCNT).Item("ANC_DESC") & "</td>")

                                        newconstr.Append("<td class='TableData' align='right'>" & dtMicrobiology.Rows(iCNT).Item("DOZE") & "</td>" & "<td class='TableData'align='right' >" & dtMicrobiology.Rows(iCNT).Item("DURATION") & "</td></tr>")
                                    Next
                                    If dtMicrobiology.Rows.Count > 0 Then
                                        newconstr.Append("</tbody></table>")
                                        newconstr.Append("<span style='color:red'>*</span><span> S - Sensitive R - Resistant I - Intermediate MS - Moderately sensitive<span></br>")

                                        newconstr.Append("<div class='ReportHeader'>Opinion:</div>" & dtMicrobiology.Rows(0).Item("MRC_OPINION") & "<br>")
                                    End If
                                    strHTML = strHTML & newconstr.ToString

                                Case "L"
                                    strHTML = strHTML & NIXString(iRow)

                                    dtMicrobiology = BllLabResult.GetMicrobiology(rowResult(iResultRow).Item("BMC_SLNO"), rowResult(iResultRow).Item("BMC_CNT").ToString)
                                    newconstr.Clear()
                                    newconstr.Append("")

                                    If dtMicrobiology.Rows.Count > 0 Then
                                        newconstr.Append(Categorize(strPdHEADER, PdCode, rowResult(iResultRow).Item("PGC_DESC"), rowResult(iResultRow).Item("BMD_DATE"), rowResult(iResultRow).Item("PDC_PRINT")))

                                        newconstr.Append("<div class='ReportHeader'>Investigation:</div>" & dtMicrobiology.Rows(0).Item("MIC_DESC") & "</br>")
                                        newconstr.Append("<div class='ReportHeader'>Specimen:</div>" & dtMicrobiology.Rows(0).Item("SMC_DESC") & "</br>")

                                        newconstr.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'>")
                                        newconstr.Append("<tbody>")
                                        newconstr.Append("<tr>" & "<td class='TableHead'>Organism Isolated: </td>" & "<td class='TableHead'>Growth/colony/ml:</td><tr/>")

                                        newconstr.Append("<tr>" & "<td class='TableData'>1." & dtMicrobiology.Rows(0).Item("ORC_DESC1") & " </td>" & "<td class='TableData'>1." & dtMicrobiology.Rows(0).Item("GRC_DESC1") & "</td><tr/>")

                                        newconstr.Append("<tr>" & "<td class='TableData'>2." & dtMicrobiology.Rows(0).Item("ORC_DESC2") & " </td>" & "<td class='TableData'>2." & dtMicrobiology.Rows(0).Item("GRC_DESC2") & "</td><tr/>")

                                        newconstr.Append("<tr>" & "<td class='TableData'>3." & dtMicrobiology.Rows(0).Item("ORC_DESC3") & " </td>" & "<td class='TableData'>3." & dtMicrobiology.Rows(0).Item("GRC_DESC3") & "</td><tr/>")

                                        newconstr.Append("<tr>" & "<td class='TableData'>4." & dtMicrobiology.Rows(0).Item("ORC_DESC4") & " </td>" & "<td class='TableData'>4." & dtMicrobiology.Rows(0).Item("GRC_DESC4") & "</td><tr/>")
                                        newconstr.Append("</tbody></table>")

                                        newconstr.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>ANTIBIOTIC SENSITIVITY</b></h4>")

                                        newconstr.Append("<table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'>")
                                        newconstr.Append("<tbody>")
                                        newconstr.Append("<tr>" & "<td class='TableHead' width='40%'>Antibiotics </td>" & "<td class='TableHead' colspan='4' width='40%' align='center'>Sensitivity</td>" & "<td class='TableHead' width='20%'>Comments</td></tr>")
                                    End If

                                    For iCNT = 0 To dtMicrobiology.Rows.Count - 1

                                        newconstr.Append("<tr>" & "<td class='TableData'>" & dtMicrobiology.Rows(iCNT).Item("ANC_DESC") & " </td>" & "<td class='TableData'>" & dtMicrobiology.Rows(iCNT).Item("MRC_SEN1") & "</td>")

                                        newconstr.Append("<td class='TableData'>" & dtMicrobiology.Rows(iCNT).Item("MRC_SEN2") & "</td>" & "<td class='TableData'>" & dtMicrobiology.Rows(iCNT).Item("MRC_SEN3") & "</td>")

                                        newconstr.Append("<td class='TableData'>" & dtMicrobiology.Rows(iCNT).Item("MRC_SEN4") & "</td>" & "<td class='TableData'>" & dtMicrobiology.Rows(iCNT).Item("MRC_OPINION") & "</td></tr>")
                                    Next
                                    If dtMicrobiology.Rows.Count > 0 Then
                                        newconstr.Append("</tbody></table>")
                                        newconstr.Append("<span style='color:red'>*</span><span> S - Sensitive R - Resistant I - Intermediate MS - Moderately sensitive<span></br>")
                                    End If
                                    strHTML = strHTML & newconstr.ToString

                                Case "F"
                                    strHTML = strHTML & NIXString(iRow)
                                    Dim DescriptiveResult As String = String.Empty

                                    dtFormat = BllLabResult.GetFreeFormResult(rowResult(iResultRow).Item("BMC_SLNO"), rowResult(iResultRow).Item("BMC_CNT").ToString)

                                    newconstr.Clear()
                                    newconstr.Append("")
                                    If dtFormat.Rows.Count > 0 Then


                                        newconstr.Append(Categorize(strPdHEADER, PdCode, rowResult(iResultRow).Item("PGC_DESC"), rowResult(iResultRow).Item("BMD_DATE"), rowResult(iResultRow).Item("PDC_PRINT")))

                                        DescriptiveResult = If(IsDBNull(dtFormat.Rows(0).Item("FREEFORMRESULT")), "", dtFormat.Rows(0).Item("FREEFORMRESULT"))
                                        DescriptiveResult = ConvertRtfToText(DescriptiveResult, False, False)
                                        DescriptiveResult = NL2BR(HttpUtility.HtmlEncode(DescriptiveResult))

                                        newconstr.Append(DescriptiveResult)

                                    End If
                                    strHTML = strHTML & newconstr.ToString

                                Case "R"
                                    strHTML = strHTML & NIXString(iRow)
                                    dtFormat = BllLabResult.GetFormatedFormResult(rowResult(iResultRow).Item("BMC_SLNO"), rowResult(iResultRow).Item("BMC_CNT").ToString, rowResult(iResultRow).Item("pd_code").ToString, rowResult(iResultRow).Item("tsc_pdcodesub").ToString)

                                    newconstr.Clear()
                                    newconstr.Append("")
                                    If dtFormat.Rows.Count > 0 Then

                                        newconstr.Append(Categorize(strPdHEADER, PdCode, rowResult(iResultRow).Item("PGC_DESC"), rowResult(iResultRow).Item("BMD_DATE"), rowResult(iResultRow).Item("PDC_PRINT")))

                                        For iCNT = 0 To dtFormat.Rows.Count - 1
                                            Dim ScanFileResult As String = String.Empty
                                            If dtFormat.Rows(iCNT).Item("tsc_resultinfile") = "Y" Then
                                                If Not IsDBNull(dtFormat.Rows(iCNT).Item("tsc_resultfilename")) Then

                                                    Dim FilePath As String = dtFormat.Rows(iCNT).Item("tsc_resultfilePATH") & "\" & dtFormat.Rows(iCNT).Item("tsc_resultfilename")

                                                    If File.Exists(FilePath) Then
                                                        ScanFileResult = File.ReadAllText(FilePath)
                                                    Else
                                                        ScanFileResult = ""
                                                    End If

                                                    ScanFileResult = ConvertRtfToText(ScanFileResult, True, False)

                                                End If
                                            Else
                                                ScanFileResult = If(IsDBNull(dtFormat.Rows(iCNT).Item("Scandata")), "", dtFormat.Rows(iCNT).Item("Scandata"))
                                                ScanFileResult = ConvertRtfToText(ScanFileResult, False, False)
                                                ScanFileResult = NL2BR(HttpUtility.HtmlEncode(ScanFileResult))
                                            End If
                                            newconstr.Append(ScanFileResult)
                                        Next

                                    End If
                                    strHTML = strHTML & newconstr.ToString

                                Case "S"
                                    strHTML = strHTML & NIXString(iRow)

                                    strstool = String.Empty
                                    dtFormat = BllLabResult.GetStoolTestResult(rowResult(iResultRow).Item("BMC_SLNO"), rowResult(iResultRow).Item("BMC_CNT").ToString)

                                    newconstr.Clear()
                                    newconstr.Append("")
                                    If dtFormat.Rows.Count > 0 Then


                                        newconstr.Append(Categorize(strPdHEADER, PdCode, rowResult(iResultRow).Item("PGC_DESC"), rowResult(iResultRow).Item("BMD_DATE"), rowResult(iResultRow).Item("PDC_PRINT")))

                                        strstool += " <table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'>"
                                        strstool += "<tbody>"
                                        strstool += "   <tr>"


                                        strstool += "   <td width='14%' class='TableHead'>PusCells</td>"
                                        strstool += "   <td width='14%' class='TableHead'>RBC</td>"
                                        strstool += "   <td width='14%' class='TableHead'>OVA</td>"
                                        strstool += "   <td width='14%' class='TableHead'>Cyst</td>"
                                        strstool += "   <td width='14%' class='TableHead'>Truphozoite</td>"

                                        strstool += "   <td width='14%' class='TableHead'>Others</td>"
                                        strstool += "   <td class='TableHead'>OccultBlood</td>"

                                        strstool += "   </tr>"

                                        strstool += "   <tr>"
                                        strstool += "   <td width='14%' class='TableData'>" & dtFormat.Rows(0).Item("SRC_PUS") & "</td>"
                                        strstool += "   <td width='14%' class='TableData'>" & dtFormat.Rows(0).Item("SRC_RBC") & "</td>"
                                        strstool += "   <td width='14%' class='TableData'>" & dtFormat.Rows(0).Item("SRC_OVA") & "</td>"
                                        strstool += "   <td width='14%' class='TableData'>" & dtFormat.Rows(0).Item("SRC_CYST") & "</td>"
                                        strstool += "   <td width='14%' class='TableData'>" & dtFormat.Rows(0).Item("SRC_TRUPO") & "</td>"

                                        strstool += "   <td width='14%' class='TableData'>" & dtFormat.Rows(0).Item("SRC_OTHERS") & "</td>"
                                        strstool += "   <td class='TableData'>" & dtFormat.Rows(0).Item("SRC_OCCULT") & "</td>"

                                        strstool += "   </tr></tbody>"
                                        strstool += "</Table>"

                                        newconstr.Append(strstool)

                                    End If
                                    strHTML = strHTML & newconstr.ToString

                                Case "Y"

                                    strHTML = strHTML & NIXString(iRow)


                                Case "E"
                                    strHTML = strHTML & NIXString(iRow)

                                    strsem = String.Empty
                                    dtFormat = BllLabResult.GetSemenAnalysis(rowResult(iResultRow).Item("BMC_SLNO"), rowResult(iResultRow).Item("BMC_CNT").ToString)
                                    newconstr.Clear()
                                    newconstr.Append("")
                                    If dtFormat.Rows.Count > 0 Then


                                        newconstr.Append(Categorize(strPdHEADER, PdCode, rowResult(iResultRow).Item("PGC_DESC"), rowResult(iResultRow).Item("BMD_DATE"), rowResult(iResultRow).Item("PDC_PRINT")))
                                        newconstr.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>Physical Examination</b></h4>")
                                        newconstr.Append("<div class='ReportHeader'>Color:</div>" & dtFormat.Rows(0).Item("COLOUR") & "</br>")
                                        newconstr.Append("<div class='ReportHeader'>Volume:</div>" & dtFormat.Rows(0).Item("VOLUME") & "</br>")
                                        newconstr.Append("<div class='ReportHeader'>Reaction:</div>" & dtFormat.Rows(0).Item("REACTION") & "</br>")
                                        newconstr.Append("<div class='ReportHeader'>Odour:</div>" & dtFormat.Rows(0).Item("ODOUR") & "</br>")
                                        newconstr.Append("<div class='ReportHeader'>LiquifAction:</div>" & dtFormat.Rows(0).Item("LIQUIFICATION") & "</br>")
                                        newconstr.Append("<div class='ReportHeader'>Viscosity:</div>" & dtFormat.Rows(0).Item("VISCOSITY") & "</br>")
                                        newconstr.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>Microscopic Examination</b></h4>")

                                        strsem += " <table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'>"
                                        strsem += "<tbody>"
                                        strsem += "   <tr>"
                                        strsem += "   <td width='20%' class='TableHead' ></td>"
                                        strsem += "   <td width='25%' class='TableHead' align='right'>First Hr.</td>"
                                        strsem += "   <td width='25%' class='TableHead'align='right'>Secon Hr.</td>"
                                        strsem += "   </tr>"
                                        strsem = strsem
                                        strsem += "   <tr>"

                                        strsem += "   <td width='20%' class='TableData'  >Actively Motile</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("ACT_MOTLE_FIRST") & "</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("ACT_MOTLE_SECOND") & "</td>"

                                        strsem += "   </tr><tr>"

                                        strsem += "   <td width='20%' class='TableData'  >Sluggish Motile</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("SLUG_MOTLE_FIRST") & "</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("SLUG_MOTLE_SECOND") & "</td>"

                                        strsem += "   </tr><tr>"

                                        strsem += "   <td width='20%' class='TableData'  >Non-Motile</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("NON_MOTLE_FIRST") & "</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("NON_MOTLE_SECOND") & "</td>"

                                        strsem += "   </tr></tbody>"
                                        strsem += "</table>"
                                        newconstr.Append(strsem)

                                        strsem = ""
                                        newconstr.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>Sperm Morphology</b></h4>")

                                        strsem += " <table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'>"
                                        strsem += "<tbody>"
                                        strsem += "   <tr>"
                                        strsem += "   <td width='20%' class='TableHead' >Sperm Morphology</td>"
                                        strsem += "   <td width='50%' class='TableHead' colspan='2' align='right'>Referencial Range</td>"
                                        strsem += "   </tr>"
                                        strsem = strsem
                                        strsem += "   <tr><td width='20%' class='TableData'  >Normal Forms</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' ></td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("NORMAL_FORMS") & "</td></tr>"

                                        strsem += "   <tr><td width='20%' class='TableData'  >Abnormal Forms</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' ></td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("ABNORMAL_FORMS") & "</td></tr>"

                                        strsem += "   <tr><td width='20%' class='TableData'  >Giant Head</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("GIANT_HEAD") & "</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' ></td></tr>"
                                        strsem += "   <tr><td width='20%' class='TableData'  >Micro Head</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("MICRO_HEAD") & "</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' ></td></tr>"
                                        strsem += "   <tr><td width='20%' class='TableData'  >Double Head</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("DOUBLE_HEAD") & "</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' ></td></tr>"

                                        strsem += "   <tr><td width='20%' class='TableData'  >Long Neck</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' ></td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("LONG_NECK") & "</td></tr>"
                                        strsem += "   <tr><td width='20%' class='TableData'  >Long & Bifid Tail</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("LONG_BIFID_TAIL") & "</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' ></td>"
                                        strsem += "   </tr></tbody>"
                                        strsem += "</table>"

                                        newconstr.Append(strsem)

                                        newconstr.Append("<h4 class='TableHead' style='text-align:center;padding-top:5px;padding-bottom:5px;' ><b>General Microscopic Examination</b></h4>")
                                        strsem = ""
                                        strsem += " <table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'>"
                                        strsem += "<tbody>"
                                        strsem = strsem
                                        strsem += "   <tr>"

                                        strsem += "   <td width='20%' class='TableData'  >Pus Cells</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("PUS_CELLS") & "</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("PUC_CELLS_UNIT") & "</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("PUC_CELLS_NORMAL") & "</td></tr>"

                                        strsem += "   <tr><td width='20%' class='TableData' >RBCs</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("RBCS") & "</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("RBCS_UNIT") & "</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("RBCS_NORMAL") & "</td></tr>"

                                        strsem += "   <tr><td width='20%' class='TableData'  >Parasites</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("PARASITES") & "</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("PARASITES_UNIT") & "</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("PARASITES_NORMAL") & "</td></tr>"

                                        strsem += "   <tr><td width='20%' class='TableData'  >Epethelial Cells</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("EPITH_CELLS") & "</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("EPITH_CELLS_UNIT") & "</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("EPITH_CELLS_NORMAL") & "</td></tr>"

                                        strsem += "   <tr><td width='20%' class='TableData'  >Immature Cells</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("IMMATURE_CELLS") & "</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' ></td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' ></td></tr>"

                                        strsem += "   <tr><td width='20%' class='TableData'  >Approx. Sperm Count</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("APPROX_SPERM") & "</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("APRX_SPERM_UNIT") & "</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("APRX_SPERM_NORMAL") & "</td></tr>"

                                        strsem += "   <tr><td width='20%' class='TableData'  >Absolute Sperm Count</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("ABS_SPERM_COUNT") & "</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("ABS_SPERM_UNIT") & "</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("ABS_SPERM_NORMAL") & "</td></tr>"

                                        strsem += "   <tr><td width='20%' class='TableData' >Fructose Estimation</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' ></td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("FRUCT_ESTIMATION") & "</td>"
                                        strsem += "   <td width='25%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("FRUCT_ESTIMATION_NORMAL") & "</td>"
                                        strsem += "   </tr></tbody>"
                                        strsem += "</table>"
                                        newconstr.Append(strsem)

                                    End If
                                    strHTML = strHTML & newconstr.ToString

                                Case "U"
                                    strHTML = strHTML & NIXString(iRow)
                                    tempresult = String.Empty
                                    dtFormat = BllLabResult.GetUrineMicroResult(rowResult(iResultRow).Item("BMC_SLNO"), rowResult(iResultRow).Item("BMC_CNT").ToString)

                                    newconstr.Clear()
                                    newconstr.Append("")
                                    If dtFormat.Rows.Count > 0 Then
                                        newconstr.Append(Categorize(strPdHEADER, PdCode, rowResult(iResultRow).Item("PGC_DESC"), rowResult(iResultRow).Item("BMD_DATE"), rowResult(iResultRow).Item("PDC_PRINT")))

                                        tempresult += " <table class='TableData FS11 TableDataHover' width='100%' border='0' cellspacing='0' cellpadding='5' bgcolor='#FFFFFF'>"
                                        tempresult += "<tbody>"
                                        tempresult += "   <tr>"

                                        tempresult += "   <td width='15%' class='TableHead' align='right'>Pus Cells</td>"
                                        tempresult += "   <td width='15%' class='TableHead'align='right'>RBC</td>"
                                        tempresult += "   <td width='15%' class='TableHead'align='right'>Epith</td>"
                                        tempresult += "   <td width='15%' class='TableHead'align='right'>Crystal</td>"
                                        tempresult += "   <td width='15%' class='TableHead'align='right'>Cast</td>"
                                        tempresult += "   <td width='15%' class='TableHead'align='right'>Parasite</td>"
                                        tempresult += "   <td  class='TableHead'>Remarks</td>"

                                        tempresult += "   </tr>"


                                        tempresult += "   <tr>"
                                        tempresult += "   <td width='15%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("URC_PUS") & "</td>"
                                        tempresult += "   <td width='15%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("URC_RBC") & "</td>"

                                        tempresult += "   <td width='15%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("URC_EPITH") & "</td>"
                                        tempresult += "   <td width='15%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("URC_CRYSTAL") & "</td>"
                                        tempresult += "   <td width='15%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("URC_CAST") & "</td>"
                                        tempresult += "   <td width='15%' class='TableData' align='right' >" & dtFormat.Rows(0).Item("URC_PARASITE") & "</td>"
                                        tempresult += "   <td  class='TableData'>" & dtFormat.Rows(0).Item("remarks") & "</td>"

                                        tempresult += "   </tr></tbody>"
                                        tempresult += "</Table>"

                                        newconstr.Append(tempresult)

                                    End If
                                    strHTML = strHTML & newconstr.ToString

                            End Select

                            strPdHEADER = rowResult(iResultRow).Item("PD_CODE")
                            strPrevPdCode = strCurPdCode
                    End Select

                Next
                strHTML = strHTML & NIXString(iRow)

                strHTML = strHTML & "</div>"

                strHTML = strHTML & "</div>"

            End If

            Response.Write(strHTML)

            Return UrineResult
        Catch ex As Exception
            objgen.AddToLogFile("Method : " & MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
        Return False
    End Function


#End Region

End Class
