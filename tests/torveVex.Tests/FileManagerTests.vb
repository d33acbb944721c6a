Imports System.Net

' Upload manager (folders, file records), the protected downloader and the hit pages, through one host.
Public Class FileManagerHost
    Implements IDisposable
    ''' <summary>
    ''' Started with DebugMode set to On; xUnit makes one FileManagerHost for the whole
    ''' FileManagerTests class, so every test there shares this site's database and files, and
    ''' Dispose stops the site after the last test.
    ''' </summary>
    Public ReadOnly Host As New SiteHost("DebugMode", "On")

    ' Adds (or with upload_id edits) a file record through file.aspx; returns its upload_id.
    Public Function SaveFile(ByVal folder As Integer, ByVal title As String, ByVal name As String, ByVal password As String, Optional ByVal upload_id As String = "") As Long
        ' The second argument is posted as the form; an empty upload_id adds a record, and a given
        ' one asks file.aspx to edit that record.
        Dim reply = Host.Request("/IC/file.aspx", "validate=1&upload_id=" & upload_id & "&folder_id_list=" & folder & "&file_title=" & WebUtility.UrlEncode(title) & _
            "&file_name=" & WebUtility.UrlEncode(name) & "&password=" & WebUtility.UrlEncode(password))
        Assert.Equal(200, reply.Status)
        ' Takes the table's highest upload_id, not an id returned by the page; after an add this
        ' is the new row, and after an edit it changes only if a new row was made, which
        ' AnotherSitesFileRecordIsNeitherTakenOverNorDeleted relies on.
        Return CLng(Host.Scalar("select max(upload_id) from drarario_upload_manager"))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Host.Dispose()
    End Sub
End Class

Public Class FileManagerTests
    Implements IClassFixture(Of FileManagerHost)
    Private ReadOnly f As FileManagerHost
    Private ReadOnly host As SiteHost

    Public Sub New(ByVal fixture As FileManagerHost)
        f = fixture
        host = fixture.Host
    End Sub

    <Fact>
    Public Sub FoldersAreCreatedMovedAndDeleted()
        Assert.Contains(">Alpha<", host.Request("/IC/upload_manager_folders.aspx?mode=new_folder&folder_name=Alpha").Body)
        ' The ampersand is sent as %26 so it reaches the page inside the folder name, which then
        ' comes back HTML-escaped as &amp;.
        Assert.Contains(">R&amp;D<", host.Request("/IC/upload_manager_folders.aspx?mode=new_folder&folder_name=R%26D").Body)
        host.Request("/IC/upload_manager_folders.aspx?mode=new_folder&folder_name=Beta")
        Dim alpha = host.Scalar("select folder_id from drarario_upload_folders where folder_name='Alpha'")
        Dim beta = host.Scalar("select folder_id from drarario_upload_folders where folder_name='Beta'")
        ' Moves Beta under Alpha; the parent_id check and the reply's item_ element for Alpha show
        ' both the stored move and the redrawn list.
        Dim moved = host.Request("/IC/upload_manager_folders.aspx?mode=move_folder&folder_id=" & beta & "&new_folder_id=" & alpha)
        Assert.Equal(alpha, host.Scalar("select parent_id from drarario_upload_folders where folder_id=" & beta))
        Assert.Contains("id=""item_" & alpha & """", moved.Body)
        host.Request("/IC/upload_manager_folders.aspx?mode=delete_folder&folder_id=" & alpha)
        ' Only Alpha was deleted, so a count of 0 for both names shows its child Beta went with
        ' it.
        Assert.Equal(0L, host.Scalar("select count(*) from drarario_upload_folders where folder_name in ('Alpha','Beta')"))
    End Sub

    <Fact>
    Public Sub FileRecordsAreAddedEditedListedPreviewedAndDeleted()
        ' A real file is put in SiteImages under the record's name so the delete at the end can be
        ' seen removing it from disk.
        IO.File.Copy(Path.Combine(host.Site, "app_images/login.gif"), Path.Combine(host.Site, "SiteImages/list.gif"))
        Dim id = f.SaveFile(70, "First", "list.gif", "")
        f.SaveFile(70, "Edited", "list.gif", "", id.ToString())
        Assert.Equal("Edited", host.Scalar("select file_title from drarario_upload_manager where upload_id=" & id))
        ' The stored name carries an x@ prefix, and the listing asserts it shows only the part
        ' after the @.
        f.SaveFile(70, "Report", "x@report.txt", "")
        Dim list = host.Request("/IC/files.aspx?folder_id=70")
        Assert.Equal(200, list.Status)
        Assert.Contains(">Edited<", list.Body)
        Assert.Contains("<td>report.txt</td>", list.Body)
        Assert.Contains("<img src=""/SiteImages//list.gif"">", host.Request("/IC/upload_preview.aspx?upload_id=" & id).Body)
        host.Request("/IC/files.aspx?mode=delete&upload_id=" & id & "&folder_id=70")
        Assert.Equal(0L, host.Scalar("select count(*) from drarario_upload_manager where upload_id=" & id))
        ' Deleting the record also removed list.gif from SiteImages.
        Assert.False(IO.File.Exists(Path.Combine(host.Site, "SiteImages/list.gif")))
    End Sub

    <Fact>
    Public Sub AnotherSitesFileRecordIsNeitherTakenOverNorDeleted()
        IO.File.WriteAllText(Path.Combine(host.Site, "SiteImages/second.txt"), "second site")
        ' The row is written straight to the database as site 2 and owner 2, so it belongs to
        ' another site than the manager's.
        host.Scalar("insert into drarario_upload_manager (file_name, file_title, site_id, owner_id, folder_id, passwordSTR) values ('second.txt', 'Second', 2, 2, 90, '')")
        Dim other = CLng(host.Scalar("select upload_id from drarario_upload_manager where file_name='second.txt'"))
        ' Passing the other site's upload_id asks for an edit; the different id returned shows a
        ' new row was added instead.
        Dim mine = f.SaveFile(90, "Mine", "mine.txt", "", other.ToString())
        Assert.NotEqual(other, mine)
        ' The four fields are joined with | so a single scalar shows the other site's row kept its
        ' title, site, owner and folder.
        Assert.Equal("Second|2|2|90", host.Scalar("select file_title || '|' || site_id || '|' || owner_id || '|' || folder_id from drarario_upload_manager where upload_id=" & other))
        ' The delete request for the other site's record leaves both its row and its file in
        ' place.
        host.Request("/IC/files.aspx?mode=delete&upload_id=" & other & "&folder_id=90")
        Assert.Equal(1L, host.Scalar("select count(*) from drarario_upload_manager where upload_id=" & other))
        Assert.True(IO.File.Exists(Path.Combine(host.Site, "SiteImages/second.txt")))
    End Sub

    <Fact>
    Public Sub DownloaderLogsAHitAndSendsTheFileUnlessThePasswordIsWrong()
        Dim open = f.SaveFile(80, "Open", "open.pdf", "")
        Dim locked = f.SaveFile(80, "Locked", "locked.pdf", "secret")
        ' Counts the logged hit rows for one file name; the tests below read it before and after
        ' each download.
        Dim hits = Function(name As String) host.Scalar("select count(*) from drarario_counterx where file_name='" & name & "'", True)
        Dim reply = host.Request("/downloader.aspx?file_id=" & open)
        ' An open file is answered with a 302 to its SiteImages path, and one hit row is logged.
        Assert.Equal(302, reply.Status)
        Assert.EndsWith("/SiteImages/open.pdf", reply.Location)
        Assert.Equal(1L, hits("open.pdf"))
        ' A wrong password gets the password form again with a 200 and logs no hit.
        reply = host.Request("/downloader.aspx?file_id=" & locked, "userPassword=wrong")
        Assert.Equal(200, reply.Status)
        Assert.Contains("name=""userPassword""", reply.Body)
        Assert.Equal(0L, hits("locked.pdf"))
        reply = host.Request("/downloader.aspx?file_id=" & locked, "userPassword=secret")
        Assert.EndsWith("/SiteImages/locked.pdf", reply.Location)
        ' The logged hit takes the record's file_title, Locked, as its info_title.
        Assert.Equal("Locked", host.Scalar("select info_title from drarario_counterx where file_name='locked.pdf'", True))
    End Sub

    <Fact>
    Public Sub HitPagesLogAVisitRowAsTheReportsReadIt()
        ' The query fields land in their columns: sr in ScreenSize, re URL-decoded in referer, p
        ' in file_name, mailer in mailer.
        host.Request("/ic/components/counter/count.aspx?mailer=0&script_name=/tpl/a.aspx&sr=1024*768&cd=24&re=http%3A%2F%2Fref.example%2F&info_title=Home&info_id=7&p=%2Fsite%2F7.aspx")
        host.Request("/ic/components/counter/countMail.aspx?mailer=1&info_id=8&info_title=News&sr=0&cd=0&p=%2Fsite%2F8.aspx&re=&script_name=/tpl/a.aspx")
        Assert.Equal(0L, host.Scalar("select mailer from drarario_counterx where info_id=7 and file_name='/site/7.aspx' and ScreenSize='1024*768' and referer='http://ref.example/'", True))
        Assert.Equal(1L, host.Scalar("select mailer from drarario_counterx where info_id=8", True))
        ' With weeks starting on Monday and week 1 holding the first of January, any days before
        ' the year's first Monday are in week 1, and each Monday after that starts the next
        ' number.
        Dim week = DatePart(DateInterval.WeekOfYear, Today, FirstDayOfWeek.Monday, FirstWeekOfYear.Jan1) ' en-GB, the site's culture
        Assert.Equal(CLng(week), host.Scalar("select week_id from drarario_counterx where info_id=7 and theyear=" & Today.Year & " and themonth=" & Today.Month & " and theday=" & Today.Day, True))
    End Sub
End Class
