Option Compare Text
Imports System.Data
Imports System.Text
Imports torveVex.TaldaTo
Imports System.Web
Imports System
Imports System.Web.Mail.SmtpMail
Imports System.Web.UI.WebControls
Namespace MJmail
	
	''' <summary>
	''' Carries the settings for one message into subscription.SendAuthoMail. There, url names the
	''' page whose downloaded text becomes the body, and From, mailTo, Cc, Subject, BodyFormat and
	''' BodyEncoding are copied onto the outgoing MailMessage.
	''' </summary>
	Public Class UtilityMail
		Public From As String
        Public mailTo As String
		Public Cc As String
		Public Subject As String
		Public Body As String
		Public BodyFormat As System.Web.Mail.MailFormat
		Public BodyEncoding As System.Text.Encoding
		Public SmtpServer As String
        Public url As String
    End Class

    Public Class Mailer
        
        Public Property processVars()
            Get
                Return _processVars
            End Get
            Set(ByVal Value)
                _processVars = Value
            End Set
        End Property

        Public Property activeLog()
            Get
                Return _activeLog
            End Get
            Set(ByVal Value)
                _activeLog = Value
            End Set
        End Property

        Public Property log_id()
            Get
                Return _log_id
            End Get
            Set(ByVal Value)
                _log_id = Value
            End Set
        End Property

        Public Property email_id()
            Get
                Return _email_id
            End Get
            Set(ByVal Value)
                _email_id = Value
            End Set
        End Property

        Public Property list_id()
            Get
                Return _list_id
            End Get
            Set(ByVal Value)
                _list_id = Value
            End Set
        End Property

        ''' <summary>
        ''' The properties above are declared without a type, so they take and return Object. A Set
        ''' converts the value to these Boolean or Integer fields, and a value that cannot convert,
        ''' such as non-numeric text for log_id, raises an InvalidCastException at assignment.
        ''' </summary>
        Private _processVars As Boolean
        Private _activeLog As Boolean
        Private _log_id As Integer
        Private _email_id As Integer
        Private _list_id As Integer

        Public Function Send()
        End Function

        Public Function Validate(email As String) As String

        End Function

        Public Function Subscribe(email As String, list_id As Integer)


        End Function

        Public Function UnSubscribe(email As String, list_id As Integer)

        End Function

        Public Function AttachFile(file_name As String)

        End Function

    End Class

    ''' <summary>
    ''' Builds the HTML for the mailing-list tree and fills list controls for the session's site.
    ''' _context is taken from HttpContext.Current when the object is created, so an instance
    ''' belongs to the request that created it.
    ''' </summary>
    Public Class IDE
        Public direction As String
        Dim _context As HttpContext = HttpContext.Current

        ''' <summary>
        ''' Renders one list as a table: a header row with an expand icon and the list name, then a
        ''' hidden tbody with four links (recipients, content, export, import). counter is ByRef and
        ''' shared across calls. It rises by five per list, one per clickable span, so the first
        ''' list gets MENU_ITEM_1 to 5 and the second gets 6 to 10, and ids never repeat within one
        ''' tree. The StringBuilder itself is returned, and the caller appends it as an object.
        ''' </summary>
        Private Function getNode(list_id, list_name, level, children, ByRef counter)
            direction = CStr(_context.Items.Item("GuiDirection"))
            ' The same click handler, keyed by list_id, goes on the plus icon and on each child
            ' icon. The hidden tbody below carries the matching item_<list_id> id.
            Dim expandJS As Object = "onClick='show_item(" & list_id & ");'"

            Dim strHTML As New StringBuilder
            strHTML.Append("<table width=""100%"" cellpadding=""0"" cellspacing=""0"">")
            ' direction picks the icon subfolder. It is read from the request's Items under
            ' GuiDirection, so the branch images follow the page's layout direction.
            strHTML.Append("<tr> <td width=""20""><img src=""../app_images/tree_icons/" & direction & "/tplus.gif"" width=""19"" height=""20"" border=""0"" id=""EXPbtn_" & list_id & """ " & expandJS & "></td>")
            strHTML.Append("              <td width=""21"" ><img src=""../app_images/tree_icons/folders.gif"" width=""16"" height=""16""></td>")
            strHTML.Append("<td>")
            counter = counter + 1
            ' Appending "" before CStr makes a Nothing name render as empty text, and HtmlEncode
            ' keeps markup in a list name from breaking the span.
            strHTML.Append("       <SPAN ID=""MENU_ITEM_" & counter & """ style=""cursor: hand;"" onClick=""selectI('" & counter & "');SelectList(" & list_id & "); "" class=""menulinks"">" & HttpUtility.HtmlEncode(CStr(list_name & "")) & "</SPAN>" & vbCrLf)
            strHTML.Append("              </td>            </tr>")

            strHTML.Append(vbTab & vbTab & vbTab & "<tbody style=""display: none"" id=""item_" & list_id & """ height=""0"">")
            strHTML.Append("            <tr><td ><img src=""../app_images/tree_icons/" & direction & "/t.gif"" width=""19"" height=""20""></td>")
            strHTML.Append("              <td height=""0"" ><img src=""../app_images/tree_icons/contacts.gif"" width=""16"" height=""16"" border=""0"" " & expandJS & "></td>")
            strHTML.Append("              <td height=""0"" ><span class=""menulinks"">")
            counter = counter + 1
            strHTML.Append("       <span id=""MENU_ITEM_" & counter & """ style=""cursor: hand;"" onClick=""selectI(" & counter & ");parent.items.location.href='reciepients.aspx?list_id=" & list_id & "';"" >" & _context.Application("rm").getString("MAILrecipients") & "</span></span></td>")
            strHTML.Append("            </tr>            <tr>")
            strHTML.Append("              <td ><img src=""../app_images/tree_icons/" & direction & "/t.gif"" width=""19"" height=""20""></td>")
            strHTML.Append("              <td height=""0"" ><img src=""../app_images/tree_icons/drafts.gif"" width=""16"" height=""16"" border=""0"" " & expandJS & "></td>")
            strHTML.Append("              <td height=""0"" >")
            counter = counter + 1
            strHTML.Append("                <span id=""MENU_ITEM_" & counter & """ style=""cursor: hand;"" onClick=""selectI(" & counter & ");parent.items.location.href='content.aspx?list_id=" & list_id & "';"" class=""menulinks"">" & _context.Application("rm").getString("MAILcontent") & "</span></td>")
            strHTML.Append("            </tr>            <tr height=""0"">")
            strHTML.Append("              <td ><img src=""../app_images/tree_icons/" & direction & "/t.gif"" width=""19"" height=""20""></td>")

            strHTML.Append("              <td height=""0"" ><img src=""../app_images/tree_icons/icon_xml.gif"" width=""13"" height=""15"" border=""0"" " & expandJS & "></td>")
            strHTML.Append("              <td height=""0"" >")
            counter = counter + 1

            strHTML.Append("              <span id=""MENU_ITEM_" & counter & """ style=""cursor: hand;"" onClick=""selectI(" & counter & ");parent.items.location.href='backup.aspx?list_id=" & list_id & "';"" class=""menulinks""> " & _context.Application("rm").getString("MAILexport") & "</span></td>")

            strHTML.Append("            </tr>            <tr height=""0"">")
            ' The last child row uses l.gif instead of t.gif, which closes the branch line.
            strHTML.Append("              <td ><img src=""../app_images/tree_icons/" & direction & "/l.gif"" width=""19"" height=""20""></td>")
            strHTML.Append("              <td height=""0"" ><img src=""../app_images/tree_icons/icon_xml.gif"" width=""13"" height=""15"" border=""0"" " & expandJS & "></td>")
            strHTML.Append("              <td height=""0"" >")
            counter = counter + 1

            strHTML.Append("              <span id=""MENU_ITEM_" & counter & """ style=""cursor: hand;"" onClick=""selectI(" & counter & ");parent.items.location.href='import.aspx?list_id=" & list_id & "';"" class=""menulinks""> " & _context.Application("rm").getString("MAILimport") & "</span></td>")

            strHTML.Append("            </tr>")
            strHTML.Append("                   </tbody>      </table>")
            Return strHTML
        End Function

        ''' <summary>
        ''' Produces the whole tree: a fixed entry for all lists with id MENU_ITEM_0, then one
        ''' getNode block per list of the session site sorted by name, and finally a hidden Gcounter
        ''' field holding the last id used. With three lists the spans are numbered 0 to 15 and
        ''' Gcounter is 15; with no lists it is 0.
        ''' </summary>
        Public Function GetFolderTree() As String
            Dim strHTML As New StringBuilder
            direction = CStr(_context.Items.Item("GuiDirection"))
            strHTML.Append("<table cellpadding=""0"" cellspacing=""0"" width=""100%"">")
            strHTML.Append("<tr> <td height=""2"" width=""15""></td><td height=""2"" valign=""top""> ")
            strHTML.Append("<table width=""100%"" cellpadding=""0"" cellspacing=""0""><tr>")
            strHTML.Append("<td width=""20""><img src=""../app_images/tree_icons/" & direction & "/t.gif"" border=""0""></td>")
            strHTML.Append("<td width=""21"" ><img src=""../app_images/tree_icons/sentItems.gif"" width=""16"" height=""16""></td>")

            strHTML.Append("<td><SPAN ID=""MENU_ITEM_0"" style=""cursor: hand;"" onClick=""selectI('0');SelectAllList(); "" class=""menulinks"">" & _context.Application("rm").getString("MAILlists") & "</SPAN> </td>")
            strHTML.Append("</tr></table>")
            strHTML.Append("</td></tr>")

            Dim sqlStr As String = "select list_id, list_name from drarario_mailing_lists where site_id=" & _context.Session("site_id") & " order by list_name"
            Dim rst As New Recordset
            rst.open(sqlStr, False, False)
            ' Starts at 0 because MENU_ITEM_0 is already taken by the entry above; getNode
            ' increments before writing each id.
            Dim counter As Integer = 0
            While Not rst.eof
                strHTML.Append("<tr> <td height=""2"" width=""15""></td><td height=""2"" valign=""top""> ")
                strHTML.Append(getNode(rst("list_id"), rst("list_name"), 0, True, counter))
                strHTML.Append("</td></tr>")
                rst.movenext()
            End While
            rst.close()
            rst = Nothing
            strHTML.Append("</table><input TYPE=""hidden"" NAME=""Gcounter"" VALUE=""" & CStr(counter) & """>")
            Return strHTML.ToString
        End Function

        ''' <summary>
        ''' Clears bindObj and fills it with one ListItem per list of the session site, with value
        ''' list_id and text list_name, in the order the query returns them. bindObj is late bound,
        ''' so any control with an Items ListItemCollection works, and items/Items reach the same
        ''' member because late binding ignores case. member is never set, so callers get Nothing
        ''' back; the filled control is the result.
        ''' </summary>
        Public Function mailingLists(ByVal bindObj, Optional ByVal mailing_list = 0)
            
            bindObj.items.clear()
            Dim mpContext As System.Web.HttpContext = System.Web.HttpContext.Current
            Dim member

            Dim strSql As String
            strSql = "select list_name,list_id from drarario_mailing_lists "
            strSql = strSql & " where site_id=" & mpContext.Session("site_id")
            Dim rst As Recordset = New Recordset
            rst.open(strSql, False, False)
            While Not rst.eof
                Dim dlItem As ListItem = New ListItem
                dlItem.Value = rst("list_id")
                dlItem.Text = rst("list_name")
                bindObj.Items.Add(dlItem)
                rst.movenext()
            End While
            rst.close()
            ' A nonzero mailing_list selects the matching item only if that item was loaded, so an
            ' id from another site leaves nothing selected.
            If mailing_list <> 0 AndAlso Not bindObj.Items.FindByValue(mailing_list) Is Nothing Then
                bindObj.Items.FindByValue(mailing_list).Selected = True
            End If
            Return member
        End Function

        ''' <summary>
        ''' Follows the same pattern as mailingLists for the site's attachments, with value
        ''' attachment_id and text file_name.
        ''' </summary>
        Public Function attachments(ByVal bindObj, Optional ByVal attachment_id = 0)
            bindObj.items.clear()
            Dim mpContext As System.Web.HttpContext = System.Web.HttpContext.Current
            Dim member

            Dim strSql As String

            strSql = "select * from drarario_mail_attachments where site_id=" & mpContext.Session("site_id")

            Dim rst As Recordset = New Recordset
            rst.open(strSql, False, False)
            While Not rst.eof
                Dim dlItem As ListItem = New ListItem
                dlItem.Value = rst("attachment_id")
                dlItem.Text = rst("file_name")
                bindObj.Items.Add(dlItem)
                rst.movenext()
            End While
            rst.close()
            ' The item is looked up here without a presence check, so a nonzero attachment_id is
            ' expected to be among the site's loaded attachments.
            If attachment_id <> 0 Then
                bindObj.Items.FindByValue(attachment_id).Selected = True
            End If
            Return member
        End Function

        ' Purpose: runs one statement with its values as parameters; gives the first value of a select, else the number of rows changed
        Public Shared Function Run(ByVal sql As String, ByVal ParamArray values() As Object) As Object
            ' Each call opens and closes its own connection, using the connection string from
            ' application state.
            Dim conn As New System.Data.OleDb.OleDbConnection(HttpContext.Current.Application("connectionString"))
            conn.Open()
            Try
                Dim command As New System.Data.OleDb.OleDbCommand(sql, conn)
                For Each value As Object In values
                    ' OleDb binds "?" placeholders by position, not by name, so values must follow
                    ' the order of the question marks in sql.
                    command.Parameters.Add(New System.Data.OleDb.OleDbParameter("?", value))
                Next
                ' A statement starting with "select" returns the first column of the first row;
                ' any other statement returns the affected-row count. StartsWith is a .NET string
                ' method, so Option Compare Text does not make this test case-insensitive.
                If sql.StartsWith("select") Then Return command.ExecuteScalar()
                Return command.ExecuteNonQuery()
            Finally
                ' Runs after the Return value has been computed and also when execution throws, so
                ' the connection is closed either way.
                conn.Close()
            End Try
        End Function

        ' Purpose: tells whether a mailing list is one of the session site's
        Public Shared Function SiteList(ByVal list_id As Object) As Boolean
            ' The count comes back as an Object and is compared late bound. A list that exists
            ' under a different site counts 0 and gives False.
            Return Run("select count(*) from drarario_mailing_lists where list_id=? and site_id=?", list_id, HttpContext.Current.Session("site_id")) > 0
        End Function
    End Class

    '========================================================================================================
    '	Class:		subscription
    '
    '   Description
    '   Subscription class used to set and calculate a subscription remova_id and send an email to send
    '   to notifying the recipient that he is about to be subscribed ro a mailing list.
    '===========================================================================================================

    Public Class subscription

        ''' <summary>
        ''' Captured when the object is created, so an instance reads the application settings
        ''' through the request that created it.
        ''' </summary>
        Private context As HttpContext = HttpContext.Current
        Private sqlStr As String
        ''' <summary>
        ''' sqlStr and rst are shared by the methods below; each method overwrites them and sets rst
        ''' to Nothing when done.
        ''' </summary>
        Private rst As Recordset

        ''' <summary>
        ''' Makes a new eight-character id and writes it onto the subscription row that matches both
        ''' sub_id and list_id. The id is returned even when no row matches, and in that case it is
        ''' stored nowhere.
        ''' </summary>
        Public Function SetRemovalId(ByVal sub_id As Integer, ByVal list_id As Integer) As String
            Dim removal_id As String = RandId()
            sqlStr = "select removal_id, subscription_id from  drarario_mail_subscriptions "
            sqlStr = sqlStr & " where subscription_id=" & sub_id & " and list_id=" & list_id
            rst = New Recordset
            rst.open(sqlStr, True, False)
            If Not rst.eof Then
                rst("removal_id") = removal_id
                rst.update("")
            End If
            rst.close()
            rst = Nothing
            Return removal_id
        End Function

        Public Sub SendAuthoMail(ByRef UMail As UtilityMail, ByVal removal_id As String, ByVal sub_id As Integer)

            ' The fetched page is decoded as windows-1255, whatever encoding the server declares.
            Dim enc As Encoding = Encoding.GetEncoding("windows-1255")
            Dim myRequest As System.Net.WebRequest = System.Net.WebRequest.Create(UMail.url)
            'Set a 50 second timeout for this request
            myRequest.Timeout = 50000

            'Get the response
            Dim myResponse As System.Net.WebResponse = myRequest.GetResponse
            Dim stream As System.IO.Stream = myResponse.GetResponseStream
            Dim reader As New System.IO.StreamReader(stream, enc)
            Dim strContent As String = reader.ReadToEnd()

            reader.Close()
            stream.Close()
            myRequest = Nothing
            myResponse = Nothing

            ' Placeholders in the page are replaced with the subscription's values, with sub_id
            ' turned into its decimal text. Under Option Compare Text, Replace matches the
            ' placeholders case-insensitively.
            strContent = Replace(strContent, "*subscription_id*", sub_id)
            strContent = Replace(strContent, "*removal_id*", removal_id)

            Dim objMessage As System.Web.Mail.MailMessage = New System.Web.Mail.MailMessage

            objMessage.From = UMail.From
            objMessage.To = UMail.mailTo
            objMessage.Cc = UMail.Cc
            objMessage.Subject = UMail.Subject
            objMessage.Body = strContent
            objMessage.BodyFormat = UMail.BodyFormat
            objMessage.BodyEncoding = UMail.BodyEncoding
            ' SmtpServer is a shared setting on SmtpMail, so assigning it here changes the server
            ' for every later send in the application. The port goes onto the message as a CDO
            ' configuration field, and both values are read from application state.
            System.Web.Mail.SmtpMail.SmtpServer = context.Application("smtpserver")
            objMessage.Fields("http://schemas.microsoft.com/cdo/configuration/smtpserverport") = context.Application("smtpserverport")
            ' Resolves to SmtpMail.Send through the Imports of System.Web.Mail.SmtpMail.
            Send(objMessage)
        End Sub

        ''' <summary>
        ''' Returns eight characters drawn from the 62 digits and letters above, using a
        ''' cryptographic random source one byte at a time.
        ''' </summary>
        Private Function RandId() As String

            Dim aryNo(62) As Object
            Dim No, tmpNo As String
            aryNo(0) = "0"
            aryNo(1) = "1"
            aryNo(2) = "2"
            aryNo(3) = "3"
            aryNo(4) = "4"
            aryNo(5) = "5"
            aryNo(6) = "6"
            aryNo(7) = "7"
            aryNo(8) = "8"
            aryNo(9) = "9"
            aryNo(10) = "A"
            aryNo(11) = "B"
            aryNo(12) = "C"
            aryNo(13) = "D"
            aryNo(14) = "E"
            aryNo(15) = "F"
            aryNo(16) = "G"
            aryNo(17) = "H"
            aryNo(18) = "I"
            aryNo(19) = "J"
            aryNo(20) = "K"
            aryNo(21) = "L"
            aryNo(22) = "M"
            aryNo(23) = "N"
            aryNo(24) = "O"
            aryNo(25) = "P"
            aryNo(26) = "Q"
            aryNo(27) = "R"
            aryNo(28) = "S"
            aryNo(29) = "T"
            aryNo(30) = "U"
            aryNo(31) = "V"
            aryNo(32) = "W"
            aryNo(33) = "X"
            aryNo(34) = "Y"
            aryNo(35) = "Z"
            aryNo(36) = "a"
            aryNo(37) = "b"
            aryNo(38) = "c"
            aryNo(39) = "d"
            aryNo(40) = "e"
            aryNo(41) = "f"
            aryNo(42) = "g"
            aryNo(43) = "h"
            aryNo(44) = "i"
            aryNo(45) = "j"
            aryNo(46) = "k"
            aryNo(47) = "l"
            aryNo(48) = "m"
            aryNo(49) = "n"
            aryNo(50) = "o"
            aryNo(51) = "p"
            aryNo(52) = "q"
            aryNo(53) = "r"
            aryNo(54) = "s"
            aryNo(55) = "t"
            aryNo(56) = "u"
            aryNo(57) = "v"
            aryNo(58) = "w"
            aryNo(59) = "x"
            aryNo(60) = "y"
            aryNo(61) = "z"

            Dim rng As New System.Security.Cryptography.RNGCryptoServiceProvider
            Dim buf(0) As Byte
            ' tmpNo starts as Nothing, which Len counts as 0 and & treats as empty, so the loop
            ' needs no initial value.
            While Len(tmpNo) < 8
                rng.GetBytes(buf)
                ' 248 is 4 × 62, so bytes 0 to 247 map onto each character exactly four times
                ' through Mod 62. Bytes 248 to 255 are discarded and redrawn, which keeps every
                ' character equally likely. For example, byte 200 gives 200 Mod 62 = 14, which is
                ' the character E.
                If buf(0) < 248 Then
                    No = aryNo(buf(0) Mod 62)
                    tmpNo = tmpNo & No
                End If
            End While
            RandId = tmpNo
        End Function

        ''' <summary>
        ''' Removes the subscription only when both the id and its removal_id match, so the id alone
        ''' is not enough; a mismatch deletes no rows. Single quotes in removal_id are doubled so
        ''' the value stays inside the SQL string literal.
        ''' </summary>
        Public Function Delete(ByVal sub_id As Integer, ByVal removal_id As String)
            sqlStr = "delete from drarario_mail_subscriptions where subscription_id=" & sub_id & " and removal_id='" & Replace(removal_id, "'", "''") & "'"
            rst = New Recordset
            rst.execute(sqlStr)
            rst.close()
            rst = Nothing
        End Function

    End Class

End Namespace
