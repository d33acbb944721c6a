Option Compare Text
Imports System.Data.OleDb

' Purpose: writes a newsletter for a mailing list (the drarario_mailing_lists_content row send1 and send2 send), then opens send1 for it
Public Class content
    Inherits iChangePage
    ''' <summary>
    ''' When validate is 1, the posted form fields become a new newsletter row, its email_id is read
    ''' back and the browser moves to send1 with it; otherwise the page only binds.
    ''' </summary>
    Public list_id As String

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()
        list_id = Request.Item("list_id")
        If Request.Item("validate") = "1" Then
            Dim conn As New OleDbConnection(Application("connectionString"))
            conn.Open()
            Dim command As New OleDbCommand("insert into drarario_mailing_lists_content (list_id, subject, email_address, content, html, page_url, content_base) values (?, ?, ?, ?, ?, ?, ?)", conn)
            ' OleDb binds these by position, so their order must match the column list; Val turns
            ' non-numeric list_id or html into 0, e.g. "abc" gives 0.
            For Each value As Object In New Object() {CLng(Val(list_id)), Request.Form("subject") & "", Request.Form("email_address") & "", Request.Form("content") & "", CLng(Val(Request.Form("html"))), Request.Form("page_url") & "", Request.Form("content_base") & ""}
                command.Parameters.Add(New OleDbParameter("?", value))
            Next
            command.ExecuteNonQuery()
            ' The new row's id is taken as the largest email_id in the table.
            Dim email_id As Object = New OleDbCommand("select max(email_id) from drarario_mailing_lists_content", conn).ExecuteScalar()
            conn.Close()
            ' Redirect ends the response, so DataBind runs only when nothing was saved.
            Response.Redirect("send1.aspx?email_id=" & email_id)
        End If
        DataBind()
    End Sub

End Class
