Namespace SoapApis

    Public Class cMercuryPaymentsSoapRequests
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    End Class

End Namespace
