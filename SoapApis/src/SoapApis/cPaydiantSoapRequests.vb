Namespace SoapApis

    Public Class cPaydiantSoapRequests
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    End Class

End Namespace
