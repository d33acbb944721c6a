Option Compare Text

' Purpose: the hit beacons that CounterControl and CounterControlMail write into public pages and mails
' (IC/components/counter/count.aspx and countMail.aspx): each request logs one visit
Public Class count
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oCounter As New DB.Counter
        oCounter.CreateLogEntry(Request("info_id"), Request("re"), Request("p"), Request("script_name"), Session("language_id"), Application("site_id"), Request("mailer"), Request("info_title"), Request("sr"), Request("cd"))
    End Sub

End Class
