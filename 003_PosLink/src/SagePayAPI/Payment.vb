' Sends card-payment requests to a SOAP service: it adds, splits, updates and deletes payments,
' and asks the status of one payment or of many over a time window. Every call repeats the three
' pr credentials as its first arguments, since no session is kept between calls. All values travel
' as strings, amounts and dates included, so the caller owns their format; transactionValue, for
' instance, is sent exactly as given. Adding a payment identifies it by posReference, while the
' split, update, delete and single-status calls take a paymentReference instead.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace SagePayAPI

    ''' <summary>
    ''' SOAP client of the card-payment web service. Each call posts one document/literal request to Url and returns the reply as the XmlSerializer reads it back.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="PaymentSoap", [Namespace]:="http://sagepayapi.example/")>  _
    Partial Public Class Payment
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Sets no Url; callers assign it before any call.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Has the same fourteen parameters, in the same order, as UpdatePayment. Only the method
        ''' name and SOAPAction differ, so the service tells the two apart by operation alone.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://sagepayapi.example/SplitPayment", RequestNamespace:="http://sagepayapi.example/", ResponseNamespace:="http://sagepayapi.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SplitPayment(ByVal prMerchantId As String, ByVal prClientId As String, ByVal prPassword As String, ByVal transactionDate As String, ByVal transactionTime As String, ByVal tenderType As String, ByVal transactionType As String, ByVal currencyCode As String, ByVal transactionValue As String, ByVal operatorId As String, ByVal departmentId As String, ByVal deviceId As String, ByVal receiptData As String, ByVal paymentReference As String) As PaymentResponse
            ' Invoke matches values to parameters by position, so this array must follow the
            ' signature; here paymentReference comes last, after receiptData.
            Dim results() As Object = Me.Invoke("SplitPayment", New Object() {prMerchantId, prClientId, prPassword, transactionDate, transactionTime, tenderType, transactionType, currencyCode, transactionValue, operatorId, departmentId, deviceId, receiptData, paymentReference})
            Return CType(results(0), PaymentResponse)
        End Function

        ''' <summary>
        ''' Identifies the payment by posReference, placed right after transactionValue. It takes no
        ''' paymentReference, unlike the split, update, delete and status calls.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://sagepayapi.example/AddPayment", RequestNamespace:="http://sagepayapi.example/", ResponseNamespace:="http://sagepayapi.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AddPayment(ByVal prMerchantId As String, ByVal prClientId As String, ByVal prPassword As String, ByVal transactionDate As String, ByVal transactionTime As String, ByVal tenderType As String, ByVal transactionType As String, ByVal currencyCode As String, ByVal transactionValue As String, ByVal posReference As String, ByVal operatorId As String, ByVal departmentId As String, ByVal deviceId As String, ByVal receiptData As String) As PaymentResponse
            Dim results() As Object = Me.Invoke("AddPayment", New Object() {prMerchantId, prClientId, prPassword, transactionDate, transactionTime, tenderType, transactionType, currencyCode, transactionValue, posReference, operatorId, departmentId, deviceId, receiptData})
            ' A SOAP fault surfaces as a SoapException from Invoke, so this cast runs only on a
            ' normal reply; a missing result casts to Nothing.
            Return CType(results(0), PaymentResponse)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://sagepayapi.example/UpdatePayment", RequestNamespace:="http://sagepayapi.example/", ResponseNamespace:="http://sagepayapi.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdatePayment(ByVal prMerchantId As String, ByVal prClientId As String, ByVal prPassword As String, ByVal transactionDate As String, ByVal transactionTime As String, ByVal tenderType As String, ByVal transactionType As String, ByVal currencyCode As String, ByVal transactionValue As String, ByVal operatorId As String, ByVal departmentId As String, ByVal deviceId As String, ByVal receiptData As String, ByVal paymentReference As String) As PaymentResponse
            ' Same array as SplitPayment's, sent under the UpdatePayment operation.
            Dim results() As Object = Me.Invoke("UpdatePayment", New Object() {prMerchantId, prClientId, prPassword, transactionDate, transactionTime, tenderType, transactionType, currencyCode, transactionValue, operatorId, departmentId, deviceId, receiptData, paymentReference})
            Return CType(results(0), PaymentResponse)
        End Function

        ''' <summary>
        ''' startTime, endTime and both bitmap strings are sent exactly as given; nothing here
        ''' checks their format or that startTime precedes endTime.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://sagepayapi.example/BulkCloudPaymentsStatus", RequestNamespace:="http://sagepayapi.example/", ResponseNamespace:="http://sagepayapi.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function BulkCloudPaymentsStatus(ByVal prMerchantId As String, ByVal prClientId As String, ByVal prPassword As String, ByVal ownerClientId As String, ByVal startTime As String, ByVal endTime As String, ByVal paymentStatusBitmap As String, ByVal reportFieldsBitmap As String) As BulkCloudPaymentsResponse
            ' ownerClientId sits after the three credentials and is sent apart from prClientId.
            Dim results() As Object = Me.Invoke("BulkCloudPaymentsStatus", New Object() {prMerchantId, prClientId, prPassword, ownerClientId, startTime, endTime, paymentStatusBitmap, reportFieldsBitmap})
            Return CType(results(0), BulkCloudPaymentsResponse)
        End Function

        ''' <summary>
        ''' The one call taking only the credentials and a paymentReference, and the one returning
        ''' CheckPaymentStatusResponse instead of PaymentResponse.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://sagepayapi.example/PaymentStatus", RequestNamespace:="http://sagepayapi.example/", ResponseNamespace:="http://sagepayapi.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PaymentStatus(ByVal prMerchantId As String, ByVal prClientId As String, ByVal prPassword As String, ByVal paymentReference As String) As CheckPaymentStatusResponse
            Dim results() As Object = Me.Invoke("PaymentStatus", New Object() {prMerchantId, prClientId, prPassword, paymentReference})
            Return CType(results(0), CheckPaymentStatusResponse)
        End Function

        ''' <summary>
        ''' Sends the credentials, date, time and paymentReference, but no value, tender or currency
        ''' fields.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://sagepayapi.example/DeletePayment", RequestNamespace:="http://sagepayapi.example/", ResponseNamespace:="http://sagepayapi.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DeletePayment(ByVal prMerchantId As String, ByVal prClientId As String, ByVal prPassword As String, ByVal transactionDate As String, ByVal transactionTime As String, ByVal paymentReference As String) As PaymentResponse
            Dim results() As Object = Me.Invoke("DeletePayment", New Object() {prMerchantId, prClientId, prPassword, transactionDate, transactionTime, paymentReference})
            Return CType(results(0), PaymentResponse)
        End Function

    End Class


    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://sagepayapi.example/")>  _
    Partial Public Class BulkCloudPaymentsResponse
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://sagepayapi.example/")>  _
    Partial Public Class CheckPaymentStatusResponse
    End Class

    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://sagepayapi.example/")>  _
    Partial Public Class PaymentResponse
    End Class

End Namespace
