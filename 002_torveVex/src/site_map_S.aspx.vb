Option Compare Text

Imports System.Web.UI.WebControls
Imports torveVex.MJIDE.siteInfo
Imports torveVex.MJIDE.HyperlinkTreeView

Public Class site_map_S
    Inherits torveVex.iChangePage


    Public email, href, link_type, mytarget As String
    Public counter
    Public url As String

#Region " Web Form Designer Generated Code "

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Protected WithEvents sitemap As Label

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load


        Prerender()

        Dim objSiteInfo As New torveVex.MJIDE.siteInfo
        url = Replace(Application("activeDomain"), "http://", "")
        Dim objTree As New torveVex.MJIDE.HyperlinkTreeView
        ' The label gets the folder tree from HyperlinkTreeView before DataBind runs, so bound
        ' expressions see it filled.
        Me.sitemap.Text = objTree.GetFolderTree

        Me.DataBind()
    End Sub

End Class
