' The start's first job: the application starts on its database and a fresh site asks for activation.
Public Class StartTests
    <Fact>
    Public Sub FreshSiteSendsTheLoginToActivation()
        Using host As New SiteHost()
            Dim login = host.Request("/IC/default.aspx")
            Assert.Equal(302, login.Status)
            Assert.EndsWith("/IC/activate.aspx", login.Location)
            Dim activate = host.Request("/IC/activate.aspx")
            Assert.Equal(200, activate.Status)
            Assert.Contains("name=""ProductKey""", activate.Body)
            Assert.Contains("register.aspx", activate.Body)
        End Using
    End Sub
End Class
