' Provides a typed SOAP proxy for the Paydiant gateway; each of its four calls takes one request
' object and returns one response object. Both object types come from the imported
' PaydiantReference namespace. Each method hands its single argument to the inherited Invoke.
' Invoke serializes the argument inside a wrapper element named after the method, posts it under
' the attribute's SOAPAction, and returns the deserialized response at index 0. The methods hold
' no state, so this class imposes no call order.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports SoapApis.PaydiantReference

Namespace PaydiantWebService

    ''' <summary>
    ''' SOAP client of the Paydiant gateway web service. Each call posts one document/literal request to Url and returns the reply as the XmlSerializer reads it back.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="PosGatewayServiceSoap", [Namespace]:="http://paydiantwebservice.example/")>  _
    Partial Public Class PosGatewayService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Adds nothing to the base constructor, so connection settings such as Url come from
        ''' whoever creates the instance.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The method keeps the service's lower-case spelling because Invoke looks up the SOAP
        ''' metadata by this exact string, and the wrapper element takes the same name. Changing the
        ''' case would change the operation name that is sent.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://paydiantwebservice.example/cancelTransaction", RequestNamespace:="http://paydiantwebservice.example/", ResponseNamespace:="http://paydiantwebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function cancelTransaction(ByVal cancelTransactionRequest As cancelTransactionRequest) As cancelTransactionResponse
            ' The parameter shares its name with its type. With Wrapped parameters, that name
            ' becomes the child element name in the request, so renaming it changes the wire
            ' format.
            Dim results() As Object = Me.Invoke("cancelTransaction", New Object() {cancelTransactionRequest})
            Return CType(results(0), cancelTransactionResponse)
        End Function

        ''' <summary>
        ''' RetrieveTransactionMetadata and UpdateTransaction use capitalised names while
        ''' cancelTransaction and obtainCheckoutToken do not. Each string must match its operation
        ''' exactly.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://paydiantwebservice.example/RetrieveTransactionMetadata", RequestNamespace:="http://paydiantwebservice.example/", ResponseNamespace:="http://paydiantwebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RetrieveTransactionMetadata(ByVal RetrieveTransactionMetadataRequest As RetrieveTransactionMetadataRequest) As RetrieveTransactionMetadataResponse
            Dim results() As Object = Me.Invoke("RetrieveTransactionMetadata", New Object() {RetrieveTransactionMetadataRequest})
            Return CType(results(0), RetrieveTransactionMetadataResponse)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://paydiantwebservice.example/UpdateTransaction", RequestNamespace:="http://paydiantwebservice.example/", ResponseNamespace:="http://paydiantwebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateTransaction(ByVal UpdateTransactionRequest As UpdateTransactionRequest) As UpdateTransactionResponse
            ' A missing response element deserializes to Nothing, and the CType then returns
            ' Nothing instead of throwing, so callers test the result before use.
            Dim results() As Object = Me.Invoke("UpdateTransaction", New Object() {UpdateTransactionRequest})
            Return CType(results(0), UpdateTransactionResponse)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://paydiantwebservice.example/obtainCheckoutToken", RequestNamespace:="http://paydiantwebservice.example/", ResponseNamespace:="http://paydiantwebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function obtainCheckoutToken(ByVal obtainCheckoutTokenRequest As obtainCheckoutTokenRequest) As obtainCheckoutTokenResponse
            Dim results() As Object = Me.Invoke("obtainCheckoutToken", New Object() {obtainCheckoutTokenRequest})
            Return CType(results(0), obtainCheckoutTokenResponse)
        End Function

    End Class

End Namespace
