Option Compare Text
Option Strict Off
Imports torveVex.TaldaTo
Imports System.Net
Imports System.IO

Namespace MJgenerator
''' <summary>
''' Decides how requests for content pages are answered: those whose path contains the configured
''' folder segment or mainpage.aspx, except .axd requests. Ordinary visitor GETs go through
''' processRequest to getPage, which serves HTML held in iChangeGlobal.iChangePages under a key
''' built from path and query. On a miss, getPage fills that store by fetching the same URL from the
''' active domain with a "Generator: iChange" header. Because of that header, the fetch re-enters
''' processRequest on its else branch and is rewritten to the page's template file rather than
''' looping back into the cache. processRequest passes the page id to getPage through
''' HttpContext.Items("info_id"). ClearCache deletes cached .html files and then calls
''' iChangeGlobal.ClearCache.
''' </summary>
Public Class proccessor
''' <summary>
''' With the default info_id of 0 the wildcard path deletes every file in the cache folder,
''' otherwise only "&lt;info_id&gt;.html"; exceptions from Kill, such as no matching file, are
''' ignored so iChangeGlobal.ClearCache still runs.
''' </summary>
Function ClearCache(Optional ByVal info_id = 0)
Dim c As System.Web.HttpContext = System.Web.HttpContext.Current
Dim file
If info_id = 0 Then
    file = c.Server.MapPath(c.Application("cache_folder")) & "\*.*"
Else
    file = c.Server.MapPath(c.Application("cache_folder")) & "\" & info_id & ".html"
End If
Try
    Kill(file)
Catch ex As Exception
End Try
iChangeGlobal.ClearCache()
End Function
    Sub processRequest()
        Dim strQueryString As String
        Dim target_page
        Dim c As System.Web.HttpContext = System.Web.HttpContext.Current
        Dim r As New Recordset
        Dim intSiteID As Integer
        Dim strSQL As String
        Dim FilePath As String
        Dim template_name
        Dim info_type
        strQueryString = c.Request.ServerVariables("QUERY_STRING")
        FilePath = c.Request.FilePath
        intSiteID = c.Application("site_id")
        If (InStr(c.Request.FilePath, "/" & c.Application("FolderSeperator") & "/") > 0 Or InStr(c.Request.FilePath, "mainpage.aspx") > 0) And InStr(c.Request.FilePath, ".axd") <= 0 Then
            'get page
                Dim arrTemp = Split(FilePath, "/")

                ' The page name lies between the last slash and ".aspx": "/site/news/42.aspx"
                ' gives nameStart 11, nameEnd 13, length 2 and target_page "42", and its four
                ' split parts give info_type "news".
                Dim nameStart As Integer = FilePath.LastIndexOf("/") + 1
                Dim nameEnd As Integer = FilePath.LastIndexOf(".aspx")
                Dim length As Integer = nameEnd - nameStart
                If UBound(arrTemp) > 2 Then
                    info_type = arrTemp(UBound(arrTemp) - 1)
                End If
                target_page = FilePath.Substring(nameStart, length)
                ' Starts out as the raw page name; later steps may replace it with a database id,
                ' and getPage reads it.
                c.Items("info_id") = target_page
            c.Items("OriginalURL") = c.Request.ServerVariables("URL")
            c.Items("OriginalQUERY_STRING") = c.Request.ServerVariables("QUERY_STRING")
            ' Requests carrying the Generator header, an EditMode cookie, or a POST take the else
            ' branch and are served by the template directly, never from the cache.
            If c.Request.Headers("Generator") <> "iChange" And IsNothing(c.Request.Cookies("EditMode")) And c.Request.RequestType <> "POST" Then
                'return drarario page
                If Not IsNumeric(target_page) Then
                    'NOT Numeric - get first default page for this content type
                    strSQL = "Select info_id from drarario_info WHERE main_page=1 and drarario_info.site_id=" & intSiteID & " and language_id=1"
                    ' A non-numeric name falls back to the site's main page in language 1; if none
                    ' exists, info_id stays as the name text, which Val in getPage turns into 0.
                    r.commandText = strSQL
                    r.open("", False, False)
                    If Not r.eof Then
                        c.Items("info_id") = r.item("info_id")
                    End If
                    r.close()
                    r = Nothing
                End If
                ' getPage writes the response and ends it.
                getPage(c.Items("info_id"))

            Else
                'numeric - show edit page
                'Show current page to client
                If IsNumeric(target_page) Then
                    ' A numeric page uses its own template; if it has none, the default template
                    ' for info_type is used, with a missing info_type giving Val 0.
                    strSQL = "Select file_name from drarario_info INNER JOIN drarario_asp_templates ON drarario_info.asp_template=drarario_asp_templates.template_id WHERE info_id=" & Val(target_page)
                    template_name = r.getResult(strSQL, Nothing)
                    r.close()
                    If template_name = "" Then
                        strSQL = "Select file_name from drarario_info INNER JOIN drarario_asp_templates ON drarario_info.asp_template=drarario_asp_templates.template_id WHERE default_page=1 and info_type=" & Val(info_type)
                        template_name = r.getResult(strSQL, Nothing)
                        r.close()
                    End If
                Else
                    'get first default page
                    strSQL = "Select info_id, file_name from drarario_info INNER JOIN drarario_asp_templates ON drarario_info.asp_template=drarario_asp_templates.template_id WHERE main_page=1 and drarario_info.site_id=" & intSiteID
                    r.commandText = strSQL
                    r.open("", False, False)
                    If Not r.eof Then
                        template_name = r.item("file_name")
                        c.Items("info_id") = r.item("info_id")
                    End If
                    r.close()
                    r = Nothing
                End If
                If template_name <> "" Then
                    ' The URL the client sees is unchanged while the template file handles the
                    ' request.
                    c.RewritePath(c.Application("approot") & "/" & c.Application("TplFolder") & "/" & template_name)
                Else
                    ' The flag is stored in Items before the redirect, so code that reads Items
                    ' later in this request can see it.
                    c.Items("DisableEndRequest") = "true"
                    c.Response.Redirect(c.Application("approot") & "/IC/properties.aspx?info_id=" & c.Items("info_id"))
                End If
            End If

        End If
        r = Nothing
    End Sub
    Function getPage(ByVal info_id)
        Dim c As System.Web.HttpContext = System.Web.HttpContext.Current
        Dim webSrcFolder As String = ""
        webSrcFolder = c.Application("activeDomain")
        ' With no active domain there is nothing to fetch from, so the request is redirected to
        ' activation.
        If webSrcFolder = "" Then
            c.Response.Redirect(c.Application("approot") & "/ic/activate.aspx")
        End If
        Dim target_url = webSrcFolder & c.Request.ServerVariables("URL")
        Dim cacheFileName As String
        Dim s As String = c.Request.ServerVariables("QUERY_STRING")
        Dim passqs As String = c.Request("pass")
        ' The cache key appends the query with "&" as "_" and "=" as "^": "/p/5.aspx" with
        ' "a=1&b=2" becomes "/p/5.aspx_a^1_b^2". pass=false drops the query from both the key and
        ' the fetch URL.
        If s <> "" And passqs <> "false" Then
            cacheFileName = c.Request.FilePath & "_" & s
            cacheFileName = Replace(cacheFileName, "&", "_")
            cacheFileName = Replace(cacheFileName, "=", "^")
            If s <> "" Then
                target_url = target_url & "?" & s
            End If
        Else
            cacheFileName = c.Request.FilePath
        End If
        c.Response.Charset = c.Application("Encoding")
        Dim page_content
        If Not iChangeGlobal.PageExists(cacheFileName) Then
            Dim strSQL = "Select file_name from drarario_info INNER JOIN drarario_asp_templates ON drarario_info.asp_template=drarario_asp_templates.template_id WHERE info_id=" & Val(info_id) & " and drarario_info.site_id=" & c.Application("site_id")
            Dim r As New TaldaTo.Recordset
            Dim template_name As String = r.getResult(strSQL, Nothing)
            c.Items("TPLname") = template_name
            r.close()
            r = Nothing
            ' An id with no template for this site is shown with the 404 template and returns
            ' False.
            If template_name = "" Then
                Dim redirectPath = "/" & c.Application("approot") & "/" & c.Application("TplFolder") & "/404.aspx"
                c.Response.Expires = 0
                c.RewritePath(redirectPath)
                getPage = False
                Exit Function
            End If
            ' A page with a password is served by its template in the visitor's own request and never cached.
            If New MJPageData.drarario_info(Val(info_id)).fields("page_password") <> "" Then
                c.RewritePath(c.Application("approot") & "/" & c.Application("TplFolder") & "/" & template_name)
                Exit Function
            End If
            Dim objRequest As HttpWebRequest
            Dim objWebResp As WebResponse
            Dim reader As StreamReader
            Dim responseStream As Stream
            ' The fetch repeats this request's URL against the active domain with the visitor's
            ' user agent, allowing 50 seconds.
            objRequest = WebRequest.Create(target_url)
            objRequest.UserAgent = c.Request.UserAgent
            objRequest.Headers.Add("Generator", "iChange")
            objRequest.Timeout = 50000
            Try
                objWebResp = objRequest.GetResponse
                responseStream = objWebResp.GetResponseStream
                reader = New StreamReader(responseStream, False)
                page_content = reader.ReadToEnd
                reader.Close()
                responseStream.Close()
                ' Only a full successful read stores content. After a WebException only the
                ' message is written, and the write below outputs whatever is stored for the key.
                iChangeGlobal.iChangePages(cacheFileName) = page_content
            Catch ex As WebException
                c.Response.Write(ex.Message)
            End Try
            objRequest = Nothing
            objWebResp = Nothing
            '/load from web
        End If
        c.Response.Write(iChangeGlobal.iChangePages(cacheFileName))
        ' Ending the response stops any later handlers from adding output.
        c.Response.End()
    End Function
End Class
End Namespace
