Option Compare Text

Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports torveVex.TaldaTo

Public Class recycle_inside
	Inherits iChangePage 

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<DebuggerStepThrough()> Private Sub InitializeComponent()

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
	Protected WithEvents BinList as Repeater
	Public reloadScript as string
	
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'Put user code to initialize the page here
		Prerender()
		'usage: recycle_inside.aspx?mode=restore&info_id=2312 
		Dim mode, info_id
		Dim strSql
		
		'info_id MUST be numeric
		mode		= request("mode")
		 
		 info_id	= request("info_id")
		 
		Dim rs as new Recordset
		Dim sql as string
		'DELETE ONE OR ALL
		If mode = "delete" then
			If info_id <> "" then
				sql = "delete from drarario_info_recycle where info_id=" & CLng(info_id) & " and site_id=" & Session("site_id")
				rs.execute(sql)
			Else
				sql = "delete from drarario_info_recycle where site_id=" & Session("site_id")
				rs.execute(sql)
			End if
		
		'RESTORE ONE OR ALL
		ElseIf mode = "restore" then
			If info_id <> "" then
				sql = "select * from drarario_info_recycle where info_id=" & CLng(info_id) & " and site_id=" & Session("site_id")
				rs.open(sql,true,true)
				
				sql = "select * from drarario_info where info_id=" & CLng(info_id)
				Dim dest as new Recordset
				dest.open(sql,True,False)
				
				If dest.eof then dest.addnew()

				Dim f as IDictionaryEnumerator=rs.FieldEnumarator
				
				While f.movenext()
					If not f.key="serial" and not f.key="date_changed" then
						If not rs(f.key) Is Nothing then
							dest(f.key) = rs(f.key)
						End if		
					End if
				End while
				dest.update("")
				dest.close()
				dest=nothing
				
				rs.delete()
				rs.close()
			Else
				'restore all
				strSql="select * from drarario_info_recycle where site_id=" & Session("site_id")
				rs.open(strSql,True,True)
				While not rs.eof

					strSql="select * from drarario_info where site_id=" & Session("site_id")
					Dim dest as new Recordset
					dest.open(strSql,True,False)
					dest.addnew()
				
					Dim f as IDictionaryEnumerator=rs.FieldEnumarator
				
					While f.movenext()
						If not f.key="serial" and  not f.key="date_changed" then
							If not rs(f.key) Is Nothing then
								dest(f.key) = rs(f.key)
							End if		
						End if
					End while
					dest.update("")
					dest.close()
					dest=nothing
					
					rs.delete()
					rs.movenext()
				End while	
				rs.close()
			End If
			reloadScript = "<script> reloadTree();</script>"

		
		
		End if
		
		strSql="select info_type,info_title,date_entered,info_id,language_id from drarario_info_recycle where site_id=" & Session("site_id")
		rs.open(strSql,false,false)
		
		If not rs.eof then
			BinList.datasource = rs.data
			BinList.dataBind()
		End if
		
		rs.close()
		rs = Nothing
		
		Me.DataBind()

	End Sub

	
End Class
