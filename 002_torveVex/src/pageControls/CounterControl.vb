Option Compare Text
Imports System.Text
Imports System.Web

Namespace pageControls
	''' <summary>
	''' Writes hit-counter markup only when the request header Generator equals iChange; otherwise
	''' Render writes nothing.
	''' </summary>
	Public Class CounterControl
		Inherits iChangeControl


		''' <summary>
		''' Replaces only double quotes with &amp;quot;, so the title can sit inside a quoted
		''' attribute or script string.
		''' </summary>
		Public Function cleanMe(ByVal str) As String
			cleanMe = Replace(str, """", "&quot;")
		End Function

		Protected Overrides Sub Render(ByVal Output As System.Web.UI.HtmlTextWriter)
			Dim strOUT As New StringBuilder
			Dim objHttp As HttpContext = HttpContext.Current

			If objHttp.Request.Headers.Get("Generator") = "iChange" Then

				If objHttp.Request.Headers.Get("Mailer") <> "true" Then

					' The script gathers screen size, colour depth and the referrer, falling back
					' to the part of the page URL after &r=, and writes a pixel image whose query
					' string carries them to count.aspx.
					strOUT.Append("<script language=""javascript""><!--" & vbCrLf & "var sr=screen.width+""*""+screen.height;var re; if (document.referrer!=''){ re=escape(document.referrer);}else{var p=document.location.href; var j=p.split('&r='); try{re=j[1]} catch(e){re=''};}")

					strOUT.Append("args=""?mailer=0&script_name=" & objHttp.Request.ServerVariables("script_name") & "&sr=""+sr+""&cd=""+screen.colorDepth+""&re=""+re+""&info_title=" & cleanMe(objHttp.Items("info_title")) & "&info_id=" & objHttp.Items("info_id") & "&p=""+document.location.href;document.write(""<img width=1 height=1 border=0 src=\""" & objHttp.Application("appRoot") & "/ic/components/counter/count.aspx""+args+""\"">"");//--></script>")

					' Without script, the same request goes out with sr and cd fixed at 0 and the
					' URL and referrer encoded on the server.
					strOUT.Append("<noscript><img width=0 height=0 src=""" & objHttp.Application("appRoot") & "/ic/components/counter/count.aspx?mailer=0&info_id=" & objHttp.Items("info_id") & "&info_title=" & cleanMe(objHttp.Items("info_title")) & "&sr=0&cd=0&p=" & HttpUtility.UrlEncode(objHttp.Request.ServerVariables("url")) & "&re=" & HttpUtility.UrlEncode(objHttp.Request.ServerVariables("HTTP_referer")) & "&script_name=" & objHttp.Request.ServerVariables("script_name") & """ width=1 height=1 border=0></noscript><!-- End Counter Code -->")

				Else

					' When the Mailer header is true, the URL starts with activeDomain and keeps
					' the *email*, *subscription_id*, *list_id* and *email_id* tokens literally in
					' the output.
					strOUT.Append("<img width=0 height=0 src=""" & objHttp.Application("activeDomain") & "/" & objHttp.Application("appRoot") & "/IC/components/counter/count.aspx?email=*email*&subscription_id=*subscription_id*&list_id=*list_id*&email_id=*email_id*&mailer=1&info_id=" & objHttp.Items("info_id") & "&info_title=" & cleanMe(objHttp.Items("info_title")) & "&sr=0&cd=0&p=" & HttpUtility.UrlEncode(objHttp.Request.ServerVariables("url")) & "&re=" & HttpUtility.UrlEncode(objHttp.Request.ServerVariables("HTTP_referer")) & "&script_name=" & objHttp.Request.ServerVariables("script_name") & """ width=1 height=1 border=0>")

				End If

				Output.Write(strOUT.ToString)

			End If
		End Sub

	End Class


	''' <summary>
	''' Unlike CounterControl it renders on every request, with $...$ tokens and sr and cd sent as
	''' "?"; the referrer is an empty string when the request has none.
	''' </summary>
	Public Class CounterControlMail
		Inherits System.Web.UI.Control

		Protected Overrides Sub Render(ByVal Output As System.Web.UI.HtmlTextWriter)
			Dim strOUT As New StringBuilder
			Dim objHttp As HttpContext = HttpContext.Current
			Dim strReferrer As String = ""
			If Not objHttp.Request.UrlReferrer Is Nothing Then strReferrer = objHttp.Request.UrlReferrer.ToString

			strOUT.Append("<img width=0 height=0 src=""" & objHttp.Application("activeDomain") & "/" & objHttp.Application("approot") & "/ic/components/counter/countMail.aspx?email_id=$email_id$&subscription_id=$subscription_id$&log_id=$log_id$&mailer=1&info_id=" & objHttp.Items("info_id") & "&info_title=" & objHttp.Items("info_title") & "&sr=?&cd=?&p=" & HttpUtility.UrlEncode(objHttp.Request.Url.ToString) & "&re=" & HttpUtility.UrlEncode(strReferrer) & "&script_name=" & objHttp.Request.ServerVariables("script_name") & """   border=0><!-- End Counter Code -->")

			Output.Write(strOUT.ToString)
		End Sub
	End Class
End Namespace
