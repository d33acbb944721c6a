' Looks up a site's name or URL in drarario_sites by id, converting the id with Val the same way
' PageEditor does.
Namespace MJIDE
Public Class siteInfo	
	''' <summary>
	''' Returns the first row's value, or Nothing when no site has that id.
	''' </summary>
	Function site_name(ByVal site_id) As Object
		Dim cmd As New TaldaTo.Recordset
		Dim sql As Object
		sql = "select site_name from drarario_sites where site_id=" & Val(site_id & "")
		cmd.open(sql)
		If Not cmd.eof Then
			site_name = cmd("site_name")
		End If
		cmd.close()
		cmd = Nothing
	End Function
	Function site_url(ByVal site_id) As Object
		Dim cmd As New TaldaTo.Recordset
		Dim sql As Object
		sql = "select site_url from drarario_sites where site_id=" & Val(site_id & "")
		cmd.open(sql)
		If Not cmd.eof Then
			site_url = cmd("site_url")
		End If
		cmd.close()
		cmd = Nothing
	End Function

End Class
End Namespace
