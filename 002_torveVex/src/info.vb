' Base class of the page templates in the TplFolder: loads the page the processor named in
' Items("info_id") for the template's controls (Items("getdata")), fills them and binds the page.
Public Class info
    Inherits System.Web.UI.Page

    Private Sub info_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim data As New MJPageData.InfoItem
        data.GetInfoItem(Context.Items("info_id"))
        Context.Items("getdata") = data
        data.Bind(Me)
        DataBind()
    End Sub
End Class
