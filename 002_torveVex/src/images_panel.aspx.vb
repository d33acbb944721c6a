' Serves the image panel for one folder. On each load it may first delete or move material
' records, and for deletes also the image and thumbnail files on disk, and then it lists the
' folder's materials in a repeater. The mode request value picks the action, and material_id
' carries one id or a comma-separated list. A record is changed only when its owner_id equals the
' session's manager_id. Option Compare Text makes the string checks below case-insensitive, so
' mode "DELETE" also matches.
Option Compare Text

Public Class images_panel
    Inherits torveVex.iChangePage

    ''' <summary>
    ''' Bound to the listing rows, which gain the IMGstr, IMGstr_original, Xname, TFname and
    ''' fileSize columns before binding.
    ''' </summary>
    Protected imageList As System.Web.UI.WebControls.Repeater


    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Prerender()
        ' folder_id is both the move target and the filter for the listing.
        Dim folder_id As Object = Request("folder_id")

        Dim owner_id As Object = Request("owner_id")
        If owner_id = "" Then
            owner_id = Session("manager")
        End If
        ' mode holds one value, so at most one of the delete and move branches runs per request,
        ' and the listing afterwards already reflects its changes.
        If Request("mode") = "delete" Then
            Dim material_id, sql, file_name
            Dim myRec As TaldaTo.Recordset
            Dim arr_material_id
            Dim counter As Integer
            material_id = Request("material_id")

            'material_id can now be an array or a single id

            If (InStr(1, material_id, ",") = 0) And (material_id <> "") Then
                ' Val turns the id into a number, so "12abc" queries id 12 and a non-numeric id
                ' queries 0.
                sql = "select  * from drarario_editor_materials where material_id=" & Val(material_id)
                myRec = New TaldaTo.Recordset
                myRec.open(sql)
                If Not (myRec.eof) Then
                    If myRec("owner_id") = Session("manager_id") Then
                        file_name = myRec("file_name")
                        ' The record is deleted first, and each file is removed only if it exists
                        ' in the images or thumbs folder.
                        myRec.delete()
                        'check if file exsists-then delete 
                        If IO.File.Exists(Server.MapPath(Application("images_folder")) & "\" & file_name) Then
                            System.IO.File.Delete(Server.MapPath(Application("images_folder")) & "\" & file_name)
                        End If
                        If IO.File.Exists(Server.MapPath(Application("thumbs_folder")) & "\" & file_name) Then
                            System.IO.File.Delete(Server.MapPath(Application("thumbs_folder")) & "\" & file_name)
                        End If
                    End If
                End If
                myRec.close()
                myRec = Nothing
            Else
                ' Splitting "3,,7" yields "3", "", "7", and the blank entry is skipped. One
                ' recordset is reused and closed after each id.
                arr_material_id = Split(material_id, ",")
                Dim delRec As New TaldaTo.Recordset
                Dim delsql
                For counter = 0 To UBound(arr_material_id)
                    If Trim(arr_material_id(counter)) <> "" Then
                        delsql = "select * from drarario_editor_materials where material_id=" & Val(Trim(arr_material_id(counter)))
                        delRec.open(delsql)
                        If Not (delRec.eof) Then
                            If delRec("owner_id") = Session("manager_id") Then
                                ' In the list path the image and thumbnail files are deleted
                                ' before the record, with no existence check.
                                System.IO.File.Delete(Server.MapPath(Application("images_folder")) & "\" & delRec("file_name"))
                                System.IO.File.Delete(Server.MapPath(Application("thumbs_folder")) & "\" & delRec("file_name"))
                                delRec.delete()
                            End If
                        End If
                        delRec.close()

                    End If
                Next

                delRec = Nothing
            End If
        End If

        If Request("mode") = "move" Then
            Dim material_id, sql
            Dim myRec As TaldaTo.Recordset
            Dim arr_material_id
            Dim counter As Integer
            material_id = Request("material_id")

            'material_id can now be an array or a single id

            If (InStr(1, material_id, ",") = 0) And (material_id <> "") Then

                ' Same single-or-list split as delete. Matching records get folder_id set to the
                ' request's folder_id.
                sql = "select * from drarario_editor_materials where material_id=" & Val(material_id)
                myRec = New TaldaTo.Recordset
                myRec.open(sql, True)
                If Not (myRec.eof) Then
                    If myRec("owner_id") = Session("manager_id") Then
                        myRec("folder_id") = folder_id
                        myRec.update()
                    End If
                End If
                myRec.close()
                myRec = Nothing

            Else
                arr_material_id = Split(material_id, ",")
                Dim updRec As New TaldaTo.Recordset
                Dim updsql
                For counter = 0 To UBound(arr_material_id)
                    If Trim(arr_material_id(counter)) <> "" Then
                        updsql = "select * from drarario_editor_materials where material_id=" & Val(Trim(arr_material_id(counter)))
                        ' Only the list path sets PrimaryKey and editMode before updating.
                        updRec.PrimaryKey = "material_id"
                        updRec.open(updsql, True)
                        If Not (updRec.eof) Then
                            If updRec("owner_id") = Session("manager_id") Then
                                updRec.editMode = True
                                updRec("folder_id") = folder_id
                                updRec.update()
                            End If

                        End If
                        updRec.close()
                    End If


                Next
                updRec = Nothing
            End If
        End If

        'only show selected images. 
        If Request("display_mode") = "" Or Request("display_mode") = "normal" Then
            ' Runs when display_mode is empty or "normal". Rows are limited to the requested
            ' folder and the session's site_id.
            Dim mySql
            Dim myRec2 As TaldaTo.Recordset
            Dim file_name, displayName, shortName
            mySql = "select * from drarario_editor_materials where folder_id=" & Val(folder_id) & " and site_id=" & Session("site_id")
            myRec2 = New TaldaTo.Recordset
            myRec2.open(mySql)
            Dim counter As Object = 1
            Do While Not (myRec2.eof)
                Dim IMGobj As MelvoLio.mediaClass
                file_name = myRec2("file_name")
                If InStr(1, file_name, "@") > 0 Then
                    file_name = Split(file_name, "@")
                    displayName = file_name(1)
                Else
                    displayName = file_name
                End If

                ' Names longer than 9 characters are cut for the label, so "holiday_photo.jpg"
                ' becomes "holiday_p..", and the full name stays in TFname.
                If Len(displayName) > 9 Then
                    shortName = Left(displayName, 9) & ".."
                Else
                    shortName = displayName
                End If


                Dim myThumb_str, myFULL_str

                ' The thumbnail string is built from the stored file name. The full string uses
                ' the activeDomain/images_folder/file_name address.
                IMGobj = New MelvoLio.mediaClass(myRec2("material_id"))
                myThumb_str = IMGobj.material_thumb(myRec2("file_name"))
                IMGobj.filePath = ""
                myFULL_str = IMGobj.material_string(Application("activeDomain") & "/" & Application("images_folder") & "/" & myRec2("file_name"))
                ' These computed values are written into the current row so the repeater template
                ' can bind them alongside the table's own columns.
                myRec2("IMGstr") = myThumb_str
                myRec2("IMGstr_original") = myFULL_str
                myRec2("Xname") = shortName
                myRec2("TFname") = displayName
                myRec2("fileSize") = IMGobj.CalcFileSize(IMGobj.fileSize)

                myRec2.movenext()
                IMGobj = Nothing
            Loop

            ' The loop leaves the recordset at its end, so it is rewound before the check. An
            ' empty folder leaves the repeater unbound.
            myRec2.movefirst()


            If Not (myRec2.eof) Then
                imageList.DataSource = myRec2.data

                imageList.DataBind()
            End If
            myRec2.close()
        End If
    End Sub

End Class
