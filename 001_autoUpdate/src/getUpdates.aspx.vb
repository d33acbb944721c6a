' The wizard's download page: lists every file of the update server's folder as ftp.aspx takes it,
' "\path\file^date" (date: modified, en-US); the page's getFile() gives them to ftp.aspx one at a time.
Public Class getUpdates
    Inherits System.Web.UI.Page

    Protected files As System.Web.UI.WebControls.ListBox

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim server As New MJftp(Application("ftpserver"), Application("ftp_folder"), Application("ftp_user"), Application("ftp_passowrd"), Application("ftpserverport"))
        files.DataSource = List(server, "")
        files.DataBind()
        server.CloseConnection()
    End Sub

    ' The files under folder ("" or "a/b"), with those of its subfolders.
    Private Function List(ByVal server As MJftp, ByVal folder As String) As ArrayList
        Dim result As New ArrayList
        server.ChangeDirectory(folder)
        Dim lines() As String = server.GetFileList("*.*")
        For i As Integer = 0 To lines.Length - 2
            Dim fields() As String = Split(lines(i), " ", 2)
            Dim path As String = If(folder = "", "", folder & "/") & fields(1)
            If fields(0) = "<DIR>" Then
                result.AddRange(List(server, path))
            Else
                Dim modified As Date = Date.ParseExact(fields(0), "yyyyMMddHHmmss", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.AssumeUniversal)
                result.Add("\" & Replace(path, "/", "\") & "^" & modified.ToString(New Globalization.CultureInfo("en-US")))
            End If
        Next
        Return result
    End Function
End Class
