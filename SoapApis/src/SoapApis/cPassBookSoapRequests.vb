Imports System.Web.Services.Protocols
Imports SoapApis.PassBookReference

Namespace SoapApis

    ''' <summary>
    ''' Client of the mobile-pass voucher web service: checks a voucher and, when asked, redeems it.
    ''' </summary>
    <System.Web.Services.WebServiceBinding(Name:="PassBookSoap", [Namespace]:=cPassBookSoapRequests.NS)>
    Public Class cPassBookSoapRequests
        Inherits cSoapApiClient

        Public Const NS As String = "http://passbook.example/"

        <SoapDocumentMethod(NS & "Voucher", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function Voucher(ByVal szVoucherCode As String, ByVal dAmount As Double, ByVal bDoRedemption As Boolean, ByVal szLocationCode As String, ByVal iTillNo As Integer, ByVal lClerkID As Long) As cVoucherResult
            Return CType(Me.Invoke("Voucher", New Object() {szVoucherCode, dAmount, bDoRedemption, szLocationCode, iTillNo, lClerkID})(0), cVoucherResult)
        End Function

    End Class

End Namespace
