Imports System.Net

' Manager access and the licence, through served copies whose licence stand-in refuses every call.
Public Class AccessTests
    Implements IClassFixture(Of AccessTests.Installed)

    ' An installed copy: an Installation_id lets the login page show; the licence check still refuses.
    Public Class Installed
        Inherits SiteHost
        ' Seeded with the database, before the site starts: no restart to wait for.
        Protected Overrides Sub Prepare()
            File.AppendAllText(Path.Combine(Site, "application_data", "schema.sql"), "INSERT INTO drarario_sys (need, systemvalue) VALUES ('Installation_id', 'not-licensed');" & vbLf)
        End Sub

        ' A form post as a browser sends it from the page at referer; gives the redirect's target.
        Public Function PostFrom(ByVal referer As String, ByVal url As String, ByVal form As String) As String
            Dim req As HttpWebRequest = CType(WebRequest.Create("http://127.0.0.1:" & Port & url), HttpWebRequest)
            req.AllowAutoRedirect = False
            req.CookieContainer = Cookies
            req.Referer = referer
            req.Method = "POST"
            req.ContentType = "application/x-www-form-urlencoded"
            Using writer As New StreamWriter(req.GetRequestStream())
                writer.Write(form)
            End Using
            Using resp = req.GetResponse()
                Return resp.Headers("Location")
            End Using
        End Function
    End Class

    Private ReadOnly host As Installed

    Public Sub New(ByVal site As Installed)
        host = site
        host.Cookies = New CookieContainer
    End Sub

    <Fact>
    Public Sub LoginReachesTheLicenceCheckWhichRefuses()
        Dim login As String = "/IC/default.aspx"
        Dim empty = host.PostBack(login, "email", "", "password", "", "LGBTN.x", "1", "LGBTN.y", "1")
        Assert.EndsWith("/IC/default.aspx?mode=nodata", empty.Location)
        Assert.Contains("Missing login information", host.Request(empty.Location).Body)
        Assert.Contains("User Not Found", host.PostBack(login, "email", "admin@example.com", "password", "wrong", "LGBTN.x", "1", "LGBTN.y", "1").Body)
        Dim right = host.PostBack(login, "email", "admin@example.com", "password", "admin", "LGBTN.x", "1", "LGBTN.y", "1")
        Assert.EndsWith("/IC/activate.aspx", right.Location)
        ' The refused login left no manager session: the admin gate sends an IC page to the login.
        Assert.EndsWith("/IC/default.aspx", host.Request("/IC/welcome.aspx").Location)
        Assert.Equal(0L, host.Scalar("select count(*) from drarario_current_managers"))
        ' A remembered email fills the form; a submitted form keeps what the manager gave and left unticked.
        host.Cookies.Add(New Cookie("ManagerEmail", "kept@example.com", "/", "127.0.0.1"))
        Assert.Contains("checked=""checked""", host.Request(login).Body)
        Dim unticked As String = host.PostBack(login, "email", "admin@example.com", "password", "wrong", "LGBTN.x", "1", "LGBTN.y", "1").Body
        Assert.Contains("value=""admin@example.com""", unticked)
        Assert.DoesNotContain("checked=""checked""", unticked)
    End Sub

    <Fact>
    Public Sub ActivationIsRefusedAndNothingKept()
        Dim reply = host.PostBack("/IC/activate.aspx", "client_id", "c1", "ProductKey", "k1", "Installation_id", "i1", "Activation_code", "a1")
        Assert.Contains("Activation refused, please check your data and try again.", reply.Body)
        Assert.Equal(0L, host.Scalar("select count(*) from drarario_sys where systemvalue in ('c1', 'k1', 'i1')"))
    End Sub

    <Fact>
    Public Sub PagePasswordLetsThePageThroughWithTheRightOne()
        host.Scalar("update drarario_info set page_password='secret' where info_id=2")
        Dim url As String = "/Authenticate.aspx?info_id=2"
        Assert.Contains("name=""userPassword""", host.Request(url, "userPassword=wrong").Body)
        Dim page As String = "http://127.0.0.1:" & host.Port & "/pages/1/2.aspx"
        Assert.Equal(page, host.PostFrom(page, url, "userPassword=secret"))
        ' Posted from its own form, the right password goes on to the page, not back to the form.
        Assert.EndsWith("/pages/2.aspx", host.PostFrom("http://127.0.0.1:" & host.Port & url, url, "userPassword=secret"))
    End Sub
End Class

Public Class AccessManagerTests
    Implements IClassFixture(Of ManagerHost)

    Private ReadOnly host As SiteHost

    Public Sub New(ByVal site As ManagerHost)
        host = site
        host.Cookies = New CookieContainer
    End Sub

    <Fact>
    Public Sub RegistrationKeepsTheManagerAndTheClient()
        Dim reply = host.PostBack("/IC/register.aspx", "email", "new@example.com", "client_name", "New manager", "password", "pw1")
        Assert.EndsWith("/IC/start_trial.aspx", reply.Location)
        Assert.Equal(200, host.Request(reply.Location).Status)
        Assert.Equal(New torveVex.MJsecurity.GateKeeper().encriptMe("pw1"), host.Scalar("select password2 from drarario_manager where email='new@example.com'"))
        Assert.Equal("", host.Scalar("select systemvalue from drarario_sys where need='client_id'"))
    End Sub

    <Fact>
    Public Sub LogoutEndsTheManagerSession()
        Assert.Equal(200, host.Request("/IC/welcome.aspx").Status)
        host.Scalar("insert into drarario_current_managers (manager_id) values (1)")
        Assert.Contains("href=""/IC/default.aspx""", host.Request("/IC/relogin.aspx").Body)
        Assert.Equal(0L, host.Scalar("select count(*) from drarario_current_managers"))
        Assert.Null(host.Cookies.GetCookies(New Uri("http://127.0.0.1:" & host.Port & "/"))("EditMode"))
        Assert.EndsWith("/IC/default.aspx", host.Request("/IC/welcome.aspx").Location)
    End Sub
End Class
