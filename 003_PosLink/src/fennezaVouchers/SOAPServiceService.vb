' Calls to RedeemVoucher go through the inherited SOAP client, which serializes the arguments and
' reads the reply back as a SOAPServiceResponse; that class shares the service's XML namespace so
' the serializer can map the reply element onto it.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace fennezaVouchers

    ''' <summary>
    ''' SOAP client of the voucher-redemption web service. Each call posts one document/literal request to Url and returns the reply as the XmlSerializer reads it back.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="SOAPServiceServiceSoap", [Namespace]:="http://fennezavouchers.example/")>  _
    Partial Public Class SOAPServiceService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Wrapped style sends the three arguments as child elements of one RedeemVoucher element,
        ''' under the namespace given here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://fennezavouchers.example/RedeemVoucher", RequestNamespace:="http://fennezavouchers.example/", ResponseNamespace:="http://fennezavouchers.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RedeemVoucher(ByVal apiKey As String, ByVal code As String, ByVal doRedemption As Integer) As SOAPServiceResponse
            ' Invoke finds this method's SOAP settings by the name passed, so the name and the
            ' argument order must match the declaration.
            Dim results() As Object = Me.Invoke("RedeemVoucher", New Object() {apiKey, code, doRedemption})
            ' The reply's return value is always the first element of results.
            Return CType(results(0), SOAPServiceResponse)
        End Function

    End Class


    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://fennezavouchers.example/")>  _
    Partial Public Class SOAPServiceResponse
    End Class

End Namespace
