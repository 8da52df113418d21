' Connects a till to a web-ordering SOAP service. It fetches and polls orders, and marks them as
' polled, printed or changed in status. It also records payments against orders and pushes PLU
' stock levels and keyboard key assignments. Every call opens with the same three values, a token,
' a location and a terminal number, which the service receives on each request because the client
' keeps no state of its own. Dates go out as separate day, month and year integers rather than as
' a Date, so nothing validates them before sending. Each reply is cast from the first element of
' Invoke's result array to that call's result class.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports SoapApis.WebOrdersReference

Namespace WebOrdersAPI

    ''' <summary>
    ''' SOAP client of the web-orders web service. Each call posts one document/literal request to Url and returns the reply as the XmlSerializer reads it back.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="WebOrdersAPISoap", [Namespace]:="http://webordersapi.example/")>  _
    Partial Public Class WebOrdersAPI
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Sets no Url; callers assign it before the first call.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' ServiceTest, SetPollMode and AddPayment name the location parameter szLocation, while
        ''' the others use sLocation. Wrapped literal style sends each argument under its parameter
        ''' name, so unifying the names would change the elements the service receives.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webordersapi.example/ServiceTest", RequestNamespace:="http://webordersapi.example/", ResponseNamespace:="http://webordersapi.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ServiceTest(ByVal szToken As String, ByVal szLocation As String, ByVal iTerminalNo As Integer) As cServiceTestResult
            Dim results() As Object = Me.Invoke("ServiceTest", New Object() {szToken, szLocation, iTerminalNo})
            Return CType(results(0), cServiceTestResult)
        End Function

        ''' <summary>
        ''' dPayTotal is a Double written with round-trip precision, so a sum computed as 0.1 + 0.2
        ''' goes out as 0.30000000000000004; any rounding happens before the call, not here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webordersapi.example/UpdateAtStoreStatus", RequestNamespace:="http://webordersapi.example/", ResponseNamespace:="http://webordersapi.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateAtStoreStatus(ByVal szToken As String, ByVal sLocation As String, ByVal iTerminalNo As Integer, ByVal lOrderNo As Long, ByVal arrItems As cWebTransItem(), ByVal eStatus As eAtStoreStatus, ByVal dPayTotal As Double) As cUpdateAtStoreStatusResult
            ' arrItems is serialized as one child element per cWebTransItem, and eStatus as its
            ' XML enum text rather than a number.
            Dim results() As Object = Me.Invoke("UpdateAtStoreStatus", New Object() {szToken, sLocation, iTerminalNo, lOrderNo, arrItems, eStatus, dPayTotal})
            Return CType(results(0), cUpdateAtStoreStatusResult)
        End Function

        ''' <summary>
        ''' Updates one PLU given as a Long; UpdateMultiPluStockLevel covers several at once through
        ''' the szPLUS string and adds bFromEOD.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webordersapi.example/UpdatePluStockLevel", RequestNamespace:="http://webordersapi.example/", ResponseNamespace:="http://webordersapi.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdatePluStockLevel(ByVal szToken As String, ByVal sLocation As String, ByVal iTerminalNo As Integer, ByVal lPluNo As Long, ByVal eNumInuse As eInuse) As cUpdateTotalsResult
            Dim results() As Object = Me.Invoke("UpdatePluStockLevel", New Object() {szToken, sLocation, iTerminalNo, lPluNo, eNumInuse})
            Return CType(results(0), cUpdateTotalsResult)
        End Function

        ''' <summary>
        ''' The moment of the change goes as six separate integers, so a time of 14:05:09 is sent as
        ''' iHour 14, iMin 5 and iSec 9, with no check that they form a valid date and time.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webordersapi.example/UpdateWebOrdersStatus", RequestNamespace:="http://webordersapi.example/", ResponseNamespace:="http://webordersapi.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateWebOrdersStatus(ByVal szToken As String, ByVal sLocation As String, ByVal iTerminalNo As Integer, ByVal lOrderNo As Long, ByVal eNewOrderStatus As eOrderStatus, ByVal iday As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal iSec As Integer, ByVal bOffline As Boolean) As cUpdateTotalsResult
            ' bOffline comes last, after the time parts, matching its place in the signature.
            Dim results() As Object = Me.Invoke("UpdateWebOrdersStatus", New Object() {szToken, sLocation, iTerminalNo, lOrderNo, eNewOrderStatus, iday, iMonth, iYear, iHour, iMin, iSec, bOffline})
            Return CType(results(0), cUpdateTotalsResult)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webordersapi.example/UpdateMultiPluStockLevel", RequestNamespace:="http://webordersapi.example/", ResponseNamespace:="http://webordersapi.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateMultiPluStockLevel(ByVal szToken As String, ByVal sLocation As String, ByVal iTerminalNo As Integer, ByVal szPLUS As String, ByVal eNumInuse As eInuse, ByVal bFromEOD As Boolean) As cUpdateTotalsResult
            ' szPLUS is passed through unchanged, and bFromEOD goes last.
            Dim results() As Object = Me.Invoke("UpdateMultiPluStockLevel", New Object() {szToken, sLocation, iTerminalNo, szPLUS, eNumInuse, bFromEOD})
            Return CType(results(0), cUpdateTotalsResult)
        End Function

        ''' <summary>
        ''' Places a PLU by lKeyboardNo, iPageNo, iRow and iCol together with szKeyText, and sends
        ''' lOldPLU last, after the day, month and year.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webordersapi.example/UpdatePluKeyboardAllocation", RequestNamespace:="http://webordersapi.example/", ResponseNamespace:="http://webordersapi.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdatePluKeyboardAllocation(ByVal szToken As String, ByVal sLocation As String, ByVal iTerminalNo As Integer, ByVal lKeyboardNo As Long, ByVal iPageNo As Integer, ByVal iRow As Integer, ByVal iCol As Integer, ByVal szKeyText As String, ByVal lPluNo As Long, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal lOldPLU As Long) As cUpdateTotalsResult
            Dim results() As Object = Me.Invoke("UpdatePluKeyboardAllocation", New Object() {szToken, sLocation, iTerminalNo, lKeyboardNo, iPageNo, iRow, iCol, szKeyText, lPluNo, iDay, iMonth, iYear, lOldPLU})
            Return CType(results(0), cUpdateTotalsResult)
        End Function

        ''' <summary>
        ''' Only the printed status changes; ePrintOrderStatus is a separate enum from the
        ''' eOrderStatus used by UpdateWebOrdersStatus.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webordersapi.example/UpdateReceiptPrintedStatus", RequestNamespace:="http://webordersapi.example/", ResponseNamespace:="http://webordersapi.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateReceiptPrintedStatus(ByVal szToken As String, ByVal sLocation As String, ByVal iTerminalNo As Integer, ByVal lOrderNo As Long, ByVal eNewPrintedStatus As ePrintOrderStatus) As cUpdateTotalsResult
            Dim results() As Object = Me.Invoke("UpdateReceiptPrintedStatus", New Object() {szToken, sLocation, iTerminalNo, lOrderNo, eNewPrintedStatus})
            Return CType(results(0), cUpdateTotalsResult)
        End Function

        ''' <summary>
        ''' Shares its first nine parameters, in the same order, with PollWebOrders. It then adds
        ''' lOrderNo and bIgnoreOrderStatus, where the poll call sends iWaitSeconds, szLastPosError
        ''' and szPosGUID.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webordersapi.example/GetWebOrders", RequestNamespace:="http://webordersapi.example/", ResponseNamespace:="http://webordersapi.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetWebOrders(ByVal szToken As String, ByVal sLocation As String, ByVal iTerminalNo As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iDaysSpan As Integer, ByVal eNumOrderType As eOrderType, ByVal eNumOrderStatus As eOrderStatus, ByVal lOrderNo As Long, ByVal bIgnoreOrderStatus As Boolean) As cGetWebOrdersResult
            Dim results() As Object = Me.Invoke("GetWebOrders", New Object() {szToken, sLocation, iTerminalNo, iDay, iMonth, iYear, iDaysSpan, eNumOrderType, eNumOrderStatus, lOrderNo, bIgnoreOrderStatus})
            ' A SOAP fault surfaces as a SoapException from Invoke, so this cast runs only on a
            ' normal reply.
            Return CType(results(0), cGetWebOrdersResult)
        End Function

        ''' <summary>
        ''' bStart is the only value besides the three shared identifiers.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webordersapi.example/SetPollMode", RequestNamespace:="http://webordersapi.example/", ResponseNamespace:="http://webordersapi.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetPollMode(ByVal szToken As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal bStart As Boolean) As cPollResult
            Dim results() As Object = Me.Invoke("SetPollMode", New Object() {szToken, szLocation, iTerminalNo, bStart})
            Return CType(results(0), cPollResult)
        End Function

        ''' <summary>
        ''' Has the same method name as the card-payment client's AddPayment, but a different
        ''' namespace and SOAPAction. dValue is a Double, so the round-trip note for dPayTotal
        ''' applies here too.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webordersapi.example/AddPayment", RequestNamespace:="http://webordersapi.example/", ResponseNamespace:="http://webordersapi.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AddPayment(ByVal szToken As String, ByVal szLocation As String, ByVal iTerminalNo As Integer, ByVal lCustomerNo As Long, ByVal lOrderNo As Long, ByVal lMediaNo As Long, ByVal dValue As Double) As cAddPaymentResult
            Dim results() As Object = Me.Invoke("AddPayment", New Object() {szToken, szLocation, iTerminalNo, lCustomerNo, lOrderNo, lMediaNo, dValue})
            Return CType(results(0), cAddPaymentResult)
        End Function

        ''' <summary>
        ''' Invoke is synchronous, so the calling thread waits for the whole reply, bounded by the
        ''' client's Timeout property, which defaults to 100 seconds; a longer wait ends in a
        ''' WebException.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webordersapi.example/PollWebOrders", RequestNamespace:="http://webordersapi.example/", ResponseNamespace:="http://webordersapi.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PollWebOrders(ByVal szToken As String, ByVal sLocation As String, ByVal iTerminalNo As Integer, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iDaysSpan As Integer, ByVal eNumOrderType As eOrderType, ByVal eNumOrderStatus As eOrderStatus, ByVal iWaitSeconds As Integer, ByVal szLastPosError As String, ByVal szPosGUID As String) As cPollWebOrdersResult
            Dim results() As Object = Me.Invoke("PollWebOrders", New Object() {szToken, sLocation, iTerminalNo, iDay, iMonth, iYear, iDaysSpan, eNumOrderType, eNumOrderStatus, iWaitSeconds, szLastPosError, szPosGUID})
            Return CType(results(0), cPollWebOrdersResult)
        End Function

        ''' <summary>
        ''' szIDNos is a single string, sent exactly as the caller built it.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://webordersapi.example/SetOrdersPolled", RequestNamespace:="http://webordersapi.example/", ResponseNamespace:="http://webordersapi.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetOrdersPolled(ByVal szToken As String, ByVal sLocation As String, ByVal iTerminalNo As Integer, ByVal szIDNos As String) As cSetOrdersPolledResult
            Dim results() As Object = Me.Invoke("SetOrdersPolled", New Object() {szToken, sLocation, iTerminalNo, szIDNos})
            Return CType(results(0), cSetOrdersPolledResult)
        End Function

    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://webordersapi.example/")>  _
    Partial Public Class cPollResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://webordersapi.example/")>  _
    Partial Public Class cSetOrdersPolledResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://webordersapi.example/")>  _
    Partial Public Class cWebTransItem
    End Class

End Namespace
