' Builds one patient's infertility summary as an HTML fragment and writes it to the current
' response. The request's EntryFrom value picks the records: a date range, every record, or a
' single visit. Each record becomes a run of dashboard panels in a fixed order: obstetric history,
' pain and clot, clinical history, semen analysis, semen remarks and follicular study. Obstetric
' and semen rows come from separate queries keyed on that record's visit. All markup goes into one
' StringBuilder and is written once at the end. A failure is logged and replaced by a short
' message.
Imports System.Web
Imports System.Text
Imports System.Globalization
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "EMRDETAILS"

    ''' <summary>
    ''' Writes the summary for patient ptno, filtered by docode, straight to Response; nothing is
    ''' returned. VisitNo and opnkey pick the visit only in the default mode. In the DSEARCH and
    ''' VIEWALL modes they are overwritten with each row's own visit keys before the per-visit
    ''' queries run. Free text from the database goes through HttpUtility.HtmlEncode before it
    ''' enters the markup. Labels chosen in code, such as pain grades, infertility type and Yes/No,
    ''' are inserted as they are because they come from literals.
    ''' </summary>
    Private Sub EMR_InfertilitySummary(ByVal ptno As String, ByVal VisitNo As String, ByVal opnkey As String, ByVal docode As String)
        ' Supplies all three data sets used here: the main records, the obstetric rows and the
        ' semen rows.
        Dim objInfertilityBLL As New InfertilityBLL
        ' Holds one row per infertility record. Obst_Results and Semen_Results are refilled for
        ' every row of it inside the loop.
        Dim maindata As New DataTable
        Dim Obst_Results As New DataTable
        Dim Semen_Results As New DataTable
        Dim objPatientBLL As New PatientBLL
        Dim objGen As New GenFunction
        Dim objCriteria As New Criteria
        Dim objDoctorDto As New DoctorDto
        Dim objDoctorBLL As New DoctorBLL
        Dim objappoint As New AppointmentBLL
        Dim strDocName As String = ""
        Dim strpain As String
        Dim strclot As String
        Dim i As Integer
        Dim pain As String = ""
        Dim text As String
        Dim HSGText As String

        text = ""
        HSGText = ""
        ' Collects the whole fragment, so nothing reaches the client until the single write at the
        ' end or the no-data write.
        Dim strClinical As New StringBuilder
        strClinical.Append("")
        i = 1
        ' A Date set to Nothing holds Date.MinValue, so FromDate and ToDt keep that value if the
        ' conversion below does not fill them.
        Dim ToDate As Date = Nothing
        Dim FrmDate As Date = Nothing
        Dim FromDate As Date = Nothing
        Dim ToDt As Date = Nothing
        Try
            ' Request(...) searches query string, form, cookies and server variables. When
            ' EntryFrom is missing, VB compares Nothing as an empty string, so neither named mode
            ' matches and the single-visit branch runs.
            If Request("EntryFrom") = "DSEARCH" Then
                ' FromD and ToD are read as day/month/year text using the pattern "dd/MM/yyyy",
                ' and the results go into FromDate and ToDt.
                objGen.ConvertToDate(Request("FromD"), FromDate, "dd/MM/yyyy")
                objGen.ConvertToDate(Request("ToD"), ToDt, "dd/MM/yyyy")
                ' Date-range search: every record for the patient and doctor code between the two
                ' parsed dates.
                maindata = objInfertilityBLL.GetInfertilityDatabyDate(ptno, FromDate, ToDt, docode)
            ElseIf Request("EntryFrom") = "VIEWALL" Then
                ' VIEWALL passes Date.MinValue for both bounds, the same value an unset Date
                ' holds, instead of real dates.
                maindata = objInfertilityBLL.GetInfertilityDatabyDate(ptno, Date.MinValue, Date.MinValue, docode)
            Else
                ' Default mode: only the record for the given visit number and OPN key.
                maindata = objInfertilityBLL.GetInfertilityData(ptno, VisitNo, opnkey, docode)
            End If

            ' With no rows the Else branch writes a fixed message and leaves, so no table markup
            ' is produced.
            If maindata.Rows.Count > 0 Then
                For j = 0 To maindata.Rows.Count - 1
                    ' A fresh outer table starts for each record, so several records stack
                    ' vertically with a small top margin between them.
                    strClinical.AppendLine("<table style='width:100%;margin-top:2%;'>")
                    If Request("EntryFrom") = "DSEARCH" Or Request("EntryFrom") = "VIEWALL" Then
                        ' Only the multi-record modes show a date heading, because a single-visit
                        ' view needs no way to tell records apart. InvariantCulture keeps "/" as
                        ' the separator whatever the server culture is.
                        strClinical.AppendLine("<tr><td><div class='SubText'>" & IIf(IsDBNull(maindata.Rows(j).Item("VSD_DATE")), "", CDate(maindata.Rows(j).Item("VSD_DATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)) & "</div></td></tr>")
                        ' Overwriting the parameters here makes the semen and obstetric queries
                        ' below fetch data for this row's visit. In default mode the passed values
                        ' stay in use.
                        VisitNo = maindata.Rows(j).Item("VSC_SLNO")
                        opnkey = maindata.Rows(j).Item("OPN_KEY")

                    End If
                    ' Fetched here but rendered only after the clinical panels, in the semen block
                    ' further down.
                    Semen_Results = objInfertilityBLL.GetSemen_Data(ptno, VisitNo, opnkey, docode)

                    ' Wraps all of this record's panels; the matching close is the "</div>"
                    ' appended after the follicular block.
                    strClinical.AppendLine("<div style='margin-top:2%;'>") 'Obst.START

                    ' Obstetric history rows for the same patient, visit, OPN key and doctor code.
                    Obst_Results = objInfertilityBLL.GetObst_Data(ptno, VisitNo, opnkey, docode)

                    ' The whole Obst panel, heading included, is left out when the visit has no
                    ' obstetric rows.
                    If Obst_Results.Rows.Count > 0 Then
                        strClinical.AppendLine("<tr><td>")
                        strClinical.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                        strClinical.AppendLine("<h4>Obst H/O <img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                        strClinical.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")

                        ' Nine columns. The first header cell is blank because it sits above the
                        ' pregnancy serial column.
                        strClinical.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;margin-top:0px;border-spacing:0;'>")
                        strClinical.AppendLine("<tr>")
                        strClinical.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'></td>")
                        strClinical.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b> Spontaneous Conception</b></td>")
                        strClinical.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>Treated</b></td>")
                        strClinical.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>UPT</b></td>")
                        strClinical.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b> Scan</b></td>")
                        strClinical.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b> D & C</b></td>")
                        strClinical.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>Live Birth</b></td>")
                        strClinical.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b> Gender</b></td>")
                        strClinical.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b> Age</b></td>")
                        strClinical.AppendLine("</tr>")
                        ' One table row per obstetric record. Each cell is blank for a null value
                        ' and otherwise shows the HTML-encoded text.
                        For Each row1 As DataRow In Obst_Results.Rows
                            strClinical.AppendLine("<tr style='height:25px;'>")
                            ' The serial is shown with a "P" prefix, so a stored 2 appears as
                            ' "P2".
                            strClinical.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & IIf(IsDBNull(row1("OBST_SLNO")), "", "P" & HttpUtility.HtmlEncode(row1("OBST_SLNO").ToString())) & " </td>")
                            strClinical.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & IIf(IsDBNull(row1("OBST_SPONTANIOUS")), "", HttpUtility.HtmlEncode(row1("OBST_SPONTANIOUS").ToString())) & " </td>")
                            strClinical.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & IIf(IsDBNull(row1("OBST_TREATED")), "", HttpUtility.HtmlEncode(row1("OBST_TREATED").ToString())) & " </td>")
                            strClinical.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & IIf(IsDBNull(row1("OBST_UPT")), "", HttpUtility.HtmlEncode(row1("OBST_UPT").ToString())) & " </td>")
                            strClinical.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & IIf(IsDBNull(row1("OBST_SCAN")), "", HttpUtility.HtmlEncode(row1("OBST_SCAN").ToString())) & " </td>")
                            strClinical.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & IIf(IsDBNull(row1("OBST_DC")), "", HttpUtility.HtmlEncode(row1("OBST_DC").ToString())) & " </td>")
                            strClinical.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & IIf(IsDBNull(row1("OBST_LBIRTH")), "", HttpUtility.HtmlEncode(row1("OBST_LBIRTH").ToString())) & " </td>")
                            strClinical.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & IIf(IsDBNull(row1("OBST_SEX")), "", HttpUtility.HtmlEncode(row1("OBST_SEX").ToString())) & " </td>")
                            strClinical.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & IIf(IsDBNull(row1("OBST_AGE")), "", HttpUtility.HtmlEncode(row1("OBST_AGE").ToString())) & " </td>")
                            strClinical.AppendLine("</tr>")

                        Next
                        ' Closes the table, the content div, the dashboard div and the cell and
                        ' row opened for the Obst panel.
                        strClinical.AppendLine("</table></div></div></td></tr>")
                    End If
                    'Obst.END


                    If Not IsDBNull(maindata.Rows(j).Item("IN_PAIN")) Then
                        ' Turns the stored pain code into display text: L gives "+", N "++", H
                        ' "+++", S "Spasmodic" and C "Congestive".
                        If maindata.Rows(j).Item("IN_PAIN").ToString = "L" Then
                            strpain = "+"
                        ElseIf maindata.Rows(j).Item("IN_PAIN").ToString = "N" Then
                            strpain = "++"
                        ElseIf maindata.Rows(j).Item("IN_PAIN").ToString = "H" Then
                            strpain = "+++"
                        ElseIf maindata.Rows(j).Item("IN_PAIN").ToString = "S" Then
                            strpain = "Spasmodic"
                        ElseIf maindata.Rows(j).Item("IN_PAIN").ToString = "C" Then
                            strpain = "Congestive"
                        End If
                        ' This opens a dashboard div and its content div. They are closed by the
                        ' clot branch below (which opens them itself when pain is null), not here,
                        ' so the pain and clot blocks must be changed together.
                        strClinical.AppendLine("<tr><td><div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                        strClinical.AppendLine("<h4><img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                        strClinical.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                        ' strpain comes only from the literals above, so it is appended without
                        ' encoding.
                        strClinical.AppendLine("<div class='PrintSubTitle'>Pain</div>" & strpain & "")

                    End If

                    If Not IsDBNull(maindata.Rows(j).Item("IN_CLOT")) Then
                        ' Clot codes map on a different scale from pain: L gives "--", N "+", H
                        ' "++" and S "+++". The same letter can therefore show differently, for
                        ' example N is "++" for pain but "+" for clot.
                        If maindata.Rows(j).Item("IN_CLOT").ToString = "L" Then
                            strclot = "--"
                        ElseIf maindata.Rows(j).Item("IN_CLOT").ToString = "N" Then
                            strclot = "+"
                        ElseIf maindata.Rows(j).Item("IN_CLOT").ToString = "H" Then
                            strclot = "++"
                        ElseIf maindata.Rows(j).Item("IN_CLOT").ToString = "S" Then
                            strclot = "+++"
                        End If
                        ' Opens the panel only when the pain block did not, so the clot line lands
                        ' inside one panel either way.
                        If IsDBNull(maindata.Rows(j).Item("IN_PAIN")) Then
                            strClinical.AppendLine("<tr><td><div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                            strClinical.AppendLine("<h4><img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                            strClinical.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                        End If
                        ' The leading break separates the clot line from the pain line when both
                        ' are in the same panel.
                        strClinical.AppendLine("<br/><div class='PrintSubTitle'>Clot</div>" & strclot & "")
                        ' Closes the panel whether the pain block or the clot branch opened it.
                        strClinical.AppendLine("</div></div></td></tr>")
                    ElseIf Not IsDBNull(maindata.Rows(j).Item("IN_PAIN")) Then
                        strClinical.AppendLine("</div></div></td></tr>")
                    End If

                    ' The clinical panel appears when any of the six key columns has a value. Each
                    ' sub-section below has its own null check, and the panel is closed once after
                    ' the Baseline Scan section.
                    If Not IsDBNull(maindata.Rows(j).Item("INFERTILITY")) Or Not IsDBNull(maindata.Rows(j).Item("IN_LAP_DATE")) Or Not IsDBNull(maindata.Rows(j).Item("IN_HYS_CAVITY")) Or Not IsDBNull(maindata.Rows(j).Item("IN_GALACTORHEA")) Or Not IsDBNull(maindata.Rows(j).Item("IN_HIRSUITISM")) _
                        Or Not IsDBNull(maindata.Rows(j).Item("IN_BAS_SCAN")) Then
                        strClinical.AppendLine("<tr><td>")
                        strClinical.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                        strClinical.AppendLine("<h4><img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                        strClinical.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                        strClinical.AppendLine("<table class='TableData  TableDataHover' style='width:100%;margin-top:10px;'>")


                        ' Married-for, trying-for, LMP and medical history all sit inside this
                        ' check. They are shown only when the infertility type is recorded, even
                        ' if those columns hold values.
                        If Not IsDBNull(maindata.Rows(j).Item("INFERTILITY")) Then
                            If Not IsDBNull(maindata.Rows(j).Item("INFERTILITY")) Then
                                Dim InferType As String = ""
                                ' "P" displays as Primary; any other non-null value displays as
                                ' Secondary.
                                If maindata.Rows(j).Item("INFERTILITY") = "P" Then
                                    InferType = "Primary"
                                Else
                                    InferType = "Secondary"
                                End If
                                strClinical.AppendLine("<tr><td style='vertical-align:top;'>Infertility</td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & InferType & "</td></tr>")
                            End If


                            ' The row appears if either the years or the months part is present.
                            If Not IsDBNull(maindata.Rows(j).Item("IN_MYEAR")) Or Not IsDBNull(maindata.Rows(j).Item("IN_MMONTH")) Then
                                ' Each part is added only when present. Years 3 with a null month
                                ' gives "3 Years ", and years 3 with month 6 gives "3 Years 6
                                ' Months".
                                strClinical.AppendLine("<tr><td style='width:25%;'>Married for </td><td>:</td><td>" & IIf(IsDBNull(maindata.Rows(j).Item("IN_MYEAR")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_MYEAR").ToString()) & " Years ") & IIf(IsDBNull(maindata.Rows(j).Item("IN_MMONTH")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_MMONTH").ToString()) & " Months") & "</td></tr>")
                            End If

                            If Not IsDBNull(maindata.Rows(j).Item("IN_TYEAR")) Or Not IsDBNull(maindata.Rows(j).Item("IN_TMONTH")) Then
                                ' Same years and months pattern as the married-for row, using the
                                ' trying columns.
                                strClinical.AppendLine("<tr><td>Trying for </td><td>:</td><td>" & IIf(IsDBNull(maindata.Rows(j).Item("IN_TYEAR")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_TYEAR").ToString()) & " Years ") & IIf(IsDBNull(maindata.Rows(j).Item("IN_TMONTH")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_TMONTH").ToString()) & " Months") & "</td></tr>")
                            End If

                            If Not IsDBNull(maindata.Rows(j).Item("IN_LMPDATE")) Then
                                ' IIf evaluates both arms, so the outer null check is what keeps
                                ' CDate from receiving a null here.
                                strClinical.AppendLine("<tr><td>L M P </td><td>:</td><td>" & IIf(IsDBNull(maindata.Rows(j).Item("IN_LMPDATE")), "", CDate(maindata.Rows(j).Item("IN_LMPDATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)) & "</td></tr>")
                            End If

                            ' ToString on a database null gives an empty string, so a null flag
                            ' counts as not "Y". The heading appears when at least one of the five
                            ' flags is "Y".
                            If maindata.Rows(j).Item("IN_PRESS").ToString = "Y" Or maindata.Rows(j).Item("IN_DM").ToString = "Y" Or maindata.Rows(j).Item("IN_DB").ToString = "Y" Or maindata.Rows(j).Item("IN_THYROID").ToString = "Y" Or maindata.Rows(j).Item("IN_ILLNESS").ToString = "Y" Then
                                strClinical.AppendLine("<tr><td colspan='3'><div class='PrintSubTitle'>Medical History</div></td></tr>")

                            End If

                            ' Because of this guard the inner IIf can only produce "Yes". The
                            ' optional detail follows after " - ", HTML-encoded.
                            If maindata.Rows(j).Item("IN_PRESS").ToString = "Y" Then
                                strClinical.AppendLine("<tr><td>Pressure</td><td>:</td><td>" & IIf(maindata.Rows(j).Item("IN_PRESS").ToString = "Y", "Yes", "No") & IIf(IsDBNull(maindata.Rows(j).Item("IN_PRESSDATA")), "", " - " & HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_PRESSDATA").ToString())) & "</td></tr>")
                            End If

                            ' Same pattern as Pressure: "Yes" plus the encoded DM detail when one
                            ' is stored.
                            If maindata.Rows(j).Item("IN_DM").ToString = "Y" Then
                                strClinical.AppendLine("<tr><td>DM</td><td>:</td><td>" & IIf(maindata.Rows(j).Item("IN_DM").ToString = "Y", "Yes", "No") & IIf(IsDBNull(maindata.Rows(j).Item("IN_DMDATA")), "", " - " & HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_DMDATA").ToString())) & "</td></tr>")
                            End If

                            ' The row is labelled "T B" but is driven by the IN_DB flag and
                            ' IN_DBDATA detail columns.
                            If maindata.Rows(j).Item("IN_DB").ToString = "Y" Then
                                strClinical.AppendLine("<tr><td>T B</td><td>:</td><td>" & IIf(maindata.Rows(j).Item("IN_DB").ToString = "Y", "Yes", "No") & IIf(IsDBNull(maindata.Rows(j).Item("IN_DBDATA")), "", " - " & HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_DBDATA").ToString())) & "</td></tr>")
                            End If

                            ' Same pattern for the thyroid flag and its detail text.
                            If maindata.Rows(j).Item("IN_THYROID").ToString = "Y" Then
                                strClinical.AppendLine("<tr><td>Thyroid</td><td>:</td><td>" & IIf(maindata.Rows(j).Item("IN_THYROID").ToString = "Y", "Yes", "No") & IIf(IsDBNull(maindata.Rows(j).Item("IN_THYROIDDATA")), "", " - " & HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_THYROIDDATA").ToString())) & "</td></tr>")
                            End If

                            ' This flag compares the raw value instead of its ToString, so null is
                            ' checked first. The row appears only for exactly "Y".
                            If Not IsDBNull(maindata.Rows(j).Item("IN_ILLNESS")) Then
                                If maindata.Rows(j).Item("IN_ILLNESS") = "Y" Then
                                    strClinical.AppendLine("<tr><td style='vertical-align:top;'>Other medical Illness</td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & IIf(maindata.Rows(j).Item("IN_ILLNESS").ToString = "Y", "Yes", "No") & IIf(IsDBNull(maindata.Rows(j).Item("IN_ILLNESSDATA")), "", " - " & HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_ILLNESSDATA").ToString())) & "</td></tr>")
                                End If
                            End If

                        End If


                        ' The laparoscopy sub-section is keyed on its date. Uterus, ovaries, tubes
                        ' and the other findings appear only when that date is recorded.
                        If Not IsDBNull(maindata.Rows(j).Item("IN_LAP_DATE")) Then
                            strClinical.AppendLine("<tr><td colspan='3'><div class='PrintSubTitle'>Laparoscopy</div></td></tr>")
                            ' The CDate call is reached only with a non-null date because of the
                            ' enclosing check.
                            strClinical.AppendLine("<tr><td>Date</td><td>:</td><td>" & IIf(IsDBNull(maindata.Rows(j).Item("IN_LAP_DATE")), "", CDate(maindata.Rows(j).Item("IN_LAP_DATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)) & "</td></tr>")

                            If Not IsDBNull(maindata.Rows(j).Item("IN_LAP_UTRUS")) Then
                                ' Shows the finding followed by " - " and the detail, with the
                                ' detail part left out when null.
                                strClinical.AppendLine("<tr><td>Uterus</td><td>:</td><td>" & IIf(IsDBNull(maindata.Rows(j).Item("IN_LAP_UTRUS")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_LAP_UTRUS").ToString())) & IIf(IsDBNull(maindata.Rows(j).Item("IN_LAP_UTRUSDATA")), "", " - " & HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_LAP_UTRUSDATA").ToString())) & "</td></tr>")
                            End If

                            If Not IsDBNull(maindata.Rows(j).Item("IN_LAP_ROVARY")) Then
                                strClinical.AppendLine("<tr><td>Right Overy</td><td>:</td><td>" & IIf(IsDBNull(maindata.Rows(j).Item("IN_LAP_ROVARY")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_LAP_ROVARY").ToString())) & IIf(IsDBNull(maindata.Rows(j).Item("IN_LAP_ROVARYDATA")), "", " - " & HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_LAP_ROVARYDATA").ToString())) & "</td></tr>")
                            End If

                            If Not IsDBNull(maindata.Rows(j).Item("IN_LAP_LOVARY")) Then
                                strClinical.AppendLine("<tr><td>Left Overy</td><td>:</td><td>" & IIf(IsDBNull(maindata.Rows(j).Item("IN_LAP_LOVARY")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_LAP_LOVARY").ToString())) & IIf(IsDBNull(maindata.Rows(j).Item("IN_LAP_LOVARYDATA")), "", " - " & HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_LAP_LOVARYDATA").ToString())) & "</td></tr>")
                            End If

                            If Not IsDBNull(maindata.Rows(j).Item("IN_LAP_CYSTECTOMY")) Then
                                strClinical.AppendLine("<tr><td>Cystectomy</td><td>:</td><td>" & IIf(IsDBNull(maindata.Rows(j).Item("IN_LAP_CYSTECTOMY")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_LAP_CYSTECTOMY").ToString())) & "</td></tr>")
                            End If
                            If Not IsDBNull(maindata.Rows(j).Item("IN_LAP_LOD")) Then
                                ' Only "Y" shows Yes; any other non-null value shows No.
                                strClinical.AppendLine("<tr><td>L O D</td><td>:</td><td>" & IIf(maindata.Rows(j).Item("IN_LAP_LOD").ToString = "Y", "Yes", "No") & "</td></tr>")
                            End If

                            If Not IsDBNull(maindata.Rows(j).Item("IN_LAP_RTUBE")) Then
                                strClinical.AppendLine("<tr><td>Right Tube </td><td>:</td><td>" & IIf(IsDBNull(maindata.Rows(j).Item("IN_LAP_RTUBE")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_LAP_RTUBE").ToString())) & "</td></tr>")
                            End If

                            If Not IsDBNull(maindata.Rows(j).Item("IN_LAP_LTUBE")) Then
                                strClinical.AppendLine("<tr><td>Left Tube </td><td>:</td><td>" & IIf(IsDBNull(maindata.Rows(j).Item("IN_LAP_LTUBE")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_LAP_LTUBE").ToString())) & "</td></tr>")
                            End If

                            If Not IsDBNull(maindata.Rows(j).Item("IN_LAP_ADHESION")) Then
                                strClinical.AppendLine("<tr><td>Adhesion</td><td>:</td><td>" & IIf(IsDBNull(maindata.Rows(j).Item("IN_LAP_ADHESION")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_LAP_ADHESION").ToString())) & "</td></tr>")
                            End If

                            If Not IsDBNull(maindata.Rows(j).Item("IN_LAP_ENDOMETRIOSIS")) Then
                                strClinical.AppendLine("<tr><td>Endometriosis</td><td>:</td><td>" & IIf(IsDBNull(maindata.Rows(j).Item("IN_LAP_ENDOMETRIOSIS")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_LAP_ENDOMETRIOSIS").ToString())) & "</td></tr>")
                            End If

                            ' Free-text rows use top alignment and word wrapping so long notes
                            ' stay inside the value column.
                            If Not IsDBNull(maindata.Rows(j).Item("IFC_SURLSOTHER")) Then
                                strClinical.AppendLine("<tr><td style='vertical-align:top;'>Other</td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & IIf(IsDBNull(maindata.Rows(j).Item("IFC_SURLSOTHER")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IFC_SURLSOTHER").ToString())) & "</td></tr>")
                            End If
                        End If


                        ' The " - " separator is added unconditionally. A cavity value with no
                        ' detail renders as that value followed by a trailing dash.
                        If Not IsDBNull(maindata.Rows(j).Item("IN_HYS_CAVITY")) Then
                            strClinical.AppendLine("<tr><td colspan='3'><div class='PrintSubTitle'>Hysteroscopy</div></td></tr>")
                            strClinical.AppendLine("<tr><td colspan='3'>" & IIf(IsDBNull(maindata.Rows(j).Item("IN_HYS_CAVITY")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_HYS_CAVITY").ToString())) & " - " & IIf(IsDBNull(maindata.Rows(j).Item("IN_HYS_CAVITYDATA")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_HYS_CAVITYDATA").ToString())) & "</td></tr>")
                        End If

                        ' Galactorrhea and hirsutism are single free-text values shown across all
                        ' three columns without a label cell.
                        If Not IsDBNull(maindata.Rows(j).Item("IN_GALACTORHEA")) Then
                            strClinical.AppendLine("<tr><td colspan='3'><div class='PrintSubTitle'>Galactorrhea</div></td></tr>")
                            strClinical.AppendLine("<tr><td colspan='3'>" & IIf(IsDBNull(maindata.Rows(j).Item("IN_GALACTORHEA")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_GALACTORHEA").ToString())) & "</td></tr>")
                        End If

                        If Not IsDBNull(maindata.Rows(j).Item("IN_HIRSUITISM")) Then
                            strClinical.AppendLine("<tr><td colspan='3'><div class='PrintSubTitle'>Hirsutism</div></td></tr>")
                            strClinical.AppendLine("<tr><td colspan='3'>" & IIf(IsDBNull(maindata.Rows(j).Item("IN_HIRSUITISM")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_HIRSUITISM").ToString())) & "</td></tr>")
                        End If

                        ' Baseline scan rows are nested under the scan value. Ovary and uterus
                        ' findings are not shown unless IN_BAS_SCAN is present.
                        If Not IsDBNull(maindata.Rows(j).Item("IN_BAS_SCAN")) Then
                            strClinical.AppendLine("<tr><td colspan='3'><div class='PrintSubTitle'>Baseline Scan</div></td></tr>")

                            If Not IsDBNull(maindata.Rows(j).Item("IN_BAS_SCAN")) Then
                                strClinical.AppendLine("<tr><td>Base Line </td><td>:</td><td>" & IIf(IsDBNull(maindata.Rows(j).Item("IN_BAS_SCAN")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_BAS_SCAN").ToString())) & "</td></tr>")
                            End If

                            If Not IsDBNull(maindata.Rows(j).Item("IN_BAS_UTRUS")) Then
                                ' The uterus detail is read from the column named
                                ' IN_BAS_UTRYSDATA.
                                strClinical.AppendLine("<tr><td>Uterus</td><td>:</td><td>" & IIf(IsDBNull(maindata.Rows(j).Item("IN_BAS_UTRUS")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_BAS_UTRUS").ToString())) & IIf(IsDBNull(maindata.Rows(j).Item("IN_BAS_UTRYSDATA")), "", " - " & HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_BAS_UTRYSDATA").ToString())) & "</td></tr>")
                            End If

                            If Not IsDBNull(maindata.Rows(j).Item("IN_BAS_ROVARY")) Then
                                strClinical.AppendLine("<tr><td>Right Overy</td><td>:</td><td>" & IIf(IsDBNull(maindata.Rows(j).Item("IN_BAS_ROVARY")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_BAS_ROVARY").ToString())) & IIf(IsDBNull(maindata.Rows(j).Item("IN_BAS_ROVARYDATA")), "", " - " & HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_BAS_ROVARYDATA").ToString())) & "</td></tr>")
                            End If

                            If Not IsDBNull(maindata.Rows(j).Item("IN_BAS_LOVARY")) Then
                                strClinical.AppendLine("<tr><td>Left Overy</td><td>:</td><td>" & IIf(IsDBNull(maindata.Rows(j).Item("IN_BAS_LOVARY")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_BAS_LOVARY").ToString())) & IIf(IsDBNull(maindata.Rows(j).Item("IN_BAS_LOVARYDATA")), "", " - " & HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_BAS_LOVARYDATA").ToString())) & "</td></tr>")
                            End If

                            If Not IsDBNull(maindata.Rows(j).Item("IFC_SURBSOTHER")) Then
                                strClinical.AppendLine("<tr><td style='vertical-align:top;'>Others</td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & IIf(IsDBNull(maindata.Rows(j).Item("IFC_SURBSOTHER")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IFC_SURBSOTHER").ToString())) & "</td></tr>")
                            End If
                        End If

                        ' Closes the clinical table and the panel opened at the start of this
                        ' block.
                        strClinical.AppendLine("</table></div></div></td></tr>")

                    End If

                    ' The semen panel renders only when the per-visit semen query returned rows.
                    If Semen_Results.Rows.Count > 0 Then
                        strClinical.AppendLine("<tr><td>")
                        strClinical.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                        strClinical.AppendLine("<h4>Semen Analysis<img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                        strClinical.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")

                        ' Twelve columns, matching the twelve cells written for each semen row
                        ' below.
                        strClinical.AppendLine("<table class='TableData FS11 TableDataHover' style='width:100%;margin-top:0px;border-spacing:0;'>")
                        strClinical.AppendLine("<tr>")
                        strClinical.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>Sl#</b></td>")
                        strClinical.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>Date</b></td>")
                        strClinical.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>Volume</b></td>")
                        strClinical.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>Viscosity</b></td>")
                        strClinical.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b> Total sperm count</b></td>")
                        strClinical.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>Active Motile</b></td>")
                        strClinical.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>Sluggish Motile</b></td>")
                        strClinical.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>Dead</b></td>")
                        strClinical.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>PUS</b></td>")
                        strClinical.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>RBC</b></td>")
                        strClinical.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>Normal</b></td>")
                        strClinical.AppendLine("<td class='TableHead' style='font-size: larger;border-bottom-color:rgb(177, 168, 168);'><b>Abnormal</b></td>")
                        strClinical.AppendLine("</tr>")
                        ' One table row per semen analysis. Text cells are encoded, and null
                        ' values give blank cells.
                        For Each row1 As DataRow In Semen_Results.Rows
                            strClinical.AppendLine("<tr style='height:25px;'>")
                            strClinical.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & IIf(IsDBNull(row1("ISN_SLNO")), "", HttpUtility.HtmlEncode(row1("ISN_SLNO").ToString())) & " </td>")
                            ' If() short-circuits, unlike IIf, so CDate runs only on a non-null
                            ' date. The date is formatted day/month/year with invariant
                            ' separators.
                            strClinical.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & If(IsDBNull(row1("ISD_DATE")), "", CDate(row1("ISD_DATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)) & " </td>")
                            strClinical.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & IIf(IsDBNull(row1("ISC_VOLUME")), "", HttpUtility.HtmlEncode(row1("ISC_VOLUME").ToString())) & " </td>")
                            strClinical.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & IIf(IsDBNull(row1("ISC_VISCOSITY")), "", HttpUtility.HtmlEncode(row1("ISC_VISCOSITY").ToString())) & " </td>")
                            strClinical.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & IIf(IsDBNull(row1("ISC_TOTSPERMCNT")), "", HttpUtility.HtmlEncode(row1("ISC_TOTSPERMCNT").ToString())) & " </td>")
                            strClinical.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & IIf(IsDBNull(row1("ISN_ACTIVEMOT")), "", HttpUtility.HtmlEncode(row1("ISN_ACTIVEMOT").ToString())) & " </td>")
                            strClinical.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & IIf(IsDBNull(row1("ISN_SLUGGMOT")), "", HttpUtility.HtmlEncode(row1("ISN_SLUGGMOT").ToString())) & " </td>")
                            strClinical.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & IIf(IsDBNull(row1("ISN_DEAD")), "", HttpUtility.HtmlEncode(row1("ISN_DEAD").ToString())) & " </td>")
                            strClinical.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & IIf(IsDBNull(row1("ISC_PUS")), "", HttpUtility.HtmlEncode(row1("ISC_PUS").ToString())) & " </td>")
                            strClinical.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & IIf(IsDBNull(row1("ISC_RBC")), "", HttpUtility.HtmlEncode(row1("ISC_RBC").ToString())) & " </td>")
                            ' Normal and Abnormal go through Val rather than HtmlEncode, so only a
                            ' number reaches the markup. Val keeps a leading number and stops at
                            ' the first non-numeric character, so "45%" shows 45. Text with no
                            ' leading digits, or an empty value, shows 0; a null value shows blank.
                            strClinical.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & IIf(IsDBNull(row1("ISN_NORMAL")), "", Val(row1("ISN_NORMAL").ToString)) & " </td>")

                            strClinical.AppendLine("<td class='TableData' style='font-weight: bold; color :#311515;text-align:justify; white-space:pre-wrap;vertical-align: middle;border-bottom-color:white;width:300px;word-wrap:break-word;max-width:80%;white-space:normal;'>" & IIf(IsDBNull(row1("ISN_ABNORMAL")), "", Val(row1("ISN_ABNORMAL").ToString)) & " </td>")
                            strClinical.AppendLine("</tr>")

                        Next
                        strClinical.AppendLine("</table></div></div></td></tr>")

                    End If
                    ' The remarks and morphology panel opens when either value is present. Each
                    ' value then adds its own line inside it.
                    If Not IsDBNull(maindata.Rows(j).Item("IN_SEMREMARKS")) Or Not IsDBNull(maindata.Rows(j).Item("IN_MORPHOLOGY")) Then
                        strClinical.AppendLine("<tr><td>")
                        strClinical.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                        strClinical.AppendLine("<h4><img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                        strClinical.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")

                        If Not IsDBNull(maindata.Rows(j).Item("IN_SEMREMARKS")) Then
                            ' The remarks text is HTML-encoded and follows its sub-title directly,
                            ' without a table.
                            strClinical.AppendLine("<div class='PrintSubTitle'>Remarks</div>" & IIf(IsDBNull(maindata.Rows(j).Item("IN_SEMREMARKS")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_SEMREMARKS").ToString())) & "")

                        End If
                        If Not IsDBNull(maindata.Rows(j).Item("IN_MORPHOLOGY")) Then
                            ' The morphology value is followed by " - " and its detail when the
                            ' detail column is not null.
                            strClinical.AppendLine("<div class='PrintSubTitle'>Morphology</div>" & IIf(IsDBNull(maindata.Rows(j).Item("IN_MORPHOLOGY")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_MORPHOLOGY").ToString())) & IIf(IsDBNull(maindata.Rows(j).Item("IN_MORPHOLOGYDATA")), "", " - " & HttpUtility.HtmlEncode(maindata.Rows(j).Item("IN_MORPHOLOGYDATA").ToString())) & "")
                        End If
                        ' Closes the panel opened for remarks and morphology.
                        strClinical.AppendLine("</div></div></td></tr>")
                    End If


                    ' The follicular study panel is keyed on its date. Day, endometrium, ovaries,
                    ' plan and remarks are shown only when the date exists.
                    If Not IsDBNull(maindata.Rows(j).Item("IFD_FSDATE")) Then
                        strClinical.AppendLine("<tr><td>")
                        strClinical.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                        strClinical.AppendLine("<h4><img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                        strClinical.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")

                        strClinical.AppendLine("<div class='PrintSubTitle'>Follicular Study</div>")
                        strClinical.AppendLine("<table class='TableData  TableDataHover' style='width:100%;'>")
                        ' The date is non-null here because of the enclosing check, so CDate
                        ' receives a real value.
                        strClinical.AppendLine("<tr><td style='width:25%;'>Date</td><td>:</td><td>" & IIf(IsDBNull(maindata.Rows(j).Item("IFD_FSDATE")), "", CDate(maindata.Rows(j).Item("IFD_FSDATE")).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)) & "</td></tr>")

                        If Not IsDBNull(maindata.Rows(j).Item("IFN_FSDAY")) Then
                            strClinical.AppendLine("<tr><td>Day</td><td>:</td><td>" & IIf(IsDBNull(maindata.Rows(j).Item("IFN_FSDAY")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IFN_FSDAY").ToString())) & "</td></tr>")
                        End If

                        If Not IsDBNull(maindata.Rows(j).Item("IFN_FSENDOM")) Then
                            ' The endometrium value and its unit are joined with a single space. A
                            ' null unit leaves just the value and a trailing space.
                            strClinical.AppendLine("<tr><td>Endometrium</td><td>:</td><td>" & IIf(IsDBNull(maindata.Rows(j).Item("IFN_FSENDOM")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IFN_FSENDOM").ToString())) & " " & IIf(IsDBNull(maindata.Rows(j).Item("IFC_FSUNIT")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IFC_FSUNIT").ToString())) & "</td></tr>")
                        End If

                        If Not IsDBNull(maindata.Rows(j).Item("IFC_FSROV")) Then
                            ' Right and left ovary, plan and remarks are free text, so they use
                            ' the top-aligned, wrapping cell style.
                            strClinical.AppendLine("<tr><td style='vertical-align:top;'>Right Overy</td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & IIf(IsDBNull(maindata.Rows(j).Item("IFC_FSROV")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IFC_FSROV").ToString())) & "</td></tr>")
                        End If
                        If Not IsDBNull(maindata.Rows(j).Item("IFC_FSLOV")) Then
                            strClinical.AppendLine("<tr><td style='vertical-align:top;'>Left Overy</td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & IIf(IsDBNull(maindata.Rows(j).Item("IFC_FSLOV")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IFC_FSLOV").ToString())) & "</td></tr>")
                        End If
                        If Not IsDBNull(maindata.Rows(j).Item("IFC_FSPOM")) Then
                            strClinical.AppendLine("<tr><td style='vertical-align:top;'>Plan of management</td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & IIf(IsDBNull(maindata.Rows(j).Item("IFC_FSPOM")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IFC_FSPOM").ToString())) & "</td></tr>")
                        End If
                        If Not IsDBNull(maindata.Rows(j).Item("IFC_FSREMARKS")) Then
                            strClinical.AppendLine("<tr><td style='vertical-align:top;'>Remarks</td><td style='vertical-align:top;'>:</td><td style='word-wrap:break-word;max-width:80%;white-space:normal;vertical-align:top;'>" & IIf(IsDBNull(maindata.Rows(j).Item("IFC_FSREMARKS")), "", HttpUtility.HtmlEncode(maindata.Rows(j).Item("IFC_FSREMARKS").ToString())) & "</td></tr>")
                        End If
                        ' Closes the follicular table and its content and dashboard divs.
                        strClinical.AppendLine("</table></div></div>")

                    End If
                    ' Closes the wrapper div opened before the Obst panel, after all of this
                    ' record's panels.
                    strClinical.AppendLine("</div>")

                    strClinical.AppendLine("</td></tr>")

                Next
                ' Appended once after the last record has been rendered.
                strClinical.AppendLine("</table>")

            Else
                ' With no records only this message is sent. The Exit Sub stops the later write
                ' from running on the empty builder.
                strClinical.AppendLine("<div id='divNoData'>There is no Infertility Summary available.</div>")
                Response.Write(strClinical.ToString())
                Exit Sub

            End If
            ' The whole fragment goes out in one write, so an exception while building it sends no
            ' partial markup.
            Response.Write(strClinical.ToString())
        Catch ex As Exception
            Dim objGenFunction As New GenFunction
            ' Logs the method name, the exception message and the raw request URL along with the
            ' exception object.
            objGenFunction.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
            ' The client receives only this fixed text on failure; anything already built in
            ' strClinical is discarded.
            Response.Write("Failed to load EMR_Infertilitysummary .")
            Exit Sub
        End Try
    End Sub

#End Region

End Class
