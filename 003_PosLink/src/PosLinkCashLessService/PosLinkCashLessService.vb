' Provides a typed SOAP proxy for the cashless service, covering a service test, token issue, card
' lookup, single-fund and multi-fund postings, and upload of a transaction detail file.
' RequestToken takes only a data string, while every other call takes szToken first. Each method
' puts its arguments, in signature order, into an array for the inherited Invoke. Invoke wraps
' them in an element named after the method, posts them under the attribute's SOAPAction, and
' returns the deserialized result at index 0. Dates and times travel as separate integers, and
' postings carry a GUID string plus a sub-transaction number.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports SoapApis.CashLessReference

Namespace PosLinkCashLessService

    ''' <summary>
    ''' SOAP client of the cashless web service. Each call posts one document/literal request to Url and returns the reply as the XmlSerializer reads it back.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="PosLinkCashLessServiceSoap", [Namespace]:="http://poslinkcashlessservice.example/")>  _
    Partial Public Class PosLinkCashLessService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Adds nothing to the base constructor, so Url, Timeout and credentials stay at their
        ''' inherited defaults until a caller sets them.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' ServiceTest is the only call here that sends a user name and password alongside the
        ''' token.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkcashlessservice.example/ServiceTest", RequestNamespace:="http://poslinkcashlessservice.example/", ResponseNamespace:="http://poslinkcashlessservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ServiceTest(ByVal szToken As String, ByVal szUserName As String, ByVal szPassword As String) As cServiceTestResult
            Dim results() As Object = Me.Invoke("ServiceTest", New Object() {szToken, szUserName, szPassword})
            Return CType(results(0), cServiceTestResult)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkcashlessservice.example/RequestToken", RequestNamespace:="http://poslinkcashlessservice.example/", ResponseNamespace:="http://poslinkcashlessservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RequestToken(ByVal szData As String) As cRequestCashLessTokenResult
            ' RequestToken sends its single string element as given, and the proxy does not parse
            ' or build it.
            Dim results() As Object = Me.Invoke("RequestToken", New Object() {szData})
            Return CType(results(0), cRequestCashLessTokenResult)
        End Function

        ''' <summary>
        ''' The card number is sent with a business day split into day, month and year integers.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkcashlessservice.example/GetCardDetails", RequestNamespace:="http://poslinkcashlessservice.example/", ResponseNamespace:="http://poslinkcashlessservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetCardDetails(ByVal szToken As String, ByVal szCardNo As String, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer) As cGetCardDetailsResult
            Dim results() As Object = Me.Invoke("GetCardDetails", New Object() {szToken, szCardNo, iBusDay, iBusMonth, iBusYear})
            Return CType(results(0), cGetCardDetailsResult)
        End Function

        ''' <summary>
        ''' Posts one value on one fund. The customer is named by lCustomerNo and lSubCustomerNo,
        ''' both Long. The two enums are written by member name, and szLinkedTransGUID is sent as a
        ''' plain string element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkcashlessservice.example/CreditDebitFund", RequestNamespace:="http://poslinkcashlessservice.example/", ResponseNamespace:="http://poslinkcashlessservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CreditDebitFund(ByVal szToken As String, ByVal szTransGUID As String, ByVal iSubTransNo As Integer, ByVal iFundNo As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal lCustomerNo As Long, ByVal lSubCustomerNo As Long, ByVal eTransType As enumTransType, ByVal eTransSource As enumTransSource, ByVal iReasonCode As Integer, ByVal dValue As Double, ByVal lMediaNo As Long, ByVal szLinkedTransGUID As String) As cCreditDebitFundResult
            ' These seventeen values must follow the exact order of the parameter list. A new
            ' parameter needs its value inserted at the same position here, or every later value
            ' is paired with the wrong element.
            Dim results() As Object = Me.Invoke("CreditDebitFund", New Object() {szToken, szTransGUID, iSubTransNo, iFundNo, iDay, iMonth, iYear, iHour, iMin, lCustomerNo, lSubCustomerNo, eTransType, eTransSource, iReasonCode, dValue, lMediaNo, szLinkedTransGUID})
            Return CType(results(0), cCreditDebitFundResult)
        End Function

        ''' <summary>
        ''' The file content goes as the byte array arrBuff, which XmlSerializer writes as base64
        ''' text, and its length is sent separately as lDataLength. The proxy sends both exactly as
        ''' given.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkcashlessservice.example/AddTransactionDetails", RequestNamespace:="http://poslinkcashlessservice.example/", ResponseNamespace:="http://poslinkcashlessservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AddTransactionDetails(ByVal szToken As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal sFileName As String, ByVal arrBuff As Byte(), ByVal lDataLength As Long) As cAddTransactionDetailsResult
            Dim results() As Object = Me.Invoke("AddTransactionDetails", New Object() {szToken, iDay, iMonth, iYear, sFileName, arrBuff, lDataLength})
            Return CType(results(0), cAddTransactionDetailsResult)
        End Function

        ''' <summary>
        ''' Replaces the single iFundNo with an array of cUseFundRec records and has no media
        ''' number. dValue is still one amount for the call, and the array is serialized as an
        ''' arrFunds element with one child per record.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkcashlessservice.example/CreditDebitMultiFund", RequestNamespace:="http://poslinkcashlessservice.example/", ResponseNamespace:="http://poslinkcashlessservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CreditDebitMultiFund(ByVal szToken As String, ByVal szTransGUID As String, ByVal iSubTransNo As Integer, ByVal arrFunds As cUseFundRec(), ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal lCustomerNo As Long, ByVal lSubCustomerNo As Long, ByVal eTransType As enumTransType, ByVal eTransSource As enumTransSource, ByVal iReasonCode As Integer, ByVal dValue As Double, ByVal szLinkedTransGUID As String) As cCreditDebitMultiFundResult
            Dim results() As Object = Me.Invoke("CreditDebitMultiFund", New Object() {szToken, szTransGUID, iSubTransNo, arrFunds, iDay, iMonth, iYear, iHour, iMin, lCustomerNo, lSubCustomerNo, eTransType, eTransSource, iReasonCode, dValue, szLinkedTransGUID})
            Return CType(results(0), cCreditDebitMultiFundResult)
        End Function

        ''' <summary>
        ''' Card-based form of CreditDebitFund, in which szCardno takes the place of the two
        ''' customer numbers. Its sub-transaction parameter is named iSubTransID, so the request
        ''' element is iSubTransID rather than iSubTransNo.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkcashlessservice.example/CreditDebitFundByCard", RequestNamespace:="http://poslinkcashlessservice.example/", ResponseNamespace:="http://poslinkcashlessservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CreditDebitFundByCard(ByVal szToken As String, ByVal szTransGUID As String, ByVal iSubTransID As Integer, ByVal iFundNo As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal szCardno As String, ByVal eTransType As enumTransType, ByVal eTransSource As enumTransSource, ByVal iReasonCode As Integer, ByVal dValue As Double, ByVal lMediaNo As Long, ByVal szLinkedTransGUID As String) As cCreditDebitFundResult
            ' Returns the same cCreditDebitFundResult type as CreditDebitFund, so both replies can
            ' be handled the same way.
            Dim results() As Object = Me.Invoke("CreditDebitFundByCard", New Object() {szToken, szTransGUID, iSubTransID, iFundNo, iDay, iMonth, iYear, iHour, iMin, szCardno, eTransType, eTransSource, iReasonCode, dValue, lMediaNo, szLinkedTransGUID})
            Return CType(results(0), cCreditDebitFundResult)
        End Function

    End Class

End Namespace
