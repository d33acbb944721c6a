' Builds the page's head tags from the meta rows linked to the current info item. Render reads
' info_id from the request's "getdata" item, joins drarario_meta to drarario_info_meta, and puts
' each row's meta_value into that row's template at "??meta_value". When no rows match, it writes
' only a title tag made of the site name and the item's info_title.
Option Compare Text
Imports System.Web
Imports System.Web.UI
Imports System.Xml.Xsl
Imports System.Xml.XPath
Imports torveVex.MJPageData
Imports torveVex.TaldaTo

Namespace pageControls
Public Class meta
    Inherits Control

    Dim _info_id As Integer
    Dim _ControlName As String
	Dim _title as String

	Public Property title() As String
		Get
			Return (_title)
		End Get
		Set(ByVal Value As String)
			_title = Value
		End Set
	End Property

    Public Property ControlName() As String
        Get
            Return (_ControlName)
        End Get
        Set(ByVal Value As String)
            _ControlName = Value
        End Set
    End Property

    Public Property info_id() As String
        Get
            ' The getter ignores _info_id and always reads from the request's "getdata" item, so
            ' Render uses that value and not one assigned here.
            Return Context.Items.Item("getdata").info("info_id")
		End Get
		Set(ByVal Value As String)
			_info_id = Value
		End Set
	End Property

	Protected Overrides Sub Render(ByVal Output As HtmlTextWriter)
		Dim myContext As HttpContext = HttpContext.Current
		Dim output_tmp As String
		Dim rst As Recordset
		Dim sSQL As String = "select  template, drarario_meta.meta_name,drarario_meta.meta_id,meta_value " & _
		"  from drarario_meta "
		sSQL &= " INNER JOIN drarario_info_meta on drarario_meta.meta_id=drarario_info_meta.meta_id "
		sSQL &= " WHERE (drarario_info_meta.info_id=" & CInt(Me.info_id) & ")"
		rst = New Recordset
		rst.open(sSQL, False, False)

		If rst.eof Then
			output_tmp = "<title>" & HttpUtility.HtmlEncode(CStr(myContext.Application.Item("site_name") & " - " & myContext.Items.Item("getdata").info("info_title"))) & "</title>" & vbNewLine
		End If

		While Not rst.eof
			' Option Compare Text makes "title" match in any case; a title row with an empty or
			' null value falls back to the site name plus this control's title property.
			If rst("meta_name") = "title" And (rst("meta_value") = "" Or IsDbNull(rst("meta_value"))) Then
				output_tmp &= Replace(rst("template"), "??meta_value", HttpUtility.HtmlEncode(CStr(myContext.Application.Item("site_name") & " - " & Me.title))) & vbNewLine
			Else
				output_tmp &= Replace(rst("template"), "??meta_value", HttpUtility.HtmlEncode(Trim(rst("meta_value")))) & vbNewLine
			End If
			rst.movenext()
		End While
		rst.close()

		Output.Write((output_tmp))
	End Sub


End Class
End Namespace
