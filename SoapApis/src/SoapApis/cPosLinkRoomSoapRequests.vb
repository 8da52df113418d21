Namespace SoapApis

    Public Class cPosLinkRoomSoapRequests
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    End Class

End Namespace
