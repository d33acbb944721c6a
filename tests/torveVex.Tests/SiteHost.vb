Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

' A copy of the site with its own settings and databases, served by the project's start command
' on a free port of 127.0.0.1, and a browser-like client for it (cookies kept, redirects not followed).
' A fresh copy with DebugMode On, shared by the tests of one class: each new session is manager 1's.
Public Class ManagerHost
    Inherits SiteHost
    Public Sub New()
        MyBase.New("DebugMode", "On")
    End Sub
End Class

Public Class SiteHost
    Implements IDisposable

    Public ReadOnly Root As String
    Public ReadOnly Site As String
    Public ReadOnly Port As Integer
    Private ReadOnly _server As Process
    Public Cookies As New CookieContainer

    Public Shared Function RepoRoot() As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(dir, "start"))
            dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
        End While
        Return dir
    End Function

    ' settings: AppSettings keys to change in the copy's web.config, e.g. {"DebugMode", "On"}
    Public Sub New(ByVal ParamArray settings() As String)
        Root = RepoRoot()
        Site = Path.Combine(Path.GetTempPath(), "tvx-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Run("cp", "-a " & Path.Combine(Root, "002_torveVex/src") & " " & Site)
        Run("bash", "-c ""rm -rf '" & Site & "/.run' '" & Site & "'/application_data/*.md?""")
        Port = FreePort()
        Dim config As String = File.ReadAllText(Path.Combine(Site, "web.config"))
        ' every local port of the settings moves with the site's own (8080 becomes Port, 8081 Port + 1, ...)
        config = Regex.Replace(config, "(127\.0\.0\.1|localhost):(\d+)", Function(m) m.Groups(1).Value & ":" & (CInt(m.Groups(2).Value) - 8080 + Port))
        For i As Integer = 0 To settings.Length - 2 Step 2
            config = Regex.Replace(config, "(key=""" & settings(i) & """ value="")[^""]*", "${1}" & settings(i + 1))
        Next
        File.WriteAllText(Path.Combine(Site, "web.config"), config)
        Prepare()
        Dim appRoot As String = Regex.Match(File.ReadAllText(Path.Combine(Site, "web.config")), "key=""AppRoot"" value=""([^""]*)""").Groups(1).Value
        Dim info As New ProcessStartInfo("bash", Path.Combine(Root, "start") & " " & Site)
        info.UseShellExecute = False
        _server = Process.Start(info)
        For i As Integer = 1 To 600
            Try
                If Request(appRoot & "/app_images/login.gif").Status <> 502 Then Exit For
            Catch
            End Try
            Threading.Thread.Sleep(100)
        Next
        Cookies = New CookieContainer
    End Sub

    ' Runs on the copy, its settings written, before it is started.
    Protected Overridable Sub Prepare()
    End Sub

    Private Shared Function FreePort() As Integer
        Dim listener As New Net.Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        If port > 60000 Then Return FreePort()
        Return port
    End Function

    Public Shared Sub Run(ByVal command As String, ByVal args As String)
        Dim info As New ProcessStartInfo(command, args)
        info.UseShellExecute = False
        Process.Start(info).WaitForExit()
    End Sub

    Public Class Reply
        Public Status As Integer
        Public Location As String
        Public Body As String
        Public ContentType As String
        Public Bytes As Byte()
    End Class

    Public Function Request(ByVal url As String, Optional ByVal form As String = Nothing, Optional ByVal headers As Dictionary(Of String, String) = Nothing) As Reply
        If url.StartsWith("/") Then url = "http://127.0.0.1:" & Port & url
        Dim req As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
        req.AllowAutoRedirect = False
        req.CookieContainer = Cookies
        req.Timeout = 120000
        If headers IsNot Nothing Then
            For Each pair In headers
                req.Headers(pair.Key) = pair.Value
            Next
        End If
        If form IsNot Nothing Then
            req.Method = "POST"
            If req.ContentType Is Nothing Then req.ContentType = "application/x-www-form-urlencoded"
            Dim data As Byte() = Encoding.UTF8.GetBytes(form)
            Using stream = req.GetRequestStream()
                stream.Write(data, 0, data.Length)
            End Using
        End If
        Dim resp As HttpWebResponse
        Try
            resp = CType(req.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            resp = CType(ex.Response, HttpWebResponse)
        End Try
        Dim reply As New Reply
        reply.Status = CInt(resp.StatusCode)
        reply.Location = resp.Headers("Location")
        reply.ContentType = resp.ContentType
        Using stream = resp.GetResponseStream(), buffer As New MemoryStream
            stream.CopyTo(buffer)
            reply.Bytes = buffer.ToArray()
        End Using
        reply.Body = Encoding.UTF8.GetString(reply.Bytes)
        resp.Close()
        Return reply
    End Function

    ' A WebForms postback: reads the page's hidden state fields, then posts them with the given fields.
    Public Function PostBack(ByVal url As String, ByVal ParamArray fields() As String) As Reply
        Dim page As Reply = Request(url)
        Dim form As New StringBuilder
        For Each m As Match In Regex.Matches(page.Body, "<input[^>]*type=""hidden""[^>]*name=""(__[A-Z]+)""[^>]*value=""([^""]*)""")
            form.Append(m.Groups(1).Value & "=" & Uri.EscapeDataString(WebUtility.HtmlDecode(m.Groups(2).Value)) & "&")
        Next
        For i As Integer = 0 To fields.Length - 2 Step 2
            form.Append(Uri.EscapeDataString(fields(i)) & "=" & Uri.EscapeDataString(fields(i + 1)) & "&")
        Next
        Return Request(url, form.ToString().TrimEnd("&"c))
    End Function

    ' Runs one statement on a database file, with its values as parameters, and gives the first value back.
    Public Shared Function Sql(ByVal file As String, ByVal text As String, ByVal ParamArray values() As Object) As Object
        Using conn As New SqliteConnection("Data Source=" & file)
            conn.Open()
            Using cmd As New SqliteCommand(text, conn)
                For Each value As Object In values
                    cmd.Parameters.Add(New SqliteParameter() With {.Value = value})
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ' Runs one statement on the copy's main database, or on the log database when log is True.
    Public Function Scalar(ByVal text As String, Optional ByVal log As Boolean = False) As Object
        Return Sql(Path.Combine(Site, "application_data", If(log, "log.mde", "db.mdb")), text)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Run("kill", "-TERM " & File.ReadAllText(Path.Combine(Site, ".run/start.pid")).Trim())
        _server.WaitForExit(10000)
        Run("pkill", "-KILL -f " & Site)
        Run("rm", "-rf " & Site)
    End Sub
End Class
