' Stand-in for the external drug database web service (DrugDatabase.Service in src/Web.config): serves
' POST /v1/html/drug_info and /v1/html/drug_interactions on http://127.0.0.1:PORT/ (the argument), JSON in,
' HTML in JSON out, computed from the request and drugs.json beside this file. A request without an
' authorisationId gets 401, one naming a drug that drugs.json does not hold gets 404.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web
Imports System.Web.Script.Serialization

Public Module DrugDb

    Private ReadOnly Json As New JavaScriptSerializer()
    Private Data As Dictionary(Of String, Object)

    Public Sub Main(ByVal args() As String)
        Data = Json.DeserializeObject(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "drugs.json")))
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("Drug database stand-in on http://127.0.0.1:" & args(0) & "/")
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Dim status As Integer = 200
            Dim answer As String
            Try
                Dim req As Dictionary(Of String, Object) = Json.DeserializeObject(New StreamReader(ctx.Request.InputStream).ReadToEnd())
                If String.IsNullOrEmpty(Convert.ToString(Value(req, "authorisationId"))) Then
                    status = 401 : answer = "not authorised"
                ElseIf ctx.Request.Url.AbsolutePath = "/v1/html/drug_info" Then
                    answer = Json.Serialize(New With {.data = DrugInfo(Value(req, "requestId"))})
                ElseIf ctx.Request.Url.AbsolutePath = "/v1/html/drug_interactions" Then
                    answer = Json.Serialize(New With {.data = New With {.html = Interactions(req)}})
                Else
                    status = 404 : answer = "no such service"
                End If
            Catch ex As KeyNotFoundException
                status = 404 : answer = ex.Message
            Catch ex As Exception
                status = 400 : answer = ex.Message
            End Try
            Dim bytes() As Byte = Encoding.UTF8.GetBytes(answer)
            ctx.Response.StatusCode = status
            ctx.Response.ContentType = If(status = 200, "application/json", "text/plain")
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
            ctx.Response.Close()
        Loop
    End Sub

    Private Function Value(ByVal d As Dictionary(Of String, Object), ByVal key As String) As Object
        Return If(d.ContainsKey(key), d(key), Nothing)
    End Function

    ''' <summary>The drug's entry; an unknown code throws KeyNotFoundException.</summary>
    Private Function Drug(ByVal code As Object) As Dictionary(Of String, Object)
        Dim drugs As Dictionary(Of String, Object) = Data("drugs")
        If Not drugs.ContainsKey(Convert.ToString(code)) Then Throw New KeyNotFoundException("unknown drug " & Convert.ToString(code))
        Return drugs(code)
    End Function

    Private Function DrugInfo(ByVal code As Object) As String
        Dim sb As New StringBuilder()
        Dim d As Dictionary(Of String, Object) = Drug(code)
        sb.Append("<h3>" & HttpUtility.HtmlEncode(d("name")) & "</h3><table>")
        For Each k As String In New String() {"class", "uses", "dose", "lactation"}
            sb.Append("<tr><th>" & k & "</th><td>" & HttpUtility.HtmlEncode(d(k)) & "</td></tr>")
        Next
        Return sb.Append("</table>").ToString()
    End Function

    ''' <summary>The interactions among the generic codes and between them and the allergy codes.</summary>
    Private Function Interactions(ByVal req As Dictionary(Of String, Object)) As String
        Dim codes As New List(Of String)
        For Each c As Object In If(Value(req, "genericCodes"), New Object() {})
            Drug(c)
            codes.Add(c)
        Next
        Dim allergies As New List(Of String)
        For Each a As Object In If(Value(req, "allergyCodes"), New Object() {}) : allergies.Add(a) : Next
        Dim sb As New StringBuilder()
        For Each i As Dictionary(Of String, Object) In Data("interactions")
            Dim pair() As Object = i("drugs")
            If codes.Contains(pair(0)) AndAlso codes.Contains(pair(1)) Then
                sb.Append("<tr><td>" & HttpUtility.HtmlEncode(Drug(pair(0))("name") & " + " & Drug(pair(1))("name")) & "</td><td>" & i("severity") & "</td><td>" & HttpUtility.HtmlEncode(i("effect")) & "</td></tr>")
            End If
        Next
        For Each a As Dictionary(Of String, Object) In Data("allergies")
            If allergies.Contains(a("allergy")) AndAlso codes.Contains(a("drug")) Then
                sb.Append("<tr><td>" & HttpUtility.HtmlEncode(Drug(a("drug"))("name")) & " + allergy " & HttpUtility.HtmlEncode(a("allergy")) & "</td><td>Allergy</td><td>" & HttpUtility.HtmlEncode(a("effect")) & "</td></tr>")
            End If
        Next
        Dim checkedFor As String = ""
        Dim p As Dictionary(Of String, Object) = Value(req, "patientProfile")
        If p IsNot Nothing Then checkedFor = "<p>Patient: " & HttpUtility.HtmlEncode(p("gender")) & ", " & p("yearAge") & "y " & p("monthAge") & "m " & p("dayAge") & "d" & If(CBool(p("lactating")), ", lactating", "") & "</p>"
        For Each icd As Dictionary(Of String, Object) In If(Value(req, "icdCodes"), New Object() {})
            checkedFor &= "<p>Diagnosis: " & HttpUtility.HtmlEncode(icd("icdCode") & " (" & icd("icdCodeType") & ")") & "</p>"
        Next
        If sb.Length = 0 Then Return checkedFor & "<p>No interactions found.</p>"
        Return checkedFor & "<table><tr><th>Drugs</th><th>Severity</th><th>Effect</th></tr>" & sb.ToString() & "</table>"
    End Function

End Module
