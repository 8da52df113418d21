Namespace SoapApis

    Public Class cBopzySoapRequests
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    End Class

End Namespace
