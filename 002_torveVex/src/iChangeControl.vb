''' <summary>
''' User control with an empty region for passing values in.
''' </summary>
Public Class iChangeControl
    Inherits System.Web.UI.UserControl
#Region "pass values properties"

#End Region

End Class
