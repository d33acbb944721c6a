Option Compare Text
Option Strict Off
Option Explicit On 

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace il.co.drarario.license
    
    ''' <summary>
    ''' SOAP client for a licensing web service, built on SoapHttpClientProtocol. Each operation has
    ''' a blocking method and a Begin/End pair that runs the same call asynchronously. Invoke
    ''' serializes the argument array in the order given, and element names come from the method's
    ''' parameter names. Renaming a parameter or reordering the array therefore changes the request
    ''' the service receives.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="MJlicenseSoap", [Namespace]:="drarario.co.il.license")>  _
    Public Class MJlicense
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' The endpoint comes from the appSettings key named here. When that key is absent, the
        ''' built-in default address is used.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Dim urlSetting As String = System.Configuration.ConfigurationSettings.AppSettings("torveVex.il.co.drarario.license.MJlicense")
            If (Not (urlSetting) Is Nothing) Then
                ' The configured value is used as the URL unchanged.
                Me.Url = String.Concat(urlSetting, "")
            Else
                Me.Url = "http://license.vendor.example/lc.asmx"
            End If
        End Sub
        
        ''' <summary>
        ''' The SOAPAction is the service namespace plus the operation name. Wrapped literal style
        ''' sends each argument as a child element of an element named after the operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("drarario.co.il.license/ActivateLicense", RequestNamespace:="drarario.co.il.license", ResponseNamespace:="drarario.co.il.license", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ActivateLicense(ByVal Client_Id As String, ByVal ProductKey As String, ByVal Installation_id As String, ByVal ServerIP As String, ByVal Activation_code As String) As String
            ' Invoke blocks until the response arrives, and results(0) holds the return value. A
            ' SOAP fault from the service surfaces here as an exception rather than as a return
            ' value.
            Dim results() As Object = Me.Invoke("ActivateLicense", New Object() {Client_Id, ProductKey, Installation_id, ServerIP, Activation_code})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Starts the same request without blocking. The callback runs on completion, and
        ''' EndActivateLicense must then be called with the returned IAsyncResult to get the value
        ''' or any exception.
        ''' </summary>
        Public Function BeginActivateLicense(ByVal Client_Id As String, ByVal ProductKey As String, ByVal Installation_id As String, ByVal ServerIP As String, ByVal Activation_code As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ActivateLicense", New Object() {Client_Id, ProductKey, Installation_id, ServerIP, Activation_code}, callback, asyncState)
        End Function
        
        Public Function EndActivateLicense(ByVal asyncResult As System.IAsyncResult) As String
            ' EndInvoke waits if the call has not finished yet and rethrows any failure from the
            ' request.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' msg is ByRef because the service treats it as in/out: it is sent with the request and
        ''' replaced by the value the response returns.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("drarario.co.il.license/CheckLicense", RequestNamespace:="drarario.co.il.license", ResponseNamespace:="drarario.co.il.license", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckLicense(ByRef msg As String, ByVal Client_Id As String, ByVal ProductKey As String, ByVal Installation_id As String, ByVal ServerIP As String) As Boolean
            Dim results() As Object = Me.Invoke("CheckLicense", New Object() {msg, Client_Id, ProductKey, Installation_id, ServerIP})
            ' The response carries the return value first and the updated msg second, so
            ' results(1) is the new msg.
            msg = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' msg is ByVal here because an asynchronous start cannot write back. The updated text is
        ''' delivered later through EndCheckLicense.
        ''' </summary>
        Public Function BeginCheckLicense(ByVal msg As String, ByVal Client_Id As String, ByVal ProductKey As String, ByVal Installation_id As String, ByVal ServerIP As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("CheckLicense", New Object() {msg, Client_Id, ProductKey, Installation_id, ServerIP}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Call this with the IAsyncResult from BeginCheckLicense. It returns the license result
        ''' and writes the service's msg into the ByRef argument.
        ''' </summary>
        Public Function EndCheckLicense(ByVal asyncResult As System.IAsyncResult, ByRef msg As String) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            msg = CType(results(1),String)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' Uses the parameter names Product_Key and Server_Ip, which differ in spelling from the
        ''' other operations. Those exact names become the element names the service expects.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("drarario.co.il.license/newTrialLicense", RequestNamespace:="drarario.co.il.license", ResponseNamespace:="drarario.co.il.license", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function newTrialLicense(ByVal Client_Id As String, ByVal Product_Key As String, ByVal Installation_id As String, ByVal Server_Ip As String) As String
            Dim results() As Object = Me.Invoke("newTrialLicense", New Object() {Client_Id, Product_Key, Installation_id, Server_Ip})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginnewTrialLicense(ByVal Client_Id As String, ByVal Product_Key As String, ByVal Installation_id As String, ByVal Server_Ip As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("newTrialLicense", New Object() {Client_Id, Product_Key, Installation_id, Server_Ip}, callback, asyncState)
        End Function
        
        Public Function EndnewTrialLicense(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Sends the three strings as request elements in this order and returns the single string
        ''' result.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("drarario.co.il.license/newClient", RequestNamespace:="drarario.co.il.license", ResponseNamespace:="drarario.co.il.license", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function newClient(ByVal email As String, ByVal client_name As String, ByVal password As String) As String
            Dim results() As Object = Me.Invoke("newClient", New Object() {email, client_name, password})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginnewClient(ByVal email As String, ByVal client_name As String, ByVal password As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("newClient", New Object() {email, client_name, password}, callback, asyncState)
        End Function
        
        Public Function EndnewClient(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Declared as Object, so the caller gets whatever the serializer produced for the untyped
        ''' response element. The CType to Object does not convert anything.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("drarario.co.il.license/newPayingLicense", RequestNamespace:="drarario.co.il.license", ResponseNamespace:="drarario.co.il.license", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function newPayingLicense(ByVal ServerIP As String) As Object
            Dim results() As Object = Me.Invoke("newPayingLicense", New Object() {ServerIP})
            Return CType(results(0),Object)
        End Function
        
        Public Function BeginnewPayingLicense(ByVal ServerIP As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("newPayingLicense", New Object() {ServerIP}, callback, asyncState)
        End Function
        
        Public Function EndnewPayingLicense(ByVal asyncResult As System.IAsyncResult) As Object
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Object)
        End Function
        
        ''' <summary>
        ''' Returns the service's Boolean answer for the given server and installation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("drarario.co.il.license/ExtendLicense", RequestNamespace:="drarario.co.il.license", ResponseNamespace:="drarario.co.il.license", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ExtendLicense(ByVal ServerIP As String, ByVal Installation_Id As String) As Boolean
            Dim results() As Object = Me.Invoke("ExtendLicense", New Object() {ServerIP, Installation_Id})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginExtendLicense(ByVal ServerIP As String, ByVal Installation_Id As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("ExtendLicense", New Object() {ServerIP, Installation_Id}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Pairs with BeginExtendLicense and converts the first response element to Boolean.
        ''' </summary>
        Public Function EndExtendLicense(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
    End Class
    
End Namespace
