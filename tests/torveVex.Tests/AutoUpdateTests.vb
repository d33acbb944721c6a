Imports System.Net
Imports System.Text.RegularExpressions

Public Class UpdateHost
    Inherits SiteHost

    ' The folder the start's FTP server serves as the wizard's update folder.
    Public ReadOnly Served As String = Path.Combine(Site, ".run/ftp", Scalar("select systemvalue from drarario_sys where need='ftp_folder'"))
End Class

' The update wizard (001_autoUpdate, served by the CMS under /autoUpdate/) with the FTP server the start runs.
Public Class AutoUpdateTests
    Implements IClassFixture(Of UpdateHost)
    Private ReadOnly host As UpdateHost

    Public Sub New(ByVal fixture As UpdateHost)
        host = fixture
    End Sub

    Private Shared Sub Put(ByVal name As String, ByVal text As String, ByVal modified As Date)
        Directory.CreateDirectory(Path.GetDirectoryName(name))
        IO.File.WriteAllText(name, text)
        IO.File.SetLastWriteTime(name, modified)
    End Sub

    Private Function Ftp(ByVal entry As String) As String
        Return host.Request("/autoUpdate/ftp.aspx?fileName=" & Uri.EscapeDataString(entry)).Body
    End Function

    <Fact>
    Public Sub TheNewerFileIsDownloadedAndTheOlderLeft()
        ' the folder's name holds the file's name (ftp.aspx once cut every occurrence of it from the path)
        Put(Path.Combine(host.Served, "news/new"), "server", Now)
        Put(Path.Combine(host.Site, "news/new"), "local", #1/1/2000#)
        Put(Path.Combine(host.Served, "old.txt"), "server", #1/1/2001#)
        Put(Path.Combine(host.Site, "old.txt"), "local", Now)
        Assert.EndsWith("/autoUpdate/getUpdates.aspx", host.Request("/autoUpdate/default.aspx").Location)
        Dim page = host.Request("/autoUpdate/getUpdates.aspx").Body
        Dim list = Regex.Matches(page, "<option value=""([^""]*)""").Cast(Of Match).Select(Function(m) WebUtility.HtmlDecode(m.Groups(1).Value)).OrderBy(Function(f) f).ToList()
        Assert.Equal({"\news\new", "\old.txt"}, list.Select(Function(f) Split(f, "^")(0)))
        ' as the page's getFile() does: one ftp.aspx page per file, each calling getFile() again
        Dim pages = list.Select(Function(f) Ftp(f)).ToList()
        Assert.All(pages, Sub(p) Assert.Contains("parent.getFile();", p))
        Assert.Contains("'news/new\r\n'", pages(0))
        Assert.DoesNotContain("old.txt", pages(1))
        Assert.Equal("server", IO.File.ReadAllText(Path.Combine(host.Site, "news/new")))
        Assert.Equal("local", IO.File.ReadAllText(Path.Combine(host.Site, "old.txt")))
    End Sub

    <Fact>
    Public Sub AFailedTransferLetsTheWizardGoOn()
        Dim page = Ftp("\gone.txt^" & Now.ToString(New Globalization.CultureInfo("en-US")))
        Assert.Contains("parent.getFile();", page)
        Assert.Contains("'gone.txt could not be downloaded\r\n'", page)
        Assert.False(IO.File.Exists(Path.Combine(host.Site, "gone.txt")))
    End Sub

    <Fact>
    Public Sub AFileNameWithAnApostropheIsShownInTheWizardsList()
        Put(Path.Combine(host.Served, "team's.txt"), "server", Now)
        Dim page = Ftp("\team's.txt^" & Now.ToString(New Globalization.CultureInfo("en-US")))
        IO.File.Delete(Path.Combine(host.Served, "team's.txt")) ' the other test lists the whole update folder
        Assert.Contains("obj.value=obj.value +'/team\u0027s.txt\r\n';", page)
        Assert.Equal("server", IO.File.ReadAllText(Path.Combine(host.Site, "team's.txt")))
    End Sub
End Class
