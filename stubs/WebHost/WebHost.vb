' Stand-in for IIS: serves the site folder given as the first argument on http://127.0.0.1:PORT/
' (the second argument), handing each request to the ASP.NET pipeline through System.Web.Hosting.
' Verb, path, query, headers and body go in; status, headers and body come back.
Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Web
Imports System.Web.Hosting

Public Module WebHost

    Private Site As String
    Private Host As AppHost

    Public Sub Main(ByVal args() As String)
        Site = Path.GetFullPath(args(0))
        Host = NewHost()
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & args(1) & "/")
        listener.Start()
        Console.WriteLine("Listening on http://127.0.0.1:" & args(1) & "/")
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            ThreadPool.QueueUserWorkItem(Sub() Serve(ctx))
        Loop
    End Sub

    ''' <summary>
    ''' The site's application; a new one when ASP.NET has unloaded the old (Web.config or bin changed), as IIS restarts it.
    ''' </summary>
    Private Function NewHost() As AppHost
        Return CType(ApplicationHost.CreateApplicationHost(GetType(AppHost), "/", Site), AppHost)
    End Function

    Private Sub Serve(ByVal ctx As HttpListenerContext)
        Try
            Dim body As New MemoryStream()
            ctx.Request.InputStream.CopyTo(body)
            Dim headers As New List(Of String)
            For Each sName As String In ctx.Request.Headers.AllKeys
                headers.Add(sName)
                headers.Add(ctx.Request.Headers(sName))
            Next
            Dim status As Integer
            Dim outHeaders() As String = Nothing
            Dim outBody() As Byte = Nothing
            Dim h As AppHost = Host
            Try
                h.Process(ctx.Request.HttpMethod, ctx.Request.Url.AbsolutePath, ctx.Request.Url.Query.TrimStart("?"c), headers.ToArray(), body.ToArray(), status, outHeaders, outBody)
            Catch ex As AppDomainUnloadedException
                SyncLock GetType(AppHost)
                    If Host Is h Then Host = NewHost()
                End SyncLock
                Host.Process(ctx.Request.HttpMethod, ctx.Request.Url.AbsolutePath, ctx.Request.Url.Query.TrimStart("?"c), headers.ToArray(), body.ToArray(), status, outHeaders, outBody)
            End Try
            ctx.Response.StatusCode = status
            For i As Integer = 0 To outHeaders.Length - 2 Step 2
                If outHeaders(i) = "Content-Type" Then
                    ctx.Response.ContentType = outHeaders(i + 1)
                ElseIf outHeaders(i) <> "Content-Length" Then
                    ctx.Response.AppendHeader(outHeaders(i), outHeaders(i + 1))
                End If
            Next
            ctx.Response.OutputStream.Write(outBody, 0, outBody.Length)
        Catch ex As Exception
            Console.Error.WriteLine(ex)
            ctx.Response.StatusCode = 500
        Finally
            ctx.Response.Close()
        End Try
    End Sub

End Module

''' <summary>
''' Lives in the site's application domain and runs one request there.
''' </summary>
Public Class AppHost
    Inherits MarshalByRefObject

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    Public Sub Process(ByVal verb As String, ByVal path As String, ByVal query As String, ByVal headers() As String, ByVal body() As Byte,
                       ByRef status As Integer, ByRef outHeaders() As String, ByRef outBody() As Byte)
        Dim wr As New WorkerRequest(verb, path.TrimStart("/"c), query, headers, body)
        HttpRuntime.ProcessRequest(wr)
        ' ASP.NET's whole response is collected here before anything is written to the client, so
        ' output a page flushes early reaches the client only when the request ends, unlike IIS,
        ' which sends flushed output as it is written.
        wr.Done.WaitOne()
        status = wr.Status
        outHeaders = wr.OutHeaders.ToArray()
        outBody = wr.OutBody.ToArray()
    End Sub

End Class

Public Class WorkerRequest
    Inherits SimpleWorkerRequest

    Private ReadOnly _verb As String
    Private ReadOnly _headers() As String
    Private ReadOnly _body() As Byte
    Public ReadOnly Done As New ManualResetEvent(False)
    Public Status As Integer = 200
    Public ReadOnly OutHeaders As New List(Of String)
    Public ReadOnly OutBody As New MemoryStream()

    Public Sub New(ByVal verb As String, ByVal page As String, ByVal query As String, ByVal headers() As String, ByVal body() As Byte)
        MyBase.New(page, query, TextWriter.Null)
        _verb = verb
        _headers = headers
        _body = body
    End Sub

    Public Overrides Function GetHttpVerbName() As String
        Return _verb
    End Function

    Public Overrides Function GetUnknownRequestHeader(ByVal name As String) As String
        For i As Integer = 0 To _headers.Length - 2 Step 2
            If String.Equals(_headers(i), name, StringComparison.OrdinalIgnoreCase) Then Return _headers(i + 1)
        Next
        Return Nothing
    End Function

    Public Overrides Function GetKnownRequestHeader(ByVal index As Integer) As String
        Return GetUnknownRequestHeader(GetKnownRequestHeaderName(index))
    End Function

    Public Overrides Function GetUnknownRequestHeaders() As String()()
        Dim unknown As New List(Of String())
        For i As Integer = 0 To _headers.Length - 2 Step 2
            If GetKnownRequestHeaderIndex(_headers(i)) < 0 Then unknown.Add(New String() {_headers(i), _headers(i + 1)})
        Next
        Return unknown.ToArray()
    End Function

    Public Overrides Function GetPreloadedEntityBody() As Byte()
        Return _body
    End Function

    Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
        Return True
    End Function

    Public Overrides Sub SendStatus(ByVal statusCode As Integer, ByVal statusDescription As String)
        ' The status description is dropped, so the client gets HttpListener's standard reason
        ' phrase for the code, unlike IIS, which sends the description the application set.
        Status = statusCode
    End Sub

    Public Overrides Sub SendKnownResponseHeader(ByVal index As Integer, ByVal value As String)
        SendUnknownResponseHeader(GetKnownResponseHeaderName(index), value)
    End Sub

    Public Overrides Sub SendUnknownResponseHeader(ByVal name As String, ByVal value As String)
        OutHeaders.Add(name)
        OutHeaders.Add(value)
    End Sub

    Public Overrides Sub SendResponseFromMemory(ByVal data() As Byte, ByVal length As Integer)
        OutBody.Write(data, 0, length)
    End Sub

    Public Overrides Sub EndOfRequest()
        Done.Set()
    End Sub

End Class
