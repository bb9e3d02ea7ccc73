Imports System.Web.Services
Imports Cylaza.Mediware.CAS.Domain
Imports System.Text
Imports System.Globalization
Imports Cylaza.Mediware.CAS.Core
Imports System.Web

Partial Public Class AjaxRequest
    Inherits System.Web.UI.Page


#Region "Medical dictionary"
    ''' <summary>
    ''' Page web method returning dictionary words matching paramData("word"), with 10 passed to
    ''' GetDictionaryWords. Each row becomes a map whose id is a 1-based sequence, whose name and
    ''' title both hold mdc_word, and whose description is empty. A missing "word" key or a lookup
    ''' failure is logged and the list built so far is returned.
    ''' </summary>
    <WebMethod()>
    Public Shared Function MedicalDictionary(paramData As Dictionary(Of String, String)) As List(Of Dictionary(Of String, String))
        Dim GenFunction As New GenFunction
        Dim EMRItemBll As New EMRItemBLL
        Dim dt As New DataTable
        Dim sb As New StringBuilder
        Dim index As Integer
        Dim _List As New List(Of Dictionary(Of String, String))
        index = 0
        Try

            ' Single quotes in the word are doubled before it reaches the data layer.
            dt = EMRItemBll.GetDictionaryWords(paramData("word").Replace("'", "''"), 10)

            For Each r As DataRow In dt.Rows
                Dim _Med As New Dictionary(Of String, String)
                index = index + 1
                ' The integer counter is converted to a string on Add, so the third row gets id
                ' "3".
                _Med.Add("id", index)
                _Med.Add("name", r("mdc_word"))
                _Med.Add("title", r("mdc_word"))
                _Med.Add("description", "")
                _List.Add(_Med)
            Next
            Return _List

        Catch ex As Exception
            GenFunction.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")

            Return _List

        End Try
    End Function


#End Region
#Region "Template list"
    ''' <summary>
    ''' Page web method returning EMR templates as id/name/title/description maps for the given
    ''' Type, word and DoCode. Any missing key or failure is logged, and the list built so far is
    ''' returned.
    ''' </summary>
    <WebMethod()>
    Public Shared Function GetEMRTemplate(paramData As Dictionary(Of String, String)) As List(Of Dictionary(Of String, String))
        Dim EMRItemBll As New EMRItemBLL
        Dim dt As New DataTable
        Dim sb As New StringBuilder
        Dim index As Integer
        Dim _List As New List(Of Dictionary(Of String, String))
        index = 0

        Try
            Dim Type As String
            Dim word As String
            Dim From As String

            Dim DoCode As String
            ' Quotes are doubled first, then each comma becomes ',' so that A,B turns into A','B,
            ' the form of items inside a single-quoted list.
            Type = paramData("Type").Replace("'", "''").Replace(",", "','")
            word = paramData("word").Replace("'", "''")
            ' The first character of word is dropped, so "#fever" becomes "fever", and a word of
            ' one character or fewer becomes empty.
            If word.Length > 1 Then
                word = word.Substring(1)
            Else
                word = ""
            End If

            From = paramData("From").Replace("'", "''")
            DoCode = paramData("DoCode").Replace("'", "''")
            dt = EMRItemBll.GetTemplates(Type, word, "", DoCode, True)
            For Each r As DataRow In dt.Rows
                Dim _Med As New Dictionary(Of String, String)
                index = index + 1
                _Med.Add("id", index)
                ' Appending "" turns a DBNull description or keyword into an empty string.
                _Med.Add("name", r("TMC_DESC") & "")
                _Med.Add("title", r("TMC_KEYWORD") & "")
                _Med.Add("description", "")
                _List.Add(_Med)
            Next
            Return _List

        Catch ex As Exception
            Dim GenF As New GenFunction
            GenF.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")

            Return _List

        End Try
    End Function

#End Region

#Region "Incident"
    ''' <summary>
    ''' Writes a list of incident categories matching sWord as links calling InsertIncidentcategory.
    ''' The description is JavaScript-encoded and then attribute-encoded for the onclick. Both the
    ''' description and the word are HTML-encoded before highlighting, so matching happens on the
    ''' encoded text. With no rows an empty body is written. Errors are logged.
    ''' </summary>
    Private Sub Quality_IncidentCategory(ByVal sWord As String)

        Dim bLL As New IncidentReportBLL
        Dim dtIncid As New DataTable
        Dim sb As New StringBuilder

        Try

            dtIncid = bLL.LoadIncidentTypes(sWord)

            If dtIncid.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If

            For Each r As DataRow In dtIncid.Rows
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertIncidentcategory('" & r("IM_CODE") & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(r("IMC_DESC").ToString)) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(r("IMC_DESC").ToString), HttpUtility.HtmlEncode(sWord), "") & "</a></li>")
            Next

            If dtIncid.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If

            Response.Write(sb.ToString())

        Catch ex As Exception
            Dim GenF As New GenFunction
            GenF.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Like the category list, but for incident types within Code. Each link passes the type code
    ''' and description together with its category code and description to InsertIncidentType.
    ''' </summary>
    Private Sub Quality_IncidentType(ByVal Code As String, ByVal sWord As String)

        Dim bLL As New IncidentReportBLL
        Dim dtIncid As New DataTable
        Dim sb As New StringBuilder

        Try

            dtIncid = bLL.LoadIncidents(Code, sWord, "")

            If dtIncid.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If

            For Each r As DataRow In dtIncid.Rows
                sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertIncidentType('" & r("ID_CODE") & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(r("IDC_DESC").ToString)) & "','" & r("IM_CODE") & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(r("IMC_DESC").ToString)) & "');"">" & GenFunction.HighlightWord(HttpUtility.HtmlEncode(r("IDC_DESC").ToString), HttpUtility.HtmlEncode(sWord), "") & "</a></li>")
            Next

            If dtIncid.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If

            Response.Write(sb.ToString())

        Catch ex As Exception
            Dim GenF As New GenFunction
            GenF.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes notification cards for incidents reported in the last five days through today.
    ''' pendingCnt counts status E rows whose concerned HOD is the session user. chatCount counts
    ''' rows with no HOD assigned. A card appears only when its count is above zero and the user's
    ''' QA menu contains the matching unique id. For example, three unassigned incidents plus the
    ''' NEWINCIDENTPOPUP menu entry give one New Incident card with count 3.
    ''' </summary>
    Private Sub Quality_GetNotifications()

        Dim dtIncid As New DataTable
        Dim GenFunction As New GenFunction
        Dim chatCount As String = "0"

        Dim bLL As New IncidentReportBLL

        Dim Genfunc As New GenFunction
        Dim sb As New StringBuilder
        Dim menuBll As New MenuBLL
        Dim dt As New DataTable
        Dim dtStartDate As Date
        Dim pendingCnt As Integer
        Dim newIncidentMnu As String = ""
        Dim pndIncidentMnu As String = ""
        Dim strEndDate As Date

        Dim endDate As String
        Dim stDate As String


        Try

            ' Formatting to dd/MM/yyyy and parsing back drops the time of day, so both range ends
            ' fall at midnight.
            endDate = DateTime.Now.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
            stDate = DateTime.Now.AddDays(-5).ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)

            Genfunc.ConvertToDate(endDate, strEndDate, "dd/MM/yyyy")
            Genfunc.ConvertToDate(stDate, dtStartDate, "dd/MM/yyyy")

            dtIncid = bLL.GetIncidentReport("", dtStartDate, strEndDate, "E", "", "", "", False)

            If Not dtIncid Is Nothing AndAlso dtIncid.Rows.Count > 0 Then
                Dim hodcode As String = Session("UserCode")

                ' The session user code is placed into the Select filter as a quoted literal.
                pendingCnt = dtIncid.Select("INDSTATUS='E' and IRC_CONCERNEDHOD='" & hodcode & "'").Count
            End If
            ' chatCount is checked separately, so an incident table that is Nothing or empty keeps
            ' it at "0".
            If Not dtIncid Is Nothing AndAlso dtIncid.Select("IRC_CONCERNEDHOD is null").Count > 0 Then
                chatCount = dtIncid.Select("IRC_CONCERNEDHOD is null").Count
            Else
                chatCount = "0"
            End If

            dt = menuBll.GetUserMenuData(Session("HoCode"), Session("UserCode"), Session("UserName"), "QA", "S", "")

            If dt.Rows.Count > 0 Then
                Dim testNewInc() As DataRow = dt.Select("CMENU_UNIQUEID='NEWINCIDENTPOPUP'")
                If testNewInc.Length > 0 Then
                    newIncidentMnu = "Y"
                End If

                Dim testPendInc() As DataRow = dt.Select("CMENU_UNIQUEID='PENDINCIDENTPOPUP'")
                If testPendInc.Length > 0 Then
                    pndIncidentMnu = "Y"
                End If

            End If


            ' Val turns the count string into a number for the comparison. The And operator
            ' evaluates both sides.
            If Val(chatCount) > 0 And newIncidentMnu = "Y" Then
                sb.AppendLine(MakeNotificationCard("NewIncident", "New Incident", 0, chatCount, "../NS/IncidentPendingList.aspx?PageStatus=E&CallFrom=Popup", True))

            End If
            If Val(pendingCnt) > 0 And pndIncidentMnu = "Y" Then
                sb.AppendLine(MakeNotificationCard("PendingIncidents", "Pending Incidents", 0, pendingCnt, "../NS/IncidentPendingList.aspx?PageStatus=E&HOD=" & Session("UserCode"), True))
            End If

            Response.Write(sb.ToString())

        Catch ex As Exception
            GenFunction.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Writes an autocomplete list of incident locations matching sWord. The location text is
    ''' escaped only by replacing ' with \'. When ctrlId is present it is encoded and passed before
    ''' HL_CODE; otherwise HL_CODE is the second argument. Exceptions are swallowed with nothing
    ''' logged or written.
    ''' </summary>
    Private Sub LoadLocation(ByVal sWord As String)

        Dim bLL As New IncidentReportBLL
        Dim dtIncid As New DataTable
        Dim sb As New StringBuilder

        Try

            dtIncid = bLL.LoadIncidLocations(sWord)

            If dtIncid.Rows.Count > 0 Then
                sb.AppendLine("<Ul>")
            End If

            If Request("ctrlId") <> "" Then
                For Each r As DataRow In dtIncid.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertLocation('" + r("HLC_LOCATION").ToString.Replace("'", "\'") & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Request("ctrlId"))) & "','" & r("HL_CODE") & "');"">" & GenFunction.HighlightWord(r("HLC_LOCATION").ToString, sWord, "") & "</a></li>")
                Next
            Else
                For Each r As DataRow In dtIncid.Rows
                    sb.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertLocation('" + r("HLC_LOCATION").ToString.Replace("'", "\'") & "','" & r("HL_CODE") & "');"">" & GenFunction.HighlightWord(r("HLC_LOCATION").ToString, sWord, "") & "</a></li>")
                Next
            End If

            If dtIncid.Rows.Count > 0 Then
                sb.AppendLine("</Ul>")
            End If

            Response.Write(sb.ToString())

        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Chat History"
    ''' <summary>
    ''' Page web method returning the chat history as ElliderChat objects. It returns an empty list
    ''' unless the session holds a UserCode equal to the UserCode argument. LastChatId passes
    ''' through Val, so non-numeric text becomes 0, and 100 is passed as the count.
    ''' </summary>
    <WebMethod()>
    Public Shared Function LoadChatHistory(UserCode As String, MhCode As String, LastChatId As String) As List(Of ElliderChat)
        Dim GenFunction As New GenFunction()
        Dim EntityList As New List(Of ElliderChat)
        Dim BL As New SettingsBLL
        Dim dt As New DataTable

        Try
            If IsNothing(HttpContext.Current.Session("UserCode")) OrElse UserCode <> HttpContext.Current.Session("UserCode") Then
                Return EntityList
            End If
            dt = BL.LoadChatHistory(UserCode, MhCode, Val(LastChatId), 100)

            If dt.Rows.Count > 0 Then
                For Each dr As DataRow In dt.Rows
                    Dim chat As New ElliderChat
                    chat.msg = dr("UCC_MESSAGE")
                    ' The sender and recipient IDs are each the user code concatenated with
                    ' MH_CODE. ToUsname is the session user's real name for every message.
                    chat.Uscode = dr("US_CODE") & dr("MH_CODE")
                    chat.ToUsCode = dr("UCC_TOUSCODE") & dr("MH_CODE")
                    chat.ToUsname = System.Web.HttpContext.Current.Session("UserRealName")
                    chat.FromUserName = dr("USC_NAME")
                    chat.GroupChat = dr("UCC_GROUPCHAT")
                    chat.Viewed = dr("UCC_VIEWED")
                    chat.GroupChatUsCode = dr("US_CODE")
                    chat.ChatTime = dr("UCD_DATE")
                    chat.ChatTimeID = dr("UCC_ID")
                    EntityList.Add(chat)
                Next
            End If
            Return EntityList

        Catch ex As Exception
            GenFunction.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            Return EntityList
        End Try
    End Function
#End Region

#Region "DrugDatabase JSON Objects"
    ''' <summary>
    ''' Page web method that fetches drug information HTML from an external drug database service.
    ''' It requires a session UserCode and reads the service URL and authorisation ID from
    ''' configuration. It maps the item to its drug database code, POSTs the request as JSON, and
    ''' deserializes the reply into DrugInfoHtml. Each failure path returns a DrugInfoHtml whose
    ''' data holds a short bold message instead.
    ''' </summary>
    <WebMethod()>
    Public Shared Function GetDrugInfo(druginfoRequest As DrugDatabase.DrugInfoRequest) As DrugDatabase.DrugInfoHtml
        Dim GenFunction As New GenFunction()
        Dim drugDatabaseService As String
        Dim webserviceResponse As DrugDatabase.DrugInfoHtml = New DrugDatabase.DrugInfoHtml()
        Dim drugdbAuthenticationCode As String
        Dim sendResponse As Boolean
        Try
            If IsNothing(HttpContext.Current.Session("UserCode")) Then
                Throw New Exception("Session expired")
            End If
            'System settings
            drugDatabaseService = GenFunction.GetConfiguration("DrugDatabase.Service")
            ' An empty authorisation ID skips the whole lookup and returns the "not configured"
            ' message.
            drugdbAuthenticationCode = GenFunction.GetConfiguration("DrugDatabase.AuthID")
            If Not String.IsNullOrEmpty(drugdbAuthenticationCode) Then
                Dim medicineBll As New MedicineBLL()
                Dim headers As Dictionary(Of String, String)
                Dim drugDbCode As DataTable
                Dim isExternalMed As Boolean
                isExternalMed = False

                ' The request object is changed in place: authorisationId is set from
                ' configuration, and requestId is replaced below by the mapped code before
                ' serialization.
                druginfoRequest.authorisationId = drugdbAuthenticationCode
                headers = New Dictionary(Of String, String)
                headers.Add("Content-Type", "application/json")
                If Not String.IsNullOrEmpty(druginfoRequest.externalMedicine) Then
                    ' Only the value "Y" selects the external-medicine lookup; any other value, or
                    ' an empty one, keeps it False.
                    isExternalMed = IIf(druginfoRequest.externalMedicine = "Y", True, False)
                End If
                drugDbCode = medicineBll.GetDrugDbCode(druginfoRequest.requestType, druginfoRequest.requestId, isExternalMed)
                If Not IsNothing(drugDbCode) AndAlso drugDbCode.Rows.Count > 0 Then
                    ' Appending "" turns a DBNull mapping into an empty string, which leads to the
                    ' "not mapped" message.
                    druginfoRequest.requestId = drugDbCode.Rows(0)("DrugDbCode") & ""
                Else
                    druginfoRequest.requestId = ""
                End If
                If Not String.IsNullOrEmpty(druginfoRequest.requestId) Then
                    Dim objDeserialize As New System.Web.Script.Serialization.JavaScriptSerializer
                    Dim webserviceRequest As String
                    webserviceRequest = objDeserialize.Serialize(druginfoRequest)
                    Dim strResponse As String = ""

                    ' The endpoint is the configured base URL plus /v1/html/drug_info. strResponse
                    ' is filled by SendRequest and deserialized only when it reports success.
                    sendResponse = GenFunction.SendRequest(drugDatabaseService & "/v1/html/drug_info", webserviceRequest, "POST", strResponse, headers)
                    If sendResponse Then
                        Dim objHtmlResponse As New System.Web.Script.Serialization.JavaScriptSerializer
                        webserviceResponse = objHtmlResponse.Deserialize(Of DrugDatabase.DrugInfoHtml)(strResponse)
                    Else
                        webserviceResponse.data = "<b>Error occured while fetching information from drug database</b>"
                    End If
                Else
                    webserviceResponse.data = "<b>This item is not mapped with drug database.</b>"
                End If
            Else
                webserviceResponse.data = "<b>Drug database not configured</b>"
            End If
            Return webserviceResponse
        Catch ex As Exception
            ' The thrown "Session expired" exception ends up here too, so it is logged and the
            ' client receives the generic error text.
            GenFunction.AddToLogFile("Method : " + System.Reflection.MethodBase.GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + HttpContext.Current.Request.RawUrl, ex, "", "")
            webserviceResponse.data = "<b>Error occured while fetching information from drug database</b>"
            Return webserviceResponse
        End Try
    End Function

#End Region

End Class
