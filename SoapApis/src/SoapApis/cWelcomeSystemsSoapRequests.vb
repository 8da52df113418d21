Imports System.Web.Services.Protocols
Imports SoapApis.WelcomeSystemsReference

Namespace SoapApis

    ''' <summary>
    ''' Client of the hotel system's web service (OTA/HTNG messages): ping, charge postings, its
    ''' menu items and tenders, a posted transaction, and the reservations for a room.
    ''' </summary>
    <System.Web.Services.WebServiceBinding(Name:="WelcomeSystemsSoap", [Namespace]:=cWelcomeSystemsSoapRequests.NS)>
    Public Class cWelcomeSystemsSoapRequests
        Inherits cSoapApiClient

        Public Const NS As String = "http://welcomesystems.example/"

        <SoapDocumentMethod(NS & "CheckReadiness", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function CheckReadiness(ByVal request As OTA_PingRQ) As OTA_PingRS
            Return CType(Me.Invoke("CheckReadiness", New Object() {request})(0), OTA_PingRS)
        End Function

        <SoapDocumentMethod(NS & "PostCharge", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function PostCharge(ByVal request As HTNG_ChargePostingRQ) As HTNG_ChargePostingRS
            Return CType(Me.Invoke("PostCharge", New Object() {request})(0), HTNG_ChargePostingRS)
        End Function

        <SoapDocumentMethod(NS & "GetConfigInfo", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function GetConfigInfo(ByVal request As GetConfigInfoRequest) As GetConfigInfoResponse
            Return CType(Me.Invoke("GetConfigInfo", New Object() {request})(0), GetConfigInfoResponse)
        End Function

        <SoapDocumentMethod(NS & "GetTransaction", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function GetTransaction(ByVal request As GetTransactionRequest) As GetTransactionResponse
            Return CType(Me.Invoke("GetTransaction", New Object() {request})(0), GetTransactionResponse)
        End Function

        <SoapDocumentMethod(NS & "RetrieveReservations", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function RetrieveReservations(ByVal request As OTA_ReadRQ) As OTA_ResRetrieveRS
            Return CType(Me.Invoke("RetrieveReservations", New Object() {request})(0), OTA_ResRetrieveRS)
        End Function

    End Class

End Namespace
