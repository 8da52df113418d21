Imports System.Web.Services.Protocols
Imports SoapApis.WellanexWebServices

Namespace SoapApis

    ''' <summary>
    ''' Client of the hotel room-charging web service: sign in for a token, verify a room, charge a
    ''' ticket to it.
    ''' </summary>
    <System.Web.Services.WebServiceBinding(Name:="WellanexSoap", [Namespace]:=cWellanexSoapRequests.NS)>
    Public Class cWellanexSoapRequests
        Inherits cSoapApiClient

        Public Const NS As String = "http://wellanex.example/"

        <SoapDocumentMethod(NS & "Authenticate", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function Authenticate(ByVal request As AuthenticateRequest) As AuthenticateResult
            Return CType(Me.Invoke("Authenticate", New Object() {request})(0), AuthenticateResult)
        End Function

        <SoapDocumentMethod(NS & "ChargeRoom", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function ChargeRoom(ByVal authentication As Authentication, ByVal request As ChargeRoomRequest) As ChargeRoomResult
            Return CType(Me.Invoke("ChargeRoom", New Object() {authentication, request})(0), ChargeRoomResult)
        End Function

        <SoapDocumentMethod(NS & "VerifyRoom", RequestNamespace:=NS, ResponseNamespace:=NS)>
        Public Function VerifyRoom(ByVal authentication As Authentication, ByVal request As VerifyRoomRequest) As VerifyRoomResult
            Return CType(Me.Invoke("VerifyRoom", New Object() {authentication, request})(0), VerifyRoomResult)
        End Function

    End Class

End Namespace
