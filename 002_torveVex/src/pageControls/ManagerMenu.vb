' Renders only an empty, hidden, absolutely positioned div with the id RightMenuActive, a high
' z-index and a drop-shadow filter; it writes no children or other content.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports torveVex.TaldaTo

Namespace pageControls
Public Class ManagerMenu
	Inherits iChangeControl

	Protected Overrides Sub Render(ByVal Output As HtmlTextWriter)
		Output.Write("<div id=""RightMenuActive"" style=""display: none; position:absolute; width: 105px; height: 1px; z-index:99999;filter:progid:DXImageTransform.Microsoft.dropshadow(OffX=2, OffY=2, Color='#999999', Positive='true')"" UNSELECTABLE=""on""></div>")
	End Sub

End Class
End Namespace
