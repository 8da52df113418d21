' Provides a typed SOAP proxy for the ledger-deposit service, covering three list queries, ledger
' creation, a service test, upload of a transaction detail file, and adding or removing a deposit.
' Every call takes szKey first. Every call except ServiceTest also takes a date as separate
' integers, some with hour and minute as well. Each method puts its arguments, in signature order,
' into an array for the inherited Invoke. Invoke wraps them in an element named after the method
' and returns the deserialized result at index 0. The three list queries return
' cGetLedgerDepositListResult, and the add and remove calls return cLedgerDepositResult.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports SoapApis.LedgerReference

Namespace PosLinkLedgerDepositWebService

    ''' <summary>
    ''' SOAP client of the ledger-deposit web service. Each call posts one document/literal request to Url and returns the reply as the XmlSerializer reads it back.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="PosLinkLedgerDepositServiceSoap", [Namespace]:="http://poslinkledgerdepositservice.example/")>  _
    Partial Public Class PosLinkLedgerDepositService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Adds nothing to the base constructor; connection settings come from the caller.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' XmlSerializer writes each of the three enum arguments by its member name, so renaming an
        ''' enum member changes the value sent to the service.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkledgerdepositservice.example/GetLedgerDepositList", RequestNamespace:="http://poslinkledgerdepositservice.example/", ResponseNamespace:="http://poslinkledgerdepositservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLedgerDepositList(ByVal szKey As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal eLedgerListMode As enumLedgerDepositListMode, ByVal eEnabledOnPos As eNumEnabledOnPosSelection, ByVal eShowComplete As eNumShowCompleteSelection) As cGetLedgerDepositListResult
            Dim results() As Object = Me.Invoke("GetLedgerDepositList", New Object() {szKey, iDay, iMonth, iYear, iHour, iMin, eLedgerListMode, eEnabledOnPos, eShowComplete})
            Return CType(results(0), cGetLedgerDepositListResult)
        End Function

        ''' <summary>
        ''' Same request as GetLedgerDepositList, with lCustomerNo inserted after the minute. The
        ''' value array below puts it at that same position.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkledgerdepositservice.example/GetLedgerDepositListByCustomer", RequestNamespace:="http://poslinkledgerdepositservice.example/", ResponseNamespace:="http://poslinkledgerdepositservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLedgerDepositListByCustomer(ByVal szKey As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal lCustomerNo As Long, ByVal eLedgerListMode As enumLedgerDepositListMode, ByVal eEnabledOnPos As eNumEnabledOnPosSelection, ByVal eShowComplete As eNumShowCompleteSelection) As cGetLedgerDepositListResult
            Dim results() As Object = Me.Invoke("GetLedgerDepositListByCustomer", New Object() {szKey, iDay, iMonth, iYear, iHour, iMin, lCustomerNo, eLedgerListMode, eEnabledOnPos, eShowComplete})
            Return CType(results(0), cGetLedgerDepositListResult)
        End Function

        ''' <summary>
        ''' The description query sends no hour, minute or show-complete choice. Besides the mode
        ''' and the POS filter, it sends only the day and szDescription.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkledgerdepositservice.example/GetLedgerDepositListByDescription", RequestNamespace:="http://poslinkledgerdepositservice.example/", ResponseNamespace:="http://poslinkledgerdepositservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetLedgerDepositListByDescription(ByVal szKey As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal eLedgerListMode As enumLedgerDepositListMode, ByVal eEnabledOnPos As eNumEnabledOnPosSelection, ByVal szDescription As String) As cGetLedgerDepositListResult
            Dim results() As Object = Me.Invoke("GetLedgerDepositListByDescription", New Object() {szKey, iDay, iMonth, iYear, eLedgerListMode, eEnabledOnPos, szDescription})
            Return CType(results(0), cGetLedgerDepositListResult)
        End Function

        ''' <summary>
        ''' The parameters run year, month, day, the reverse of the other calls, and the elements
        ''' are sent in that order. A caller passing the day first would put the day into iYear.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkledgerdepositservice.example/CreateLedgerForCustomer", RequestNamespace:="http://poslinkledgerdepositservice.example/", ResponseNamespace:="http://poslinkledgerdepositservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CreateLedgerForCustomer(ByVal szKey As String, ByVal lCustomerNo As Long, ByVal iYear As Integer, ByVal iMonth As Integer, ByVal iDay As Integer) As cCreateLedgerForCustomerResult
            Dim results() As Object = Me.Invoke("CreateLedgerForCustomer", New Object() {szKey, lCustomerNo, iYear, iMonth, iDay})
            Return CType(results(0), cCreateLedgerForCustomerResult)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkledgerdepositservice.example/ServiceTest", RequestNamespace:="http://poslinkledgerdepositservice.example/", ResponseNamespace:="http://poslinkledgerdepositservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ServiceTest(ByVal szKey As String) As cServiceTestResult
            ' ServiceTest sends only the key; the cashless ServiceTest also sends a user name and
            ' password.
            Dim results() As Object = Me.Invoke("ServiceTest", New Object() {szKey})
            Return CType(results(0), cServiceTestResult)
        End Function

        ''' <summary>
        ''' Has the same argument shape as the cashless AddTransactionDetails, with szKey in the
        ''' token's place, but uses its own operation name and returns cServiceCallResult. The bytes
        ''' go as base64 text, and lDataLength is sent as given.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkledgerdepositservice.example/PosLinkAddTransactionDetails", RequestNamespace:="http://poslinkledgerdepositservice.example/", ResponseNamespace:="http://poslinkledgerdepositservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PosLinkAddTransactionDetails(ByVal szKey As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal sFileName As String, ByVal arrBuff As Byte(), ByVal lDataLength As Long) As cServiceCallResult
            Dim results() As Object = Me.Invoke("PosLinkAddTransactionDetails", New Object() {szKey, iDay, iMonth, iYear, sFileName, arrBuff, lDataLength})
            Return CType(results(0), cServiceCallResult)
        End Function

        ''' <summary>
        ''' objRec, a cLedgerDepositListRec, is sent as a nested element. bFromPos and bRefund go as
        ''' boolean elements, and iMediaNo is an Integer here, where the cashless calls use a Long
        ''' media number.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkledgerdepositservice.example/AddNewLedgerDeposit", RequestNamespace:="http://poslinkledgerdepositservice.example/", ResponseNamespace:="http://poslinkledgerdepositservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AddNewLedgerDeposit(ByVal szKey As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal lClerkID As Long, ByVal szClerkDesc As String, ByVal dValue As Double, ByVal objRec As cLedgerDepositListRec, ByVal eUseType As eLedgerDepositTakeUseType, ByVal iMediaNo As Integer, ByVal bFromPos As Boolean, ByVal bRefund As Boolean, ByVal szCurrency As String) As cLedgerDepositResult
            ' These fifteen values must follow the parameter order. objRec is serialized from its
            ' public members, so a change to that type changes this request.
            Dim results() As Object = Me.Invoke("AddNewLedgerDeposit", New Object() {szKey, iDay, iMonth, iYear, iHour, iMin, lClerkID, szClerkDesc, dValue, objRec, eUseType, iMediaNo, bFromPos, bRefund, szCurrency})
            Return CType(results(0), cLedgerDepositResult)
        End Function

        ''' <summary>
        ''' Removal names the deposit by lDetID and still sends a day, hour, minute and currency. It
        ''' returns the same cLedgerDepositResult type as AddNewLedgerDeposit.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkledgerdepositservice.example/RemoveLedgerDeposit", RequestNamespace:="http://poslinkledgerdepositservice.example/", ResponseNamespace:="http://poslinkledgerdepositservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RemoveLedgerDeposit(ByVal szKey As String, ByVal lDetID As Long, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal szCurrency As String) As cLedgerDepositResult
            Dim results() As Object = Me.Invoke("RemoveLedgerDeposit", New Object() {szKey, lDetID, iDay, iMonth, iYear, iHour, iMin, szCurrency})
            Return CType(results(0), cLedgerDepositResult)
        End Function

    End Class

End Namespace
