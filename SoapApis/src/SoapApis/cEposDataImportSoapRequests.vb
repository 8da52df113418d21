Namespace SoapApis

    Public Class cEposDataImportSoapRequests
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
    End Class

End Namespace
