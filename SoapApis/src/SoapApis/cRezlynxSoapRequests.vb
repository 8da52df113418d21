Namespace SoapApis

    Public Class cRezlynxSoapRequests
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    End Class

End Namespace
