Namespace SoapApis

    Public Class cWellanexSoapRequests
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    End Class

End Namespace
