Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web
Imports System.Web.UI
Imports System.Web.SessionState
Imports Cylaza.Mediware.CAS.Domain
Imports System.Text

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Patient Antenatal Summary Tab "

    ''' <summary>
    ''' Builds the antenatal summary tab for one patient as an HTML fragment and writes it to the
    ''' response. It fetches three data sets through AntenatalBLL: previous pregnancies, antenatal
    ''' course visits and the antenatal notes record. It renders each as its own dashboard panel,
    ''' stacked in that order inside one outer table, and skips any panel whose data is empty. The
    ''' request's Type parameter, when it equals HIDECOLUMNS, drops five columns from the visit
    ''' grid. All markup accumulates in a StringBuilder and is written once at the end, and an
    ''' exception is logged rather than rethrown.
    ''' </summary>
    Private Sub LoadAntenatalSummary(PatientNo As String, OPNKey As Integer, Optional DoCode As String = "")
        ' Business-layer object that supplies all three data sets. The same instance serves the
        ' pregnancy, course and notes queries below.
        Dim objAntenatal As New AntenatalBLL
        ' objGenFun formats the notes dates and writes the error log in the Catch block.
        ' dtPreviousPregnancies first holds the previous-pregnancy rows and is later reassigned to
        ' hold the antenatal course rows.
        Dim objGenFun As New GenFunction, dtPreviousPregnancies As New DataTable
        Dim StrBuild As New StringBuilder, objGenF As New GenFunction
        ' Holds the notes record from the moment it is loaded until the notes panel is rendered at
        ' the end, because the shared pregnancy variable is reassigned to the course result in
        ' between.
        Dim dtAntenatalNotes As New DataTable
        StrBuild.Append("")
        ' A single Try covers every query and every cell conversion. Any failure along the way,
        ' such as a CDate on an unexpected value, ends in the log call in the Catch block.
        Try
            ' The previous-pregnancy query is keyed by OPNKey and PatientNo. It is called in its
            ' SUMMARY mode with Date.MinValue for both date arguments, and its rows become the
            ' first panel.
            dtPreviousPregnancies = objAntenatal.LoadPrevPregnancyDetails(OPNKey, PatientNo, "SUMMARY", Date.MinValue, Date.MinValue)
            ' Outer wrapper table. Each panel below adds exactly one row with one cell to it, so
            ' the panels stack vertically. The table is opened here unconditionally and closed
            ' just before the write, so it exists even when no panel is emitted.
            StrBuild.AppendLine("<table class='W100 LGShadow LGBorder' style='width:100%;'>")
            ' A Nothing result and a table with zero rows both skip the whole panel, heading
            ' included, so a patient without prior pregnancies gets no empty grid.
            If dtPreviousPregnancies IsNot Nothing Then
                If dtPreviousPregnancies.Rows.Count > 0 Then
                    StrBuild.AppendLine("<tr>")
                    StrBuild.AppendLine("<td>")
                    ' Every panel uses the same chrome: a TSDashBoard div, an h4 title with a
                    ' maximize icon carrying the DocMaximize class, and a DashContent div that
                    ' wraps the data table. The course and notes panels repeat this structure, so
                    ' a change to the panel look has to be made in each of the three.
                    StrBuild.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                    StrBuild.AppendLine("<h4>Previous Pregnancies <img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                    StrBuild.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                    StrBuild.AppendLine("<table class='TableData  TableDataHover' style='width:100%;'>")
                    ' Header row with ten columns. Each data row below writes its cells in this
                    ' same order so values sit under their headings.
                    StrBuild.AppendLine("<tr>")
                    StrBuild.AppendLine("<td class='TableData'>Sl.No</td>")
                    StrBuild.AppendLine("<td class='TableData'> Year</td>")
                    StrBuild.AppendLine("<td class='TableData'> Gender</td>")
                    StrBuild.AppendLine("<td class='TableData'> Gest.age(weeks)</td>")
                    StrBuild.AppendLine("<td class='TableData'> Birth wt.(kg)</td>")
                    StrBuild.AppendLine("<td class='TableData'> Type of delivery</td>")
                    StrBuild.AppendLine("<td class='TableData'> Place of birth</td>")
                    StrBuild.AppendLine("<td class='TableData'> Duration</td>")
                    StrBuild.AppendLine("<td class='TableData'> Current status</td>")
                    StrBuild.AppendLine("<td class='TableData'> Comments</td>")
                    StrBuild.AppendLine("</tr>")
                    ' The serial number in the first column is a running counter, not a stored
                    ' key. With three rows returned, the cells read 1, 2 and 3 in the order the
                    ' query returned them.
                    Dim intpp As Integer = 1
                    For Each drpp As DataRow In dtPreviousPregnancies.Rows
                        StrBuild.AppendLine("<tr>")
                        StrBuild.AppendLine("<td class='TableData'>" & intpp & "</td>")
                        ' The year is concatenated as the row value converts to text. The
                        ' free-text columns further along go through HtmlEncode.
                        StrBuild.AppendLine("<td class='TableData'>" & drpp("PP_YEAR") & "</td>")
                        ' Gender is stored as a single letter and expanded for display: F becomes
                        ' Female and M becomes Male. A DBNull value produces an empty cell.
                        If IsDBNull(drpp("PP_GENDER")) = False Then
                            If drpp("PP_GENDER") = "F" Then
                                StrBuild.AppendLine("<td class='TableData'>Female</td>")
                            ElseIf drpp("PP_GENDER") = "M" Then
                                StrBuild.AppendLine("<td class='TableData'>Male</td>")
                            End If
                        Else
                            StrBuild.AppendLine("<td class='TableData'></td>")
                        End If

                        ' Gestational age in weeks is written directly from the row value, without
                        ' encoding or a null test.
                        StrBuild.AppendLine("<td class='TableData'>" & drpp("PP_GESTAGE") & "</td>")
                        ' Birth weight is shown only when Val reads it as a positive number. A
                        ' stored 3.2 prints 3.2, and a stored 0 prints an empty cell. IIf
                        ' evaluates both branches before choosing, so the row value is read in
                        ' either case.
                        StrBuild.AppendLine("<td class='TableData'>" & IIf(Val(drpp("PP_BIRTHWT")) > 0, drpp("PP_BIRTHWT"), "") & "</td>")
                        ' Delivery type, birthplace, duration, current status and comments are
                        ' free text. Each one goes through ToString, which turns DBNull into an
                        ' empty string, and then through HtmlEncode, so characters such as < or &
                        ' display literally instead of being read as markup.
                        StrBuild.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drpp("PP_DELTYPE").ToString()) & "</td>")
                        StrBuild.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drpp("PP_BIRTHPLACE").ToString()) & "</td>")
                        StrBuild.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drpp("PP_DURATION").ToString()) & "</td>")
                        StrBuild.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drpp("PPC_CURRSTATUS").ToString()) & "</td>")
                        ' The comment cell carries wrapping styles so long remarks stay inside the
                        ' column. pre-wrap keeps the user's own line breaks, and break-all lets an
                        ' unbroken word split across lines instead of widening the grid.
                        StrBuild.AppendLine("<td class='TableData' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>" & HttpUtility.HtmlEncode(drpp("PP_COMMENTS").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                        intpp = intpp + 1
                    Next
                    ' Closes the inner data table, the DashContent div, the panel div, and the
                    ' outer cell and row, in reverse of the order in which they were opened.
                    StrBuild.AppendLine("</table>")
                    StrBuild.AppendLine("</div>")
                    StrBuild.AppendLine("</div>")
                    StrBuild.AppendLine("</td>")
                    StrBuild.AppendLine("</tr>")
                End If
            End If
            ' Empties the rows already rendered before the variable is given the course result two
            ' lines down.
            dtPreviousPregnancies.Clear()
            ' The notes record is fetched here but rendered only after the course panel. This
            ' query is keyed by OPNKey alone, with empty strings and Date.MinValue as the
            ' remaining arguments, whereas the pregnancy query also takes PatientNo.
            dtAntenatalNotes = objAntenatal.LoadAntenatalNotes(OPNKey, "", "", Date.MinValue, Date.MinValue)
            ' Visit rows for the same OPNKey, with an empty second argument and N as the third.
            ' The result replaces the pregnancy table in the shared variable.
            dtPreviousPregnancies = objAntenatal.LoadAntenatalCourse(OPNKey, "", "N")
            ' Same rule as the pregnancy panel: a Nothing result or zero rows means no course
            ' panel at all.
            If dtPreviousPregnancies IsNot Nothing Then
                If dtPreviousPregnancies.Rows.Count > 0 Then
                    StrBuild.AppendLine("<tr>")
                    StrBuild.AppendLine("<td>")
                    StrBuild.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                    StrBuild.AppendLine("<h4>Antenatal Courses<img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                    StrBuild.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                    StrBuild.AppendLine("<table class='TableData  TableDataHover' style='width:100%;'>")
                    ' Header row for the visit grid. Its width depends on the Type parameter.
                    ' Normally it has 16 columns. With HIDECOLUMNS it has 11, because Gest.age(D),
                    ' Liquor status, Odema.ft, Signature and High Risk are left out.
                    StrBuild.AppendLine("<tr>")
                    StrBuild.AppendLine("<td class='TableData'>Sl.No</td>")
                    StrBuild.AppendLine("<td class='TableData'>Date</td>")
                    StrBuild.AppendLine("<td class='TableData'> Gest.age(U)</td>")
                    ' The empty Then branch followed by Else means "unless HIDECOLUMNS": the extra
                    ' heading is written only when Type is not exactly HIDECOLUMNS. In Visual
                    ' Basic, comparing a string with Nothing treats a missing parameter and an
                    ' empty string alike, so both show the full grid. This header test and the
                    ' matching test in the row loop must stay identical, or cells will shift under
                    ' the wrong headings.
                    If Not Request("Type") = Nothing AndAlso Request("Type") = "HIDECOLUMNS" Then
                    Else
                        StrBuild.AppendLine("<td class='TableData'> Gest.age(D)</td>")
                    End If
                    ' Fundal height, BP, urine, Hb, presentation and FHS always appear, in this
                    ' order, between the gestational-age columns and the first hidden group.
                    StrBuild.AppendLine("<td class='TableData'> Fundal Ht(cm)</td>")
                    StrBuild.AppendLine("<td class='TableData'> BP</td>")
                    StrBuild.AppendLine("<td class='TableData'> Urine Sug/Pro</td>")
                    StrBuild.AppendLine("<td class='TableData'> Hb(gm%)</td>")
                    StrBuild.AppendLine("<td class='TableData'> Presentation</td>")
                    StrBuild.AppendLine("<td class='TableData'> FHS</td>")
                    ' Second hidden group, Liquor status and Odema.ft, placed right after FHS. The
                    ' row loop drops the two matching cells at the same position.
                    If Not Request("Type") = Nothing AndAlso Request("Type") = "HIDECOLUMNS" Then
                    Else
                        StrBuild.AppendLine("<td class='TableData'> Liquor status</td>")
                        StrBuild.AppendLine("<td class='TableData'> Odema.ft</td>")
                    End If

                    ' Return visit is always shown. It sits between the two hidden groups, so its
                    ' position in the row shifts by two columns when HIDECOLUMNS is set.
                    StrBuild.AppendLine("<td class='TableData'> Return visit</td>")
                    ' Third hidden group, Signature and High Risk, placed after Return visit.
                    ' Weight and Comments then close the header in both modes.
                    If Not Request("Type") = Nothing AndAlso Request("Type") = "HIDECOLUMNS" Then
                    Else
                        StrBuild.AppendLine("<td class='TableData'> Signature</td>")
                        StrBuild.AppendLine("<td class='TableData'> High Risk</td>")
                    End If

                    StrBuild.AppendLine("<td class='TableData'> Weight(Kg)</td>")
                    StrBuild.AppendLine("<td class='TableData'> Comments</td>")
                    StrBuild.AppendLine("</tr>")
                    ' One table row per visit, in the order the course query returns them. Unlike
                    ' the pregnancy grid, the serial number comes from the stored AC_SLNO column
                    ' rather than a counter.
                    For Each drpp As DataRow In dtPreviousPregnancies.Rows
                        StrBuild.AppendLine("<tr>")
                        StrBuild.AppendLine("<td class='TableData'>" & drpp("AC_SLNO") & "</td>")
                        ' The visit date is concatenated as the row value converts to text. If the
                        ' column holds a date value, its display follows the server's current
                        ' culture rather than a fixed pattern.
                        StrBuild.AppendLine("<td class='TableData'>" & drpp("AC_DATE") & "</td>")
                        ' Ultrasound-based gestational age is centred and encoded. It is shown in
                        ' both modes and always precedes the optional date-based age.
                        StrBuild.AppendLine("<td class='TableData' style='text-align:center;'>" & HttpUtility.HtmlEncode(drpp("AC_GESTAGEU").ToString()) & "</td>")
                        ' Mirrors the header test at the same position. Under HIDECOLUMNS both the
                        ' Gest.age(D) heading and this cell are dropped, keeping the 11 columns
                        ' aligned.
                        If Not Request("Type") = Nothing AndAlso Request("Type") = "HIDECOLUMNS" Then
                        Else
                            StrBuild.AppendLine("<td class='TableData' style='text-align:center;'>" & HttpUtility.HtmlEncode(drpp("AC_GESTAGE").ToString()) & "</td>")
                        End If
                        ' Nullable measurements are blanked with IIf on IsDBNull. Fundal height
                        ' and Hb are written as stored, while BP, urine, presentation and FHS are
                        ' text and are encoded. Because IIf evaluates both arguments, HtmlEncode
                        ' still runs for a null value, which yields an empty string since
                        ' DBNull.ToString() is empty.
                        StrBuild.AppendLine("<td class='TableData'>" & IIf(IsDBNull(drpp("AC_FUNDALHT")) = True, "", drpp("AC_FUNDALHT")) & "</td>")
                        StrBuild.AppendLine("<td class='TableData'>" & IIf(IsDBNull(drpp("AC_BP")) = True, "", HttpUtility.HtmlEncode(drpp("AC_BP").ToString())) & "</td>")
                        StrBuild.AppendLine("<td class='TableData'>" & IIf(IsDBNull(drpp("AC_URINESUG")) = True, "", HttpUtility.HtmlEncode(drpp("AC_URINESUG").ToString())) & "</td>")
                        StrBuild.AppendLine("<td class='TableData'>" & IIf(IsDBNull(drpp("AC_HB")) = True, "", drpp("AC_HB")) & "</td>")
                        StrBuild.AppendLine("<td class='TableData'>" & IIf(IsDBNull(drpp("AC_PRESENTN")) = True, "", HttpUtility.HtmlEncode(drpp("AC_PRESENTN").ToString())) & "</td>")
                        StrBuild.AppendLine("<td class='TableData'>" & IIf(IsDBNull(drpp("AC_FH")) = True, "", HttpUtility.HtmlEncode(drpp("AC_FH").ToString())) & "</td>")
                        ' Liquor status and Odema.ft are dropped together under HIDECOLUMNS,
                        ' matching the header group after FHS. These cells use ToString directly,
                        ' so a null already gives an empty cell without an IIf.
                        If Not Request("Type") = Nothing AndAlso Request("Type") = "HIDECOLUMNS" Then
                        Else
                            StrBuild.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drpp("ACC_LIQUORSTATE").ToString()) & "</td>")
                            StrBuild.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drpp("AC_ODEMAFT").ToString()) & "</td>")
                        End If

                        ' Return visit is written as the row value converts to text, with no
                        ' encoding.
                        StrBuild.AppendLine("<td class='TableData'>" & drpp("AND_RETVISIT") & "</td>")
                        ' Signature and High Risk are the last hidden pair. After them the cell
                        ' count matches the header in both modes: 16 normally and 11 with
                        ' HIDECOLUMNS.
                        If Not Request("Type") = Nothing AndAlso Request("Type") = "HIDECOLUMNS" Then
                        Else
                            StrBuild.AppendLine("<td class='TableData' style='text-align:center;'>" & HttpUtility.HtmlEncode(drpp("AC_SIGN").ToString()) & "</td>")
                            StrBuild.AppendLine("<td class='TableData'>" & HttpUtility.HtmlEncode(drpp("AC_HRISK").ToString()) & "</td>")
                        End If

                        ' Weight is written as stored. Comments follow with the same wrap styling
                        ' as the pregnancy comments, so long visit remarks do not stretch the
                        ' grid.
                        StrBuild.AppendLine("<td class='TableData'>" & drpp("AC_WEIGHT") & "</td>")
                        StrBuild.AppendLine("<td class='TableData' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>" & HttpUtility.HtmlEncode(drpp("AC_COMM").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    Next
                    ' Closes the visit table and its panel wrappers in the reverse of their
                    ' opening order.
                    StrBuild.AppendLine("</table>")
                    StrBuild.AppendLine("</div>")
                    StrBuild.AppendLine("</div>")
                    StrBuild.AppendLine("</td>")
                    StrBuild.AppendLine("</tr>")
                End If
            End If
            dtPreviousPregnancies.Clear()
            ' The notes panel checks for Nothing first, because the row count and the LMP column
            ' are read on the next line.
            If Not dtAntenatalNotes Is Nothing Then
                ' The notes panel is driven by the first row only, and it needs a non-null LMP. If
                ' rows exist but LMP is null, nothing from the notes is rendered, even when exam,
                ' ultrasound or discussion fields are filled. LMP must be non-null because it goes
                ' through CDate unconditionally a few lines down.
                If dtAntenatalNotes.Rows.Count > 0 AndAlso Not IsDBNull(dtAntenatalNotes.Rows(0)("LMP")) Then
                    StrBuild.AppendLine("<tr>")
                    StrBuild.AppendLine("<td>")
                    Dim drLong As DataRow
                    ' drLong is the single notes record that every section of this panel reads
                    ' from.
                    drLong = dtAntenatalNotes.Rows(0)
                    StrBuild.AppendLine("<div class='TSDashBoard ThirtyPerW LGBorder LGShadow W98'>")
                    StrBuild.AppendLine("<h4>Antenatal Notes<img src='../img/maximize16.png' border='0' class='DocMaximize FLR' title='Maximize View'></h4>")
                    StrBuild.AppendLine("<div class='DashContent' style='margin-bottom: 0px;'>")
                    ' The notes panel uses a four-column layout. Paired fields take label, value,
                    ' label, value, and single fields take a label plus a value cell spanning
                    ' three columns. The tblAntenatal id and clsantentaldata class identify this
                    ' table within the page.
                    StrBuild.AppendLine("<table  class=' clsantentaldata TableData  TableDataHover' style='width:100%;' id='tblAntenatal'>")
                    StrBuild.AppendLine("<tr>")
                    ' Section headings inside the panel span all four columns and share this
                    ' inline blue, bold, larger style. The same style string is repeated for each
                    ' later section heading.
                    StrBuild.AppendLine("<td colspan='4' style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>History</td>")
                    StrBuild.AppendLine("</tr>")
                    StrBuild.AppendLine("<tr>")
                    StrBuild.AppendLine("<td style='width:18%;'>LMP</td>")
                    ' LMP is converted with CDate and formatted through GetDateString with the
                    ' dd/MM/yyyy pattern. A day of 5 in month 3 therefore displays as 05/03
                    ' followed by the four-digit year.
                    StrBuild.AppendLine("<td  style='width:14%;'>: " & objGenFun.GetDateString(CDate(drLong("LMP")), "dd/MM/yyyy") & "</td>")
                    ' EDD by date: when non-null it is formatted the same way as LMP. When null,
                    ' the label is still written with a bare colon, so the first History row
                    ' always has two label/value pairs.
                    If IsDBNull(drLong("EDD")) = False Then
                        StrBuild.AppendLine("<td  style='width:16%;'>EDD by date</td>")
                        StrBuild.AppendLine("<td>: " & If(Not IsNothing(drLong("EDD")), objGenFun.GetDateString(CDate(drLong("EDD")), "dd/MM/yyyy"), drLong("EDD")) & "</td>")
                    Else
                        StrBuild.AppendLine("<td  style='width:16%;'>EDD by date</td>")
                        StrBuild.AppendLine("<td>:</td>")
                    End If
                    StrBuild.AppendLine("</tr>")

                    StrBuild.AppendLine("<tr>")
                    ' US EDD follows the same pattern as EDD: the label is always present, with a
                    ' formatted date when the column is non-null and a bare colon otherwise.
                    If IsDBNull(drLong("US")) = False Then
                        StrBuild.AppendLine("<td>US EDD</td>")
                        StrBuild.AppendLine("<td>: " & If(Not IsNothing(drLong("US")), objGenFun.GetDateString(CDate(drLong("US")), "dd/MM/yyyy"), drLong("US")) & "</td>")
                    Else
                        StrBuild.AppendLine("<td>US EDD</td>")
                        StrBuild.AppendLine("<td>:</td>")
                    End If
                    ' The Revised EDD cell is gated on the US column. When US is null the cell is
                    ' a bare colon whatever EDD_REVISED holds. When US is set, EDD_REVISED is
                    ' formatted if it is non-null.
                    If IsDBNull(drLong("US")) = False Then
                        StrBuild.AppendLine("<td>Revised EDD</td>")
                        StrBuild.AppendLine("<td>: " & If(Not IsDBNull(drLong("EDD_REVISED")), objGenFun.GetDateString(CDate(drLong("EDD_REVISED")), "dd/MM/yyyy"), drLong("EDD_REVISED")) & "</td>")
                    Else
                        StrBuild.AppendLine("<td>Revised EDD</td>")
                        StrBuild.AppendLine("<td>:</td>")
                    End If
                    StrBuild.AppendLine("</tr>")
                    StrBuild.AppendLine("<tr>")
                    ' Menarche and marital years are written as stored, null or not, so this row
                    ' always has all four cells.
                    StrBuild.AppendLine("<td>Menarche Year</td>")
                    StrBuild.AppendLine("<td>: " & drLong("ANN_MENARCH") & "</td>")
                    StrBuild.AppendLine("<td>Marital Year</td>")
                    StrBuild.AppendLine("<td>: " & drLong("ANN_MARITAL") & "</td>")
                    StrBuild.AppendLine("</tr>")
                    ' Previous cycles is free text, so it is encoded. Its whole row is left out
                    ' when the value is null rather than shown empty.
                    If Not IsDBNull(drLong("LMP_CYCLE")) Then
                        StrBuild.AppendLine("<tr>")
                        StrBuild.AppendLine("<td>Previous cycles</td>")
                        StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("LMP_CYCLE").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    End If

                    ' Gravida and Para share one row. The row tags are always written, but each
                    ' label/value pair appears only when its column is non-null. With both null
                    ' the row is empty, and with only Para present it moves into the first two
                    ' columns.
                    StrBuild.AppendLine("<tr>")
                    If IsDBNull(drLong("GRAVIDA")) = False Then
                        StrBuild.AppendLine("<td>Gravida</td>")
                        StrBuild.AppendLine("<td>: " & drLong("GRAVIDA") & "</td>")
                    End If
                    If IsDBNull(drLong("para")) = False Then
                        StrBuild.AppendLine("<td>Para</td>")
                        StrBuild.AppendLine("<td>: " & drLong("para") & "</td>")
                    End If
                    StrBuild.AppendLine("</tr>")

                    ' Same paired-row rule for live births with abortions, and on the next row for
                    ' ectopic with stillbirths. A stored zero is still shown in these rows because
                    ' only DBNull is tested.
                    StrBuild.AppendLine("<tr>")
                    If IsDBNull(drLong("TOT_LIVE_BIRTH")) = False Then
                        StrBuild.AppendLine("<td>Total live births</td>")
                        StrBuild.AppendLine("<td>: " & drLong("TOT_LIVE_BIRTH") & "</td>")
                    End If
                    If IsDBNull(drLong("TOT_ABORTION")) = False Then
                        StrBuild.AppendLine("<td>Total abortions</td>")
                        StrBuild.AppendLine("<td>: " & drLong("TOT_ABORTION") & " </td>")
                    End If
                    StrBuild.AppendLine("</tr>")

                    StrBuild.AppendLine("<tr>")
                    If IsDBNull(drLong("TOT_ECTOPIC")) = False Then
                        StrBuild.AppendLine("<td>Total ectopic</td>")
                        StrBuild.AppendLine("<td>: " & drLong("TOT_ECTOPIC") & "</td>")
                    End If
                    If IsDBNull(drLong("TOT_STILLBIRTH")) = False Then
                        StrBuild.AppendLine("<td>Total stillbirths</td>")
                        StrBuild.AppendLine("<td>: " & drLong("TOT_STILLBIRTH") & " </td>")
                    End If
                    StrBuild.AppendLine("</tr>")

                    ' The next two rows follow a stricter rule: neonatal deaths, heaviest birth
                    ' weight, total pregnancies and lowest birth weight are hidden when their
                    ' value is zero as well as when it is null.
                    StrBuild.AppendLine("<tr>")
                    ' A neonatal death count of 0 skips the pair, while 2 shows ": 2". The
                    ' comparison with 0 is made on the row's Object value, so it relies on the
                    ' column holding a number or numeric text.
                    If IsDBNull(drLong("TOT_NEONATAL_DEATH")) = False AndAlso drLong("TOT_NEONATAL_DEATH") <> 0 Then
                        StrBuild.AppendLine("<td>Total neonatal deaths</td>")
                        StrBuild.AppendLine("<td>: " & drLong("TOT_NEONATAL_DEATH") & "</td>")
                    End If
                    ' Heaviest birth weight gets "kg" appended to the stored number, so 3.4
                    ' displays as ": 3.4kg". A zero weight is treated as absent and hidden.
                    If IsDBNull(drLong("HEAVY_BIRTH_WEIGHT")) = False AndAlso drLong("HEAVY_BIRTH_WEIGHT") <> 0 Then
                        StrBuild.AppendLine("<td>Heaviest birth weight</td>")
                        StrBuild.AppendLine("<td>: " & drLong("HEAVY_BIRTH_WEIGHT") & "kg</td>")
                    End If
                    StrBuild.AppendLine("</tr>")

                    StrBuild.AppendLine("<tr>")
                    ' Total pregnancies and lowest birth weight share this row under the same
                    ' non-null and non-zero rule. Lowest weight also receives the kg suffix.
                    If IsDBNull(drLong("TOT_PREGNANCY")) = False AndAlso drLong("TOT_PREGNANCY") <> 0 Then
                        StrBuild.AppendLine("<td>Total pregnancies</td>")
                        StrBuild.AppendLine("<td>: " & drLong("TOT_PREGNANCY") & "</td>")
                    End If
                    If IsDBNull(drLong("LOW_BIRTH_WEIGHT")) = False AndAlso drLong("LOW_BIRTH_WEIGHT") <> 0 Then
                        StrBuild.AppendLine("<td>Lowest birth weight</td>")
                        StrBuild.AppendLine("<td>: " & drLong("LOW_BIRTH_WEIGHT") & "kg</td>")
                    End If
                    StrBuild.AppendLine("</tr>")

                    ' Medical history and the clinical notes after it are free text. Each is
                    ' encoded, shown on its own full-width row, and omitted entirely when null.
                    If IsDBNull(drLong("ANC_MEDICALHIST")) = False Then
                        StrBuild.AppendLine("<tr>")
                        StrBuild.AppendLine("<td>Medical History</td>")
                        StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("ANC_MEDICALHIST").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    End If
                    If IsDBNull(drLong("ANC_AANEMIA")) = False Then
                        StrBuild.AppendLine("<tr>")
                        StrBuild.AppendLine("<td>Anaemia</td>")
                        StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("ANC_AANEMIA").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    End If
                    If IsDBNull(drLong("ANC_UTI")) = False Then
                        StrBuild.AppendLine("<tr>")
                        StrBuild.AppendLine("<td>UTI</td>")
                        StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("ANC_UTI").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    End If

                    If IsDBNull(drLong("ANC_TORCHINFEC")) = False Then
                        StrBuild.AppendLine("<tr>")
                        StrBuild.AppendLine("<td>TORCH Infections</td>")
                        StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("ANC_TORCHINFEC").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    End If
                    If IsDBNull(drLong("ANC_OTHERS")) = False Then
                        StrBuild.AppendLine("<tr>")
                        StrBuild.AppendLine("<td>Others</td>")
                        StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("ANC_OTHERS").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    End If
                    ' Micturition, bowels, flow and dysmenorrhoea use the same one-row, encoded,
                    ' omit-when-null pattern as the history notes above.
                    If IsDBNull(drLong("MICTURITION")) = False Then
                        StrBuild.AppendLine("<tr>")
                        StrBuild.AppendLine("<td>Micturition</td>")
                        StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("MICTURITION").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    End If
                    If IsDBNull(drLong("bowels")) = False Then
                        StrBuild.AppendLine("<tr>")
                        StrBuild.AppendLine("<td>Bowels</td>")
                        StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("bowels").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    End If
                    If IsDBNull(drLong("FLOW")) = False Then
                        StrBuild.AppendLine("<tr>")
                        StrBuild.AppendLine("<td>Flow</td>")
                        StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("FLOW").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    End If
                    If IsDBNull(drLong("DYMENO")) = False Then
                        StrBuild.AppendLine("<tr>")
                        StrBuild.AppendLine("<td>Dysmenorrhoea</td>")
                        StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("DYMENO").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    End If
                    ' The bleeding flags are single characters. Y prints Yes, any other non-null
                    ' value such as N prints No, and a null flag hides the row. The post coital
                    ' and post menopausal rows below follow the same rule.
                    If IsDBNull(drLong("IMB")) = False Then
                        StrBuild.AppendLine("<tr>")
                        StrBuild.AppendLine("<td>Inter Menstrual Bleeding</td>")
                        If drLong("IMB") = "Y" Then
                            StrBuild.AppendLine("<td colspan='3'>: Yes</td>")
                        Else
                            StrBuild.AppendLine("<td colspan='3'>: No</td>")
                        End If
                        StrBuild.AppendLine("</tr>")
                    End If
                    If IsDBNull(drLong("PCB")) = False Then
                        StrBuild.AppendLine("<tr>")
                        StrBuild.AppendLine("<td>Post Coital Bleeding</td>")
                        If drLong("PCB") = "Y" Then
                            StrBuild.AppendLine("<td colspan='3'>: Yes</td>")
                        Else
                            StrBuild.AppendLine("<td colspan='3'>: No</td>")
                        End If
                        StrBuild.AppendLine("</tr>")
                    End If
                    If IsDBNull(drLong("PMB")) = False Then
                        StrBuild.AppendLine("<tr>")
                        StrBuild.AppendLine("<td>Post Menopausal Bleeding</td>")
                        If drLong("PMB") = "Y" Then
                            StrBuild.AppendLine("<td colspan='3'>: Yes</td>")
                        Else
                            StrBuild.AppendLine("<td colspan='3'>: No</td>")
                        End If
                        StrBuild.AppendLine("</tr>")
                    End If

                    ' blnPhy is first set only further down. It serves as a "section has content"
                    ' flag for the ultrasound, delivery assessment and discussion sections, and is
                    ' reset to False before each of them.
                    Dim blnPhy As Boolean = False
                    StrBuild.AppendLine("<tr>")
                    ' Unlike the sections that follow it, the Physical Exam heading is always
                    ' written and each organ row below is always present, so this part of the
                    ' panel has a fixed shape.
                    StrBuild.AppendLine("<td colspan='4' style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>Physical Exam</td>")
                    StrBuild.AppendLine("</tr>")
                    ' The exam date is written as stored, without GetDateString, so its text
                    ' follows the value's own conversion rather than the dd/MM/yyyy pattern used
                    ' for LMP.
                    If IsDBNull(drLong("AND_PHYEXAMDATE")) = False Then
                        StrBuild.AppendLine("<tr>")
                        StrBuild.AppendLine("<td>Physical Examination Date</td>")
                        StrBuild.AppendLine("<td colspan='3'>: " & drLong("AND_PHYEXAMDATE") & "</td>")
                        StrBuild.AppendLine("</tr>")
                    End If
                    ' Each exam row pairs a flag with a remark. A flag of Y means a finding was
                    ' recorded, and its matching _REM text is shown encoded. A null flag or any
                    ' other value prints Normal. For example, PE_HEAD = Y shows the head remark,
                    ' while PE_HEAD = N shows Normal even if a remark is stored. The closing tr is
                    ' written inside each branch, so both branches must keep it.
                    StrBuild.AppendLine("<tr>")
                    StrBuild.AppendLine("<td>Head/Neck/Thyroid</td>")
                    If IsDBNull(drLong("PE_HEAD")) = False AndAlso drLong("PE_HEAD") = "Y" Then
                        StrBuild.AppendLine("<td colspan='3'>:" & HttpUtility.HtmlEncode(drLong("PE_HEAD_REM").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    Else
                        StrBuild.AppendLine("<td colspan='3'>:Normal</td>")
                        StrBuild.AppendLine("</tr>")
                    End If

                    ' Same flag-and-remark rule. Some rows put a space before the colon and some
                    ' do not, which changes only the displayed text.
                    StrBuild.AppendLine("<tr>")
                    StrBuild.AppendLine("<td>ENT</td>")
                    If IsDBNull(drLong("PE_ENT")) = False AndAlso drLong("PE_ENT") = "Y" Then
                        StrBuild.AppendLine("<td colspan='3'> :" & HttpUtility.HtmlEncode(drLong("PE_ENT_REM").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    Else
                        StrBuild.AppendLine("<td colspan='3'>:Normal</td>")
                        StrBuild.AppendLine("</tr>")
                    End If

                    StrBuild.AppendLine("<tr>")
                    StrBuild.AppendLine("<td>Teeth</td>")
                    If IsDBNull(drLong("PE_TEETH")) = False AndAlso drLong("PE_TEETH") = "Y" Then
                        StrBuild.AppendLine("<td colspan='3'>:" & HttpUtility.HtmlEncode(drLong("PE_TEETH_REM").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    Else
                        StrBuild.AppendLine("<td colspan='3'>:Normal</td>")
                        StrBuild.AppendLine("</tr>")
                    End If

                    StrBuild.AppendLine("<tr>")
                    StrBuild.AppendLine("<td>Breast/Nipple</td>")
                    If IsDBNull(drLong("PE_BREAST")) = False AndAlso drLong("PE_BREAST") = "Y" Then
                        StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("PE_BREAST_REM").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    Else
                        StrBuild.AppendLine("<td colspan='3'>:Normal</td>")
                        StrBuild.AppendLine("</tr>")
                    End If

                    StrBuild.AppendLine("<tr>")
                    StrBuild.AppendLine("<td>Respiratory System</td>")
                    If IsDBNull(drLong("PE_RESP")) = False AndAlso drLong("PE_RESP") = "Y" Then
                        StrBuild.AppendLine("<td colspan='3'>:" & HttpUtility.HtmlEncode(drLong("PE_RESP_REM").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    Else
                        StrBuild.AppendLine("<td colspan='3'>:Normal</td>")
                        StrBuild.AppendLine("</tr>")
                    End If

                    ' Abdomen, cytology, neurology and heart rows repeat the Y-means-remark,
                    ' otherwise-Normal rule, each closing its own row in both branches.
                    StrBuild.AppendLine("<tr>")
                    StrBuild.AppendLine("<td>Abdomen</td>")
                    If IsDBNull(drLong("PE_ABDOMEN")) = False AndAlso drLong("PE_ABDOMEN") = "Y" Then
                        StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("PE_ABDOMEN_REM").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    Else
                        StrBuild.AppendLine("<td colspan='3'>:Normal</td>")
                        StrBuild.AppendLine("</tr>")
                    End If

                    StrBuild.AppendLine("<tr>")

                    StrBuild.AppendLine("<td>Cytology</td>")
                    If IsDBNull(drLong("PE_CYTOLOGY")) = False AndAlso drLong("PE_CYTOLOGY") = "Y" Then
                        StrBuild.AppendLine("<td colspan='3'> :" & HttpUtility.HtmlEncode(drLong("PE_CYTOLOGY_REM").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    Else
                        StrBuild.AppendLine("<td colspan='3'>:Normal</td>")
                        StrBuild.AppendLine("</tr>")
                    End If

                    StrBuild.AppendLine("<tr>")
                    StrBuild.AppendLine("<td>Neurology</td>")
                    If IsDBNull(drLong("PE_NEURO")) = False AndAlso drLong("PE_NEURO") = "Y" Then
                        StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("PE_NEURO_REM").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    Else
                        StrBuild.AppendLine("<td colspan='3'>:Normal</td>")
                        StrBuild.AppendLine("</tr>")
                    End If
                    StrBuild.AppendLine("<tr>")
                    StrBuild.AppendLine("<td>Heart/Vascular</td>")
                    If IsDBNull(drLong("PE_HEART")) = False AndAlso drLong("PE_HEART") = "Y" Then
                        StrBuild.AppendLine("<td colspan='3'> :" & HttpUtility.HtmlEncode(drLong("PE_HEART_REM").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    Else
                        StrBuild.AppendLine("<td colspan='3'>:Normal</td>")
                        StrBuild.AppendLine("</tr>")
                    End If
                    ' The Pelvic Examination heading is also unconditional. Its rows use the same
                    ' Y-means-remark, otherwise-Normal rule, and the Vulva row reads the PE_PELVIS
                    ' flag and remark pair.
                    StrBuild.AppendLine("<tr>")
                    StrBuild.AppendLine("<td colspan='4' style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>Pelvic Examination</td>")
                    StrBuild.AppendLine("</tr>")
                    StrBuild.AppendLine("<tr>")
                    StrBuild.AppendLine("<td>Vulva</td>")
                    If IsDBNull(drLong("PE_PELVIS")) = False AndAlso drLong("PE_PELVIS") = "Y" Then
                        StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("PE_PELVIS_REM").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    Else
                        StrBuild.AppendLine("<td colspan='3'>:Normal</td>")
                        StrBuild.AppendLine("</tr>")
                    End If

                    StrBuild.AppendLine("<tr>")
                    StrBuild.AppendLine("<td>Vagina</td>")
                    If IsDBNull(drLong("PE_VAGINA")) = False AndAlso drLong("PE_VAGINA") = "Y" Then
                        StrBuild.AppendLine("<td colspan='3'> :" & HttpUtility.HtmlEncode(drLong("PE_VAGINA_REM").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    Else
                        StrBuild.AppendLine("<td colspan='3'>:Normal</td>")
                        StrBuild.AppendLine("</tr>")
                    End If

                    StrBuild.AppendLine("<tr>")
                    StrBuild.AppendLine("<td>Fornices</td>")
                    If IsDBNull(drLong("PE_FORNICES")) = False AndAlso drLong("PE_FORNICES") = "Y" Then
                        StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("PE_FORNICES_REM").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    Else
                        StrBuild.AppendLine("<td colspan='3'>:Normal</td>")
                        StrBuild.AppendLine("</tr>")
                    End If

                    StrBuild.AppendLine("<tr>")
                    StrBuild.AppendLine("<td>Uterus</td>")
                    If IsDBNull(drLong("PE_UTERUS")) = False AndAlso drLong("PE_UTERUS") = "Y" Then
                        StrBuild.AppendLine("<td colspan='3'> :" & HttpUtility.HtmlEncode(drLong("PE_UTERUS_REM").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    Else
                        StrBuild.AppendLine("<td colspan='3'>:Normal</td>")
                        StrBuild.AppendLine("</tr>")
                    End If
                    ' Cervix and adnexa complete the pelvic rows with the same rule. Every pelvic
                    ' row is always present, showing either a remark or Normal.
                    StrBuild.AppendLine("<tr>")
                    StrBuild.AppendLine("<td>Cervix</td>")
                    If IsDBNull(drLong("PE_CERVIX")) = False AndAlso drLong("PE_CERVIX") = "Y" Then
                        StrBuild.AppendLine("<td colspan='3'>:" & HttpUtility.HtmlEncode(drLong("PE_CERVIX_REM").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    Else
                        StrBuild.AppendLine("<td colspan='3'>:Normal</td>")
                        StrBuild.AppendLine("</tr>")
                    End If
                    StrBuild.AppendLine("<tr>")
                    StrBuild.AppendLine("<td>Adnexa</td>")
                    If IsDBNull(drLong("PE_ADNEXA")) = False AndAlso drLong("PE_ADNEXA") = "Y" Then
                        StrBuild.AppendLine("<td colspan='3'>:" & HttpUtility.HtmlEncode(drLong("PE_ADNEXA_REM").ToString()) & "</td>")
                        StrBuild.AppendLine("</tr>")
                    Else
                        StrBuild.AppendLine("<td colspan='3'>:Normal</td>")
                        StrBuild.AppendLine("</tr>")
                    End If

                    ' Resets the shared flag, then sets it if any ultrasound field has a value.
                    ' The fields tested here are the same ones printed under their own null checks
                    ' below, so the Ultra Sound heading appears only when at least one row follows
                    ' it. A new ultrasound field needs adding to both lists, or the heading could
                    ' appear alone or the value could stay hidden.
                    blnPhy = False

                    If IsDBNull(drLong("US_DATE")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("US_GESTAGE")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("US_AMNOFLUID")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("US_PRESENTATION")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("ANC_MATURITY")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("US_PLASANTA")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("US_BPD")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("US_FL")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("US_AC")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("US_EFW")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("US_CRL")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("US_PL")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("US_GS")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("US_YS")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("US_NT")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("US_HC")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("US_AFI")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("US_FH")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("ANC_DOPPLER")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("ANC_RATIO")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("ANC_ECTOPIC")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("US_COMMENTS")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("US_GENDER")) = False Then
                        blnPhy = True
                    End If
                    ' The section is written only when some ultrasound data exists. Each field
                    ' below keeps its own null guard, so a single filled field yields the heading
                    ' plus exactly one row.
                    If blnPhy = True Then
                        StrBuild.AppendLine("<tr>")
                        StrBuild.AppendLine("<td colspan='4' style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>Ultra Sound</td>")
                        StrBuild.AppendLine("</tr>")
                        If IsDBNull(drLong("US_DATE")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Ultra Sound Date</td>")
                            ' Ultrasound date is written as stored, without the date formatting
                            ' helper.
                            StrBuild.AppendLine("<td colspan='3'>: " & drLong("US_DATE") & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("US_GESTAGE")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Gest age</td>")
                            ' Gestational age joins three columns into one value: the age number,
                            ' the encoded duration text, and the day count followed by "Days". For
                            ' US_GESTAGE 12 and US_GESTAGEDAYS 3 the cell reads ": 12 ", then the
                            ' duration text, then " 3 Days". Only US_GESTAGE is tested for null.
                            StrBuild.AppendLine("<td colspan='3'>: " & drLong("US_GESTAGE") & " " & HttpUtility.HtmlEncode(drLong("US_AGEDURATION").ToString()) & " " & drLong("US_GESTAGEDAYS") & " Days</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        ' The remaining ultrasound values are printed one per row, each encoded
                        ' and each behind the same null test used to set the flag.
                        If IsDBNull(drLong("US_AMNOFLUID")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Amnotic fluid</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("US_AMNOFLUID").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("US_PRESENTATION")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Presentations</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("US_PRESENTATION").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("ANC_MATURITY")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Maturity</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("ANC_MATURITY").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("US_PLASANTA")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Placenta</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("US_PLASANTA").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("US_BPD")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>BPD</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("US_BPD").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("US_FL")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>FL</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("US_FL").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("US_AC")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>AC</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("US_AC").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("US_EFW")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>EFW</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("US_EFW").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("US_CRL")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>CRL</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("US_CRL").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("US_PL")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>PL</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("US_PL").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("US_GS")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>GS</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("US_GS").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("US_YS")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>YS</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("US_YS").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("US_NT")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>NT</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("US_NT").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("US_HC")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>HC</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("US_HC").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("US_AFI")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>AFI</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("US_AFI").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("US_FH")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>FH</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("US_FH").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        ' Doppler, ratios and ectopic come from ANC_ columns rather than US_
                        ' columns, but they follow the same rule and are part of the same flag
                        ' list.
                        If IsDBNull(drLong("ANC_DOPPLER")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Doppler</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("ANC_DOPPLER").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("ANC_RATIO")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Ratio's</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("ANC_RATIO").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("ANC_ECTOPIC")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Ectopic</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("ANC_ECTOPIC").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        ' Comments and gender description can be long free text, so they carry the
                        ' wrap styles used for other comment cells.
                        If IsDBNull(drLong("US_COMMENTS")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Comments</td>")
                            StrBuild.AppendLine("<td colspan='3' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>: " & HttpUtility.HtmlEncode(drLong("US_COMMENTS").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If


                        If IsDBNull(drLong("US_GENDER")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Gender Description</td>")
                            StrBuild.AppendLine("<td colspan='3' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>: " & HttpUtility.HtmlEncode(drLong("US_GENDER").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If


                    End If
                    ' Resets the flag for the delivery assessment section. The section appears
                    ' only when at least one of the four fields tested here is non-null, and the
                    ' same four are tested again below to print their rows.
                    blnPhy = False
                    If IsDBNull(drLong("DA_ASSESS")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("AND_PELVICASESDATE")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("DA_ANTENOTES")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("DA_GENETIC")) = False Then
                        blnPhy = True
                    End If
                    If blnPhy = True Then
                        StrBuild.AppendLine("<tr>")
                        StrBuild.AppendLine("<td colspan='4' style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>36 Weeks Delivery Assessment</td>")
                        StrBuild.AppendLine("</tr>")
                        ' The assessment code is checked again so this row appears only when
                        ' DA_ASSESS itself is set. A non-null pelvic date or note alone still
                        ' produces the heading.
                        If IsDBNull(drLong("DA_ASSESS")) = False Then
                            Dim DA As String = ""
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>36-37 weeks delivery assessment</td>")
                            ' DA_ASSESS is a one-letter code mapped to a label: S gives Expect
                            ' SVD, T gives Trial of labour, and E gives Elective-CS. Every other
                            ' non-null value falls through to Repeat-CS, so a code outside these
                            ' three, such as X, displays as Repeat-CS.
                            If drLong("DA_ASSESS") = "S" Then
                                DA = "Expect SVD"
                            ElseIf drLong("DA_ASSESS") = "T" Then
                                DA = "Trial of labour"
                            ElseIf drLong("DA_ASSESS") = "E" Then
                                DA = "Elective-CS"
                            Else
                                DA = "Repeat-CS"
                            End If
                            StrBuild.AppendLine("<td colspan='3'>: " & DA & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("AND_PELVICASESDATE")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Pelvic assesssment date</td>")
                            ' Pelvic assessment date is printed as stored, like the other dates in
                            ' this panel that bypass GetDateString.
                            StrBuild.AppendLine("<td colspan='3'>: " & drLong("AND_PELVICASESDATE") & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        ' Antenatal notes and genetic counselling are long free text, so they are
                        ' encoded and get the wrap styles.
                        If IsDBNull(drLong("DA_ANTENOTES")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Antenatal Notes</td>")
                            StrBuild.AppendLine("<td colspan='3' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>: " & HttpUtility.HtmlEncode(drLong("DA_ANTENOTES").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("DA_GENETIC")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Genetic Counselling</td>")
                            StrBuild.AppendLine("<td colspan='3' style='word-wrap: break-word; text-overflow: ellipsis;white-space: pre-wrap;word-break: break-all;'>: " & HttpUtility.HtmlEncode(drLong("DA_GENETIC").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If
                    End If

                    ' Resets the flag for Discussion Topics. Most topics count only when their
                    ' flag column equals Y. DT_CIRCUMREM is the exception: it is a remark that
                    ' counts whenever it is non-null. Each topic's test here must match its test
                    ' in the printing block below, so the heading and its rows agree.
                    blnPhy = False
                    If IsDBNull(drLong("DT_SMOKE")) = False AndAlso drLong("DT_SMOKE") = "Y" Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("DT_ALCOHOL")) = False AndAlso drLong("DT_ALCOHOL") = "Y" Then
                        blnPhy = True
                    End If

                    If IsDBNull(drLong("DT_DRUG")) = False AndAlso drLong("DT_DRUG") = "Y" Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("DT_WORKPLAN")) = False AndAlso drLong("DT_WORKPLAN") = "Y" Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("DT_EXERCISE")) = False AndAlso drLong("DT_EXERCISE") = "Y" Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("DT_COITUS")) = False AndAlso drLong("DT_COITUS") = "Y" Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("DT_REST")) = False AndAlso drLong("DT_REST") = "Y" Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("DT_TRAVEL")) = False AndAlso drLong("DT_TRAVEL") = "Y" Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("DT_PREMATURE")) = False AndAlso drLong("DT_PREMATURE") = "Y" Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("DT_PREGNANCY")) = False AndAlso drLong("DT_PREGNANCY") = "Y" Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("DT_PRENATAL")) = False AndAlso drLong("DT_PRENATAL") = "Y" Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("DT_DENTAL")) = False AndAlso drLong("DT_DENTAL") = "Y" Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("ANC_RSKJVD")) = False AndAlso drLong("ANC_RSKJVD") = "Y" Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("DT_BREASTFEED")) = False AndAlso drLong("DT_BREASTFEED") = "Y" Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("DT_NUTRITION")) = False AndAlso drLong("DT_NUTRITION") = "Y" Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("DT_DIET")) = False AndAlso drLong("DT_DIET") = "Y" Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("DT_BREASTCARE")) = False AndAlso drLong("DT_BREASTCARE") = "Y" Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("DT_FMCOUNTS")) = False AndAlso drLong("DT_FMCOUNTS") = "Y" Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("DT_PAINRELIEF")) = False AndAlso drLong("DT_PAINRELIEF") = "Y" Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("DT_DELIVERYTYPE")) = False AndAlso drLong("DT_DELIVERYTYPE") = "Y" Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("DT_LABOURSUPP")) = False AndAlso drLong("DT_LABOURSUPP") = "Y" Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("DT_EARLYDISCHARGE")) = False AndAlso drLong("DT_EARLYDISCHARGE") = "Y" Then
                        blnPhy = True
                    End If
                    ' Circumcision is tested on its remark column alone, so any non-null remark,
                    ' even an empty string, turns the section on.
                    If IsDBNull(drLong("DT_CIRCUMREM")) = False Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("DT_ROOM")) = False AndAlso drLong("DT_ROOM") = "Y" Then
                        blnPhy = True
                    End If
                    If IsDBNull(drLong("ANC_DTOTHER")) = False AndAlso drLong("ANC_DTOTHER") = "Y" Then
                        blnPhy = True
                    End If
                    If blnPhy = True Then
                        StrBuild.AppendLine("<tr>")
                        StrBuild.AppendLine("<td colspan='4' style='color: rgb(36, 36, 240); font-size: larger;font-weight: bold;'>Discussion Topics</td>")
                        StrBuild.AppendLine("</tr>")


                        ' Each printed topic shows its remark column, not its flag. DT_SMOKE = Y
                        ' with remark text prints that text. A Y with a null remark prints an
                        ' empty value, because ToString turns DBNull into an empty string.
                        If IsDBNull(drLong("DT_SMOKE")) = False AndAlso drLong("DT_SMOKE") = "Y" Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Smoking</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("DT_SMOKEREM").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If
                        If IsDBNull(drLong("DT_ALCOHOL")) = False AndAlso drLong("DT_ALCOHOL") = "Y" Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Alcohol</td>")
                            StrBuild.AppendLine("<td colspan='3'>:" & HttpUtility.HtmlEncode(drLong("DT_ALCOHOLREM").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("DT_DRUG")) = False AndAlso drLong("DT_DRUG") = "Y" Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Drug use</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("DT_DRUGREM").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If
                        If IsDBNull(drLong("DT_WORKPLAN")) = False AndAlso drLong("DT_WORKPLAN") = "Y" Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Work plan</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("DT_WORKPLANREM").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("DT_EXERCISE")) = False AndAlso drLong("DT_EXERCISE") = "Y" Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Exercise</td>")
                            StrBuild.AppendLine("<td colspan='3'> :" & HttpUtility.HtmlEncode(drLong("DT_EXERCISEREM").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("DT_COITUS")) = False AndAlso drLong("DT_COITUS") = "Y" Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Coitus</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("DT_COITUSREM").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("DT_REST")) = False AndAlso drLong("DT_REST") = "Y" Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Rest</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("DT_RESTREM").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If
                        If IsDBNull(drLong("DT_TRAVEL")) = False AndAlso drLong("DT_TRAVEL") = "Y" Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Travel</td>")
                            StrBuild.AppendLine("<td colspan='3'> :" & HttpUtility.HtmlEncode(drLong("DT_TRAVELREM").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("DT_PREMATURE")) = False AndAlso drLong("DT_PREMATURE") = "Y" Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Premature labour</td>")
                            StrBuild.AppendLine("<td colspan='3'> :" & HttpUtility.HtmlEncode(drLong("DT_PREMATUREREM").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("DT_PREGNANCY")) = False AndAlso drLong("DT_PREGNANCY") = "Y" Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Pregnancy Complications</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("DT_PREGNANCYREM").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("DT_PRENATAL")) = False AndAlso drLong("DT_PRENATAL") = "Y" Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Prenatal classes</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("DT_PRENATALREM").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("DT_DENTAL")) = False AndAlso drLong("DT_DENTAL") = "Y" Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Dental care</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("DT_DENTALREM").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        ' The ANC_RSKJVD flag pairs with the ANC_RSKJVDREM remark, while the
                        ' displayed label is fixed text.
                        If IsDBNull(drLong("ANC_RSKJVD")) = False AndAlso drLong("ANC_RSKJVD") = "Y" Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Risk of IVD</td>")
                            StrBuild.AppendLine("<td colspan='3'> :" & HttpUtility.HtmlEncode(drLong("ANC_RSKJVDREM").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("DT_BREASTFEED")) = False AndAlso drLong("DT_BREASTFEED") = "Y" Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Breast feeding</td>")
                            StrBuild.AppendLine("<td colspan='3'>:" & HttpUtility.HtmlEncode(drLong("DT_BREASTFEEDREM").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("DT_NUTRITION")) = False AndAlso drLong("DT_NUTRITION") = "Y" Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Nutrition</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("DT_NUTRITIONREM").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("DT_DIET")) = False AndAlso drLong("DT_DIET") = "Y" Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Diet</td>")
                            StrBuild.AppendLine("<td colspan='3'> :" & HttpUtility.HtmlEncode(drLong("DT_DIETREM").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("DT_BREASTCARE")) = False AndAlso drLong("DT_BREASTCARE") = "Y" Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Breast care</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("DT_BREASTCAREREM").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("DT_FMCOUNTS")) = False AndAlso drLong("DT_FMCOUNTS") = "Y" Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>FM Counts</td>")
                            StrBuild.AppendLine("<td colspan='3'> :" & HttpUtility.HtmlEncode(drLong("DT_FMCOUNTSREM").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("DT_PAINRELIEF")) = False AndAlso drLong("DT_PAINRELIEF") = "Y" Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Pain relief</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("DT_PAINRELIEFREM").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("DT_DELIVERYTYPE")) = False AndAlso drLong("DT_DELIVERYTYPE") = "Y" Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Delivery type</td>")
                            StrBuild.AppendLine("<td colspan='3'> :" & HttpUtility.HtmlEncode(drLong("DT_DELIVERYTYPEREM").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("DT_LABOURSUPP")) = False AndAlso drLong("DT_LABOURSUPP") = "Y" Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Labour support</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("DT_LABOURSUPPREM").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("DT_EARLYDISCHARGE")) = False AndAlso drLong("DT_EARLYDISCHARGE") = "Y" Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Early discharge</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("DT_EARLYDISCHARGEREM").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        ' Circumcision has no separate flag: the remark itself is the condition,
                        ' matching its test in the flag block above.
                        If IsDBNull(drLong("DT_CIRCUMREM")) = False Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Circumcision</td>")
                            StrBuild.AppendLine("<td colspan='3'>:" & HttpUtility.HtmlEncode(drLong("DT_CIRCUMREM").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If

                        If IsDBNull(drLong("DT_ROOM")) = False AndAlso drLong("DT_ROOM") = "Y" Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Room -in</td>")
                            StrBuild.AppendLine("<td colspan='3'>: " & HttpUtility.HtmlEncode(drLong("DT_ROOMREM").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If
                        ' Others is gated on the ANC_DTOTHER flag but prints the ANC_DTOTHERSREM
                        ' remark column, whose name differs from the flag by more than the REM
                        ' suffix.
                        If IsDBNull(drLong("ANC_DTOTHER")) = False AndAlso drLong("ANC_DTOTHER") = "Y" Then
                            StrBuild.AppendLine("<tr>")
                            StrBuild.AppendLine("<td>Others</td>")
                            StrBuild.AppendLine("<td colspan='3'>:" & HttpUtility.HtmlEncode(drLong("ANC_DTOTHERSREM").ToString()) & "</td>")
                            StrBuild.AppendLine("</tr>")
                        End If
                    End If
                    ' Closes the notes table and its panel wrappers. This block runs only when the
                    ' first notes row had an LMP.
                    StrBuild.AppendLine("</table>")
                    StrBuild.AppendLine("</div>")
                    StrBuild.AppendLine("</div>")
                    StrBuild.AppendLine("</td>")
                    StrBuild.AppendLine("</tr>")
                End If
            End If
            ' Closes the outer wrapper table opened before the first panel. With no panels the
            ' response is just this empty table.
            StrBuild.AppendLine("</table>")
            ' The whole fragment goes out in a single write, so the caller receives either the
            ' complete summary or, after an exception, nothing from this method.
            Response.Write(StrBuild.ToString())
        Catch ex As Exception
            ' Logs the method name, the exception message and the raw request URL through the
            ' shared log helper, passing the exception object as well. No error markup is written,
            ' so this method adds nothing to the response when it fails.
            objGenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

#End Region

End Class
