Imports System.Web.Services.Protocols

Namespace SoapApis

    ''' <summary>
    ''' Client of the card-payment web service: a credit transaction goes as one XML request
    ''' string with the merchant password, and its XML answer comes back as a string.
    ''' </summary>
    <System.Web.Services.WebServiceBinding(Name:="MercuryPaymentsSoap", [Namespace]:=cMercuryPaymentsSoapRequests.NS)>
    Public Class cMercuryPaymentsSoapRequests
        Inherits cSoapApiClient

        Public Const NS As String = "http://mercurypayments.example/"

        <SoapDocumentMethod(NS & "CreditTransaction", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function CreditTransaction(ByVal tran As String, ByVal pw As String) As String
            Return CType(Me.Invoke("CreditTransaction", New Object() {tran, pw})(0), String)
        End Function

    End Class

End Namespace
