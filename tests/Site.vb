Imports System.Net
Imports System.Net.Http
Imports Npgsql

''' <summary>
''' Reaches the running site (stubs/WebHost on 127.0.0.1:8080) and its database (127.0.0.1:5433).
''' </summary>
Public Module Site

    Private ReadOnly Client As New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer()}) With {.BaseAddress = New Uri("http://127.0.0.1:8080/")}

    ''' <summary>Signs in through the stand-in once, then GETs AjaxRequest.aspx?Method=query.</summary>
    Public Function Job(ByVal query As String) As String
        Static signedIn As Boolean
        If Not signedIn Then
            Client.GetStringAsync("SignIn.axd?HoCode=H1&UserCode=U1&UserName=nurse&DoCode=D1").Wait()
            signedIn = True
        End If
        Return Client.GetStringAsync("AjaxRequest.aspx?Method=" & query).Result
    End Function

    ''' <summary>Signs in through the stand-in, then POSTs json to the page method AjaxRequest.aspx/name; returns the answer with its \u escapes undone.</summary>
    Public Function PageMethod(ByVal name As String, ByVal json As String) As String
        Client.GetStringAsync("SignIn.axd?HoCode=H1&UserCode=U1&UserName=nurse&DoCode=D1").Wait()
        Dim answer As HttpResponseMessage = Client.PostAsync("AjaxRequest.aspx/" & name, New StringContent(json, Text.Encoding.UTF8, "application/json")).Result
        Return Text.RegularExpressions.Regex.Unescape(answer.EnsureSuccessStatusCode().Content.ReadAsStringAsync().Result)
    End Function

    ''' <summary>
    ''' A day of the scheduler tests, formatted: the Monday at least 30 days ahead (the views give no new
    ''' bookings within the grace time), plus n days.
    ''' </summary>
    Public Function BookingDay(ByVal n As Integer, ByVal fmt As String) As String
        Dim d As Date = Date.Today.AddDays(30)
        Do While d.DayOfWeek <> DayOfWeek.Monday
            d = d.AddDays(1)
        Loop
        Return d.AddDays(n).ToString(fmt, System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The birth date, formatted, of a patient aged years, months and days today. It is counted back from the
    ''' first of this month, which every month has, so the age reads the same on every day of the year.
    ''' </summary>
    Public Function BornAged(ByVal years As Integer, ByVal months As Integer, ByVal days As Integer, ByVal fmt As String) As String
        Dim first As New Date(Date.Today.Year, Date.Today.Month, 1)
        Return first.AddYears(-years).AddMonths(-months).AddDays(Date.Today.Day - 1 - days).ToString(fmt, System.Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Runs SQL on the test database: seeds rows, or reads them back.</summary>
    Public Function Sql(ByVal text As String) As Object
        Using con As New NpgsqlConnection("Host=127.0.0.1;Port=5433;Database=cas;Username=postgres")
            con.Open()
            Return New NpgsqlCommand(text, con).ExecuteScalar()
        End Using
    End Function

End Module
