' Client for one SOAP voucher service with seven operations, plus local reply types and a
' conversion that turns this namespace's service-test reply into the SoapApis voucher type. Each
' method passes its operation name and its arguments, in declared order, to the inherited Invoke.
' Invoke builds a wrapped document/literal request from the method's SoapDocumentMethod attribute,
' posts it to Url and deserializes the reply, and element 0 of the returned array is cast to the
' result type. Types declared in this namespace take precedence over those imported from
' SoapApis.PosLinkVouchersReference. ServiceTest and PollReceiptVouchers therefore return the
' local classes, and the widening operator bridges the test reply to the imported type.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization
Imports SoapApis.PosLinkVouchersReference

Namespace PosLinkVoucherWebService

    ''' <summary>
    ''' SOAP client of the voucher web service. Each call posts one document/literal request to Url and returns the reply as the XmlSerializer reads it back.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="PosLinkVoucherWebServiceSoap", [Namespace]:="http://poslinkvoucherservice.example/")>  _
    Partial Public Class PosLinkVoucherWebService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Sets no Url; assign the voucher service address before the first call.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Returns the local cServiceTestResult. Assigning it to a
        ''' SoapApis.PosLinkVouchersReference.cServiceTestResult variable runs the widening operator
        ''' below without an explicit cast.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkvoucherservice.example/ServiceTest", RequestNamespace:="http://poslinkvoucherservice.example/", ResponseNamespace:="http://poslinkvoucherservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ServiceTest(ByVal szKey As String) As cServiceTestResult
            Dim results() As Object = Me.Invoke("ServiceTest", New Object() {szKey})
            Return CType(results(0), cServiceTestResult)
        End Function

        ''' <summary>
        ''' Only szKey is sent; the request itself carries no date value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkvoucherservice.example/SetLastUpdateDate", RequestNamespace:="http://poslinkvoucherservice.example/", ResponseNamespace:="http://poslinkvoucherservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SetLastUpdateDate(ByVal szKey As String) As cSetUpdateDateResult
            Dim results() As Object = Me.Invoke("SetLastUpdateDate", New Object() {szKey})
            Return CType(results(0), cSetUpdateDateResult)
        End Function

        ''' <summary>
        ''' bGetALL goes out as xs:boolean, written "true" or "false", and the reply lands in the
        ''' local cPollReceiptVouchersResult.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkvoucherservice.example/PollReceiptVouchers", RequestNamespace:="http://poslinkvoucherservice.example/", ResponseNamespace:="http://poslinkvoucherservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PollReceiptVouchers(ByVal szKey As String, ByVal bGetALL As Boolean) As cPollReceiptVouchersResult
            Dim results() As Object = Me.Invoke("PollReceiptVouchers", New Object() {szKey, bGetALL})
            Return CType(results(0), cPollReceiptVouchersResult)
        End Function

        ''' <summary>
        ''' The reply is read into cOnUseVoucherResult, the same type OnUseVoucher returns, so
        ''' callers can handle a reversal reply the same way as a use reply. szRef is sent as given.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkvoucherservice.example/OnReverseVoucher", RequestNamespace:="http://poslinkvoucherservice.example/", ResponseNamespace:="http://poslinkvoucherservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function OnReverseVoucher(ByVal szKey As String, ByVal szRef As String) As cOnUseVoucherResult
            Dim results() As Object = Me.Invoke("OnReverseVoucher", New Object() {szKey, szRef})
            Return CType(results(0), cOnUseVoucherResult)
        End Function

        ''' <summary>
        ''' Several vouchers go out in the single string szVoucherNos, with their print counts in
        ''' szPrintCounts. This method neither splits nor compares the two strings and sends both
        ''' unchanged.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkvoucherservice.example/OnIssueMultiVoucher", RequestNamespace:="http://poslinkvoucherservice.example/", ResponseNamespace:="http://poslinkvoucherservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function OnIssueMultiVoucher(ByVal szKey As String, ByVal szVoucherNos As String, ByVal lCustomerNo As Long, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal szPrintCounts As String) As cOnIssueMultiVoucherResult
            Dim results() As Object = Me.Invoke("OnIssueMultiVoucher", New Object() {szKey, szVoucherNos, lCustomerNo, iDay, iMonth, iYear, iHour, iMin, szPrintCounts})
            Return CType(results(0), cOnIssueMultiVoucherResult)
        End Function

        ''' <summary>
        ''' bUse and bFromBackupFile are separate xs:boolean elements. The voucher is identified
        ''' here by the string szVoucherCode, while OnIssueVoucher numbers vouchers with a Long.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkvoucherservice.example/OnUseVoucher", RequestNamespace:="http://poslinkvoucherservice.example/", ResponseNamespace:="http://poslinkvoucherservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function OnUseVoucher(ByVal szKey As String, ByVal szVoucherCode As String, ByVal lCustomerNo As Long, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal bUse As Boolean, ByVal bFromBackupFile As Boolean) As cOnUseVoucherResult
            Dim results() As Object = Me.Invoke("OnUseVoucher", New Object() {szKey, szVoucherCode, lCustomerNo, iDay, iMonth, iYear, iHour, iMin, bUse, bFromBackupFile})
            Return CType(results(0), cOnUseVoucherResult)
        End Function

        ''' <summary>
        ''' Single-voucher counterpart of OnIssueMultiVoucher: lVoucherNo goes out as xs:long and
        ''' iPrintCount as xs:int, in place of the two strings of the multi call.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://poslinkvoucherservice.example/OnIssueVoucher", RequestNamespace:="http://poslinkvoucherservice.example/", ResponseNamespace:="http://poslinkvoucherservice.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function OnIssueVoucher(ByVal szKey As String, ByVal lVoucherNo As Long, ByVal lCustomerNo As Long, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal iHour As Integer, ByVal iMin As Integer, ByVal iPrintCount As Integer) As cOnIssueVoucherResult
            Dim results() As Object = Me.Invoke("OnIssueVoucher", New Object() {szKey, lVoucherNo, lCustomerNo, iDay, iMonth, iYear, iHour, iMin, iPrintCount})
            Return CType(results(0), cOnIssueVoucherResult)
        End Function

    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://poslinkvoucherservice.example/")>  _
    Partial Public Class cPollReceiptVouchersResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://poslinkvoucherservice.example/")>  _
    Partial Public Class cListVouchersResult
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://poslinkvoucherservice.example/")>  _
    Partial Public Class cGetSurveysResult
    End Class

    ''' <summary>
    ''' cPosLinkVoucherRequests.TestWebService hands the reply on as the SoapApis voucher result; the
    ''' conversion copies every element of the reply across, the two error codes by value.
    ''' </summary>
    Partial Public Class cServiceTestResult
        ''' <summary>
        ''' Being Widening, the conversion runs implicitly, even from calling code compiled with
        ''' Option Strict On. It builds a new object on every call, so later changes to the result
        ''' do not reach objResult.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal objResult As cServiceTestResult) As SoapApis.PosLinkVouchersReference.cServiceTestResult
            ' A Nothing reply converts to Nothing instead of raising NullReferenceException on the
            ' first field read.
            If objResult Is Nothing Then Return Nothing
            Dim objRet As New SoapApis.PosLinkVouchersReference.cServiceTestResult
            objRet.m_szVersion = objResult.m_szVersion
            ' CType between enum types converts by underlying number, not by name. A value of 1
            ' becomes whichever member of the SoapApis eNumErrorStatus has the value 1, so the
            ' numbering on both sides must stay aligned.
            objRet.m_eCompanyError = CType(objResult.m_eCompanyError, SoapApis.PosLinkVouchersReference.eNumErrorStatus)
            objRet.m_szCompanyError = objResult.m_szCompanyError
            ' The location error code goes through the same numeric mapping as the company error
            ' code.
            objRet.m_eLocationError = CType(objResult.m_eLocationError, SoapApis.PosLinkVouchersReference.eNumErrorStatus)
            objRet.m_szLocationError = objResult.m_szLocationError
            ' The strings and the Boolean are assigned directly, with no conversion.
            objRet.m_bWebServiceCredentialsValid = objResult.m_bWebServiceCredentialsValid
            Return objRet
        End Operator
    End Class

    ''' <summary>
    ''' Members take values in declaration order, so NoError is 0 and WebServiceCallFailed is 1. The
    ''' numbers matter to numeric enum conversions such as those in the operator above, while the
    ''' XmlSerializer writes the names.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://poslinkvoucherservice.example/")>  _
    Public Enum eNumErrorStatus
        NoError
        WebServiceCallFailed
    End Enum

End Namespace
