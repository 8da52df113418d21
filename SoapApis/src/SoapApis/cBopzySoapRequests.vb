' Wraps each loyalty-host operation as a document-style SOAP call. Every method passes its
' arguments, in parameter order, to the inherited Invoke under the operation's name, then casts
' the returned object array back to typed values. Methods with a ByRef hostResponse send its
' current value and then overwrite it from results(1), so the caller's variable is replaced, not
' merged. BeginTransaction, EndTransaction and ReverseTransaction take no host response, and their
' amount and id parameters travel with Specified flags.
Imports System.Web.Services.Protocols
Imports SoapApis.BopzyWebService2

Namespace SoapApis

    ''' <summary>
    ''' Client of the loyalty-tag host's web service. Every call carries the signed terminal
    ''' identity; most take the customer's identity and hand back the host's response (its
    ''' reference number) through hostResponse alongside the result.
    ''' </summary>
    <System.Web.Services.WebServiceBinding(Name:="BopzySoap", [Namespace]:=cBopzySoapRequests.NS)>
    Public Class cBopzySoapRequests
        Inherits cSoapApiClient

        ''' <summary>
        ''' Used for the binding, for each SOAPAction (NS &amp; the operation name, such as NS &amp;
        ''' "Balance") and for the request and response elements; changing it changes every message.
        ''' </summary>
        Public Const NS As String = "http://bopzy.example/"

        <SoapDocumentMethod(NS & "AvailableServices", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function AvailableServices(ByVal terminal As SignedTerminalIdentity, ByRef hostResponse As BopzyHostResponse) As AvailableServicesResponse
            ' The argument order here is the order sent; the returned array holds the return value
            ' at 0 and the ByRef value at 1.
            Dim results() As Object = Me.Invoke("AvailableServices", New Object() {terminal, hostResponse})
            ' Assigned before the return value is cast, so if the cast of results(0) throws,
            ' hostResponse has already been replaced; if Invoke itself throws, the caller's value
            ' is left untouched.
            hostResponse = CType(results(1), BopzyHostResponse)
            Return CType(results(0), AvailableServicesResponse)
        End Function

        <SoapDocumentMethod(NS & "Balance", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function Balance(ByVal terminal As SignedTerminalIdentity, ByVal identity As Identity, ByRef hostResponse As BopzyHostResponse) As Balance
            Dim results() As Object = Me.Invoke("Balance", New Object() {terminal, identity, hostResponse})
            hostResponse = CType(results(1), BopzyHostResponse)
            Return CType(results(0), Balance)
        End Function

        <SoapDocumentMethod(NS & "BeginTransaction", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function BeginTransaction(ByVal terminal As SignedTerminalIdentity, ByVal identity As Identity, ByVal basket As Basket) As BopzyHostResult
            ' With no ByRef argument, only element 0 of the returned array is read.
            Return CType(Me.Invoke("BeginTransaction", New Object() {terminal, identity, basket})(0), BopzyHostResult)
        End Function

        <SoapDocumentMethod(NS & "EndTransaction", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Sub EndTransaction(ByVal terminal As SignedTerminalIdentity, ByVal totalAmount As Long, ByVal totalAmountSpecified As Boolean, ByVal discountAmount As Long, ByVal discountAmountSpecified As Boolean)
            ' Returns nothing, so any failure reaches the caller only as an exception from Invoke.
            ' Each amount is paired with its Specified flag, and both are passed through as given,
            ' so they must be set together: 0 with True sends an explicit zero, while a False flag
            ' marks the value as absent.
            Me.Invoke("EndTransaction", New Object() {terminal, totalAmount, totalAmountSpecified, discountAmount, discountAmountSpecified})
        End Sub

        <SoapDocumentMethod(NS & "ReverseTransaction", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function ReverseTransaction(ByVal terminal As SignedTerminalIdentity, ByVal transactionId As Long, ByVal transactionIdSpecified As Boolean) As BopzyHostResponse()
            ' Returns an array of host responses rather than a single one; if element 0 is
            ' Nothing, the cast yields Nothing, so check the result before indexing it.
            Return CType(Me.Invoke("ReverseTransaction", New Object() {terminal, transactionId, transactionIdSpecified})(0), BopzyHostResponse())
        End Function

        <SoapDocumentMethod(NS & "EMoneyDeposit", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function EMoneyDeposit(ByVal terminal As SignedTerminalIdentity, ByVal identity As Identity, ByVal amount As EMoney, ByRef hostResponse As BopzyHostResponse) As EMoney
            Dim results() As Object = Me.Invoke("EMoneyDeposit", New Object() {terminal, identity, amount, hostResponse})
            hostResponse = CType(results(1), BopzyHostResponse)
            Return CType(results(0), EMoney)
        End Function

        <SoapDocumentMethod(NS & "EMoneyRedeem", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function EMoneyRedeem(ByVal terminal As SignedTerminalIdentity, ByVal identity As Identity, ByVal amount As EMoney, ByRef hostResponse As BopzyHostResponse) As BopzyHostResult
            ' Redeem and its refund send the same argument list and differ only in the operation
            ' name passed to Invoke, which is what selects the host action.
            Dim results() As Object = Me.Invoke("EMoneyRedeem", New Object() {terminal, identity, amount, hostResponse})
            hostResponse = CType(results(1), BopzyHostResponse)
            Return CType(results(0), BopzyHostResult)
        End Function

        <SoapDocumentMethod(NS & "EMoneyRedeemRefund", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function EMoneyRedeemRefund(ByVal terminal As SignedTerminalIdentity, ByVal identity As Identity, ByVal amount As EMoney, ByRef hostResponse As BopzyHostResponse) As BopzyHostResult
            Dim results() As Object = Me.Invoke("EMoneyRedeemRefund", New Object() {terminal, identity, amount, hostResponse})
            hostResponse = CType(results(1), BopzyHostResponse)
            Return CType(results(0), BopzyHostResult)
        End Function

        <SoapDocumentMethod(NS & "EarnReward", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function EarnReward(ByVal terminal As SignedTerminalIdentity, ByVal identity As Identity, ByVal basket As Basket, ByRef hostResponse As BopzyHostResponse) As BopzyHostResult
            ' Earning takes the whole basket, while EarnRewardRefund takes a Points value instead.
            Dim results() As Object = Me.Invoke("EarnReward", New Object() {terminal, identity, basket, hostResponse})
            hostResponse = CType(results(1), BopzyHostResponse)
            Return CType(results(0), BopzyHostResult)
        End Function

        <SoapDocumentMethod(NS & "EarnRewardRefund", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function EarnRewardRefund(ByVal terminal As SignedTerminalIdentity, ByVal identity As Identity, ByVal points As Points, ByRef hostResponse As BopzyHostResponse) As BopzyHostResult
            Dim results() As Object = Me.Invoke("EarnRewardRefund", New Object() {terminal, identity, points, hostResponse})
            hostResponse = CType(results(1), BopzyHostResponse)
            Return CType(results(0), BopzyHostResult)
        End Function

        <SoapDocumentMethod(NS & "RedeemPoints", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function RedeemPoints(ByVal terminal As SignedTerminalIdentity, ByVal identity As Identity, ByVal amount As EMoney, ByVal points As Points, ByRef hostResponse As BopzyHostResponse) As BopzyHostResult
            ' Sends the EMoney amount and then the Points, in that order; swapping the two
            ' arguments changes the message the host receives.
            Dim results() As Object = Me.Invoke("RedeemPoints", New Object() {terminal, identity, amount, points, hostResponse})
            hostResponse = CType(results(1), BopzyHostResponse)
            Return CType(results(0), BopzyHostResult)
        End Function

        <SoapDocumentMethod(NS & "RedeemPointsRefund", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function RedeemPointsRefund(ByVal terminal As SignedTerminalIdentity, ByVal identity As Identity, ByVal points As Points, ByRef hostResponse As BopzyHostResponse) As BopzyHostResult
            Dim results() As Object = Me.Invoke("RedeemPointsRefund", New Object() {terminal, identity, points, hostResponse})
            hostResponse = CType(results(1), BopzyHostResponse)
            Return CType(results(0), BopzyHostResult)
        End Function

        <SoapDocumentMethod(NS & "RedeemReward", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function RedeemReward(ByVal terminal As SignedTerminalIdentity, ByVal identity As Identity, ByVal basket As Basket, ByVal points As Points, ByRef hostResponse As BopzyHostResponse) As BopzyHostResult
            ' Sends the basket and then the points, with the same results layout as the other
            ' calls that take a host response.
            Dim results() As Object = Me.Invoke("RedeemReward", New Object() {terminal, identity, basket, points, hostResponse})
            hostResponse = CType(results(1), BopzyHostResponse)
            Return CType(results(0), BopzyHostResult)
        End Function

    End Class

End Namespace
