Option Compare Text
Imports System.Data.SqlClient
Imports System.WEb.UI.WebControls

Public Class applyText
    Inherits iChangePage

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Put user code to initialize the page here
        Prerender()
        Dim OEpage As New MelvoLio.mediaClassEdit(Request("material_id"))
        Dim saveMode As String = Request("saveMode")
        Dim ORGSTR As String = Request("ORGSTR")
        Dim topY As String = Request("top")
        topY = Replace(topY, "px", "")
        Dim leftX As String = Request("left")
        leftX = Replace(leftX, "px", "")
        Dim fontSize As String = Request("XFontSize")
        Dim fColor As String = Request("XfontColor")
        Dim fBgColor As String = Request("XfontBGColor")
        Dim fName As String = Request("XfontName")
        OEpage.applyText(ORGSTR, leftX, topY, fontSize, fName, fColor, fBgColor)
        If saveMode = "true" Then
            Response.Redirect("SavePhoto.aspx?material_id=" & Request("material_id"))
        Else
            Response.Redirect("photo.aspx?material_id=" & Request("material_id"))
        End If
    End Sub

End Class
