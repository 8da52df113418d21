Namespace SoapApis

    Public Class cPosLinkConnectSoapRequests
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    End Class

End Namespace
