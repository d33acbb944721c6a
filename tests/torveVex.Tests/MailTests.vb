Imports System.Net
Imports System.Text.RegularExpressions

' Mailing lists, recipients, CSV import and export, newsletters and the stats report mail, through one host
' and the SMTP server its start runs (messages kept in SITE/.run/mail/new).
Public Class MailHost
    Implements IDisposable
    ''' <summary>
    ''' xUnit gives one MailHost to every test in MailTests, so lists and recipients stay between
    ''' tests; each test uses its own list names and list_ids, and Clear empties the mail folder
    ''' before a send.
    ''' </summary>
    Public ReadOnly Host As New SiteHost("DebugMode", "On")

    ' Creates a list through mailing_list_information.aspx; returns its list_id.
    Public Function NewList(ByVal name As String) As Long
        ' An empty list_id makes the page create a list rather than edit one.
        Dim reply = Host.Request("/IC/mailing_list_information.aspx", "validate=1&list_id=&list_description=&list_name=" & WebUtility.UrlEncode(name))
        ' Only the last path segment of the redirect is compared, so the check holds whether
        ' Location is absolute or relative.
        Assert.Equal("mailing_lists.aspx?mode=updated", reply.Location.Substring(reply.Location.LastIndexOf("/") + 1))
        ' The list just created is taken as the one with the highest list_id.
        Return CLng(Host.Scalar("select max(list_id) from drarario_mailing_lists"))
    End Function

    ' Posts CSV lines (CRLF, as a browser sends a textarea) to import.aspx; returns the page.
    Public Function Import(ByVal list_id As Long, ByVal ParamArray lines() As String) As String
        ' All lines go in one importFile field; the first line is the CSV header, for example
        ' "email" or "email,name".
        Return Host.Request("/IC/import.aspx", "validate=1&list_id=" & list_id & "&importFile=" & WebUtility.UrlEncode(String.Join(vbCrLf, lines))).Body
    End Function

    ' Writes a newsletter through content.aspx, then sends it as send1's Send button does: send_frame and its
    ' send2 frame, following send2's batch redirects to the end. Returns the last send2 page. With page_url, the
    ' newsletter is that page of the site as HTML.
    Public Function Send(ByVal list_id As Long, ByVal body As String, Optional ByVal attachments As String = "", Optional ByVal page_url As String = "") As String
        Dim saved = Host.Request("/IC/content.aspx", "validate=1&list_id=" & list_id & "&subject=News+for+*email*&email_address=news%40example.com&html=" & If(page_url = "", "0", "1&page_url=http://127.0.0.1:" & Host.Port & page_url) & "&content_base=&content=" & WebUtility.UrlEncode(body))
        ' content.aspx redirects to send1; its last segment is requested again under /IC/.
        Dim send1 = Host.Request("/IC/" & saved.Location.Substring(saved.Location.LastIndexOf("/") + 1))
        ' send1's go('…', '…') call carries the list_id in group 1 and the email_id in group 2,
        ' which send_frame needs.
        Dim go = Regex.Match(send1.Body, "go\('(\d+)', '(\d+)'\)")
        ' attachments is passed unchanged: an attachment_id, or empty for none.
        Dim frame = Host.Request("/IC/send_frame.aspx?list_id=" & go.Groups(1).Value & "&email_id=" & go.Groups(2).Value & "&attachments=" & attachments).Body
        ' The send2 address is read from the frame's src attribute and HTML-decoded, because "&"
        ' appears there as "&amp;".
        Dim url = WebUtility.HtmlDecode(Regex.Match(frame, "src=""(send2\.aspx[^""]*)""").Groups(1).Value)
        Dim page As String
        ' Each send2 page either sets document.location.href to the next batch or does not; a page
        ' with no such line gives an empty match and ends the loop.
        Do
            page = Host.Request("/IC/" & url).Body
            url = Regex.Match(page, "document\.location\.href=""([^""]*)""").Groups(1).Value
        Loop While url <> ""
        Return page
    End Function

    ' The messages the SMTP server holds; Clear empties it.
    Public Function Messages() As List(Of String)
        ' The SMTP server leaves each message as its own file in this folder.
        Dim folder = Path.Combine(Host.Site, ".run/mail/new")
        ' Before anything has been sent the folder may not exist, which reads as no messages.
        If Not Directory.Exists(folder) Then Return New List(Of String)
        ' Files are read in the order GetFiles returns them, so tests sort or select by recipient
        ' instead of relying on that order.
        Return Directory.GetFiles(folder).Select(Function(f) IO.File.ReadAllText(f)).ToList()
    End Function

    ''' <summary>
    ''' Deleting and recreating the folder leaves only mail sent after this call, which matters
    ''' because the host is shared between tests.
    ''' </summary>
    Public Sub Clear()
        Dim folder = Path.Combine(Host.Site, ".run/mail/new")
        If Directory.Exists(folder) Then Directory.Delete(folder, True)
        Directory.CreateDirectory(folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Host.Dispose()
    End Sub
End Class

Public Class MailTests
    Implements IClassFixture(Of MailHost)
    Private ReadOnly m As MailHost
    Private ReadOnly host As SiteHost

    ''' <summary>
    ''' The fixture is handed to each test's constructor; host is kept as a shortcut to its
    ''' SiteHost.
    ''' </summary>
    Public Sub New(ByVal fixture As MailHost)
        m = fixture
        host = fixture.Host
    End Sub

    <Fact>
    Public Sub ListsAreCreatedEditedListedAndDeleted()
        Dim news = m.NewList("Lists news")
        ' Posting the existing list_id edits that list instead of creating a new one.
        host.Request("/IC/mailing_list_information.aspx", "validate=1&list_id=" & news & "&list_name=Lists+weekly&list_description=Every+week")
        Assert.Contains("value=""Lists weekly""", host.Request("/IC/mailing_list_information.aspx?list_id=" & news).Body)
        ' Lists created through the pages carry site_id 1;
        ' OtherSitesListsAndRecipientsAreLeftAlone places rows with site_id 2 next to them.
        Assert.Equal(1L, host.Scalar("select site_id from drarario_mailing_lists where list_id=" & news))
        Assert.Contains(">Lists weekly<", host.Request("/IC/mailing_lists.aspx?page_size=100").Body)
        Dim tree = host.Request("/IC/folders2.aspx").Body
        For Each link In {"reciepients", "content", "backup", "import"}
            ' The closing quote makes list_id the whole value, so list 5 does not pass by matching
            ' a link to list 50.
            Assert.Contains(link & ".aspx?list_id=" & news & "'", tree)
        Next
        Dim a = m.NewList("Lists A"), b = m.NewList("Lists B")
        ' List a is given a recipient so that the multi-delete is also shown to remove its
        ' subscriptions.
        m.Import(a, "email", "lists@example.com")
        host.Request("/IC/mailing_lists.aspx?mode=delete&list_id=" & news)
        host.Request("/IC/mailing_lists.aspx?mode=multi_action&action=delete&deal=" & a & "&deal=" & b)
        Assert.Equal(0L, host.Scalar("select count(*) from drarario_mailing_lists where list_name like 'Lists%'"))
        Assert.Equal(0L, host.Scalar("select count(*) from drarario_mail_subscriptions where list_id=" & a))
    End Sub

    <Fact>
    Public Sub RecipientsAreAddedEditedSearchedAndDeleted()
        Dim list = m.NewList("Recipients")
        ' PostBack sends the field name and value pairs; list_idOBJ chooses the recipient's list.
        Dim added = host.PostBack("/IC/reciepient_information_inner.aspx?list_id=" & list, "validate", "1", "subscription_id", "", "email", "rena@example.com", "name", "Rena", "list_idOBJ", list.ToString())
        Dim id = host.Scalar("select subscription_id from drarario_mail_subscriptions where email='rena@example.com'")
        ' After adding, the page shows the new row's subscription_id in its hidden field.
        Assert.Contains("name=""subscription_id"" value=""" & id & """", added.Body)
        host.PostBack("/IC/reciepient_information_inner.aspx?subscription_id=" & id, "validate", "1", "subscription_id", id.ToString(), "email", "rena@example.org", "name", "Rena R", "list_idOBJ", list.ToString())
        Assert.Equal("Rena R", host.Scalar("select name from drarario_mail_subscriptions where subscription_id=" & id))
        m.Import(list, "email", "sam@example.com", "tom@example.com")
        Dim found = host.Request("/IC/reciepients.aspx?keyword=a%40example.o").Body
        Assert.Contains(">rena@example.org<", found)
        Assert.DoesNotContain("sam@", found)
        host.Request("/IC/reciepients.aspx?mode=delete&list_id=" & list & "&subscription_id=" & id)
        Dim sam = host.Scalar("select subscription_id from drarario_mail_subscriptions where email='sam@example.com'")
        Dim tom = host.Scalar("select subscription_id from drarario_mail_subscriptions where email='tom@example.com'")
        ' Both ids are sent as repeated deal fields in a single multi-delete.
        host.Request("/IC/reciepients.aspx?mode=multi_action&multi_action_mode=delete&list_id=" & list & "&deal=" & sam & "&deal=" & tom)
        Assert.Equal(0L, host.Scalar("select count(*) from drarario_mail_subscriptions where list_id=" & list))
        host.Request("/IC/mailing_lists.aspx?mode=delete&list_id=" & list)
        ' The recipient page still answers 200 for a list_id whose list is gone.
        Assert.Equal(200, host.Request("/IC/reciepient_information_inner.aspx?list_id=" & list).Status)
    End Sub

    <Fact>
    Public Sub OtherSitesListsAndRecipientsAreLeftAlone()
        ' Rows for site 2 are written straight into the database file, not through the pages,
        ' which only act for site 1.
        SiteHost.Sql(Path.Combine(host.Site, "application_data/db.mdb"), "insert into drarario_mailing_lists (list_name, site_id) values ('Other site', 2)")
        Dim other = host.Scalar("select max(list_id) from drarario_mailing_lists")
        SiteHost.Sql(Path.Combine(host.Site, "application_data/db.mdb"), "insert into drarario_mail_subscriptions (email, name, list_id, site_id) values ('far@example.com', 'Far', ?, 2)", other)
        Dim far = host.Scalar("select max(subscription_id) from drarario_mail_subscriptions")
        Dim own = m.NewList("Own site")
        Dim lists = host.Request("/IC/mailing_lists.aspx?page_size=100").Body
        Assert.Contains("Own site", lists)
        Assert.DoesNotContain("Other site", lists)
        ' The requests from here to the import each try to read, edit, delete or add against site
        ' 2's rows; the assertions after the send show none of them changed anything there.
        Assert.DoesNotContain("far@example.com", host.Request("/IC/reciepients.aspx?list_id=" & other).Body)
        Assert.DoesNotContain("far@example.com", host.Request("/IC/reciepient_information_inner.aspx?subscription_id=" & far).Body)
        ' An edit naming site 2's subscription_id with the test's own list ends up as a new
        ' recipient "Near" in the own list (checked last) while far's row stays as it was.
        host.Request("/IC/reciepient_information_inner.aspx", "validate=1&subscription_id=" & far & "&email=near%40example.com&name=Near&list_idOBJ=" & own)
        host.Request("/IC/reciepients.aspx?mode=delete&subscription_id=" & far)
        host.Request("/IC/reciepients.aspx?mode=multi_action&multi_action_mode=delete&deal=" & far)
        host.Request("/IC/mailing_lists.aspx?mode=delete&list_id=" & other)
        host.Request("/IC/mailing_lists.aspx?mode=multi_action&action=delete&deal=" & other)
        host.Request("/IC/reciepient_information_inner.aspx", "validate=1&email=far%40example.com&name=Near&list_idOBJ=" & other)
        m.Import(other, "email", "close@example.com")
        m.Clear()
        ' Sending to site 2's list produces no message at all.
        m.Send(other, "Hello *email*")
        Assert.Empty(m.Messages())
        Assert.Equal(1L, host.Scalar("select count(*) from drarario_mail_subscriptions where list_id=" & other))
        ' The whole row is joined into one string so that email, name, list_id and site_id are
        ' checked together.
        Assert.Equal("far@example.com Far " & other & " 2", host.Scalar("select email || ' ' || name || ' ' || list_id || ' ' || site_id from drarario_mail_subscriptions where subscription_id=" & far))
        Assert.Equal(1L, host.Scalar("select count(*) from drarario_mailing_lists where list_id=" & other))
        Assert.Equal("Near", host.Scalar("select name from drarario_mail_subscriptions where email='near@example.com' and list_id=" & own))
    End Sub

    <Fact>
    Public Sub CsvImportAddsNewRowsReportsExistingOnesAndExportGivesThemBack()
        Dim list = m.NewList("Import")
        ' The second ann line is reported as existing and not added, and the line with no email is
        ' still imported, so three rows remain: Ann, Bob and Nobody.
        Dim log = m.Import(list, "email,name", "ann@example.com,Ann", "bob@example.com,Bob", "ann@example.com,Ann again", ",Nobody")
        ' The empty email gives " Imported ok." with nothing before the space.
        Assert.Contains("ann@example.com Imported ok.<br>bob@example.com Imported ok.<br>ann@example.com allready exists<br> Imported ok.<br>", log)
        Assert.Equal(3L, host.Scalar("select count(*) from drarario_mail_subscriptions where list_id=" & list))
        Dim csv = host.Request("/IC/backup.aspx?list_id=" & list)
        Assert.Equal("text/csv", csv.ContentType)
        ' The export writes the header and then the rows in the order they were added, with CRLF
        ' after each line including the last; ann keeps the first name, "Ann", not "Ann again".
        Assert.Equal("email,name" & vbCrLf & "ann@example.com,Ann" & vbCrLf & "bob@example.com,Bob" & vbCrLf & ",Nobody" & vbCrLf, csv.Body)
        Dim copy = m.NewList("Import copy")
        ' Splitting on CRLF leaves an empty last element from the final line break, and that is
        ' imported as well.
        m.Import(copy, csv.Body.Split({vbCrLf}, StringSplitOptions.None))
        Assert.Equal("Bob", host.Scalar("select name from drarario_mail_subscriptions where email='bob@example.com' and list_id=" & copy))
        Dim nameless = m.NewList("Import nameless")
        m.Import(nameless, "email,name", "cy@example.com", "di@example.com,Di")
        Assert.Equal("cy@example.com  di@example.com Di", host.Scalar("select group_concat(email || ' ' || name, ' ') from drarario_mail_subscriptions where list_id=" & nameless))
    End Sub

    <Fact>
    Public Sub NewsletterGoesToEveryRecipientInBatchesOfFifty()
        Dim list = m.NewList("Batches")
        Dim lines As New List(Of String) From {"email"}
        ' 55 recipients are more than one batch of fifty, so Send must follow at least one batch
        ' redirect.
        For i As Integer = 1 To 55
            lines.Add("reader" & i & "@example.com")
        Next
        m.Import(list, lines.ToArray())
        m.Clear()
        Assert.Contains("Mail Task Complete", m.Send(list, "Hello *email*, number *subscription_id* of list *list_id*"))
        Dim mails = m.Messages()
        ' Each message is matched to its recipient by the X-RcptTo header, and both sides are
        ' sorted before comparing.
        Assert.Equal(lines.Skip(1).OrderBy(Function(x) x), mails.Select(Function(x) Regex.Match(x, "X-RcptTo: (\S+)").Groups(1).Value).OrderBy(Function(x) x))
        Dim first = host.Scalar("select min(subscription_id) from drarario_mail_subscriptions where list_id=" & list)
        ' The vbLf after the address stops reader1 from matching reader10 to reader19.
        Dim mail = mails.Single(Function(x) x.Contains("X-RcptTo: reader1@example.com" & vbLf))
        Assert.Contains("Subject: News for reader1@example.com", mail)
        ' reader1 was the first line imported, so its subscription_id is the smallest in the list.
        Assert.Contains("Hello reader1@example.com, number " & first & " of list " & list, mail)
        Assert.Equal(1L, host.Scalar("select complete from drarario_mail_log where list_id=" & list))
        Assert.Equal(55L, host.Scalar("select action_count from drarario_mail_log where list_id=" & list))
        ' The log keeps the content with its placeholders, not a filled-in copy.
        Assert.Equal("Hello *email*, number *subscription_id* of list *list_id*", host.Scalar("select content from drarario_mail_log where list_id=" & list))
    End Sub

    <Fact>
    Public Sub HtmlNewsletterOfAPageReachesEveryRecipient()
        Dim list = m.NewList("Page")
        ' The apostrophe in the third address checks escaping on the send page.
        m.Import(list, "email", "p1@example.com", "p2@example.com", "p3.o'neil@example.com")
        m.Clear()
        Assert.Contains("parent.add_option('subscriptions','p3.o\u0027neil@example.com','p3.o\u0027neil@example.com')", m.Send(list, "", page_url:="/pages/2.aspx"))
        Dim title = Regex.Match(host.Request("/pages/2.aspx").Body, "<title>.+</title>").Value
        ' A non-empty title is required; otherwise an empty match would let the Contains check
        ' below pass on any mail.
        Assert.NotEqual("", title)
        Dim mails = m.Messages()
        Assert.Equal({"p1@example.com", "p2@example.com", "p3.o'neil@example.com"}, mails.Select(Function(x) Regex.Match(x, "X-RcptTo: (\S+)").Groups(1).Value).OrderBy(Function(x) x))
        Assert.All(mails, Sub(x) Assert.Contains("Content-Type: text/html", x))
        Assert.All(mails, Sub(x) Assert.Contains(title, x))
    End Sub

    <Fact>
    Public Sub NewsletterCarriesTheChosenAttachment()
        Dim list = m.NewList("Attach")
        m.Import(list, "email", "att@example.com")
        IO.File.WriteAllText(Path.Combine(host.Site, "SiteImages/prices.txt"), "price list")
        ' The attachment row stores the file's absolute path and site_id 1, so the send can read
        ' the file it names.
        SiteHost.Sql(Path.Combine(host.Site, "application_data/db.mdb"), "insert into drarario_mail_attachments (file_name, file_path, site_id) values (?, ?, 1)", "prices.txt", Path.Combine(host.Site, "SiteImages/prices.txt"))
        Dim id = host.Scalar("select max(attachment_id) from drarario_mail_attachments")
        m.Clear()
        m.Send(list, "See the prices, *email*", id.ToString())
        Dim mail = m.Messages().Single()
        Assert.Contains("See the prices, att@example.com", mail)
        Assert.Contains("filename=""prices.txt""", mail)
        ' The attached text is checked as its base64 form, the way it appears in the message.
        Assert.Contains(Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("price list")), mail)
    End Sub

    <Fact>
    Public Sub StatsReportIsMailedWithTheReportAttached()
        m.Clear()
        ' date_format appears in the subject; the address is both recipient and sender; the body
        ' is closed with </body></html> and attached as report.html.
        host.Request("/IC/send_mail.aspx?email=boss%40example.com&date_format=2024-05", "validate=1&bodystr=" & WebUtility.UrlEncode("<p>42 visits</p>"))
        Dim mail = m.Messages().Single()
        Assert.Contains("X-RcptTo: boss@example.com", mail)
        Assert.Contains("X-MailFrom: boss@example.com", mail)
        Assert.Contains("Subject: 2024-05 Stats report for Demo Site", mail)
        Assert.Contains("<p>42 visits</p></body></html>", mail)
        Assert.Contains("filename=""report.html""", mail)
    End Sub
End Class
