' Exposes the loyalty host's seven SOAP operations as blocking calls that return the reply as an
' untyped XmlNode. Each method puts its arguments, in signature order, into an object array for
' the inherited Invoke. Invoke sends them under the SOAPAction named in the method's attribute and
' returns the deserialized reply at index 0. The methods keep no state of their own, so the scheme
' and password travel with every request. Option Explicit On forces declared variables, and Option
' Strict Off allows the narrowing of Invoke's Object result.
Option Strict Off
Option Explicit On

Imports System.Web.Services.Protocols

Namespace LogicGroupLoyaltyService

    ''' <summary>
    ''' SOAP client of the Logic Group loyalty host: each operation posts its arguments to Url and
    ''' returns the host's answer as raw XML (ErrorCode 0 and ErrorMessage, then the operation's
    ''' elements), which cLogicGroupLoyalty reads. The arguments and answers are this project's own
    ''' format.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Web.Services.WebServiceBindingAttribute(Name:="LoyaltyServiceSoap", [Namespace]:="http://logicgroup.example/loyalty/")>
    Partial Public Class LoyaltyService
        Inherits SoapHttpClientProtocol

        ''' <summary>
        ''' Invoke finds the method's SOAP metadata by this name string, so the string must stay
        ''' identical to the method name. LoginV1 is the only call here that takes a location and a
        ''' terminal, and the terminal goes as an integer element.
        ''' </summary>
        <SoapDocumentMethodAttribute("http://logicgroup.example/loyalty/LoginV1")>
        Public Function LoginV1(ByVal scheme As String, ByVal password As String, ByVal location As String, ByVal terminal As Integer) As System.Xml.XmlNode
            ' If the reply holds no return element, the deserialized value is Nothing, and CType
            ' passes Nothing through rather than failing.
            Return CType(Me.Invoke("LoginV1", New Object() {scheme, password, location, terminal})(0), System.Xml.XmlNode)
        End Function

        <SoapDocumentMethodAttribute("http://logicgroup.example/loyalty/GetMemberV1")>
        Public Function GetMemberV1(ByVal scheme As String, ByVal password As String, ByVal cardNumber As String) As System.Xml.XmlNode
            Return CType(Me.Invoke("GetMemberV1", New Object() {scheme, password, cardNumber})(0), System.Xml.XmlNode)
        End Function

        ''' <summary>
        ''' The sale travels as one string element, and this proxy does not look inside it. The
        ''' order of the four values in the array must follow the parameter list, because Invoke
        ''' pairs values with parameters by position.
        ''' </summary>
        <SoapDocumentMethodAttribute("http://logicgroup.example/loyalty/ProcessSaleV1")>
        Public Function ProcessSaleV1(ByVal scheme As String, ByVal password As String, ByVal cardNumber As String, ByVal sale As String) As System.Xml.XmlNode
            Return CType(Me.Invoke("ProcessSaleV1", New Object() {scheme, password, cardNumber, sale})(0), System.Xml.XmlNode)
        End Function

        ''' <summary>
        ''' CancelSaleV1 and CommitPendingSaleV1 name the sale by transactionID instead of a card
        ''' number. Both send the same three-argument shape, so only the operation name and
        ''' SOAPAction tell them apart on the wire.
        ''' </summary>
        <SoapDocumentMethodAttribute("http://logicgroup.example/loyalty/CancelSaleV1")>
        Public Function CancelSaleV1(ByVal scheme As String, ByVal password As String, ByVal transactionID As String) As System.Xml.XmlNode
            Return CType(Me.Invoke("CancelSaleV1", New Object() {scheme, password, transactionID})(0), System.Xml.XmlNode)
        End Function

        <SoapDocumentMethodAttribute("http://logicgroup.example/loyalty/CommitPendingSaleV1")>
        Public Function CommitPendingSaleV1(ByVal scheme As String, ByVal password As String, ByVal transactionID As String) As System.Xml.XmlNode
            Return CType(Me.Invoke("CommitPendingSaleV1", New Object() {scheme, password, transactionID})(0), System.Xml.XmlNode)
        End Function

        <SoapDocumentMethodAttribute("http://logicgroup.example/loyalty/RequestRewardV1")>
        Public Function RequestRewardV1(ByVal scheme As String, ByVal password As String, ByVal cardNumber As String) As System.Xml.XmlNode
            Return CType(Me.Invoke("RequestRewardV1", New Object() {scheme, password, cardNumber})(0), System.Xml.XmlNode)
        End Function

        ''' <summary>
        ''' A SOAP fault from the host surfaces here as a SoapException thrown by Invoke, not as an
        ''' error element in the returned node.
        ''' </summary>
        <SoapDocumentMethodAttribute("http://logicgroup.example/loyalty/RedeemRewardV1")>
        Public Function RedeemRewardV1(ByVal scheme As String, ByVal password As String, ByVal cardNumber As String, ByVal identifier As String) As System.Xml.XmlNode
            Return CType(Me.Invoke("RedeemRewardV1", New Object() {scheme, password, cardNumber, identifier})(0), System.Xml.XmlNode)
        End Function

    End Class

End Namespace
