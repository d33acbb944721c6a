Option Compare Text

Public Class upload_manager_folders
	Inherits iChangePage

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	Protected WithEvents lblTree As System.Web.UI.WebControls.Label
	Protected WithEvents scriptLabel As System.Web.UI.WebControls.Label

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Prerender()

		Dim snap, snaps, _parent_id, i, scriptText
		Dim snap_id As Object = 0

		' Fixed at 101 slots, so a parent chain longer than that overflows snaper_arr.
		Dim snaped(100), snaper_arr(100)


		Dim manager_tree As New MJfileManager.fileManager()
		' With no folder_id, 0 is the parent used by the new_folder and move_folder modes.
		If Request("folder_id") <> "" Then
			_parent_id = Request("folder_id")
		Else
			_parent_id = 0
		End If
		If Request("mode") = "new_folder" Then
			' The new folder's id becomes snap_id, so the script below opens the tree down to it.
			snap_id = manager_tree.newFolder(_parent_id, Request("folder_name"), Session("site_id"))
		End If


		If Request("mode") = "move_folder" Then
			Dim newLoc As String = Request("new_folder_id")
			manager_tree.moveFolder(_parent_id, newLoc)
		End If

		If Request("mode") = "delete_folder" Then
			Dim rs As New TaldaTo.Recordset
			Dim Sql As String

			' CLng throws on a non-numeric folder_id; the three statements remove the folder row,
			' the upload rows inside it, and the folders whose parent_id is it.
			Sql = "delete from drarario_upload_folders where folder_id=" & CLng(Request("folder_id").ToString) & " and site_id="
			' Appending site_id limits each delete to the current site.
			Sql = Sql & Session("site_id")
			rs.execute(Sql)

			Sql = "delete from drarario_upload_manager where folder_id=" & CLng(Request("folder_id").ToString) & " and site_id="
			Sql = Sql & Session("site_id")
			rs.execute(Sql)

			Sql = "delete from drarario_upload_folders where parent_id=" & CLng(Request("folder_id").ToString) & " and site_id="
			Sql = Sql & Session("site_id")
			rs.execute(Sql)

			rs = Nothing

		End If

		Dim manager_tree_nav As New MJfileManager.TreeView

		lblTree.Text = manager_tree_nav.GetFolderTree

		' Without a newly created folder, the id to reveal comes from the snap request value.
		If snap_id = 0 Then snap_id = Request("snap")
		snap = snap_id
		If snap_id <> 0 Then
			i = 0
			' manager_tree.snaper is called on each id until it returns 0; e.g. 7→3→0 gives
			' snaps=2 and snaper_arr 3,0.
			Do Until snap = 0
				snaps = snaps + 1
				snap = manager_tree.snaper(snap)
				snaper_arr(i) = snap
				i = i + 1
			Loop

			' ReDim without Preserve clears snaped, so only the nonzero ids copied below are kept.
			ReDim snaped(snaps)

			For i = 0 To snaps
				If snaper_arr(i) <> 0 Then
					snaped(i) = snaper_arr(i)
				End If
			Next i

		End If

		scriptText = scriptText & "<script language=""javascript"">"

		If snap_id <> "" Then


			' Each nonzero id yields a show_item call; after the loop, i-1 is the last slot, so
			' folder_select is emitted only if that slot is nonzero.
			For i = 0 To UBound(snaped)
				If snaped(i) <> 0 Then scriptText = scriptText & vbTab & "show_item(" & snaped(i) & ");" & vbCrLf

			Next
			If snaped(i - 1) <> 0 Then scriptText = scriptText & "folder_select(" & snaped(i - 1) & ");" & vbCrLf
		End If


		scriptText = scriptText & "</script> "
		' The script reaches the page through the label's text rather than through a registered
		' script block.
		scriptLabel.Text = scriptText

		Me.DataBind()


	End Sub

End Class
