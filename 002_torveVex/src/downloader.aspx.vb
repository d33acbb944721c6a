Option Compare Text
Imports System.Web
Imports torveVex.DB, torveVex.MJLOG

Public Class downloader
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

    ''' <summary>
    ''' Reads the upload record for file_id in the session's site and checks its optional password.
    ''' It then logs the download through Counter and redirects the browser to the stored file under
    ''' images_folder.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        passwordTable.Visible = False
        Response.Buffer = True

        Dim passwordSTR As String = ""
        Dim file_id = Request("file_id")
        ' A non-numeric file_id becomes "0" before it is placed in the query.
        If Not IsNumeric(file_id) Then file_id = "0"
        Dim oRecordSet As New TaldaTo.Recordset, FileTitle, FileName As String

        oRecordSet.open("select passwordSTR, file_name,file_title  from drarario_upload_manager where upload_id=" & file_id & " and site_id=" & Session("site_id"), False, False)

        ' With no matching row the three values stay unset, so passwordSTR is empty and the
        ' password check passes.
        If Not oRecordSet.eof Then
            FileName = oRecordSet("file_name")
            FileTitle = oRecordSet("file_title")
            passwordSTR = oRecordSet("passwordSTR")
        End If

        oRecordSet.close()
        oRecordSet = Nothing

        'When Required
        Dim userPassword As String = ""
        If passwordSTR <> "" Then
            userPassword = Request("userPassword")
        End If

        If userPassword = passwordSTR Then

            Dim oCounter As New Counter
            ' Logging must come before Response.Redirect, which by default ends the request so no
            ' later line would run.
            oCounter.CreateLogEntry("0", Request.ServerVariables("HTTP_referer"), FileName, Request.ServerVariables("url"), Session("language_id"), Application("site_id"), , FileTitle)

            ' The header travels on the redirect response, and its filename includes the
            ' images_folder prefix.
            Response.AddHeader("content-disposition", "attachment; filename=" & Application("images_folder") & "/" & FileName)
            Response.Redirect(Application("images_folder") & "/" & FileName)

        Else
            ' A wrong or missing password shows the form instead.
            passwordTable.Visible = True
        End If

    End Sub

   
End Class
