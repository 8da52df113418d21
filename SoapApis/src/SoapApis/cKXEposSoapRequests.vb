Namespace SoapApis

    Public Class cKXEposSoapRequests
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    End Class

End Namespace
