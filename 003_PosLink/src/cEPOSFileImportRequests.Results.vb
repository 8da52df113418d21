Partial Public Class cEPOSFileImportRequests

    ''' <summary>
    ''' A file fetched from the service (application, support, image, update or clerk message file).
    ''' Data holds the bytes, zipped when Compressed is set; Length is the size the service reports
    ''' and CheckSum its checksum of the file. FileHashMatch means the caller's copy already matches,
    ''' FileNotFound that the service has no such file.
    ''' </summary>
    Public Class GetFileResult
        Inherits Result

        Public Property Data As Byte()
        Public Property Length As Long
        Public Property CheckSum As String
        Public Property Compressed As Boolean
        Public Property FileHashMatch As Boolean
        Public Property FileNotFound As Boolean
    End Class

    ''' <summary>
    ''' The reply to a file, image or template sent to the service, or to a removal.
    ''' </summary>
    Public Class SendFileResult
        Inherits Result
    End Class

    ''' <summary>
    ''' The reply to one block of program data imported by the service; ErrorCount above 0 means the
    ''' block failed.
    ''' </summary>
    Public Class ImportFileResult
        Public Property ErrorMessage As String
        Public Property ErrorCount As Long
    End Class

    ''' <summary>
    ''' One theme template: its GUID and its lines.
    ''' </summary>
    Public Class WebTemplate
        Public Property m_szGUID As String
        Public Property m_szTemplateLine As String()
    End Class

    ''' <summary>
    ''' The theme templates held for a company or location.
    ''' </summary>
    Public Class GetTemplatesResult
        Public Property m_arrTemplates As WebTemplate()
    End Class

    ''' <summary>
    ''' One back-office user that clerk messages can be sent to.
    ''' </summary>
    Public Class UserItem
        Public Property UserID As String
        Public Property Name As String
    End Class

    Public Class UsersResult
        Public Property Users As List(Of UserItem)
    End Class

    ''' <summary>
    ''' A text message to send through the service.
    ''' </summary>
    Public Class SmsMessageRequest
        Public Property companyCode As String
        Public Property location As String
        Public Property terminalNo As Integer
        Public Property toNumber As String
        Public Property message As String
        Public Property sender As String
        Public Property testmessage As Boolean
    End Class

    ''' <summary>
    ''' Asks for the delivery status of a message sent earlier.
    ''' </summary>
    Public Class SmsStatusRequest
        Public Property CompanyCode As String
        Public Property Location As String
        Public Property TerminalNo As Integer
        Public Property MessageId As String
    End Class

    ''' <summary>
    ''' The reply to a message sent or a status asked for: the message's ID and its status.
    ''' </summary>
    Public Class SmsResult
        Inherits Result

        Public Property messageId As String
        Public Property status As String
    End Class

    ''' <summary>
    ''' The reply to a refund of an order placed through the API.
    ''' </summary>
    Public Class DoAPIOrderRefundResult
        Inherits Result
    End Class

    ''' <summary>
    ''' The reply to a licence check. Beside the licence file and status it says whether the till
    ''' is disabled and where its web services are.
    ''' </summary>
    Public Class CheckLicenceResult
        Inherits GetLicenceFileResult

        Public Property Disabled As Boolean
        Public Property WebServiceURL As String
    End Class

End Class
