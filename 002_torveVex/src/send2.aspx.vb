Option Compare Text
Option Strict Off
Option Explicit On 
Imports System.Web.Mail
Imports System.Text
Public Class send2
    Inherits iChangePage

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    ''' <summary>
    ''' Counts the subscriptions of a list; Page_Load compares this with counter to decide whether
    ''' another batch is needed.
    ''' </summary>
    Private Function get_list_size(ByVal list_id)
        Dim sql, list_size
        Dim rs As TaldaTo.Recordset
        sql = "select count(subscription_id) as list_size from drarario_mail_subscriptions where list_id=" & list_id
        rs = New TaldaTo.Recordset
        rs.open(sql, False, False)
        If rs.eof = False Then
            list_size = rs("list_size")
        End If
        rs.close()
        rs = Nothing
        Return list_size
    End Function
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()
        ' Buffering is on, but the Flush calls below push each recipient's progress to the browser
        ' as it is processed.
        Response.Buffer = True
        Dim sql As String
        Dim rs As TaldaTo.Recordset
        ' The first request has no log_id; the log row inserted below supplies one, and every
        ' redirect passes it on.
        Dim log_id As String = Request("log_id")
        Dim list_id, email_id, subscription_id, counter As Integer
        Dim content, content_base, page_url As String
        Dim mail_body As String
        Dim attachments_array
        Dim attach_path As New ArrayList
        list_id = Request("list_id")
        email_id = Request("email_id")
        subscription_id = Request("subscription_id")
        ' Counts recipients processed so far across all batches and picks the page of subscribers
        ' to send next.
        counter = Request("counter")
        rs = New TaldaTo.Recordset
        Dim subject As String = ""
        Dim email_address As String = ""
        Dim html As String = "0"
        Dim mail_subject As String = ""
        ' Used only as the body encoding of messages whose content came from page_url.
        Dim mail_encoding As Encoding = Encoding.GetEncoding(Application("Encoding"))
        If IsDBNull(subscription_id) Then
            subscription_id = 0
        End If
        If IsDBNull(counter) Then
            counter = 0
        End If
        ' Check for attachments to be added and collect their file paths in attach_path
        Response.Write("<html><head><meta http-equiv=""Content-Type"" content=""text/html; charset=" & Session("InterfaceEncoding") & """><link rel=""stylesheet"" href=""/upload/design.css"" type=""text/css""></head><body bgcolor=""#FFFFFF"" text=""#000000"">")
        If Not Request("attachments") = "" Then
            ' Ids are comma separated and trimmed, and ids without a row are skipped; each pass
            ' reopens and closes the same recordset, which is then replaced by a fresh one for the
            ' queries below.
            attachments_array = Split(Request("attachments"), ",")
            rs = New TaldaTo.Recordset
            Dim i As Integer
            For i = 0 To UBound(attachments_array) Step 1
                sql = "select file_path,file_name from drarario_mail_attachments where attachment_id=" & CLng(Val(Trim(attachments_array(i))))
                rs.open(sql, False, False)
                If Not rs.eof Then
                    attach_path.Add(rs("file_path"))
                End If
                rs.close()
            Next i
            rs = New TaldaTo.Recordset
        End If

        ' Continuing batches reload the message from the log row, so content fetched from page_url
        ' on the first batch is reused rather than fetched again.
        If Not log_id = "" Then
            sql = "select * from drarario_mail_log where log_id=" & CLng(Val(log_id))
            rs.open(sql, True, False)
            list_id = rs("list_id")
            email_id = rs("email_id")
            content = rs("content")
            subject = rs("subject")
            email_address = rs("email_address")
            html = rs("html")
            content_base = rs("content_base")
            page_url = rs("page_url")
            rs.close()
        Else
            sql = "select page_url,content_base,subject,email_address ,content,html from drarario_mailing_lists_content where email_id=" & email_id
            rs.open(sql, False, False)
            If rs.eof = False Then
                content = rs("content")
                subject = rs("subject")
                email_address = rs("email_address")
                html = rs("html")
                content_base = rs("content_base")
                page_url = rs("page_url")
            End If
            rs.close()

            ' The fetched page replaces the stored content; on a WebException the error text is
            ' written out and the stored content is kept.
            If Not page_url = "" Then
                Dim myHttpWebRequest As System.Net.HttpWebRequest
                Dim myHttpWebResponse As System.Net.WebResponse
                Dim sr As System.IO.StreamReader
                Dim myStream As System.IO.Stream
                Dim webError As System.Net.WebException

                ' Create a Webrequest with the target site
                myHttpWebRequest = CType(System.Net.HttpWebRequest.Create(page_url), System.Net.HttpWebRequest)

                ' These headers let the target page recognise a mailer fetch, and the timeout of
                ' 50000 ms is 50 seconds.
                myHttpWebRequest.UserAgent = Request.UserAgent
                myHttpWebRequest.Headers.Add("Generator", "iChange")
                myHttpWebRequest.Headers.Add("Mailer", "true")
                myHttpWebRequest.Timeout = 50000

                ' Get the HTTP Response
                Try
                    myHttpWebResponse = myHttpWebRequest.GetResponse()
                    myStream = myHttpWebResponse.GetResponseStream()
                    ' Passing False turns off byte-order-mark detection, so the reader uses its
                    ' default UTF-8 decoding.
                    sr = New System.IO.StreamReader(myStream, False)
                    ' Read the results
                    content = sr.ReadToEnd()
                    sr.Close()
                    myStream.Close()
                Catch webError
                    Response.Write(webError.Message)
                End Try
                myHttpWebRequest = Nothing
            End If

            ' Inserts a log row holding a copy of the message for later batches; returnValue then
            ' yields the new log_id.
            sql = "select * from drarario_mail_log where log_id=0"
            rs.open(sql, True, False)
            rs.returnValue = "log_id"
            rs.addnew()
            rs("site_id") = Session("site_id")
            rs("list_id") = list_id
            rs("action_description") = "Email - Newsletter "
            rs("email_id") = email_id
            rs("content") = content
            rs("subject") = subject
            rs("email_address") = email_address
            rs("html") = html
            rs("content_base") = content_base
            rs("page_url") = page_url
            rs.update(True)
            log_id = rs.returnValue
            rs.close()
        End If

        ' If SiteList does not accept the list, list_id becomes 0 and both the subscriber query
        ' and the completion count use list 0.
        If Not MJmail.IDE.SiteList(list_id) Then list_id = 0
        sql = "SELECT subscription_id , email"
        sql = sql & " FROM drarario_mail_subscriptions "
        sql = sql & " where list_id=" & list_id & " order by subscription_id"
        ' Each batch is one page of 50 subscribers; a full batch adds 50 to counter, so counter 0
        ' gives page 1 and counter 100 gives page 3, rows 101 to 150.
        rs.PageSize = 50
        rs.CurrentPage = (counter / 50) + 1
        rs.open(sql, False, False)
        While rs.eof = False
            mail_body = content
            mail_subject = subject
            If rs.eof = False Then
                subscription_id = rs("subscription_id")
                ' Placeholders are replaced on fresh copies of content and subject for each
                ' recipient; the subject gets only the email, subscription and list values, while
                ' log_id and email_id go into the body only.
                mail_body = Replace(mail_body, "#subscription_id", subscription_id)
                mail_body = Replace(mail_body, "*email*", Trim(rs("email")))
                mail_subject = Replace(mail_subject, "*email*", Trim(rs("email")))
                mail_body = Replace(mail_body, "*subscription_id*", Trim(subscription_id))
                mail_subject = Replace(mail_subject, "*subscription_id*", Trim(subscription_id))
                mail_body = Replace(mail_body, "*list_id*", list_id)
                mail_subject = Replace(mail_subject, "*list_id*", list_id)
                mail_body = Replace(mail_body, "*log_id*", log_id)
                mail_body = Replace(mail_body, "*email_id*", email_id)
                ' Build an instance of the MailMessage Class
                Dim objMail As MailMessage
                objMail = New MailMessage

                objMail.From = email_address
                objMail.To = Trim(rs("email"))
                objMail.Subject = mail_subject
                objMail.Body = mail_body
                ' html "1" selects HTML format; a value that CDbl cannot convert throws here.
                If CDbl(html) = 1 Then
                    objMail.BodyFormat = System.Web.Mail.MailFormat.Html
                Else
                    objMail.BodyFormat = System.Web.Mail.MailFormat.Text
                End If
                ' UrlContentBase and the configured encoding apply only when the body was fetched
                ' from page_url.
                If Not page_url = "" Then
                    objMail.UrlContentBase = page_url
                    objMail.BodyEncoding = mail_encoding
                End If
                For Each path As String In attach_path
                    objMail.Attachments.Add(New MailAttachment(path))
                Next

                Response.Flush()
                ' Send the message to the recipient
                SmtpMail.SmtpServer = Application("smtpserver")
                objMail.Fields("http://schemas.microsoft.com/cdo/configuration/smtpserverport") = Application("smtpserverport")
                ' Send errors are swallowed, so a failed recipient is still reported to the parent
                ' and counted.
                Try
                    SmtpMail.Send(objMail)
                Catch
                End Try

                objMail = Nothing
                Response.Write("<script language=""JavaScript"">")
                ' Each address is JavaScript-encoded before being added to the parent's
                ' subscriptions list.
                Response.Write("parent.add_option('subscriptions','" & HttpUtility.JavaScriptStringEncode(rs("email")) & "','" & HttpUtility.JavaScriptStringEncode(rs("email")) & "')")
                Response.Write("</script> ")
                Response.Flush()
                counter = counter + 1
                rs.movenext()
            End If
        End While
        rs.close()

        ' Stores the last subscription_id handled and the running count; if the page was empty,
        ' subscription_id keeps the value from the request.
        sql = "update drarario_mail_log set last_id=" & subscription_id & ", action_count=" & counter _
        & " WHERE log_id=" & CLng(Val(log_id))
        rs.execute(sql)
        rs.close()
        ' Fewer sent than the list size means another batch: the script redirect, with a link as
        ' fallback, carries the state forward, and a list of 120 runs at counter 0, 50 and 100
        ' before finishing at 120; stop=true ends the chain without marking the log complete.
        If (counter < CLng(get_list_size(list_id))) Then
            If Not Request("stop") = "true" Then
                Response.Write("<script>document.location.href=""send2.aspx?subscription_id=" & subscription_id & "&list_id=" & list_id & "&counter=" & counter & "&email_id=" & email_id & "&attachments=" & Server.UrlEncode(Request("attachments")) & "&log_id=" & Server.UrlEncode(log_id) & """;</script>")
                Response.Write("<a href=""send2.aspx?subscription_id=" & subscription_id & "&list_id=" & list_id & "&counter=" & counter & "&email_id=" & email_id & "&attachments=" & Server.UrlEncode(Request("attachments")) & "&log_id=" & Server.UrlEncode(log_id) & """>go</a>")
            End If
        Else
            Response.Write("Mail Task Complete")
            ' Clears the paging used for the subscriber query before the log row is reopened for
            ' update.
            rs.PageSize = 0
            sql = "select * from drarario_mail_log WHERE log_id=" & CLng(Val(log_id))
            rs.open(sql, True, False)
            If rs.eof = False Then
                rs("complete") = 1
                rs("action_count") = counter
                rs.update("")
            End If
            rs.close()
            ' Tells the parent frame that the whole mailing has finished.
            Response.Write("<script language=""JavaScript"">parent.Conclude();</script> ")
        End If
        rs = Nothing
    End Sub

End Class
