Option Compare Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Security
Imports System.Data.SqlClient

Imports System.Net.Mail
Imports System.Text
Imports System.Security.Cryptography
Imports System.Web.Mail

Namespace MJsecurity
''' <summary>
''' Handles manager sign-in and page guarding for a web app, working through HttpContext.Current and
''' TaldaTo.Recordset. process checks the email and password against drarario_manager, applies an
''' optional IP restriction and a license check, then fills the session and cookies and records the
''' manager in drarario_current_managers. Protect runs on each page: it rebuilds manager_id from the
''' encrypted forms ticket cookie that process wrote, and sends the visitor to IC/default.aspx when
''' the session lacks it. LogOff undoes this, and availability sends the visitor to activation when
''' setup data is missing.
''' </summary>
Public Class GateKeeper
    ''' <summary>
    ''' Set by process to "Invalid IP address." or "User Not Found" when it fails; process never
    ''' clears it on success.
    ''' </summary>
    Public ERRMSG As String
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Sends the visitor to activate.aspx when drarario_manager has no rows or no installation id
    ''' is stored; it returns no value.
    ''' </summary>
    Function availability()

        Dim Context As HttpContext
        Context = HttpContext.Current

        Dim mode As Boolean = True
        Dim SQL As New TaldaTo.Recordset

        SQL.open("select * from drarario_manager", False, False)

        If SQL.eof Then
            mode = False
        End If
        SQL.close()
        SQL = Nothing
        ' A missing application value also counts as empty here, because VB treats Nothing as
        ' equal to an empty string.
        If Context.Application("Installation_id") = "" Then mode = False
        If Not mode Then
            Context.Response.Redirect("activate.aspx")
        End If
    End Function


    Function Protect()

        Dim Context As HttpContext
        Context = HttpContext.Current

        Dim isManager As Boolean
        Dim insite As Boolean

        If Context.Session("manager_id") = Nothing Then
            If Not Context.Request.Cookies("manager_id") Is Nothing Then

                ' The helper returns Nothing for a cookie that cannot be decrypted or has expired,
                ' so the session stays empty and the redirect below applies.
                Dim cookieManagerId As String = ManagerIdFromCookie(Context.Request.Cookies("manager_id").Value)
                If Not cookieManagerId Is Nothing Then
                    Context.Session("manager_id") = cookieManagerId
                End If
            End If

        End If

        Try
            ' insite is False only when the whole script name equals Default.aspx, and Option
            ' Compare Text ignores case; every other page needs both manager_id and site_id in the
            ' session.
            Dim filename As String = Trim(Context.Request.ServerVariables("script_name"))

            If filename = "Default.aspx" Or filename = "default.aspx" Then
                insite = False
            Else
                insite = True
            End If

            If (insite And Context.Session("manager_id") = Nothing) Or (insite And Trim(Context.Session("site_id")) = Nothing) Or (insite And isManager = True) Then
                Dim redirect_destination As String
                ' Application keys ignore case, so approot and appRoot name the same entry; for
                ' example "/site" gives "/site/IC/default.aspx".
                If Not Context.Application("approot") = "" Then
                    redirect_destination = Context.Application("appRoot") & "/IC/default.aspx"
                Else
                    redirect_destination = "/IC/default.aspx"
                End If


                ' Redirect ends the response by raising ThreadAbortException, and the catch filter
                ' lets that exception through.
                Context.Response.Redirect(redirect_destination)
            End If



        Catch ex As Exception When Not TypeOf ex Is System.Threading.ThreadAbortException
            ' Any other error only writes this text, and the page goes on running.
            Context.Response.Write("security Problem")

        End Try


    End Function

    ''' <summary>
    ''' Reads back the forms ticket that process stored in the manager_id cookie and returns its
    ''' Name, which holds the manager id; a failed decrypt, an exception or an expired ticket gives
    ''' Nothing.
    ''' </summary>
    Private Function ManagerIdFromCookie(ByVal cookieValue As String) As String
        Try
            Dim ticket As FormsAuthenticationTicket = FormsAuthentication.Decrypt(cookieValue)
            If Not ticket Is Nothing AndAlso Not ticket.Expired Then
                Return ticket.Name
            End If
        Catch
        End Try
        Return Nothing
    End Function

    Function LogOff()
        Dim Context As HttpContext
        Context = HttpContext.Current

        ' Single quotes are doubled so the id stays inside the quoted SQL literal.
        Dim query As String = "delete from drarario_current_managers where manager_id='" & Replace(CStr(Context.Session("manager_id")), "'", "''") & "'"
        Dim SQL As New TaldaTo.Recordset
        SQL.execute(query)


        ' A date in the past makes the browser drop these cookies; the ManagerEmail and
        ' ManagerCulture cookies stay, and so does site_id in the session.
        Context.Response.Cookies("EditMode").Expires = Date.Now.AddDays(-300)
        Context.Response.Cookies("manager_id").Expires = Date.Now.AddDays(-300)
        Context.Session("manager_id") = Nothing


    End Function

    ''' <summary>
    ''' Returns True only when a row matches and the IP check passes; a blank email or password
    ''' redirects to default.aspx?mode=nodata instead.
    ''' </summary>
    Function process(ByVal emailSTR As String, ByVal passwordSTR As String, ByVal remember As Boolean) As Boolean
        Dim Context As HttpContext
        Context = HttpContext.Current

        Dim ret
        Dim managerFound As Object = False


        If emailSTR.Trim = "" Or passwordSTR.Trim = "" Then
            Context.Response.Redirect("default.aspx?mode=nodata")
        End If
        ' The hash is taken first so it can be compared with password2, which must hold encriptMe
        ' output.
        passwordSTR = encriptMe(passwordSTR)
        emailSTR = Replace(emailSTR, "'", "")
        emailSTR = Replace(emailSTR, "--", "")

        Dim sql As String = "select ip_address,manager_id, group_id  from drarario_manager where email='" & emailSTR & "'  and password2='" & passwordSTR & "'"
        Dim mySQL As New TaldaTo.Recordset

        mySQL.open(sql, False, False)
        Dim group_id
        If Not mySQL.eof Then
            managerFound = True
            Dim current_ip As String = Context.Request.ServerVariables("REMOTE_ADDR")
            ' An ip_address of "..." or empty means no restriction; otherwise REMOTE_ADDR must
            ' match it exactly.
            If Not mySQL("ip_address") = "..." And Not mySQL("ip_address") = "" Then

                If Not current_ip = mySQL("ip_address") Then
                    managerFound = False
                    ERRMSG = "Invalid IP address."
                End If
            End If

            If managerFound <> False Then
                'Lic Declarations
                Dim MJlic_lic As New il.co.drarario.license.MJlicense
                Dim TrialDays As String = "nothing"
                Dim strArr As String()
                MJlic_lic.Timeout = 100000
                Try

                    ret = MJlic_lic.CheckLicense(TrialDays, Context.Application("client_id"), Context.Application("ProductKey"), Context.Application("Installation_id"), Context.Request.ServerVariables("LOCAL_ADDR"))
                    ' TrialDays is read as text split on "#": part 1 goes to TrialDays and part 2,
                    ' if present, goes to MOJOmessage. For example "x#14#note" stores "14" and
                    ' "note".
                    If InStr(TrialDays, "#") > 0 Then
                        strArr = Split(TrialDays, "#")
                        Context.Application("TrialDays") = strArr(1)

                        If strArr.Length > 2 Then
                            Context.Application("MOJOmessage") = strArr(2)
                        End If


                    End If
                    ' A False result sends the visitor to activate.aspx; other exceptions are
                    ' swallowed, so a failing license call still lets sign-in go on.
                    If Not ret Then
                        Context.Response.Redirect("activate.aspx")
                    End If

                Catch ex As Exception When Not TypeOf ex Is System.Threading.ThreadAbortException

                End Try
                ' The timeout is in minutes, and the ticket below reuses it as its lifetime.
                Context.Session.Timeout = 99999

                Context.Session("manager_id") = mySQL("manager_id")
                Context.Session("language_id") = 1

                group_id = mySQL("group_id")

                ' The recordset is closed only after its fields are read, and it is reused for the
                ' insert below.
                mySQL.close()
                If remember = True Then
                    Context.Response.Cookies("ManagerEmail").Value = emailSTR
                    Context.Response.Cookies("ManagerEmail").Expires = DateTime.Now.AddDays(365)

                    Context.Response.Cookies("ManagerEmail").Value = emailSTR
                    Context.Response.Cookies("ManagerEmail").Expires = DateTime.Now.AddDays(365)
                End If

                Context.Response.Cookies("ManagerCulture").Value = Context.Session("culture")
                Context.Response.Cookies("ManagerCulture").Expires = DateTime.Now.AddDays(365)

                Context.Response.Cookies("EditMode").Value = True
                Context.Response.Cookies("EditMode").Expires = DateTime.Now.AddDays(1)

                ' The ticket is non-persistent and its Name carries the manager id, which Protect
                ' reads back through ManagerIdFromCookie.
                Dim managerTicket As New FormsAuthenticationTicket(CStr(Context.Session("manager_id")), False, Context.Session.Timeout)
                Context.Response.Cookies("manager_id").Value = FormsAuthentication.Encrypt(managerTicket)

                ' This replaces the 365-day expiry set above, because it is assigned last.
                Context.Response.Cookies("ManagerCulture").Expires = DateTime.Now.AddDays(1)

                ' The id is inserted without quotes, so it must be numeric.
                sql = "insert into drarario_current_managers (manager_id ) values(" & Context.Session("manager_id") & ")"
                mySQL.execute(sql)

            End If
        Else

            mySQL.close()
            ERRMSG = "User Not Found"
        End If
        Return managerFound

    End Function
    ''' <summary>
    ''' Builds an MD5 hash of the UTF-8 bytes. Each byte goes to decimal text and Hex turns that
    ''' back into unpadded hex, for example 10 gives "A" and 255 gives "FF". The result therefore
    ''' runs from 16 to 32 characters.
    ''' </summary>
    Function encriptMe(ByVal password As String) As String

        Dim md5Obj As MD5CryptoServiceProvider
        Dim byteSourceText As Byte()
        Dim byteHash As Byte()
        Dim finalvar As String
        Dim i As Integer = 0

        ' Create a new instance of the md5CryptoServiceProvider object
        md5Obj = New MD5CryptoServiceProvider

        ' Create a UTF8Encoding object
        Dim byteConverter As New UTF8Encoding
        ' Translate our text value into a byte array
        byteSourceText = byteConverter.GetBytes(password)
        ' Compute the hash value from the source


        byteHash = md5Obj.ComputeHash(byteSourceText)

        For i = 0 To byteHash.Length - 1
            finalvar &= Hex(byteHash(i).ToString)
        Next
        Return finalvar
    End Function

    ''' <summary>
    ''' Val turns a non-numeric id into 0; with no matching row the result is 0.
    ''' </summary>
    Public Function GetGroupId(ByVal manager_id) As Integer
        Dim group_id As Integer

        Dim SQL As String = "select group_id from drarario_manager where manager_id=" & Val(CStr(manager_id))
        Dim mysql As New TaldaTo.Recordset
        mysql.open(SQL, False, False)
        If Not mysql.eof Then
            group_id = mysql("group_id")
        End If
        mysql.close()

        Return group_id
    End Function
    ''' <summary>
    ''' Runs the same credential query as process, but with no IP check, license check, session or
    ''' cookies; blank input returns False instead of redirecting.
    ''' </summary>
    Function authenticate(ByVal emailSTR As String, ByVal passwordSTR As String) As Boolean
        Dim Context As HttpContext
        Context = HttpContext.Current
        Dim managerFound As Object = False


        If emailSTR.Trim = "" Or passwordSTR.Trim = "" Then
            Return False

        End If
        passwordSTR = encriptMe(passwordSTR)
        emailSTR = Replace(emailSTR, "'", "")
        emailSTR = Replace(emailSTR, "--", "")

        Dim sql As String = "select ip_address,manager_id, group_id  from drarario_manager where email='" & emailSTR & "'  and password2='" & passwordSTR & "'"
        Dim mySQL As New TaldaTo.Recordset

        mySQL.open(sql, False, False)
        If Not mySQL.eof Then
            managerFound = True

        End If
        mySQL.close()
        ' managerFound holds a boxed Boolean and is converted back on return.
        Return managerFound


    End Function

End Class
End Namespace
