Namespace SoapApis

    Public Class cPosLinkPlayLinkSoapRequests
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    End Class

End Namespace
