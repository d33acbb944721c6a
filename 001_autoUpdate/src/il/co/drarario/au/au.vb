Namespace il.co.drarario.au

    ' Proxy of the update web service. ftp.aspx only constructs it; none of its methods is called.
    <System.Web.Services.WebServiceBindingAttribute(Name:="auSoap")> _
    Public Class au
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    End Class

End Namespace
