Imports System.Net

' The admin IDE behind the licence check (DebugMode On): shell and tree, page and folder
' properties, NoTemplate settings, site switch and recycle bin.
Public Class IdeTests
    Implements IClassFixture(Of ManagerHost)

    ''' <summary>
    ''' Typed as SiteHost, though the fixture is a ManagerHost; only SiteHost members are used here.
    ''' </summary>
    Private ReadOnly host As SiteHost

    Public Sub New(ByVal fixture As ManagerHost)
        host = fixture
        ' xUnit builds a new IdeTests for every test, so this request puts each test's session
        ' back on site 1, whatever site a previous test left it on.
        host.Request("/IC/main.aspx?site_id=1")
    End Sub

    ' A visitor without the manager's cookies (the public page comes from the cache)
    Private Function Visit(ByVal url As String) As String
        Dim kept As CookieContainer = host.Cookies
        host.Cookies = New CookieContainer
        ' The manager's container is put back in Finally, so a failed request cannot leave later
        ' requests without the manager's session.
        Try
            Return host.Request(url).Body
        Finally
            host.Cookies = kept
        End Try
    End Function

    ' Posts properties.aspx's form: these values, changed by the given field/value pairs
    Private Function PageForm(ByVal url As String, ByVal id As Object, ByVal folder As Object, ByVal ParamArray fields() As String) As SiteHost.Reply
        ' The form a page save needs, with publish, template and language all 1; id & "" and
        ' folder & "" turn Nothing into an empty field.
        Dim form As New Dictionary(Of String, String) From {{"validate", "1"}, {"info_id", id & ""}, {"info_date", ""}, {"sort", "1"},
            {"info_link", ""}, {"password", ""}, {"keywords", ""}, {"publish", "1"}, {"info_type", folder & ""}, {"asp_template", "1"},
            {"LanguageList", "1"}, {"menu_view", "on"}}
        ' Pairs are read two at a time: a given field replaces its default or adds a new key, and
        ' a trailing name without a value is skipped, e.g. five strings give two pairs.
        For i As Integer = 0 To fields.Length - 2 Step 2
            form(fields(i)) = fields(i + 1)
        Next
        ' Flattens the dictionary back to the alternating name, value list PostBack takes.
        Return host.PostBack(url, form.SelectMany(Function(pair) {pair.Key, pair.Value}).ToArray())
    End Function

    <Fact>
    Public Sub ShellFramesLoadAndTheTreeShowsTheSeededFoldersAndPages()
        Dim main As SiteHost.Reply = host.Request("/IC/main.aspx")
        Assert.Contains("<option selected=""selected"" value=""1"">Demo Site</option>", main.Body)
        Assert.Contains("src='content_frame_ltr.aspx'", main.Body)
        Assert.Contains("charset=utf-8", main.ContentType)
        For Each page As String In {"Title1", "menuIC", "menu_iframe", "content_frame_ltr", "all_items", "menu_array", "main_frame", "welcome", "gui2", "recycle", "site_map_S"}
            Dim reply As SiteHost.Reply = host.Request("/IC/" & page & ".aspx")
            ' The message carries the page name and its body, so a failing frame shows what it
            ' returned.
            Assert.True(reply.Status = 200 AndAlso Not reply.Body.Contains("Error"), page & ": " & reply.Body)
        Next
        Dim tree As String = host.Request("/IC/all_items.aspx").Body
        Assert.Contains("onMousedown=""menuClick(1,0);"" class=""menulinks"" ID=""Fitem_0"" NAME=""Fitem_0"">Home</SPAN>", tree)
        ' Seeded page 2 is selected by its path under site 1 and folder 1.
        Assert.Contains("onClick=""selectPage('/1/1/2.aspx' ,2,", tree)
        Assert.Contains(">About us</SPAN>", tree)
        Assert.Contains("<a href=""javascript:top.newPage()"">New page</a>", host.Request("/IC/menu_iframe.aspx").Body)
        ' The target is parsed out of the txt link and preselected in the target list.
        Assert.Contains("<option selected=""selected"" value=""_blank"">", host.Request("/IC/hyperlink.aspx?txt=http://example.org/a%20target=_blank").Body)
    End Sub

    <Fact>
    Public Sub FolderAndPagesAreCreatedEditedAndShownToVisitors()
        ' Creates folder Products under parent folder 1, with shelf.gif as its first image.
        Dim made As SiteHost.Reply = host.PostBack("/IC/properties_type.aspx?parent_id=1", "validate", "1", "info_type", "", "info_type_name", "Products",
            "folder_name", "products", "sort", "", "keywords", "", "parent_id", "1", "asp_template", "1", "LanguageList", "1", "image1", "shelf.gif", "image2", "", "image3", "")
        Dim folder As Object = host.Scalar("select info_type from drarario_info_type where info_type_name = 'Products'")
        Assert.Contains("top.addTreeNode(1,", made.Body)
        Assert.Contains("src='/SiteImages/shelf.gif'", made.Body)
        ' Making a folder also made exactly one default page titled after it.
        Assert.Equal(1L, host.Scalar("select count(*) from drarario_info where default_page = 1 and info_title = 'Products' and info_type = " & folder))
        ' An info_id of 0 makes properties.aspx add a new page in the folder.
        Dim page As SiteHost.Reply = PageForm("/IC/properties.aspx?info_type=" & folder, 0, folder, "info_title", "Widget", "image1", "widget.gif")
        Dim id As Object = host.Scalar("select info_id from drarario_info where info_title = 'Widget'")
        Assert.Contains("top.addTreePage(" & folder & "," & id & ");", page.Body)
        ' A second page, Gadget, is added so the visit below shows the Widget URL still serves
        ' Widget.
        PageForm("/IC/properties.aspx?info_type=" & folder, 0, folder, "info_title", "Gadget")
        Dim url As String = "/pages/1/" & folder & "/" & id & ".aspx"
        Assert.Contains("<h1>Widget</h1>", Visit(url))

        ' With ManagerCulture en-US the posted 03/04/2024 is read month first, which the date()
        ' check below expects; the cookie is cleared right after so later requests use the default
        ' culture.
        host.Cookies.SetCookies(New Uri("http://127.0.0.1:" & host.Port & "/"), "ManagerCulture=en-US")
        PageForm("/IC/properties.aspx?info_id=" & id, id, folder, "info_title", "Widget Pro", "image1", "widget.gif",
            "text1_SRC_" & id, "<p>Best widget</p>", "meta_keywords", "widgets", "info_date", "03/04/2024")
        host.Cookies.SetCookies(New Uri("http://127.0.0.1:" & host.Port & "/"), "ManagerCulture=")
        ' The keywords field is stored as meta_id 3 for this page.
        Assert.Equal("widgets", host.Scalar("select meta_value from drarario_info_meta where meta_id = 3 and info_id = " & id))
        Assert.Equal("2024-03-04", host.Scalar("select date(info_date) from drarario_info where info_id = " & id))
        Dim shown As String = Visit(url)
        Assert.Contains("<h1>Widget Pro</h1>", shown)
        Assert.Contains("<p>Best widget</p>", shown)
        Assert.Contains("src='/SiteImages/widget.gif'", shown)
        Assert.Contains("name='meta_keywords'", host.Request("/IC/properties.aspx?info_type=" & folder).Body)

        ' An empty title with publish 0 is kept as given, and the reply still selects the page's
        ' folder.
        Dim hidden As String = PageForm("/IC/properties.aspx?info_id=" & id, id, folder, "info_title", "", "publish", "0").Body
        Assert.Equal("", host.Scalar("select info_title from drarario_info where info_id = " & id))
        Assert.Contains("<option selected=""selected"" value=""0"">No</option>", host.Request("/IC/properties.aspx?info_id=" & id).Body)
        Assert.Contains("<option selected=""selected"" value=""" & folder & """>Products</option>", hidden)
    End Sub

    <Fact>
    Public Sub MenuLinksANewTopFolderAndTheTitleSurvivesASave()
        ' parent_id 0 makes News a top-level folder.
        host.PostBack("/IC/properties_type.aspx", "validate", "1", "info_type", "", "info_type_name", "News", "folder_name", "news", "sort", "",
            "keywords", "", "parent_id", "0", "asp_template", "1", "LanguageList", "1", "image1", "", "image2", "", "image3", "")
        Dim folder As Object = host.Scalar("select info_type from drarario_info_type where info_type_name = 'News'")
        Dim id As Object = host.Scalar("select info_id from drarario_info where default_page = 1 and info_type = " & folder)
        ' default_page is ticked, so the renamed page stays the folder's default page.
        PageForm("/IC/properties.aspx?info_id=" & id, id, folder, "info_title", "Latest news", "default_page", "on")
        Dim link As String = "/pages/news/1/" & folder & "/" & id & ".aspx"
        Dim home As String = Visit("/mainpage.aspx")
        ' The public home menu links the new folder's default page by its title, and does not show
        ' the /pages/home/1/101/4.aspx link.
        Assert.Contains("<a href='" & link & "'>Latest news</a>", home)
        Assert.DoesNotContain("/pages/home/1/101/4.aspx", home)
        ' The page title joins the site name and the page title.
        Assert.Contains("<title>Demo Site - Latest news</title>", Visit(link))
    End Sub

    <Fact>
    Public Sub NoTemplateSavesThePageSettingsOfAnyLanguage()
        ' A language 2 page using asp_template 2 is written straight to the database.
        host.Scalar("insert into drarario_info (info_id, site_id, language_id, info_type, asp_template, publish, info_title, image1) values (60, 1, 2, 1, 2, 1, 'Shalom', 'he.gif')")
        ' Visiting this page gives an editable form holding its stored title and image.
        Dim form As String = host.Request("/pages/2/1/60.aspx").Body
        Assert.Contains("value='Shalom'", form)
        Assert.Contains("src='/SiteImages/he.gif'", form)
        ' Posting the form back to the public page saves the new title.
        host.PostBack("/pages/2/1/60.aspx", "validate", "1", "info_id", "60", "info_title", "Shalom 2", "info_type", "1", "asp_template", "2",
            "LanguageList", "2", "publish", "1", "sort", "1", "image1", "he.gif")
        Assert.Equal("Shalom 2", host.Scalar("select info_title from drarario_info where info_id = 60"))
    End Sub

    <Fact>
    Public Sub SiteSwitchMovesTheIdeToTheChosenSiteEvenAnEmptyOne()
        ' Finally puts the session back on site 1, so other tests sharing the fixture are not left
        ' on site 2 when an assertion here fails.
        Try
            Assert.Contains("<option selected=""selected"" value=""2"">Second Site</option>", host.Request("/IC/main.aspx?site_id=2").Body)
            Assert.Contains("<b>Second Site</b>", host.Request("/IC/Title1.aspx").Body)
            Dim tree As String = host.Request("/IC/all_items.aspx").Body
            ' Site 2's tree shows its own page 4 and not site 1's page 2.
            Assert.Contains("INFOID=""4""", tree)
            Assert.DoesNotContain("INFOID=""2""", tree)
            ' Both of site 2's tables are emptied so the folder created next is the site's first.
            host.Scalar("delete from drarario_info_type where site_id = 2")
            host.Scalar("delete from drarario_info where site_id = 2")
            host.PostBack("/IC/properties_type.aspx", "validate", "1", "info_type", "", "info_type_name", "First", "folder_name", "first",
                "sort", "", "keywords", "", "parent_id", "0", "asp_template", "1", "LanguageList", "2", "image1", "", "image2", "", "image3", "")
            ' The first folder of an emptied site gets info_type 1.
            Assert.Equal(1, CInt(host.Scalar("select info_type from drarario_info_type where site_id = 2")))
            Assert.Contains("<option selected=""selected"" value=""2"">Hebrew</option>", host.Request("/IC/properties.aspx?info_type=1").Body)
            Assert.Contains(">First</SPAN>", host.Request("/IC/site_map_S.aspx").Body)
        Finally
            host.Request("/IC/main.aspx?site_id=1")
        End Try
        Assert.Contains("<b>Demo Site</b>", host.Request("/IC/Title1.aspx").Body)
        ' Site 1's page 1 still has language 1 after site 2's work with the same info_type number.
        Assert.Equal(1, CInt(host.Scalar("select language_id from drarario_info where info_id = 1")))
    End Sub

    <Fact>
    Public Sub ColourPickerDeletesTheColoursOfTheSessionSiteOnly()
        ' Colour 80 belongs to site 1 and 81 to site 2, while the session is on site 1.
        host.Scalar("insert into drarario_colors_picker (color_id, sort, color_hex, site_id) values (80, 1, 'ff0000', 1), (81, 1, '00ff00', 2)")
        host.Request("/IC/select_color_inside.aspx?mode=delete&color_id=81")
        Assert.DoesNotContain("ff0000", host.Request("/IC/select_color_inside.aspx?mode=delete&color_id=80").Body)
        ' Only 81, of the other site, remains: deleting it from a site 1 session did nothing, and
        ' deleting 80 worked.
        Assert.Equal("81", host.Scalar("select group_concat(color_id) from drarario_colors_picker where color_id in (80, 81)") & "")
    End Sub

    <Fact>
    Public Sub RecycleBinRestoresAndDeletesOneOrAllOfTheSite()
        ' Copies the chosen pages into the recycle table; each use appends the id list.
        Const copy As String = "insert into drarario_info_recycle (info_id, site_id, info_type, sort, asp_template, publish, info_title, text1) " &
            "select info_id, site_id, info_type, sort, asp_template, publish, info_title, text1 from drarario_info where info_id in "
        ' Page 70 is unpublished and 71 published, both then moved to the bin; 90 belongs to site
        ' 2 and must not be listed or touched.
        host.Scalar("insert into drarario_info (info_id, site_id, info_type, asp_template, publish, info_title) values (70, 1, 1, 1, 0, 'Draft'), (71, 1, 1, 1, 1, 'Old')")
        host.Scalar(copy & "(70, 71)")
        host.Scalar("delete from drarario_info where info_id in (70, 71)")
        host.Scalar("insert into drarario_info_recycle (info_id, site_id, info_title) values (90, 2, 'Other site')")
        Dim bin As String = host.Request("/IC/recycle_inside.aspx").Body
        Assert.Contains("<td>Draft</td>", bin)
        Assert.DoesNotContain("Other site", bin)

        Assert.Contains("reloadTree();", host.Request("/IC/recycle_inside.aspx?mode=restore&info_id=70").Body)
        ' The restored page keeps publish 0 from the bin.
        Assert.Equal("Draft", host.Scalar("select info_title from drarario_info where info_id = 70 and publish = 0"))
        Assert.DoesNotContain("<td>Old</td>", host.Request("/IC/recycle_inside.aspx?mode=delete&info_id=71").Body)

        host.Scalar(copy & "(70)")
        host.Scalar("delete from drarario_info where info_id = 70")
        ' Without an info_id, restore brings back every binned page of the site.
        host.Request("/IC/recycle_inside.aspx?mode=restore")
        Assert.Equal("Draft", host.Scalar("select info_title from drarario_info where info_id = 70"))
        ' Page 70 is copied again without deleting its live row, so the bin has something for the
        ' delete-all below.
        host.Scalar(copy & "(70)")
        host.Request("/IC/recycle_inside.aspx?mode=delete")
        ' Only site 2's page 90 remains after deleting all of site 1's bin.
        Assert.Equal("90", host.Scalar("select group_concat(info_id) from drarario_info_recycle") & "")
    End Sub
End Class
