Namespace SoapApis

    Public Class cPosLinkVoucherSoapRequests
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    End Class

End Namespace
