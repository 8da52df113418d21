Namespace SoapApis

    Public Class cPosLinkCashLessSoapRequests
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    End Class

End Namespace
