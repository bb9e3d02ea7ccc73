' Builds an HTML summary of a patient's gynecology visits and writes it straight into the page
' response, for use as an AJAX fragment. The EntryFrom request value picks which query runs: a
' date-range search, a view of all visits, or a single visit. Each returned row becomes one
' dashboard box of label and value rows. Most rows and section headings appear only when their
' columns hold data. The whole fragment is built in one StringBuilder and written once, and any
' exception is logged and replaced by a short failure message.
Imports System
Imports System.Data
Imports System.Math
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.HtmlControls
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Text
Imports System.Web.Services
Imports System.Object
Imports System.Web.Script.Serialization
Imports System.Net.Mail
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Configuration.ConfigurationManager
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain


Partial Class AjaxRequest
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' ptno and docode go to every query, while VisitNo and opnkey are used only when EntryFrom is
    ''' neither DSEARCH nor VIEWALL. The method returns nothing; its output is what it writes to
    ''' Response.
    ''' </summary>
    Private Sub EMR_GynecSummary(ByVal ptno As String, ByVal VisitNo As String, ByVal opnkey As String, ByVal docode As String)

        Dim exobll As GynecologyBLL = New GynecologyBLL
        Dim dtexom As DataTable = New DataTable
        Dim spatbll As PatientBLL = New PatientBLL
        Dim gen As New GenFunction
        Dim criteria As New Criteria
        Dim doctordtos As New DoctorDto
        Dim DoctorBLL As New DoctorBLL
        Dim objAppointmentBll As AppointmentBLL = New AppointmentBLL
        Dim FromTimeInMeridiem As String = ""
        Dim blnFlag2 As String = ""
        Dim blnFlag3 As String = ""
        Dim Strnew5 As String = ""
        ' Everything is appended here and written only after the loop ends, so an exception part
        ' way through a row sends none of the half-built HTML, only the failure text from the
        ' Catch block.
        Dim strFinal5 As New StringBuilder


        strFinal5.Append("")

        Dim i As Integer = 1
        Dim RegDate As DateTime = Nothing
        Dim casedate As DateTime = Nothing
        Dim fromdate As Date = Nothing
        Dim TOdate As Date = Nothing

        Try


            ' Request looks up the key across the query string, form, cookies and server
            ' variables. If EntryFrom is absent it returns Nothing, both comparisons are false,
            ' and control falls through to the single-visit lookup.
            If Request("EntryFrom") = "DSEARCH" Then
                ' FromD and ToD are parsed day first with the "dd/MM/yyyy" pattern, so a client
                ' that sends month-first strings gets a different range or a failed parse.
                gen.ConvertToDate(Request("FromD"), fromdate, "dd/MM/yyyy")
                gen.ConvertToDate(Request("ToD"), TOdate, "dd/MM/yyyy")
                dtexom = exobll.GetGynacDataByDate(ptno, fromdate, TOdate, docode)
            ElseIf Request("EntryFrom") = "VIEWALL" Then
                ' View-all uses the same by-date query as the search, but leaves both bounds as
                ' Nothing instead of parsing them from the request.
                dtexom = exobll.GetGynacDataByDate(ptno, Nothing, Nothing, docode)
            Else
                ' Default path: the rows for one visit, keyed by VisitNo and opnkey together with
                ' the patient and doctor codes.
                dtexom = exobll.GetGynacData(ptno, VisitNo, opnkey, docode)
            End If


            ' An empty table skips the outer table entirely and takes the no-data branch below.
            If dtexom.Rows.Count > 0 Then
                ' This reuses i from the declarations. Each row is one visit and gets its own
                ' rows and dashboard box in the one outer table, opened with the first visit.
                For i = 0 To dtexom.Rows.Count - 1

                    ' The outer table is opened only on the first pass, so it is opened once
                    ' however many visits are returned, and it is closed once after the loop.
                    If i = 0 Then strFinal5.AppendLine("<table style='width:100%;margin-top:2%;'>")
                    If Request("EntryFrom") = "DSEARCH" Or Request("EntryFrom") = "VIEWALL" Then
                        ' The visit date header appears only in the two multi-visit modes, where
                        ' several boxes stack and need telling apart. The invariant culture keeps
                        ' the separator a slash whatever the server culture is, and a null
                        ' VSD_DATE gives an empty header.
                        strFinal5.AppendLine("<tr><td><div class='SubText'>" & If(IsDBNull(dtexom.Rows(i).Item("VSD_DATE")), "", CDate(dtexom.Rows(i).Item("VSD_DATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)) & "</div></td></tr>")
                    End If
                    ' Gynec History
                    strFinal5.AppendLine("<tr><td><div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                    strFinal5.AppendLine("<h4>Gynecology History and complaints <img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                    strFinal5.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                    strFinal5.AppendLine("<table class='TableData  TableDataHover' style='width:100%;margin-top:2%;'>")

                    ' Every detail row below follows the same pattern. The outer DBNull test
                    ' decides whether the row appears, so the inner IIf always takes the column
                    ' value. Convert.ToString then turns numeric or other non-string values into
                    ' text before encoding.
                    If Not IsDBNull(dtexom.Rows(i).Item("OPC_COMPLAINT")) Then
                        ' Free text is HTML-encoded, so markup typed into a note shows as literal
                        ' text. For example, "<b>" is output as "&lt;b&gt;".
                        strFinal5.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Complaint </td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("OPC_COMPLAINT")), "", dtexom.Rows(i).Item("OPC_COMPLAINT")))) & "</td></tr>")
                    End If

                    ' The label shown differs from the column name: OPC_OUTSIDEINV is displayed as
                    ' History of Present Complaints. Keep this mapping in mind when changing
                    ' labels or queries.
                    If Not IsDBNull(dtexom.Rows(i).Item("OPC_OUTSIDEINV")) Then
                        strFinal5.AppendLine("<tr><td style='width:25%;vertical-align:top;'>History of Present Complaints </td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("OPC_OUTSIDEINV")), "", dtexom.Rows(i).Item("OPC_OUTSIDEINV")))) & "</td></tr>")
                    End If

                    ' CURRMEDI is displayed as Past Medical History.
                    If Not IsDBNull(dtexom.Rows(i).Item("CURRMEDI")) Then
                        strFinal5.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Past Medical History </td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("CURRMEDI")), "", dtexom.Rows(i).Item("CURRMEDI")))) & "</td></tr>")
                    End If

                    If Not IsDBNull(dtexom.Rows(i).Item("GYC_FINDINGS")) Then
                        strFinal5.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Findings </td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("GYC_FINDINGS")), "", dtexom.Rows(i).Item("GYC_FINDINGS")))) & "</td></tr>")
                    End If
                    If Not IsDBNull(dtexom.Rows(i).Item("GYC_MEDICINES")) Then
                        strFinal5.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Medicines </td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("GYC_MEDICINES")), "", dtexom.Rows(i).Item("GYC_MEDICINES")))) & "</td></tr>")
                    End If

                    ' The Obst History heading is printed when any one of the five obstetric
                    ' columns has data. For example, a row with only G_VALUE 2 and ALIVE 1 set
                    ' gets the heading, a G row and an Alive row, and no A, P or Others rows.
                    If Not IsDBNull(dtexom.Rows(i).Item("G_VALUE")) Or Not IsDBNull(dtexom.Rows(i).Item("A_VALUE")) Or Not IsDBNull(dtexom.Rows(i).Item("P_VALUE")) Or Not IsDBNull(dtexom.Rows(i).Item("ALIVE")) Or Not IsDBNull(dtexom.Rows(i).Item("OBST_OTHERS")) Then
                        strFinal5.AppendLine("<tr><td colspan='3'><div style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>Obst History</div></td></tr>")
                    End If

                    If Not IsDBNull(dtexom.Rows(i).Item("G_VALUE")) Then
                        strFinal5.AppendLine("<tr><td style='width:25%;'>G</td><td>:</td><td>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("G_VALUE")), "", dtexom.Rows(i).Item("G_VALUE")))) & "</td></tr>")
                    End If
                    If Not IsDBNull(dtexom.Rows(i).Item("A_VALUE")) Then
                        strFinal5.AppendLine("<tr><td style='width:25%;'>A</td><td>:</td><td>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("A_VALUE")), "", dtexom.Rows(i).Item("A_VALUE")))) & "</td></tr>")
                    End If
                    If Not IsDBNull(dtexom.Rows(i).Item("P_VALUE")) Then
                        strFinal5.AppendLine("<tr><td style='width:25%;'>P</td><td>:</td><td>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("P_VALUE")), "", dtexom.Rows(i).Item("P_VALUE")))) & "</td></tr>")
                    End If
                    If Not IsDBNull(dtexom.Rows(i).Item("ALIVE")) Then
                        strFinal5.AppendLine("<tr><td style='width:25%;'>Alive</td><td>:</td><td>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("ALIVE")), "", dtexom.Rows(i).Item("ALIVE")))) & "</td></tr>")
                    End If
                    If Not IsDBNull(dtexom.Rows(i).Item("OBST_OTHERS")) Then
                        strFinal5.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Others</td><td>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("OBST_OTHERS")), "", dtexom.Rows(i).Item("OBST_OTHERS")))) & "</td></tr>")
                    End If

                    ' Unlike the other section headings, this one has no condition. It is printed
                    ' for every visit, even when all the columns beneath it are null.
                    strFinal5.AppendLine("<tr><td colspan='3'><div style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>Gynecology History</div></td></tr>")
                    If Not IsDBNull(dtexom.Rows(i).Item("MS_CODE")) Then
                        Dim MSTAT As String = ""
                        ' IIf evaluates both of its branches, so GetMarritalstatus runs twice with
                        ' the same code. A DBNull result becomes an empty string, and the value is
                        ' then converted to a String on assignment.
                        MSTAT = IIf(IsDBNull(exobll.GetMarritalstatus(dtexom.Rows(i).Item("MS_CODE"))), "", exobll.GetMarritalstatus(dtexom.Rows(i).Item("MS_CODE")))
                        strFinal5.AppendLine("<tr><td style='width:25%;'>Marital Status</td><td>:</td><td>" & HttpUtility.HtmlEncode(MSTAT) & "</td></tr>")
                    End If
                    If Not IsDBNull(dtexom.Rows(i).Item("MENSUS")) Then
                        strFinal5.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Mensus</td><td>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("MENSUS")), "", dtexom.Rows(i).Item("MENSUS")))) & "</td></tr>")
                    End If
                    ' LMP is not HTML-encoded because the formatted date holds only digits and
                    ' slashes. If the value cannot be converted, CDate throws and the whole
                    ' summary falls into the Catch block.
                    If Not IsDBNull(dtexom.Rows(i).Item("LMP")) Then
                        strFinal5.AppendLine("<tr><td>L M P </td><td>:</td><td>" & IIf(IsDBNull(dtexom.Rows(i).Item("LMP")), "", CDate(dtexom.Rows(i).Item("LMP")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)) & "</td></tr>")
                    End If
                    If Not IsDBNull(dtexom.Rows(i).Item("CONTACEPTION")) Then
                        strFinal5.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Contraception</td><td>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("CONTACEPTION")), "", dtexom.Rows(i).Item("CONTACEPTION")))) & "</td></tr>")
                    End If
                    If Not IsDBNull(dtexom.Rows(i).Item("PGH_OTHERS")) Then
                        strFinal5.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Others</td><td>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("PGH_OTHERS")), "", dtexom.Rows(i).Item("PGH_OTHERS")))) & "</td></tr>")
                    End If

                    ' Remarks get their own small subheading above the row, styled with SubText
                    ' like the visit date header rather than the blue section headings.
                    If Not IsDBNull(dtexom.Rows(i).Item("SPECIAL_COMMENTS")) Then
                        strFinal5.AppendLine("<tr><td colspan='3'><div class='SubText'>Remarks</div></td></tr>")
                        strFinal5.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Remarks</td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("SPECIAL_COMMENTS")), "", dtexom.Rows(i).Item("SPECIAL_COMMENTS")))) & "</td></tr>")
                    End If
                    ' The History & Findings heading is shown when any of its four columns has
                    ' data. The rows under it are each checked on their own.
                    If Not IsDBNull(dtexom.Rows(i).Item("LOCALEXAM")) Or Not IsDBNull(dtexom.Rows(i).Item("PLAN_TREATMENT")) Or Not IsDBNull(dtexom.Rows(i).Item("OTHER_REPORTS")) Or Not IsDBNull(dtexom.Rows(i).Item("US_FINDINGS")) Then
                        strFinal5.AppendLine("<tr><td colspan='3'><div style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>History & Findings</div></td></tr>")
                    End If
                    If Not IsDBNull(dtexom.Rows(i).Item("LOCALEXAM")) Then
                        strFinal5.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Local Exam</td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("LOCALEXAM")), "", dtexom.Rows(i).Item("LOCALEXAM")))) & "</td></tr>")
                    End If
                    If Not IsDBNull(dtexom.Rows(i).Item("PLAN_TREATMENT")) Then
                        ' PLAN_TREATMENT is displayed as Past Surgical History.
                        strFinal5.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Past Surgical History</td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("PLAN_TREATMENT")), "", dtexom.Rows(i).Item("PLAN_TREATMENT")))) & "</td></tr>")
                    End If
                    If Not IsDBNull(dtexom.Rows(i).Item("OTHER_REPORTS")) Then
                        strFinal5.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Previous Investigation Reports</td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("OTHER_REPORTS")), "", dtexom.Rows(i).Item("OTHER_REPORTS")))) & "</td></tr>")
                    End If
                    If Not IsDBNull(dtexom.Rows(i).Item("US_FINDINGS")) Then
                        strFinal5.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Ultrasound Findings</td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("US_FINDINGS")), "", dtexom.Rows(i).Item("US_FINDINGS")))) & "</td></tr>")
                    End If
                    ' Here the row checks are nested inside the group check. The output is the
                    ' same as the flat layout used for the obstetric rows, because a row can only
                    ' appear when its group condition is already true.
                    If Not IsDBNull(dtexom.Rows(i).Item("DM")) Or Not IsDBNull(dtexom.Rows(i).Item("HT")) Or Not IsDBNull(dtexom.Rows(i).Item("MALIGNANCY")) Or Not IsDBNull(dtexom.Rows(i).Item("FH_OTHERS")) Then
                        strFinal5.AppendLine("<tr><td colspan='3'><div style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>Family History</div></td></tr>")
                        If Not IsDBNull(dtexom.Rows(i).Item("DM")) Then
                            strFinal5.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Diabetes Mellitus</td><td>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("DM")), "", dtexom.Rows(i).Item("DM")))) & "</td></tr>")
                        End If
                        If Not IsDBNull(dtexom.Rows(i).Item("HT")) Then
                            strFinal5.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Hypertension</td><td>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("HT")), "", dtexom.Rows(i).Item("HT")))) & "</td></tr>")
                        End If
                        If Not IsDBNull(dtexom.Rows(i).Item("MALIGNANCY")) Then
                            strFinal5.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Malignancy</td><td>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("MALIGNANCY")), "", dtexom.Rows(i).Item("MALIGNANCY")))) & "</td></tr>")
                        End If
                        If Not IsDBNull(dtexom.Rows(i).Item("FH_OTHERS")) Then
                            strFinal5.AppendLine("<tr><td style='width:25%;vertical-align:top;'>Others</td><td>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("FH_OTHERS")), "", dtexom.Rows(i).Item("FH_OTHERS")))) & "</td></tr>")
                        End If

                    End If
                    ' The Social History heading covers blood disorder, blood group, Rh, smoking
                    ' and other notes. It appears if any one of these five columns is non-null.
                    If Not IsDBNull(dtexom.Rows(i).Item("BLOOD_DISORDER")) Or Not IsDBNull(dtexom.Rows(i).Item("BLOOD_GROUP")) Or Not IsDBNull(dtexom.Rows(i).Item("RH")) Or Not IsDBNull(dtexom.Rows(i).Item("SMOKING")) Or Not IsDBNull(dtexom.Rows(i).Item("SH_OTHERS")) Then
                        strFinal5.AppendLine("<tr><td colspan='3'><div style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>Social History</div></td></tr>")
                        If Not IsDBNull(dtexom.Rows(i).Item("BLOOD_DISORDER")) Then
                            strFinal5.AppendLine("<tr><td style='vertical-align:top;'>Blood Disorder</td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("BLOOD_DISORDER")), "", dtexom.Rows(i).Item("BLOOD_DISORDER")))) & "</td></tr>")
                        End If
                        ' Blood group and Rh are short values, so they use the fixed-width label
                        ' cell without the wrapping style used for free-text rows.
                        If Not IsDBNull(dtexom.Rows(i).Item("BLOOD_GROUP")) Then
                            strFinal5.AppendLine("<tr><td style='width:25%;'>Blood Group</td><td style='vertical-align:top;'>:</td><td>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("BLOOD_GROUP")), "", dtexom.Rows(i).Item("BLOOD_GROUP")))) & "</td></tr>")
                        End If
                        If Not IsDBNull(dtexom.Rows(i).Item("RH")) Then
                            strFinal5.AppendLine("<tr><td style='width:25%;'>Rh</td><td style='vertical-align:top;'>:</td><td>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("RH")), "", dtexom.Rows(i).Item("RH")))) & "</td></tr>")
                        End If

                        If Not IsDBNull(dtexom.Rows(i).Item("SMOKING")) Then
                            strFinal5.AppendLine("<tr><td style='vertical-align:top;'>Smoking</td><td style='vertical-align:top;'>:</td><td  style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("SMOKING")), "", dtexom.Rows(i).Item("SMOKING")))) & "</td></tr>")
                        End If
                        If Not IsDBNull(dtexom.Rows(i).Item("SH_OTHERS")) Then
                            strFinal5.AppendLine("<tr><td style='vertical-align:top;'>Others</td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & HttpUtility.HtmlEncode(Convert.ToString(IIf(IsDBNull(dtexom.Rows(i).Item("SH_OTHERS")), "", dtexom.Rows(i).Item("SH_OTHERS")))) & "</td></tr>")
                        End If

                    End If
                    ' This closes, in reverse order, the inner table, the DashContent div, the
                    ' dashboard div, the cell and the row opened for this visit. Adding a wrapper
                    ' above means adding a matching close here.
                    strFinal5.AppendLine("</table></div></div></td></tr>")
                Next
                ' This is reached only when at least one row exists, which matches the single open
                ' on the first pass.
                strFinal5.AppendLine("</table>")
            Else
                ' The no-data message is written here and the method returns at once, so the final
                ' write below never sends it a second time.
                strFinal5.AppendLine("<div id='divNoData'>There is no Gynecology Summary available.</div>")
                Response.Write(strFinal5.ToString())
                Return
            End If

            Response.Write(strFinal5.ToString())

        Catch ex As Exception
            Dim gen1 As New GenFunction
            ' The log entry records the method name found through reflection, the exception
            ' message and the raw request URL, and passes the exception object too.
            gen1.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            ' The caller receives this plain sentence instead of an HTML fragment, because nothing
            ' else from the build has been written at this point.
            Response.Write("Failed to load EMR_Gynecologysummary .")
        End Try

    End Sub

End Class
