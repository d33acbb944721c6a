Imports System.Configuration.Install

' The installer's job, run as the installer tool runs it (parameters in the Context, Install then Commit) on a copy of the site folder,
' then the installed copy started as the README says.
Public Class InstallerTests
    ''' <summary>
    ''' A SiteHost whose Prepare runs the installer on the host's Site folder before the test reads
    ''' it, with a browser stub put first on PATH and its log path given through IEXPLORE_LOG.
    ''' </summary>
    Private Class InstalledSite
        Inherits SiteHost
        Protected Overrides Sub Prepare()
            Environment.SetEnvironmentVariable("IEXPLORE_LOG", Path.Combine(Site, "iexplore.log"))
            ' The stub folder is put before the existing PATH with ":" as the separator, so the
            ' stub is found first when the installer starts the browser.
            Environment.SetEnvironmentVariable("PATH", Path.Combine(RepoRoot(), "stubs/iexplore") & ":" & Environment.GetEnvironmentVariable("PATH"))
            ' The second pass runs over the folder the first pass already changed, so the test
            ' checks what is left after installing twice.
            For run As Integer = 1 To 2 ' installing again over the same folder
                ' Each pass uses a new Installer, Context and state Hashtable, as a fresh run of
                ' the installer tool would; Install fills the state and Commit receives it.
                Dim setup As New torveVex.Installer()
                setup.Context = New InstallContext()
                ' VDIR "cms" is the prefix the test expects in web.config, in the opened address
                ' and in image links, for example AppRoot "/cms" and images_folder
                ' "/cms/SiteImages/".
                setup.Context.Parameters("VDIR") = "cms"
                setup.Context.Parameters("PORT") = Port.ToString()
                setup.Context.Parameters("Dir") = Site & "/"
                Dim state As New Hashtable
                setup.Install(state)
                setup.Commit(state)
            Next
        End Sub
    End Class

    <Fact>
    Public Sub InstallSetsTheAppRootAndImagePathsOnceAndTheOpenedAddressShowsTheMainPage()
        Using host As New InstalledSite()
            Dim config As String = File.ReadAllText(Path.Combine(host.Site, "web.config"))
            Assert.Contains("<add key=""AppRoot"" value=""/cms""/>", config)
            Assert.Contains("<add key=""images_folder"" value=""/cms/SiteImages/""/>", config)
            Assert.Contains("<add key=""temp_folder"" value=""/cms/SiteImages/temp/""/>", config)
            Dim opened As String = Path.Combine(host.Site, "iexplore.log")
            ' The log may be written after Commit returns, so this waits up to 100 polls of 100
            ' ms, about ten seconds, for it to reach two lines.
            For i As Integer = 1 To 100
                If File.Exists(opened) AndAlso File.ReadAllLines(opened).Length = 2 Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Dim address As String = File.ReadAllLines(opened)(1)
            Assert.Equal("http://localhost:" & host.Port & "/cms/default.aspx", address)
            Dim start As SiteHost.Reply = host.Request(address)
            Assert.Equal("/cms/mainpage.aspx", start.Location)
            Dim main As String = host.Request(start.Location).Body
            Assert.Contains("<title>Demo Site - Home</title>", main)
            Assert.Contains("src='/cms/SiteImages/page1.gif'", main)
            ' The image link in the main page must resolve under the same /cms prefix and be
            ' served as a GIF.
            Assert.Equal("image/gif", host.Request("/cms/SiteImages/page1.gif").ContentType)
            ' the image service saves into the folder the settings name (they hold the AppRoot already)
            Using client As New Net.WebClient()
                ' This is a SOAP 1.1 call, which needs the text/xml content type and a quoted
                ' SOAPAction header.
                client.Headers("Content-Type") = "text/xml; charset=utf-8"
                client.Headers("SOAPAction") = """http://services.example/SaveImage"""
                ' The site's own page1.gif is sent back in base64 under the name sent.gif.
                client.UploadString("http://127.0.0.1:" & host.Port & "/cms/_Upload.asmx", "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body><SaveImage xmlns=""http://services.example""><imgdata>" &
                    Convert.ToBase64String(File.ReadAllBytes(Path.Combine(host.Site, "SiteImages/page1.gif"))) & "</imgdata><filename>sent.gif</filename><email>admin@example.com</email><password>admin</password><folder_id>0</folder_id></SaveImage></soap:Body></soap:Envelope>")
            End Using
            ' The save counts only if both the image and its copy under thumbs exist in the folder
            ' the settings name.
            Assert.True(File.Exists(Path.Combine(host.Site, "SiteImages/sent.gif")) AndAlso File.Exists(Path.Combine(host.Site, "SiteImages/thumbs/sent.gif")))
        End Using
    End Sub
End Class
