
' The public site: pages fetched by the site from itself, cached, and rendered by their templates.
Public Class PublicSiteTests
    Implements IClassFixture(Of PublicSiteTests.Visitor)

    ''' <summary>
    ''' xUnit builds one Visitor for the whole class and disposes it after the last test, so every
    ''' test here talks to the same running copy and database. That is why the inserted rows use ids
    ''' (6, 8, 9, folder type 3) that no other test in the class inserts.
    ''' </summary>
    Public Class Visitor
        Implements IDisposable
        ''' <summary>
        ''' Constructing SiteHost copies the site, starts it and waits until it answers, so the
        ''' fixture is ready before the first test runs.
        ''' </summary>
        Public ReadOnly Host As New SiteHost()
        ''' <summary>
        ''' Stops the server and removes the copied site, its databases included.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Host.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' This host is shared with the other tests, and so is its Cookies container. That is why the
    ''' password test swaps in a new container before it relies on session state.
    ''' </summary>
    Private ReadOnly host As SiteHost

    Public Sub New(ByVal fixture As Visitor)
        host = fixture.Host
    End Sub

    <Fact>
    Public Sub VisitorSeesMainAndFriendlyPagesThenTheCachedCopy()
        Dim main As String = host.Request("/mainpage.aspx").Body
        Assert.Contains("<title>Demo Site - Home</title>", main)
        Assert.Contains("<p>Welcome to the demo site.</p>", main)
        Assert.Contains("src='/SiteImages/page1.gif'", main)
        ' The menu must list the folder's other pages in the order About us, then Contact, each
        ' under the home/1/1 path form.
        Assert.Contains("<a href='/pages/home/1/1/2.aspx'>About us</a><br><a href='/pages/home/1/1/3.aspx'>Contact</a>", main)
        Dim about As String = host.Request("/pages/home/1/1/2.aspx").Body
        Assert.Contains("<title>Demo Site - About us</title>", about)
        Assert.Contains("<p>About this site.</p>", about)
        Assert.Contains("src='/SiteImages/page2.gif'", about)
        Assert.Contains("<a href='/pages/home/1/1/3.aspx'>Contact</a>", about)
        ' A query string on the friendly URL must still resolve to page 3.
        Assert.Contains("<p>Write to admin@example.com.</p>", host.Request("/pages/home/1/1/3.aspx?from=menu").Body)
        ' Changes page 2 directly in the database, bypassing the site. The next request must still
        ' show the old text, which proves that the earlier request left a cached copy.
        host.Scalar("update drarario_info set text1 = '<p>Changed</p>' where info_id = 2")
        Assert.Contains("<p>About this site.</p>", host.Request("/pages/home/1/1/2.aspx").Body)
    End Sub

    <Fact>
    Public Sub PageWithAPasswordAsksEachVisitorUntilGiven()
        host.Scalar("insert into drarario_info (info_id, site_id, info_type, asp_template, publish, info_title, text1, page_password) values (6, 1, 0, 1, 1, 'Members', '<p>Members only</p>', 'pw')")
        ' A fresh container starts with no session from earlier tests. Because Request never
        ' follows redirects, Location shows where the site sends the visitor.
        host.Cookies = New Net.CookieContainer
        Const url As String = "/pages/6.aspx", ask As String = "/Authenticate.aspx?info_id=6"
        ' EndsWith is used because the Location header may carry the full host and port.
        Assert.EndsWith(ask, host.Request(url).Location)
        ' A wrong password must answer the form again instead of a redirect.
        Assert.Contains("name=""userPassword""", host.Request(ask, "userPassword=wrong").Body)
        Assert.EndsWith(url, host.Request(ask, "userPassword=pw").Location)
        ' The same container is still in use, so the session cookie from the accepted password now
        ' opens the page.
        Assert.Contains("<p>Members only</p>", host.Request(url).Body)
        ' A new container acts as a new visitor, who must be asked for the password again.
        host.Cookies = New Net.CookieContainer
        Assert.EndsWith(ask, host.Request(url).Location)
    End Sub

    <Fact>
    Public Sub SiteMapPageLinksTheFoldersAndTheirPages()
        Dim map As String = host.Request("/pages/home/1/1/5.aspx").Body
        Assert.Contains("<a href=""/pages/1/1/1.aspx"">Home</a>", map)
        Assert.Contains("<a href=""/pages/1/1/3.aspx"">Contact</a>", map)
        ' A folder without a default page is listed with its pages.
        host.Scalar("insert into drarario_info_type (type_id, info_type, parent_id, info_type_name, sort, site_id, language_id, asp_template) values (3, 2, 0, 'Archive', 2, 1, 1, 1);" &
             "insert into drarario_info (info_id, site_id, language_id, info_type, sort, asp_template, publish, info_title) values (9, 1, 1, 2, 1, 1, 1, 'Old news')")
        ' Passes folders=2, the info_type of the inserted folder. The expected link ends in 2/9,
        ' which is that info_type followed by the new page's info_id.
        map = host.Request("/pages/home/1/1/5.aspx?folders=2").Body
        Assert.Contains(">Archive</a>", map)
        Assert.Contains("<a href=""/pages/1/2/9.aspx"">Old news</a>", map)
    End Sub

    <Fact>
    Public Sub UnknownPageShowsThe404Template()
        ' No page has id 999, so the 404 template must be rendered. Only the body is checked, not
        ' the status code.
        Assert.Contains("<h1>Page not found</h1>", host.Request("/pages/1/1/999.aspx").Body)
    End Sub

    <Fact>
    Public Sub SiteListShowsSitesThenASitesUrlsThenAPageSnapshot()
        ' Page 8 uses template 3. Site 7 gets two snapshot rows, serials 11 and 12, so later steps
        ' can check that only one of them is shown.
        host.Scalar("insert into drarario_info (info_id, site_id, info_type, asp_template, publish, info_title) values (8, 1, 0, 3, 1, 'Links');" &
             "insert into drarario_km_sites values (7, 'example.org');" &
             "insert into drarario_km_results (serial, url, content, site_id) values " &
             "(11, 'http://example.org/a.html', '<p>Snapshot A</p>', 7), (12, 'http://example.org/b.html', '<p>Snapshot B</p>', 7)")
        Assert.Contains("<a href='LinksDirectory/0/7/8.aspx'>example.org</a>", host.Request("/pages/8.aspx").Body)
        Dim urls As String = host.Request("/pages/LinksDirectory/0/7/8.aspx").Body
        ' The URL list must link serial 12 through PageContent, two folders up from
        ' LinksDirectory/0/7/.
        Assert.Contains("<a href='../../PageContent/12/7/8.aspx'>http://example.org/b.html</a>", urls)
        ' Inside one site's list, the site name must no longer appear as link text.
        Assert.DoesNotContain(">example.org<", urls)
        ' This path is the relative link above resolved from /pages/LinksDirectory/0/7/. Only
        ' serial 12's stored content may appear.
        Dim page As String = host.Request("/pages/LinksDirectory/PageContent/12/7/8.aspx").Body
        Assert.Contains("<p>Snapshot B</p>", page)
        Assert.DoesNotContain("Snapshot A", page)
    End Sub
End Class

''' <summary>
''' This class has no fixture. Its DebugMode host is started and torn down inside the test, so its
''' inserts cannot reach the shared Visitor copy.
''' </summary>
Public Class PublicSiteEditorTests
    <Fact>
    Public Sub ManagerSeesTheEditorViewAndTheOverlayScript()
        Using host As New SiteHost("DebugMode", "On")
            ' The start page redirects, and the test follows it by hand because Request never
            ' follows redirects.
            Dim start As SiteHost.Reply = host.Request("/default.aspx")
            Assert.Equal("/mainpage.aspx", start.Location)
            Dim page As String = host.Request(start.Location).Body
            ' With DebugMode On, the page must carry the editor's field ids, and script calls
            ' naming page 1 and its image.
            Assert.Contains("ID=""text1_SRC_1""", page)
            Assert.Contains("ID=""info_title@1""", page)
            Assert.Contains("initImage(1,'image1','page1.gif')", page)
            Assert.Contains("top.document.all(""current_info_id"").value=""1""", page)
            ' A page whose template is gone shows in its folder's default page template.
            host.Scalar("insert into drarario_info (info_id, site_id, language_id, info_type, sort, asp_template, publish, info_title, text1) values (10, 1, 1, 1, 9, 99, 1, 'Draft', '<p>Draft text</p>')")
            ' Page 10 names template 99, which the site lacks. The page must still answer 200,
            ' with its text inside an editable span.
            Dim draft As SiteHost.Reply = host.Request("/pages/1/1/10.aspx")
            Assert.Equal(200, draft.Status)
            Assert.Contains("NAME=""text1@10""> <p>Draft text</p></span>", draft.Body)
        End Using
    End Sub
End Class
