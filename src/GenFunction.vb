Imports System.Configuration
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' General functions shared by the pages: logging, date conversion, settings and HTTP calls.
''' </summary>
Public Class GenFunction

    ''' <summary>
    ''' Appends the message and the exception to the day's log file in the site's Log folder.
    ''' </summary>
    Public Shared Sub AddToLogFile(ByVal sMessage As String, Optional ByVal ex As Exception = Nothing, Optional ByVal sUserCode As String = "", Optional ByVal sModule As String = "")
        Dim sFolder As String = Path.Combine(System.Web.HttpRuntime.AppDomainAppPath, "Log")
        Directory.CreateDirectory(sFolder)
        Dim sb As New StringBuilder()
        sb.AppendLine(DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss", CultureInfo.InvariantCulture) & " " & sUserCode & " " & sModule & " " & sMessage)
        If ex IsNot Nothing Then sb.AppendLine(ex.ToString())
        SyncLock GetType(GenFunction)
            File.AppendAllText(Path.Combine(sFolder, "Log_" & DateTime.Today.ToString("yyyyMMdd") & ".txt"), sb.ToString())
        End SyncLock
    End Sub

    ''' <summary>
    ''' Parses sDate in the given format (by default dd/MM/yyyy); returns False and leaves dDate unchanged when it does not fit.
    ''' </summary>
    Public Function ConvertToDate(ByVal sDate As String, ByRef dDate As Date, Optional ByVal sFormat As String = "dd/MM/yyyy") As Boolean
        Dim dValue As Date
        If Not Date.TryParseExact(sDate, sFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, dValue) Then Return False
        dDate = dValue
        Return True
    End Function

    Public Function ConvertToTime(ByVal sTime As String, ByRef dTime As Date, ByVal sFormat As String) As Boolean
        Return ConvertToDate(sTime, dTime, sFormat)
    End Function

    Public Shared Function GetConfiguration(ByVal sKey As String) As String
        Return ConfigurationManager.AppSettings(sKey)
    End Function

    ''' <summary>
    ''' Formats a date value (by default as dd/MM/yyyy); a null or DBNull value gives an empty string.
    ''' </summary>
    Public Function GetDateString(ByVal oDate As Object, Optional ByVal sFormat As String = "dd/MM/yyyy") As String
        If oDate Is Nothing OrElse IsDBNull(oDate) Then Return ""
        Return CDate(oDate).ToString(sFormat, CultureInfo.InvariantCulture)
    End Function

    Public Function GetLocalTime(ByVal oTime As Object, ByVal sFormat As String) As String
        If oTime Is Nothing OrElse IsDBNull(oTime) Then Return ""
        Dim dTime As Date = CDate(oTime)
        If dTime.Kind = DateTimeKind.Utc Then dTime = dTime.ToLocalTime()
        Return dTime.ToString(sFormat, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Wraps every occurrence of sWord in sText, ignoring case, with sFormat ({0} is the text
    ''' found); an empty format marks it in red.
    ''' </summary>
    Public Shared Function HighlightWord(ByVal sText As String, ByVal sWord As String, Optional ByVal sFormat As String = "") As String
        If String.IsNullOrEmpty(sText) OrElse String.IsNullOrEmpty(sWord) Then Return sText
        If sFormat = "" Then sFormat = "<span style='color:red'>{0}</span>"
        Return Regex.Replace(sText, Regex.Escape(sWord), Function(m) String.Format(sFormat, m.Value), RegexOptions.IgnoreCase)
    End Function

    ''' <summary>
    ''' Sends sBody to sUrl and puts the answer in sResponse; returns False when the call fails.
    ''' </summary>
    Public Shared Function SendRequest(ByVal sUrl As String, ByVal sBody As String, ByVal sMethod As String, ByRef sResponse As String, ByVal headers As Dictionary(Of String, String)) As Boolean
        Try
            Dim req As HttpWebRequest = CType(WebRequest.Create(sUrl), HttpWebRequest)
            req.Method = sMethod
            For Each h As KeyValuePair(Of String, String) In headers
                If h.Key = "Content-Type" Then req.ContentType = h.Value Else req.Headers(h.Key) = h.Value
            Next
            If sMethod <> "GET" Then
                Dim bytes() As Byte = Encoding.UTF8.GetBytes(sBody)
                Using s As Stream = req.GetRequestStream()
                    s.Write(bytes, 0, bytes.Length)
                End Using
            End If
            Using resp As WebResponse = req.GetResponse()
                Using rdr As New StreamReader(resp.GetResponseStream())
                    sResponse = rdr.ReadToEnd()
                End Using
            End Using
            Return True
        Catch ex As WebException
            AddToLogFile("Method : SendRequest , Exception: " & ex.Message & " Url : " & sUrl, ex)
            Return False
        End Try
    End Function

End Class
