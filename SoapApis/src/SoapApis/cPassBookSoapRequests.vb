Namespace SoapApis

    Public Class cPassBookSoapRequests
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    End Class

End Namespace
