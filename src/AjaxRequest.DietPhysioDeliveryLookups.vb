' Builds HTML fragments for the diet, physiotherapy and delivery screens and writes them straight
' to the page response: type-ahead suggestion lists and two checkbox pickers. Each Sub gets a
' DataTable from a domain business-layer object, turns its rows into <li> items in a buffer, and
' makes one Response.Write at the end. Suggestion items pass the row's description and code to a
' client-side Insert function through JsArg, and mark the search word in the visible text with
' GenFunction.HighlightWord. The doctor and equipment pickers carry code and name in data-
' attributes instead, followed by hidden Ok/Cancel buttons. Failures go to the response in the
' diet list and to GenFunction.AddToLogFile elsewhere.
#Region "Imports"

Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core

Imports System.IO
Imports System.Drawing
Imports System.Web
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System
Imports System.Text
Imports System.Security.Cryptography

#End Region

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page

#Region "Diet Module"
    ''' <summary>
    ''' The three arguments go to GetDietGroupCombList unchanged, and each defaults to an empty
    ''' string. An empty result still sends a list holding one red "No Data Found" entry. The Catch
    ''' writes ex.Message to the response, so on failure the client gets the error text where the
    ''' list would be.
    ''' </summary>
    Private Sub NS_GetDietGroupCombList(Optional ByVal Searchval As String = "", Optional ByVal Dg_Code As String = "", Optional ByVal CsCode As String = "")
        Dim objDietEntry As New Cylaza.Mediware.CAS.Domain.InPatDietBookingBLL()
        Dim objDietList As New DataTable()
        Dim objstrBul As New StringBuilder()

        Try
            objDietList = objDietEntry.GetDietGroupCombList(Searchval, Dg_Code, CsCode)
            If (objDietList.Rows.Count > 0) Then
                objstrBul.AppendLine("<Ul>")
                For Each dr As DataRow In objDietList.Rows
                    ' Both the description and the search word are HTML-encoded before
                    ' HighlightWord sees them, so the word is matched in the same encoded form as
                    ' the text. For example, "a&b" becomes "a&amp;b" in both. The alias, in gray
                    ' parentheses, is highlighted the same way.
                    objstrBul.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDietTypeList('" & JsArg(dr("DietDesc")) & "','" & JsArg(dr("DietCode")) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("DietDesc").ToString()), HttpUtility.HtmlEncode(Searchval), "") & "<span style='color:gray;margin-left: 7px;'>(" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("DietAlias").ToString()), HttpUtility.HtmlEncode(Searchval), "") & ")</span></a></li>")
                Next
                objstrBul.AppendLine("</Ul>")
            Else
                objstrBul.AppendLine("<Ul>")
                objstrBul.AppendLine("<li><a><span style='color:red'>No Data Found</span></a></li>")
                objstrBul.AppendLine("</Ul>")
            End If
            Response.Write(objstrBul.ToString)
        Catch ex As Exception
            Response.Write(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' The arguments reach GetNurseStations in a different order (ou_code, sWord, rtCode) from this
    ''' signature. Unlike the diet list, an empty result writes nothing at all. An exception is only
    ''' logged, so the client gets an empty response in that case too.
    ''' </summary>
    Private Sub NS_NursingstationList(ByVal sWord As String, ByVal ou_code As String, Optional ByVal rtCode As String = "")
        Dim ObjDB As New Cylaza.Mediware.CAS.Domain.NurseStationBLL()
        Dim dt As New DataTable()
        Dim html As New StringBuilder

        Try


            dt = ObjDB.GetNurseStations(ou_code, sWord, rtCode)

            ' The <Ul> wrapper is added only when there are rows, so zero rows gives an empty
            ' string rather than an empty list.
            If dt.Rows.Count > 0 Then
                html.AppendLine("<Ul>")
            End If


            For Each dr As DataRow In dt.Rows
                html.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertNSList('" + JsArg(dr("NSC_DESC")) + "','" & JsArg(dr("NS_CODE")) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("NSC_DESC").ToString()), HttpUtility.HtmlEncode(sWord), "") & "</a></li>")
            Next

            If dt.Rows.Count > 0 Then
                html.AppendLine("</Ul>")
            End If

            Response.Write(html.ToString)
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

#End Region

#Region "PhysioTherapy Module"

    ''' <summary>
    ''' Takes every input from the request instead of from parameters. The AllProcedure flag picks
    ''' one of two data sources, and the result is rendered as a suggestion list like the others.
    ''' </summary>
    Private Sub PhysioTherapyProcedures()
        Dim ObjDB As New Cylaza.Mediware.CAS.Domain.PhysiotherapyBLL()
        Dim dt As New DataTable()
        Dim html As New StringBuilder

        Dim Sword As String = ""

        Dim objGen As New GenFunction

        Try

            Dim dtRegDate As DateTime
            Dim PsnNo As String = Request("PsnNo")
            Dim DoRemark As String = ""
            Dim Pt_No As String

            ' Request("Resultdate") returns Nothing when the key is missing, and Nothing = "" is
            ' True in VB, so the date is parsed only when a value was sent. Otherwise dtRegDate
            ' keeps the default DateTime value.
            If Not Request("Resultdate") = "" Then
                objGen.ConvertToDate(Request("Resultdate"), dtRegDate, "dd/MM/yyyy")
            End If

            ' With AllProcedure=Y, the procedures come from InvestigationBLL for the doctor in
            ' DoCode, using fixed filter arguments. PhysioCode, Resultdate, PsnNo, Pt_No and OPIP
            ' are ignored on this path.
            If Request("AllProcedure") = "Y" Then
                Dim objDiag As New Cylaza.Mediware.CAS.Domain.InvestigationBLL()
                dt = objDiag.LoadProcedureForFavourite(Request("DoCode"), "ALL", Request("sWord"), True, "O", "N", "")
            Else
                ' A PsnNo that isn't numeric makes CInt throw. Control then goes to the Catch,
                ' where the error is logged and nothing is written.
                dt = ObjDB.GetPhysioTherapyProcedures(Request("PhysioCode"), dtRegDate, CInt(Request("PsnNo")), Request("sWord"), Request("Pt_No"), Request("OPIP"))
            End If


            If dt.Rows.Count > 0 Then
                html.AppendLine("<Ul>")
            End If

            ' The search word is read here only for highlighting. The queries above read
            ' Request("sWord") themselves.
            Sword = Request("sWord")


            For Each dr As DataRow In dt.Rows
                html.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertProcedure('" + JsArg(dr("PDC_DESC")) + "','" & JsArg(dr("PD_CODE")) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("PDC_DESC").ToString()), HttpUtility.HtmlEncode(Sword), "") & "</a></li>")
            Next

            If dt.Rows.Count > 0 Then
                html.AppendLine("</Ul>")
            End If

            Response.Write(html.ToString)
        Catch ex As Exception
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Sends no filter: it passes two empty strings, so the picker lists whatever
    ''' PhysioTherapyDoctors returns for them. Every item gets the same 'Doctor' class and checked
    ''' attribute, and its checkbox is hidden, so the client script decides what is visible and
    ''' selected. With no rows, an empty string is written.
    ''' </summary>
    Private Sub PhysioTherapyDoctors()
        Dim ObjDB As New Cylaza.Mediware.CAS.Domain.PhysiotherapyBLL()
        Dim dt As New DataTable()
        Dim html As New StringBuilder

        Dim sWord As String = ""
        Dim sHtml As String = ""

        Dim classnm As String = ""
        Dim checkedProperty As String = ""

        Try
            dt = ObjDB.PhysioTherapyDoctors("", "")

            If dt.Rows.Count > 0 Then
                sHtml = "<ul>"
                For Each dr As DataRow In dt.Rows
                    classnm = " class='Doctor' "
                    checkedProperty = " checked='checked' "

                    ' The code and name are attribute-encoded into data- attributes, where the
                    ' client reads the selection. The visible name is HTML-encoded on its own, so
                    ' a quote or angle bracket in a name cannot break the markup.
                    sHtml = sHtml + "<li data-docode='" & HttpUtility.HtmlAttributeEncode(Convert.ToString(dr("DO_CODE"))) & "' data-docname='" & HttpUtility.HtmlAttributeEncode(dr("DOC_NAME").ToString()) & "'><a href='#' " & classnm & checkedProperty & " > " & HttpUtility.HtmlEncode(dr("DOC_NAME").ToString()) & "<input type='checkbox' " & classnm & " style='float: right;margin-right: 19px;top: 3px;border-style: none;display:none'/></a></li>"
                Next
                sHtml = sHtml + "</ul>"
                ' Both buttons start hidden. Their ids differ from the equipment picker's
                ' (btnEqOk/btnEqClose). Because this string is written straight to Response,
                ' runat='server' reaches the browser as a plain attribute.
                sHtml = sHtml + "<input type='button' class='NewButton' id='btnDrOk' value='Ok' runat='server' style='width: 55px;margin-left: 101px;margin-top: 2px;display:none'/>"
                sHtml = sHtml + "<input type='button' class='NewButton' id='btnDrClose' value='Cancel' runat='server' style='width: 55px;margin-left: 4px;display:none' />"
                html.AppendLine(sHtml)

            Else
                html.AppendLine(sHtml)
            End If
            Response.Write(html.ToString)
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

#End Region

#Region "Delivery Module"

    ''' <summary>
    ''' Request("Word") is used both as the query filter and as the word to highlight. An empty
    ''' result gives a red "No Data Found" item with no anchor, so there is nothing to click.
    ''' </summary>
    Private Sub NS_GetAnesthesiaType()
        Dim ObjDB As New Cylaza.Mediware.CAS.Domain.DeliveryEntryBLL()
        Dim dt As New DataTable()
        Dim html As New StringBuilder

        Dim sWord As String = ""
        Dim sHtml As String = ""

        Dim classnm As String = ""
        Dim checkedProperty As String = ""

        Try
            dt = ObjDB.GetAnesthesiaType(Request("Word"))

            If dt.Rows.Count > 0 Then
                html.AppendLine("<Ul>")
            End If
            sWord = Request("Word")
            For Each dr As DataRow In dt.Rows
                ' The description and code go through JsArg into the InsertAnestesiaType call. The
                ' visible text is encoded and highlighted as in the other lists.
                html.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertAnestesiaType('" + JsArg(dr("ANC_DESC")) + "','" & JsArg(dr("AN_CODE")) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("ANC_DESC").ToString()), HttpUtility.HtmlEncode(sWord), "") & "</a></li>")
            Next

            If dt.Rows.Count > 0 Then
                html.AppendLine("</Ul>")
            Else
                html.AppendLine("<Ul>")
                html.AppendLine("<li><span style='color:red'>No Data Found</span></li>")
                html.AppendLine("</Ul>")
            End If

            Response.Write(html.ToString)
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Same flow as the anaesthesia lookup: GetDeliveryType is filtered and highlighted by
    ''' Request("Word"), and an empty result shows "No Data Found".
    ''' </summary>
    Private Sub NS_GetDeliveryType()
        Dim ObjDB As New Cylaza.Mediware.CAS.Domain.DeliveryEntryBLL()
        Dim dt As New DataTable()
        Dim html As New StringBuilder

        Dim sWord As String = ""
        Dim sHtml As String = ""

        Dim classnm As String = ""
        Dim checkedProperty As String = ""

        Try
            dt = ObjDB.GetDeliveryType(Request("Word"))

            If dt.Rows.Count > 0 Then
                html.AppendLine("<Ul>")
            End If
            sWord = Request("Word")
            For Each dr As DataRow In dt.Rows
                html.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertDeliveryType('" + JsArg(dr("DTC_DESC")) + "','" & JsArg(dr("DT_CODE")) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("DTC_DESC").ToString()), HttpUtility.HtmlEncode(sWord), "") & "</a></li>")
            Next

            If dt.Rows.Count > 0 Then
                html.AppendLine("</Ul>")
            Else
                html.AppendLine("<Ul>")
                html.AppendLine("<li><span style='color:red'>No Data Found</span></li>")
                html.AppendLine("</Ul>")
            End If

            Response.Write(html.ToString)
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

    ''' <summary>
    ''' Same flow again, this time for units from GetUnits. The clicked description and code are
    ''' handed to InsertUnit.
    ''' </summary>
    Private Sub NS_GetUnits()
        Dim ObjDB As New Cylaza.Mediware.CAS.Domain.DeliveryEntryBLL()
        Dim dt As New DataTable()
        Dim html As New StringBuilder

        Dim sWord As String = ""
        Dim sHtml As String = ""

        Dim classnm As String = ""
        Dim checkedProperty As String = ""

        Try
            dt = ObjDB.GetUnits(Request("Word"))

            If dt.Rows.Count > 0 Then
                html.AppendLine("<Ul>")
            End If
            sWord = Request("Word")
            For Each dr As DataRow In dt.Rows
                html.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertUnit('" + JsArg(dr("UTC_DESC")) + "','" & JsArg(dr("UT_CODE")) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(dr("UTC_DESC").ToString()), HttpUtility.HtmlEncode(sWord), "") & "</a></li>")
            Next

            If dt.Rows.Count > 0 Then
                html.AppendLine("</Ul>")
            Else
                html.AppendLine("<Ul>")
                html.AppendLine("<li><span style='color:red'>No Data Found</span></li>")
                html.AppendLine("</Ul>")
            End If

            Response.Write(html.ToString)
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

#End Region

#Region "PhysioTherapy Equipments"
    ''' <summary>
    ''' Builds the equipment checkbox picker the same way as the doctor picker, but with no filter
    ''' argument at all. An empty table writes an empty string.
    ''' </summary>
    Private Sub PhysioTherapyEquipments()
        Dim ObjDB As New Cylaza.Mediware.CAS.Domain.PhysiotherapyBLL()
        Dim dt As New DataTable()
        Dim html As New StringBuilder

        Dim sWord As String = ""
        Dim sHtml As String = ""

        Dim classnm As String = ""
        Dim checkedProperty As String = ""

        Try
            dt = ObjDB.GetPhysioTherapyEquipments()

            If dt.Rows.Count > 0 Then
                sHtml = "<ul>"
                For Each dr As DataRow In dt.Rows
                    classnm = " class='Doctor' "
                    checkedProperty = " checked='checked' "

                    ' The name is trimmed and changed to proper case before it is used as both the
                    ' data attribute and the visible text. For example, "  TENS unit " becomes
                    ' "Tens Unit", so the client sees one consistent form.
                    sHtml = sHtml + "<li data-eqcode='" & HttpUtility.HtmlAttributeEncode(Convert.ToString(dr("EQ_CODE"))) & "' data-eqname='" & HttpUtility.HtmlAttributeEncode(StrConv(Trim(dr("EQ_NAME")), vbProperCase)) & "'><a href='#' " & classnm & checkedProperty & " >" & HttpUtility.HtmlEncode(StrConv(Trim(dr("EQ_NAME")), vbProperCase)) & "<input type='checkbox' " & classnm & " style='float: right;margin-right: 19px;top: 3px;border-style: none;display:none'/></a></li>"
                Next
                sHtml = sHtml + "</ul>"
                sHtml = sHtml + "<input type='button' class='NewButton' id='btnEqOk' value='Ok' runat='server' style='width: 55px;margin-left: 101px;margin-top: 2px;display:none'/>"
                sHtml = sHtml + "<input type='button' class='NewButton' id='btnEqClose' value='Cancel' runat='server' style='width: 55px;margin-left: 4px;display:none' />"
                html.AppendLine(sHtml)

            Else
                html.AppendLine(sHtml)
            End If
            Response.Write(html.ToString)
        Catch ex As Exception
            Dim objGen As New GenFunction
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub
#End Region

    Private Shared Function JsArg(ByVal value As Object) As String
        Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Convert.ToString(value)))
    End Function

End Class
