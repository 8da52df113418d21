Namespace SoapApis

    Public Class cWelcomeSystemsSoapRequests
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    End Class

End Namespace
