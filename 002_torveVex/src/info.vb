' Base class of the page templates in the TplFolder: loads the page the processor named in
' Items("info_id") for the template's controls (Items("getdata")), fills them and binds the page.
' A page with a password first sends a visitor who has not given it to Authenticate.aspx.
Public Class info
    Inherits System.Web.UI.Page

    Private Sub info_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim data As New MJPageData.InfoItem
        data.GetInfoItem(Context.Items("info_id"))
        If data.info("page_password") <> "" AndAlso Not Session("AuthenticatedPages").Contains(CStr(data.info("info_id"))) Then
            Response.Redirect(Application("approot") & "/Authenticate.aspx?info_id=" & data.info("info_id"))
        End If
        Context.Items("getdata") = data
        Context.Items("site_language_id") = data.info("language_id")
        data.Bind(Me)
        DataBind()
    End Sub
End Class
