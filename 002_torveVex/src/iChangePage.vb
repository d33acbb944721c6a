Public Class iChangeOpen
    Inherits System.Web.UI.Page
    ' Purpose:	to be overided by the torveVex form

    ' Assumption:	form nate's by its name on the biginnig of the form
    Public Sub Prerender()
    End Sub
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
End Class
Public Class iChangePage
    Inherits System.Web.UI.Page
    Public systemURL As String
    Public Sub Prerender()
        Dim Gate As New MJsecurity.GateKeeper
        Gate.Protect()
        systemURL = Application("activeDomain") & Application("approot")
    End Sub
End Class
