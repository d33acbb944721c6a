Option Compare Text
''' <summary>
''' Page that wraps posted report HTML into a full document. It saves that document to a file and
''' mails it, both as the body and as an attachment, to a requested address.
''' </summary>
Public Class send_mail
    Inherits iChangePage
    ''' <summary>
    ''' Caption for the send button. It falls back to a default at the end of Page_Load.
    ''' </summary>
    Public Bname As String

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '    'CODEGEN: This method call is required by the Web Form Designer
        '    'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Prerender()
        '        Put user code to initialize the page here
        If Request("validate") = "1" Then
            Dim siteName As String = Application("site_name")
            Dim jMailSubject As String
            Dim jMailBody As Object
            Dim objEMail As System.Web.Mail.MailMessage
            Dim content As String
            Dim footer As String
            Dim date_format As String
            Dim reportFile As Object
            Dim sTo As String
            ' The address and date_format come only from the query string, while bodystr may come
            ' from any request collection.
            sTo = Request.QueryString("email")
            date_format = Request.QueryString("date_format")
            ' Every send rewrites the same report.html under approot, and that file is then
            ' attached below.
            reportFile = System.IO.File.CreateText(Server.MapPath(Application("approot") & "/ic/site_stats/emails/report.html"))
            ' The declared charset is the session's InterfaceEncoding, so the file and mail match
            ' the interface encoding.
            content = "<html><head><title>stats report</title>" & _
                    "<meta HTTP-EQUIV='Content-Type' CONTENT='text/html; charset=" & Session("InterfaceEncoding") & "'></head>" & _
                    "<body  LEFTMARGIN='0' TOPMARGIN='0' MARGINWIDTH='0' MARGINHEIGHT='0'>"
            footer = "</body></html>"
            jMailBody = Request("bodystr")
            jMailBody = content & jMailBody & footer
            reportFile.write(jMailBody)
            reportFile.close()
            reportFile = Nothing
            ' For example, a date_format of "Weekly" and a site named "Shop" give "Weekly Stats
            ' report for Shop".
            jMailSubject = date_format & " Stats report for " & siteName
            '****************************************************
            '*SMTP MAIL CODE
            '****************************************************
            objEMail = New System.Web.Mail.MailMessage
            ' The same requested address is used as both sender and recipient.
            objEMail.From = sTo
            objEMail.To = sTo
            objEMail.Subject = jMailSubject
            objEMail.Body = jMailBody
            objEMail.BodyFormat = System.Web.Mail.MailFormat.Html
            objEMail.Attachments.Add(New System.Web.Mail.MailAttachment(Server.MapPath(Application("approot") & "/ic/site_stats/emails/report.html")))
            System.Web.Mail.SmtpMail.SmtpServer = Application("smtpserver")
            ' The port is set through a CDO configuration field on this message. The server is set
            ' through the shared SmtpServer property.
            objEMail.Fields("http://schemas.microsoft.com/cdo/configuration/smtpserverport") = Application("smtpserverport")
            '*****************************************************
            Try
                ' Any exception from sending is discarded, so the page still renders normally.
                System.Web.Mail.SmtpMail.Send(objEMail)
            Catch
            End Try
            objEMail = Nothing
        End If

        If Bname = "" Then
            Bname = "Click to send"
        End If
    End Sub

    ''' <summary>
    ''' Reads the raw urlencoded body, decodes it as UTF-8, splits it on "&amp;" and "=", and stores
    ''' the decoded pairs in a Scripting.Dictionary. For example, "a=1&amp;b=x+y" gives a→"1" and
    ''' b→"x y". A repeated field name makes Add raise an error.
    ''' </summary>
    Function GetForm()

        GetForm = CreateObject("Scripting.Dictionary")
        If Request.TotalBytes > 0 And Request.ServerVariables("HTTP_CONTENT_TYPE") = "application/x-www-form-urlencoded" Then
            Dim data, aField, sName, sValue
            data = Request.BinaryRead(Request.TotalBytes)
            data = RSBinaryToString(data)
            data = Split(data, "&")

            For Each aField In data
                aField = Split(aField, "=")
                sName = URLDecode(aField(0))
                sValue = URLDecode(aField(1))
                GetForm.Add(sName, sValue)
            Next
        End If
    End Function


    ''' <summary>
    ''' Turns "+" into spaces and each %XX into the character with that hex code. It builds the
    ''' result in an ADODB text stream when one can be created, otherwise by splicing the string in
    ''' place.
    ''' </summary>
    Function URLDecode(ByVal What)
        ' Resume Next only lets a failed CreateObject leave Err set instead of throwing. Normal
        ' error handling is restored right after the check.
        On Error Resume Next
        Dim iPos, iPos2
        What = Replace(What, "+", " ")
        Dim o_Text
        o_Text = CreateObject("ADODB.Stream")
        If Err.Number = 0 Then
            On Error GoTo 0 : o_Text.Type = 2 : o_Text.Open()
            iPos = InStr(1, What, "%")
            iPos2 = 1
            Do While iPos > 0
                ' Writes the text before the "%" and then the decoded character. For "a%20b", it
                ' writes "a" and a space, jumps to position 5, and the tail write adds "b".
                o_Text.WriteText(Mid(What, iPos2, iPos - iPos2) & Chr(CLng("&H" & Mid(What, iPos + 1, 2))))
                iPos2 = iPos + 3
                iPos = InStr(iPos2, What, "%")
            Loop
            o_Text.WriteText(Mid(What, iPos2))
            ' The stream must be rewound before ReadText can return everything written.
            o_Text.Position = 0
            URLDecode = o_Text.ReadText
            o_Text.Close()
            Exit Function
        End If
        On Error GoTo 0
        iPos = InStr(1, What, "%")
        Do While iPos > 0
            What = Left(What, iPos - 1) & _
                Chr(CLng("&H" & Mid(What, iPos + 1, 2))) & _
                Mid(What, iPos + 3)
            ' The search resumes just past the inserted character, so a decoded "%" is not decoded
            ' again.
            iPos = InStr(iPos + 1, What, "%")
        Loop
        URLDecode = What
    End Function

    ''' <summary>
    ''' Interprets the posted bytes as UTF-8.
    ''' </summary>
    Public Function RSBinaryToString(ByVal bytArray() As Byte) As String
        Dim uEncodingUTF8 As New System.Text.UTF8Encoding
        RSBinaryToString = uEncodingUTF8.GetString(bytArray)
    End Function

End Class
