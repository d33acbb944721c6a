Option Compare Text
Imports torveVex.DB
Imports System.Web

''' <summary>
''' Looks up the page password for info_id within the session's site. On a match it marks the page
''' as authenticated in the session and redirects, otherwise it shows the password form.
''' </summary>
Public Class Authenticate
    Inherits System.Web.UI.Page

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Protected passwordMsg As String = ""
    Protected passwordTable As System.Web.UI.HtmlControls.HtmlTable

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        passwordTable.Visible = False
        Response.Buffer = True

        Dim page_password As String = ""

        Dim info_id = Request("info_id")
        ' A non-numeric value is replaced by "0" before it is concatenated into the query.
        If Not IsNumeric(info_id) Then info_id = "0"
        Dim oRecordset As New TaldaTo.Recordset

        oRecordset.open("select info_id, page_password from drarario_info where info_id=" & info_id & " and site_id=" & Session("site_id"), False, False)

        If Not oRecordset.eof Then
            page_password = Trim(oRecordset("page_password"))
        End If

        oRecordset.close()
        oRecordset = Nothing

        'When Required
        Dim userPassword As String = ""
        ' With no password set, or no matching row, userPassword stays "" and equals
        ' page_password, so the check passes without reading the form.
        If page_password <> "" Then
            userPassword = Request("userPassword")
        End If

        If userPassword = page_password Then

            Dim AuthenticatedPages As Hashtable
            ' The session must already hold a Hashtable under this key, because calling Contains
            ' on Nothing would throw.
            AuthenticatedPages = Context.Session("AuthenticatedPages")

            ' Hashtable.Add throws on a duplicate key, so on a repeat visit the add is skipped.
            If Not (AuthenticatedPages.Contains(info_id)) Then
                AuthenticatedPages.Add(info_id, info_id)
            End If

            Dim referrer As Uri = Request.UrlReferrer
            ' Goes back only to an http or https page on the same host that is not this page. For
            ' example, a referrer on another host, or this page itself, falls through to the
            ' default below.
            If Not referrer Is Nothing AndAlso String.Compare(referrer.Host, Request.Url.Host, True) = 0 AndAlso (referrer.Scheme = Uri.UriSchemeHttp OrElse referrer.Scheme = Uri.UriSchemeHttps) AndAlso referrer.AbsolutePath <> Request.Url.AbsolutePath Then
                Response.Redirect(referrer.AbsoluteUri)
            Else
                ' For example, info_id 12 redirects to FolderSeperator followed by "/12.aspx".
                Response.Redirect(Application("FolderSeperator") & "/" & info_id & ".aspx")
            End If
        Else
            passwordTable.Visible = True
        End If

    End Sub

End Class
