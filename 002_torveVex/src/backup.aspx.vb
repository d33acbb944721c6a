Option Compare Text
Imports System.Data.OleDb

' Purpose: gives a mailing list's recipients back as the CSV text import.aspx reads (a header line, then email,name per recipient)
Public Class backup
    Inherits iChangePage

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()
        Response.ContentType = "text/csv"
        Response.Write("email,name" & vbCrLf)
        Dim conn As New OleDbConnection(Application("connectionString"))
        conn.Open()
        Dim command As New OleDbCommand("select email, name from drarario_mail_subscriptions where list_id=? order by subscription_id", conn)
        command.Parameters.Add(New OleDbParameter("?", CLng(Val(Request.Item("list_id")))))
        Dim reader As OleDbDataReader = command.ExecuteReader()
        While reader.Read()
            Response.Write(reader("email") & "," & reader("name") & vbCrLf)
        End While
        reader.Close()
        conn.Close()
    End Sub

End Class
