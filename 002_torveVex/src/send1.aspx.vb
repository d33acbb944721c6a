Option Compare Text
Option Strict Off
Option Explicit On 
Imports System.Web.UI.WebControls
Imports System.Web.Mail

Public Class send1
    Inherits iChangePage

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents list_idOBJ As System.Web.UI.WebControls.ListBox
    ''' <summary>
    ''' Kept as a page field so the page's binding expressions can read the loaded email row during
    ''' DataBind; afterwards it is closed and set to Nothing.
    ''' </summary>
    Public rst As New TaldaTo.Recordset

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Returns the subscriber count as text, with Val and CLng forcing the id to a number; if the
    ''' recordset reports eof, the result is Nothing.
    ''' </summary>
    Function get_list_size(ByVal list_id) As String
        Dim sql
        Dim rs As TaldaTo.Recordset
        sql = "select count(subscription_id) as list_size from drarario_mail_subscriptions where list_id=" & CLng(Val(list_id))
        rs = New TaldaTo.Recordset
        rs.open(sql, False, False)
        If rs.eof = False Then
            get_list_size = rs("list_size").tostring
        End If
        rs.close()
        rs = Nothing
    End Function
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim email_id As Integer
        Dim sql As String
        Prerender()
        ' The request value is converted implicitly into an Integer; a missing parameter becomes
        ' 0, which selects the first branch.
        email_id = Request("email_id")
        Dim mailManager As MJmail.IDE
        mailManager = New MJmail.IDE
        ' With no email, the list box is filled with mailing lists; with an email, it is filled
        ' with attachments instead.
        If (IsDBNull(email_id) Or email_id = 0) Then
            mailManager.mailingLists(list_idOBJ, 0)
        Else
            sql = "select date_entered , email_id, html, subject, content, email_address, list_id,  content_base, page_url" _
            & " from drarario_mailing_lists_content where email_id=" & email_id
            rst.open(sql, True, False)
            If Not rst.eof Then
                mailManager.attachments(list_idOBJ, 0)
                ' DataBind runs only when the email row exists, so an unknown email_id leaves the
                ' page unbound.
                Me.DataBind()
            End If
            rst.close()
            rst = Nothing
        End If
    End Sub
End Class
