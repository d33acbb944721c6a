Imports System.Configuration.Install

' The installer's job, run as the installer tool runs it (parameters in the Context, Install then Commit) on a copy of the site folder.
Public Class InstallerTests
    <Fact>
    Public Sub InstallSetsTheAppRootAndImagePathsOnceAndCommitOpensTheSite()
        Dim site As String = Path.Combine(Path.GetTempPath(), "tvx-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        SiteHost.Run("cp", "-a " & Path.Combine(SiteHost.RepoRoot(), "002_torveVex/src") & " " & site)
        Dim opened As String = Path.Combine(site, "iexplore.log")
        Environment.SetEnvironmentVariable("IEXPLORE_LOG", opened)
        Environment.SetEnvironmentVariable("PATH", Path.Combine(SiteHost.RepoRoot(), "stubs/iexplore") & ":" & Environment.GetEnvironmentVariable("PATH"))
        Try
            For run As Integer = 1 To 2 ' installing again over the same folder
                Dim setup As New torveVex.Installer()
                setup.Context = New InstallContext()
                setup.Context.Parameters("VDIR") = "cms"
                setup.Context.Parameters("PORT") = "8080"
                setup.Context.Parameters("Dir") = site & "/"
                Dim state As New Hashtable
                setup.Install(state)
                setup.Commit(state)
            Next
            Dim config As String = File.ReadAllText(Path.Combine(site, "web.config"))
            Assert.Contains("<add key=""AppRoot"" value=""/cms""/>", config)
            Assert.Contains("<add key=""images_folder"" value=""/cms/SiteImages/""/>", config)
            Assert.Contains("<add key=""temp_folder"" value=""/cms/SiteImages/temp/""/>", config)
            For i As Integer = 1 To 100
                If File.Exists(opened) AndAlso File.ReadAllLines(opened).Length = 2 Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.Equal("http://localhost:8080/cms/default.aspx", File.ReadAllLines(opened)(1))
        Finally
            Directory.Delete(site, True)
        End Try
    End Sub
End Class
