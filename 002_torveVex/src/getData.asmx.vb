Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Web.Services
Imports System.ComponentModel

<System.Web.Services.WebServiceAttribute(Namespace:="http://services.example")> Public Class GetData
	Inherits System.Web.Services.WebService
	
#Region " Web Services Designer Generated Code "
	
	Public Sub New()
		MyBase.New()
		
		'This call is required by the Web Services Designer.
		InitializeComponent()
		
		'Add your own initialization code after the InitializeComponent() call
	End Sub
	
	'Required by the Web Services Designer
	Private components As System.ComponentModel.IContainer
	
	'NOTE: The following procedure is required by the Web Services Designer
	'It can be modified using the Web Services Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		components = New System.ComponentModel.Container
	End Sub
	
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		'CODEGEN: This procedure is required by the Web Services Designer
		'Do not modify it using the code editor.
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub
	
#End Region
	
	
	<WebMethod()> Public Function AddSearchResults(ByVal content As String, ByVal url As String, ByVal keywords As String, ByVal email As String, ByVal password As String) As String
		
		
		Dim auth As String
		
		If Context.Application("AuthenticationMode") = "Full" Then
			Dim gk As New MJsecurity.GateKeeper
			auth = gk.authenticate(email, password)
		Else
			auth = True
		End If
		
		
		
		Dim SerialNumber As String
		SerialNumber = ""
		
		If auth Then
			
			Dim arr
			
			arr = Split(url, "/")
			
			Dim domainName As String
			
			
			If UBound(arr) > 2 Then
				domainName = arr(2)
			Else
				domainName = arr(0)
			End If
			
			Dim sql As String
			Dim rs As New TaldaTo.Recordset
			
			sql = "select site_id, domainName from drarario_km_sites where domainName='" & Replace(domainName, "'", "''") & "'"
			
			Dim site_id As Integer
			
			rs.PrimaryKey = "site_id"
			rs.open(sql, False, False)
			
			If rs.eof Then
				rs.addnew()
				rs("domainName") = domainName
				rs.returnValue = "site_id"
				rs.update(True)
				site_id = CType(rs.returnValue, Integer)
			Else
				site_id = CType(rs("site_id"), Integer)
			End If
			
			rs.close()
			
			
			sql = "SELECT *  FROM drarario_km_results where url='" & Replace(url, "'", "''") & "'"
			
			rs.open(sql, False, False)
			
			If rs.eof Then
				rs.addnew()
			Else
				rs.editMode = True
			End If
			
			rs("content") = content
			rs("url") = url
			rs("keywords") = keywords
			rs("site_id") = site_id
			
			
			
			
			rs.returnValue = "serial"
			rs.update(True)

			SerialNumber = rs.returnValue
			AddSearchResults = SerialNumber
			
			rs.close()
			rs = Nothing
			
			If Context.Application("CreateMHT") = "True" Then
				Dim mht As New MJmht.mht
				mht.saveMHTFile(mht.convertWebPageToMHTString(url), SerialNumber)
			End If
		Else
			
			AddSearchResults = CStr(False)
		End If
		
		
	End Function
	
End Class
