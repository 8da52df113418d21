' Calls the gift-card SOAP service. Each public function packs its arguments into an object array
' in declaration order, passes the array with the function's name to the inherited Invoke, and
' casts element 0 of the reply to the declared type. Invoke takes the SOAPAction header and the
' wrapper namespaces from the SoapDocumentMethod attribute on the calling function, so the
' attribute, the name string and the parameter list must change together. GiftCardProc sends an
' eNumGiftCardProcType member and returns a cWebServiceResult whose fields are read from the
' reply's elements. The class holds no state beyond the inherited Url, Timeout and credentials.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports SoapApis.GiftCardReference

Namespace GiftCardWebService

    ''' <summary>
    ''' SOAP client of the gift-card web service. Each call posts one document/literal request to Url and returns the reply as the XmlSerializer reads it back.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="GiftCardWebServiceSoap", [Namespace]:="http://giftcardwebservice.example/")>  _
    Partial Public Class GiftCardWebService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Leaves Url unset, so callers assign it before calling any service method.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The SOAPAction value and both namespaces must match the service's binding. Wrapped style
        ''' nests each parameter, named as in VB, inside an element named after the method.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://giftcardwebservice.example/ServiceTest", RequestNamespace:="http://giftcardwebservice.example/", ResponseNamespace:="http://giftcardwebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ServiceTest(ByVal szKey As String, ByVal szData As String, ByVal iEcm As Integer) As cServiceTestResult
            ' szKey, szData and iEcm go out as three child elements of the ServiceTest wrapper, in
            ' that order.
            Dim results() As Object = Me.Invoke("ServiceTest", New Object() {szKey, szData, iEcm})
            Return CType(results(0), cServiceTestResult)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://giftcardwebservice.example/CheckCompanyCode", RequestNamespace:="http://giftcardwebservice.example/", ResponseNamespace:="http://giftcardwebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckCompanyCode(ByVal sCompanyCode As String) As Boolean
            Dim results() As Object = Me.Invoke("CheckCompanyCode", New Object() {sCompanyCode})
            ' CType unboxes the Boolean in element 0; a Nothing there would read as False.
            Return CType(results(0), Boolean)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://giftcardwebservice.example/GiftCardProc", RequestNamespace:="http://giftcardwebservice.example/", ResponseNamespace:="http://giftcardwebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GiftCardProc(ByVal eGiftCardProcType As eNumGiftCardProcType, ByVal szKey As String, ByVal szData As String, ByVal iEcm As Integer) As cWebServiceResult
            ' XmlSerializer writes eGiftCardProcType as the member's name, for example
            ' eDebitGiftCard, not as its number.
            Dim results() As Object = Me.Invoke("GiftCardProc", New Object() {eGiftCardProcType, szKey, szData, iEcm})
            Return CType(results(0), cWebServiceResult)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://giftcardwebservice.example/RequestToken", RequestNamespace:="http://giftcardwebservice.example/", ResponseNamespace:="http://giftcardwebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RequestToken(ByVal szData As String, ByVal iEcm As Integer) As cRequestTokenResult
            ' Unlike the other calls here, RequestToken sends no szKey, only szData and iEcm.
            Dim results() As Object = Me.Invoke("RequestToken", New Object() {szData, iEcm})
            Return CType(results(0), cRequestTokenResult)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://giftcardwebservice.example/PartnerCheckBalance", RequestNamespace:="http://giftcardwebservice.example/", ResponseNamespace:="http://giftcardwebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PartnerCheckBalance(ByVal szKey As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal ePartnerType As eNumPartnerType, ByVal szCardNo As String, ByVal szCardPin As String, ByVal lClerkID As Long) As cPartnerCheckBalanceResult
            ' ePartnerType goes out as its member name and lClerkID as an xs:long, in declaration
            ' order.
            Dim results() As Object = Me.Invoke("PartnerCheckBalance", New Object() {szKey, szLocation, iTerminalNo, ePartnerType, szCardNo, szCardPin, lClerkID})
            Return CType(results(0), cPartnerCheckBalanceResult)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://giftcardwebservice.example/PartnerTransaction", RequestNamespace:="http://giftcardwebservice.example/", ResponseNamespace:="http://giftcardwebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PartnerTransaction(ByVal szKey As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal ePartnerType As eNumPartnerType, ByVal eTransLineType As eGiftLineType, ByVal szCardNo As String, ByVal dValue As Double, ByVal szCardPin As String, ByVal lClerkID As Long, ByVal szBaseCurrency As String, ByVal szUPC As String) As cPartnerTransactionResult
            ' Sends eleven values by position, with two enums written by name and dValue as an
            ' xs:double; the array order must follow the parameter list.
            Dim results() As Object = Me.Invoke("PartnerTransaction", New Object() {szKey, szLocation, iTerminalNo, ePartnerType, eTransLineType, szCardNo, dValue, szCardPin, lClerkID, szBaseCurrency, szUPC})
            Return CType(results(0), cPartnerTransactionResult)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://giftcardwebservice.example/PartnerReverseTransaction", RequestNamespace:="http://giftcardwebservice.example/", ResponseNamespace:="http://giftcardwebservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PartnerReverseTransaction(ByVal szKey As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal ePartnerType As eNumPartnerType, ByVal szCardNo As String, ByVal dValue As Double, ByVal szCardPin As String, ByVal szTransRef1 As String, ByVal szTransRef2 As String, ByVal lClerkID As Long, ByVal szBaseCurrency As String) As cPartnerReverseTransactionResult
            ' Same arguments as PartnerTransaction, minus eTransLineType and szUPC, with
            ' szTransRef1 and szTransRef2 inserted between szCardPin and lClerkID.
            Dim results() As Object = Me.Invoke("PartnerReverseTransaction", New Object() {szKey, szLocation, iTerminalNo, ePartnerType, szCardNo, dValue, szCardPin, szTransRef1, szTransRef2, lClerkID, szBaseCurrency})
            Return CType(results(0), cPartnerReverseTransactionResult)
        End Function

    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://giftcardwebservice.example/")>  _
    Partial Public Class cWebServiceResult
        ''' <summary>
        ''' Public fields are read from child elements named exactly as the fields, so renaming one
        ''' stops it being filled. If the reply omits m_iErrorCode, it stays 0, the Integer default,
        ''' because XmlSerializer sets only the fields whose elements appear.
        ''' </summary>
        Public m_iErrorCode As Integer
        ''' <summary>
        ''' Likewise stays Nothing when the reply has no element for it.
        ''' </summary>
        Public m_szError As String
        ''' <summary>The answer's fields, joined by Chr(3) and encrypted with the request's token.</summary>
        Public m_szData As String
    End Class

    ''' <summary>
    ''' XmlType places the enum in the service namespace. Members travel by name, so renaming one
    ''' changes the text sent, while reordering changes only the numbers used within VB.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://giftcardwebservice.example/")>  _
    Public Enum eNumGiftCardProcType
        ''' <summary>
        ''' As the first member, eNone has the value 0, so it is the value of an unset
        ''' eNumGiftCardProcType.
        ''' </summary>
        eNone
        eGetGiftCardDetails
        ''' <summary>
        ''' Within VB, eCreditGiftCard is 2 and eDebitGiftCard is 3, but only their names appear in
        ''' the request.
        ''' </summary>
        eCreditGiftCard
        eDebitGiftCard
    End Enum

End Namespace
