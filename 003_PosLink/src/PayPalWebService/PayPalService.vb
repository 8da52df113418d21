' Provides a typed SOAP proxy for the PayPal service, plus two XML types that its replies use.
' Logon is the one call that takes a user ID and password, and its result type carries m_szToken;
' every other call takes szToken as its first argument. Each method puts its arguments, in
' signature order, into an array for the inherited Invoke. Invoke wraps them in an element named
' after the method, posts them, and returns the reply deserialized into the declared result type
' at index 0. Business dates travel as separate day, month and year integers rather than date
' values.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace PayPalWebService

    ''' <summary>
    ''' SOAP client of the PayPal web service. Each call posts one document/literal request to Url and returns the reply as the XmlSerializer reads it back.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="PayPalServiceSoap", [Namespace]:="http://paypalservice.example/")>  _
    Partial Public Class PayPalService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Adds nothing to the base constructor, so Url, Timeout and credentials stay at the
        ''' inherited defaults until a caller sets them.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' With Literal use and Wrapped parameters, each argument becomes a child element named
        ''' after its parameter. Renaming a parameter such as szUserID therefore changes the request
        ''' that the service receives.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://paypalservice.example/Logon", RequestNamespace:="http://paypalservice.example/", ResponseNamespace:="http://paypalservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Logon(ByVal szCompanyCode As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal szUserID As String, ByVal szPassword As String) As cLogonResult
            ' The array order must match the parameter list, because Invoke pairs values with the
            ' method's parameters by position. A SOAP fault surfaces as a SoapException thrown
            ' from this line, and a transport failure surfaces as a WebException.
            Dim results() As Object = Me.Invoke("Logon", New Object() {szCompanyCode, szLocation, iTerminalNo, szUserID, szPassword})
            Return CType(results(0), cLogonResult)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://paypalservice.example/GetTabs", RequestNamespace:="http://paypalservice.example/", ResponseNamespace:="http://paypalservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetTabs(ByVal szToken As String) As cGetTabsResult
            Dim results() As Object = Me.Invoke("GetTabs", New Object() {szToken})
            Return CType(results(0), cGetTabsResult)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://paypalservice.example/PayCodeCheckIn", RequestNamespace:="http://paypalservice.example/", ResponseNamespace:="http://paypalservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PayCodeCheckIn(ByVal szToken As String, ByVal szPayCode As String) As cPayCodePaymentResult
            Dim results() As Object = Me.Invoke("PayCodeCheckIn", New Object() {szToken, szPayCode})
            Return CType(results(0), cPayCodePaymentResult)
        End Function

        ''' <summary>
        ''' The day is sent as three integers, so no date formatting or time zone is applied on the
        ''' wire; the caller supplies each part.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://paypalservice.example/GetTransactions", RequestNamespace:="http://paypalservice.example/", ResponseNamespace:="http://paypalservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetTransactions(ByVal szToken As String, ByVal szCustomerID As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer) As cGetTransactionsResult
            Dim results() As Object = Me.Invoke("GetTransactions", New Object() {szToken, szCustomerID, iDay, iMonth, iYear})
            Return CType(results(0), cGetTransactionsResult)
        End Function

        ''' <summary>
        ''' Money goes as Double for both the total and the gratuity. The items are serialized as an
        ''' arrItems element holding one child per cTranItems entry, and the business day is again
        ''' three integers.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://paypalservice.example/MakePayment", RequestNamespace:="http://paypalservice.example/", ResponseNamespace:="http://paypalservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MakePayment(ByVal szToken As String, ByVal dTotalToPay As Double, ByVal dGratuityAmount As Double, ByVal szCurrencyCode As String, ByVal arrItems As cTranItems(), ByVal szTabID As String, ByVal szCustomerID As String, ByVal szCustomerName As String, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer) As cMakePaymentResult
            Dim results() As Object = Me.Invoke("MakePayment", New Object() {szToken, dTotalToPay, dGratuityAmount, szCurrencyCode, arrItems, szTabID, szCustomerID, szCustomerName, iBusDay, iBusMonth, iBusYear})
            Return CType(results(0), cMakePaymentResult)
        End Function

        ''' <summary>
        ''' PayCodePayment is the only call here that takes its amount as Decimal; MakePayment and
        ''' both refunds use Double. It returns the same cPayCodePaymentResult type as
        ''' PayCodeCheckIn.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://paypalservice.example/PayCodePayment", RequestNamespace:="http://paypalservice.example/", ResponseNamespace:="http://paypalservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PayCodePayment(ByVal szToken As String, ByVal szCurrencyCode As String, ByVal szCode As String, ByVal dVal As Decimal, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer) As cPayCodePaymentResult
            Dim results() As Object = Me.Invoke("PayCodePayment", New Object() {szToken, szCurrencyCode, szCode, dVal, iBusDay, iBusMonth, iBusYear})
            Return CType(results(0), cPayCodePaymentResult)
        End Function

        ''' <summary>
        ''' Follows MakePayment's argument list, with szTxnNo in place of the gratuity and szInvID
        ''' added at the end. It reuses cMakePaymentResult as its reply type, so one result handler
        ''' fits both calls.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://paypalservice.example/IssueRefund", RequestNamespace:="http://paypalservice.example/", ResponseNamespace:="http://paypalservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IssueRefund(ByVal szToken As String, ByVal dTotalToPay As Double, ByVal szTxnNo As String, ByVal szCurrencyCode As String, ByVal arrItems As cTranItems(), ByVal szTabID As String, ByVal szCustomerID As String, ByVal szCustomerName As String, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer, ByVal szInvID As String) As cMakePaymentResult
            Dim results() As Object = Me.Invoke("IssueRefund", New Object() {szToken, dTotalToPay, szTxnNo, szCurrencyCode, arrItems, szTabID, szCustomerID, szCustomerName, iBusDay, iBusMonth, iBusYear, szInvID})
            Return CType(results(0), cMakePaymentResult)
        End Function

        ''' <summary>
        ''' Drops the item array, the tab and the customer name that IssueRefund sends. It keeps the
        ''' token, amount, szTxnNo, currency, customer ID, business day and szInvID.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://paypalservice.example/IssueRefundPayCode", RequestNamespace:="http://paypalservice.example/", ResponseNamespace:="http://paypalservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IssueRefundPayCode(ByVal szToken As String, ByVal dTotalToPay As Double, ByVal szTxnNo As String, ByVal szCurrencyCode As String, ByVal szCustomerID As String, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer, ByVal szInvID As String) As cPayCodePaymentResult
            Dim results() As Object = Me.Invoke("IssueRefundPayCode", New Object() {szToken, dTotalToPay, szTxnNo, szCurrencyCode, szCustomerID, iBusDay, iBusMonth, iBusYear, szInvID})
            Return CType(results(0), cPayCodePaymentResult)
        End Function

    End Class


    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.example/")>  _
    Partial Public Class cLogonResult

        ''' <summary>
        ''' These are public fields with no element-name attributes, so XmlSerializer maps each one
        ''' to an element of exactly the same name. m_bError, m_szError and m_szToken must keep
        ''' these names to match the reply.
        ''' </summary>
        Public m_bError As Boolean

        Public m_szError As String

        ''' <summary>
        ''' Filled from the reply's m_szToken element. The class has no logic, so if that element is
        ''' absent the field stays Nothing.
        ''' </summary>
        Public m_szToken As String
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://paypalservice.example/")>  _
    Public Enum eNumOpenType
        ''' <summary>
        ''' XmlSerializer writes an enum member by its name, so this value travels as the text
        ''' eNone; renaming the member changes what is sent.
        ''' </summary>
        eNone
    End Enum

End Namespace
