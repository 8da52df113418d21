' Wraps a GuestPay web service for the point of sale: it lists the devices set up for a location,
' posts payments and refunds, asks for the largest amount that may be refunded, and polls a
' transaction until it reports success or failure. The constructor stores the base URL, API key,
' location and timeout and configures one shared cWebRequest. Each call then builds its headers
' with MakeRequestHeaders and its address with MakeURL, with the location as a path segment.
' Failures come back as a result object with an error flag and text instead of as exceptions, and
' GetError turns a failed response body into that text. Polling progress is reported through
' OnStatus, and OnTransactionComplete fires once when polling stops.
Imports EposDatabase
Imports EposDatabase.cLog
Imports EposDatabase.cUtilities
Imports EposWebComms.cWebRequest

Public Class cGuestPayRequests : Implements IDisposable

    ''' <summary>
    ''' Used only in the constructor, where its EcrNo becomes the Terminal value on the web request
    ''' object.
    ''' </summary>
    Private m_objThisEcr As cECRRec
    Private m_szAppPath As String
    Private m_szBaseURL As String
    ''' <summary>
    ''' Seconds, handed to cWebRequest.TimeOutSeconds, so it bounds each single request and not a
    ''' whole polling run.
    ''' </summary>
    Private m_iTimeout As Integer
    ''' <summary>
    ''' Sent as a request header on every call by MakeRequestHeaders.
    ''' </summary>
    Private m_szAPIKey As String
    ''' <summary>
    ''' Trimmed in the constructor and inserted as a path segment in every endpoint, for example
    ''' "Payments/" followed by the location.
    ''' </summary>
    Private m_szLocation As String
    Private m_szCompanyCode As String
    ''' <summary>
    ''' Loop flag for GetTransactionDetails: set True on entry and cleared when a terminal status or
    ''' any error is seen.
    ''' </summary>
    Private m_bPolling As Boolean
    Private m_objWebRequests As EposWebComms.cWebRequest = Nothing
    ''' <summary>
    ''' Every log line written by this class goes under this log type.
    ''' </summary>
    Private m_eLogType As cLog.eLogType = eLogType.GuestPay
    Private m_objGetTransactionDetailsRet As GetTransactionDetailsResult = New GetTransactionDetailsResult

    ''' <summary>
    ''' Payload of OnStatus. GetTransactionDetails sends the title "GuestPay" with the server's
    ''' Status and Stage while polling, and the title "GuestPay Error" with the error text and an
    ''' empty stage when it fails.
    ''' </summary>
    Public Class StatusEventArgs
        Inherits EventArgs

        Private m_szText As String = ""
        Private m_szTitle As String = ""
        Private m_szStage As String = ""

        Public ReadOnly Property Stage() As String
            Get
                Return m_szStage
            End Get
        End Property

        Public ReadOnly Property Title() As String
            Get
                Return m_szTitle
            End Get
        End Property

        Public ReadOnly Property Message() As String
            Get
                Return m_szText
            End Get
        End Property

        Public Sub New(ByVal szTitle As String, ByVal szText As String, szStage As String)
            m_szTitle = szTitle
            m_szText = szText
            m_szStage = szStage
        End Sub

    End Class

#Region "Get Applicable Devices"
    Public Class GuestPayDevice
        Public Property Name() As String
        Public Property SerialNumber() As String
    End Class

    ''' <summary>
    ''' On success m_arrGuestPayDevices holds the parsed list; when m_bError is True it is usually
    ''' left as Nothing and m_szError holds the reason.
    ''' </summary>
    Public Class GetApplicableDevicesResult
        Public m_bError As Boolean = False
        Public m_szError As String = String.Empty
        Public m_arrGuestPayDevices As List(Of GuestPayDevice) = Nothing
    End Class
#End Region

#Region "Process Payment"
    ''' <summary>
    ''' Parsed body of a payment or refund POST. A value in either ErrorCode or ErrorDescription
    ''' marks the call as failed even when the HTTP request itself succeeded.
    ''' </summary>
    Public Class GuestPayPaymentResult
        Public Property ErrorCode() As String
        Public Property ErrorDescription() As String
        Public Property TransactionId() As String
    End Class

    Public Class ProcessPaymentResult
        Public m_bError As Boolean = False
        Public m_szError As String = String.Empty
        Public m_objGuestPayPaymentResult As GuestPayPaymentResult = Nothing
    End Class
#End Region

#Region "Get Transaction Details"
    ''' <summary>
    ''' Filled by the JSON deserializer from the transaction response. The public fields and the
    ''' properties hold the same values, so either can be read.
    ''' </summary>
    Public Class GuestPayTransactionDetails
        Public _SiteId As String
        Public _TransactionId As String
        Public _Type As String
        Public _Status As String
        Public _TopUpToken As String
        Public _Amount As Double
        Public _FinalAmount As Double
        Public _ResultCode As String
        Public _ErrorCode As String
        Public _ActionTimestamp As String
        ''' <summary>
        ''' Unlike ActionTimestamp, this is parsed into a DateTime, so a value the deserializer
        ''' cannot read as a date makes the whole response fail to parse.
        ''' </summary>
        Public _CreatedTimestamp As DateTime
        Public _Stage As String
        Public _CardType As String
        Public _AuthCode As String

        Public Property SiteId() As String
            Get
                Return _SiteId
            End Get
            Set(value As String)
                _SiteId = value
            End Set
        End Property

        Public Property TransactionId() As String
            Get
                Return _TransactionId
            End Get
            Set(value As String)
                _TransactionId = value
            End Set
        End Property

        Public Property Type() As String
            Get
                Return _Type
            End Get
            Set(value As String)
                _Type = value
            End Set
        End Property

        Public Property Status() As String
            Get
                Return _Status
            End Get
            Set(value As String)
                _Status = value
            End Set
        End Property

        Public Property TopUpToken() As String
            Get
                Return _TopUpToken
            End Get
            Set(value As String)
                _TopUpToken = value
            End Set
        End Property

        Public Property Amount() As Double
            Get
                Return _Amount
            End Get
            Set(value As Double)
                _Amount = value
            End Set
        End Property

        Public Property FinalAmount() As Double
            Get
                Return _FinalAmount
            End Get
            Set(value As Double)
                _FinalAmount = value
            End Set
        End Property

        Public Property ResultCode() As String
            Get
                Return _ResultCode
            End Get
            Set(value As String)
                _ResultCode = value
            End Set
        End Property

        Public Property ErrorCode() As String
            Get
                Return _ErrorCode
            End Get
            Set(value As String)
                _ErrorCode = value
            End Set
        End Property

        Public Property ActionTimestamp() As String
            Get
                Return _ActionTimestamp
            End Get
            Set(value As String)
                _ActionTimestamp = value
            End Set
        End Property

        Public Property CreatedTimestamp() As DateTime
            Get
                Return _CreatedTimestamp
            End Get
            Set(value As DateTime)
                _CreatedTimestamp = value
            End Set
        End Property

        Public Property Stage() As String
            Get
                Return _Stage
            End Get
            Set(value As String)
                _Stage = value
            End Set
        End Property

        Public Property CardType() As String
            Get
                Return _CardType
            End Get
            Set(value As String)
                _CardType = value
            End Set
        End Property

        Public Property AuthCode() As String
            Get
                Return _AuthCode
            End Get
            Set(value As String)
                _AuthCode = value
            End Set
        End Property
    End Class

    Public Class GetTransactionDetailsResult
        Public m_bError As Boolean = False
        Public m_szError As String = String.Empty
        ''' <summary>
        ''' Set when the transaction Type is "refund" in any letter case.
        ''' </summary>
        Public m_bIsRefund As Boolean = False
        Public m_objGuestPayTransactionDetails As GuestPayTransactionDetails = Nothing
    End Class
#End Region

#Region "Get Max Refund Amount"
    Public Class GuestPayMaxRefundAmount
        Public Property TransactionId() As String
        Public Property Type() As String
        Public Property Amount() As Double
        Public Property SiteId() As String
    End Class

    Public Class GetMaxRefundAmountResult
        Public m_bError As Boolean = False
        Public m_szError As String = String.Empty
        Public m_objGuestPayMaxRefundAmount As GuestPayMaxRefundAmount = Nothing
    End Class
#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' Raised once at the end of GetTransactionDetails with the same object it returns, whether
    ''' polling ended in success, failure or error.
    ''' </summary>
    Event OnTransactionComplete(ByVal sender As Object, ByRef e As GetTransactionDetailsResult)
    Event OnStatus(ByVal sender As Object, ByRef e As StatusEventArgs)
#End Region

    Protected disposedValue As Boolean = False        ' To detect redundant calls

    ''' <summary>
    ''' Only the disposed flag is set; nothing held by the class, including m_objWebRequests, is
    ''' released here.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then

            End If
        End If
        Me.disposedValue = True
    End Sub

    '' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Reads the error body as JSON and takes the first non-empty value of "errorDescription", then
    ''' "message", then "title", and falls back to the raw error text. For example, a body whose
    ''' only field is "message" with the value "Unauthorized" gives "Unauthorized".
    ''' </summary>
    Private Function GetError(objWebRet As cWebRequestResult) As String
        Dim objErrorJson As cSimpleJSONRead = New cSimpleJSONRead(objWebRet.m_szError)
        Dim szError As String = objErrorJson.GetString("errorDescription")

        If szError.Length = 0 Then
            szError = objErrorJson.GetString("message")
        End If

        If szError.Length = 0 Then
            szError = objErrorJson.GetString("title")
        End If

        If szError.Length = 0 Then
            szError = objWebRet.m_szError
        End If

        Return szError
    End Function

    ''' <summary>
    ''' One GET to Config/{location}/devices. A transport error or a body that will not parse as a
    ''' device list sets m_bError; the error text comes from GetError or from the parse exception.
    ''' </summary>
    Public Function GetApplicableDevices() As GetApplicableDevicesResult
        cLog.Log(m_szAppPath, m_eLogType, "GuestPay GetApplicableDevices Start")

        Dim objHeadersInfo As EposWebComms.cWebRequest.cHeaderInfo = MakeRequestHeaders()
        Dim objWebRet As EposWebComms.cWebRequest.cWebRequestResult
        Dim objRet As GetApplicableDevicesResult = New GetApplicableDevicesResult

        objWebRet = m_objWebRequests.DoGETRequest(MakeURL("Config/" + m_szLocation + "/devices"), objHeadersInfo, "application/json;charset=UTF-8", "application/json;charset=UTF-8")

        If objWebRet.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            cLog.Log(m_szAppPath, m_eLogType, "Response Error: " & objWebRet.m_szError & " Status: " & objWebRet.m_iStatusCode)
            objRet.m_bError = True
            objRet.m_szError = GetError(objWebRet)
        Else
            cLog.Log(m_szAppPath, m_eLogType, "In GetApplicableDevices Got: " & objWebRet.m_szData)
            Try
                ' The response must be a JSON array of objects with Name and SerialNumber;
                ' anything else throws and is caught below.
                objRet.m_arrGuestPayDevices = cSimpleJSONRead.DeserializeJsonObject(Of List(Of GuestPayDevice))(objWebRet.m_szData)
            Catch ex As Exception
                cLog.Log(m_szAppPath, m_eLogType, "DeserializeJsonObject Error: " & ex.Message, SeverityLevel.eError)
                objRet.m_bError = True
                objRet.m_szError = ex.Message
            End Try
        End If

        cLog.Log(m_szAppPath, m_eLogType, "GuestPay GetApplicableDevices End")

        Return objRet
    End Function

    ''' <summary>
    ''' Builds the payment body by hand with three fields in the order terminalSerialNumber, amount,
    ''' currencyCode. The fourth AddJSONField argument is True for every field but the last.
    ''' </summary>
    Private Function FormatPaymentJson(ByVal szTID As String, ByVal dAmount As Double, ByVal szCurrency As String) As String
        Dim szCmd As String = String.Empty

        szCmd = szCmd & "{"

        szCmd = szCmd & cUtilities.AddJSONField("terminalSerialNumber", szTID, True, True)
        ' AddJSONField writes the number in the invariant culture, so 12.5 is written as 12.5
        ' whatever the till's culture. The third argument is False only for this numeric field.
        szCmd = szCmd & cUtilities.AddJSONField("amount", dAmount, False, True)
        szCmd = szCmd & cUtilities.AddJSONField("currencyCode", szCurrency, True, False)

        szCmd = szCmd & "}"

        Return szCmd
    End Function

    ''' <summary>
    ''' POSTs the payment body to Payments/{location}. The result is an error when the base URL is
    ''' empty, when the request fails, when the body will not parse, or when the parsed body carries
    ''' an error code or description. On success the parsed GuestPayPaymentResult, with its
    ''' TransactionId, is returned.
    ''' </summary>
    Public Function SendPayment(ByVal szTID As String, ByVal dAmount As Double, ByVal szCurrency As String) As ProcessPaymentResult
        Dim szJson As String

        cLog.Log(m_szAppPath, m_eLogType, "GuestPay SendPayment Start TID: " & szTID & " Val: " & dAmount & " Currency: " & szCurrency)

        szJson = FormatPaymentJson(szTID, dAmount, szCurrency)
        cLog.Log(m_szAppPath, m_eLogType, "GuestPay SendPayment JSON Payload: " & szJson)

        Dim objHeadersInfo As cHeaderInfo = MakeRequestHeaders()
        Dim objWebRet As cWebRequestResult
        Dim objRet As ProcessPaymentResult = New ProcessPaymentResult

        ' An empty base URL means GuestPay has not been configured, so no request is sent and the
        ' fixed message below is returned.
        If m_szBaseURL.Length > 0 Then
            objWebRet = m_objWebRequests.DoPostRequest(MakeURL("Payments/" + m_szLocation), objHeadersInfo, szJson, "application/json;charset=UTF-8", "application/json;charset=UTF-8")

            If objWebRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError Then
                Try
                    objRet.m_objGuestPayPaymentResult = cSimpleJSONRead.DeserializeJsonObject(Of GuestPayPaymentResult)(objWebRet.m_szData)
                Catch ex As Exception
                    objRet.m_bError = True
                    objRet.m_szError = ex.Message
                End Try
                ' A reply can succeed at HTTP level and still report a failure in its body. Either
                ' ErrorCode or ErrorDescription being present is enough, and the description is
                ' used as the message.
                If objWebRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError OrElse (objRet.m_objGuestPayPaymentResult IsNot Nothing AndAlso ((objRet.m_objGuestPayPaymentResult.ErrorCode IsNot Nothing) OrElse (objRet.m_objGuestPayPaymentResult.ErrorDescription IsNot Nothing))) Then
                    objRet.m_bError = True
                    objRet.m_szError = objRet.m_objGuestPayPaymentResult.ErrorDescription
                End If
            Else
                objRet.m_bError = True
                objRet.m_szError = GetError(objWebRet)
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = "No Configuration In Interfaces GuestPay"
        End If

        If objRet.m_bError Then
            cLog.Log(m_szAppPath, m_eLogType, "GuestPay SendPayment End Error: " & objRet.m_szError)
        Else
            cLog.Log(m_szAppPath, m_eLogType, "GuestPay SendPayment End OK")
        End If

        Return objRet
    End Function

    ''' <summary>
    ''' Blocks the caller and keeps sending GET Transactions/{location}/{id} until the status is
    ''' "success" or "fail", in any letter case, or an error stops the loop. Each pass replaces the
    ''' details with the latest response and raises OnStatus, so handlers see every intermediate
    ''' status.
    ''' </summary>
    Public Function GetTransactionDetails(szTransId As String) As GetTransactionDetailsResult

        Dim objHeadersInfo As EposWebComms.cWebRequest.cHeaderInfo = MakeRequestHeaders()
        Dim objWebRet As EposWebComms.cWebRequest.cWebRequestResult
        Dim objRet As GetTransactionDetailsResult = New GetTransactionDetailsResult

        m_bPolling = True

        cLog.Log(m_szAppPath, m_eLogType, "GuestPay GetTransactionDetails Start")

        ' Requests follow each other straight away, with no wait between them, until m_bPolling is
        ' cleared.
        While m_bPolling
            objWebRet = m_objWebRequests.DoGETRequest(MakeURL("Transactions/" + m_szLocation + "/" + szTransId), objHeadersInfo, "application/json;charset=UTF-8", "application/json;charset=UTF-8")

            If objWebRet.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
                cLog.Log(m_szAppPath, m_eLogType, "Response Error: " & objWebRet.m_szError & " Status: " & objWebRet.m_iStatusCode)
                objRet.m_bError = True
                objRet.m_szError = GetError(objWebRet)

                RaiseEvent OnStatus(Me, New StatusEventArgs("GuestPay Error", objRet.m_szError, ""))
                m_bPolling = False
            Else
                cLog.Log(m_szAppPath, m_eLogType, "In GetTransactionDetails Got: " & objWebRet.m_szData)
                Try
                    objRet.m_objGuestPayTransactionDetails = cSimpleJSONRead.DeserializeJsonObject(Of GuestPayTransactionDetails)(objWebRet.m_szData)
                    ' A body that parses to Nothing, such as the literal null, is treated as a
                    ' failure and stops polling.
                    If objRet.m_objGuestPayTransactionDetails IsNot Nothing Then
                        RaiseEvent OnStatus(Me, New StatusEventArgs("GuestPay", objRet.m_objGuestPayTransactionDetails.Status, objRet.m_objGuestPayTransactionDetails.Stage))
                        ' A response with no Status or Type throws here; the Catch below turns
                        ' that into an error result and ends polling.
                        If objRet.m_objGuestPayTransactionDetails.Status.ToLower() = "success" OrElse objRet.m_objGuestPayTransactionDetails.Status.ToLower() = "fail" Then
                            m_bPolling = False
                        End If
                        If objRet.m_objGuestPayTransactionDetails.Type.ToLower() = "refund" Then
                            objRet.m_bIsRefund = True
                        End If
                    Else
                        objRet.m_bError = True
                        objRet.m_szError = "Failed to get status"

                        RaiseEvent OnStatus(Me, New StatusEventArgs("GuestPay Error", objRet.m_szError, ""))
                        m_bPolling = False
                    End If
                Catch ex As Exception
                    cLog.Log(m_szAppPath, m_eLogType, "DeserializeJsonObject Error: " & ex.Message, SeverityLevel.eError)
                    objRet.m_bError = True
                    objRet.m_szError = ex.Message

                    RaiseEvent OnStatus(Me, New StatusEventArgs("GuestPay Error", objRet.m_szError, ""))
                    m_bPolling = False
                End Try
            End If
        End While

        RaiseEvent OnTransactionComplete(Me, objRet)
        cLog.Log(m_szAppPath, m_eLogType, "GuestPay GetTransactionDetails End")
        Return objRet
    End Function

    ''' <summary>
    ''' One GET to Refunds/{location}/getMaxRefundAmount. When a transaction id is given it is
    ''' appended as given as the transactionId query value; with Nothing or an empty id the query is
    ''' left off.
    ''' </summary>
    Public Function GetMaxRefundAmount(szTransId As String) As GetMaxRefundAmountResult
        Dim objHeadersInfo As EposWebComms.cWebRequest.cHeaderInfo = MakeRequestHeaders()
        Dim objWebRet As EposWebComms.cWebRequest.cWebRequestResult
        Dim objRet As GetMaxRefundAmountResult = New GetMaxRefundAmountResult

        If szTransId IsNot Nothing AndAlso szTransId IsNot String.Empty Then
            objWebRet = m_objWebRequests.DoGETRequest(MakeURL("Refunds/" + m_szLocation + "/getMaxRefundAmount?transactionId=" + szTransId), objHeadersInfo, "application/json;charset=UTF-8", "application/json;charset=UTF-8")
        Else
            objWebRet = m_objWebRequests.DoGETRequest(MakeURL("Refunds/" + m_szLocation + "/getMaxRefundAmount"), objHeadersInfo, "application/json;charset=UTF-8", "application/json;charset=UTF-8")
        End If

        If objWebRet.m_eErrorCode = EposWebComms.cWebRequest.cWebRequestResult.eNumErrorCodes.eError Then
            cLog.Log(m_szAppPath, m_eLogType, "Response Error: " & objWebRet.m_szError & " Status: " & objWebRet.m_iStatusCode)
            objRet.m_bError = True
            objRet.m_szError = GetError(objWebRet)
        Else
            cLog.Log(m_szAppPath, m_eLogType, "In GetMaxRefundAmount Got: " & objWebRet.m_szData)
            Try
                objRet.m_objGuestPayMaxRefundAmount = cSimpleJSONRead.DeserializeJsonObject(Of GuestPayMaxRefundAmount)(objWebRet.m_szData)
            Catch ex As Exception
                cLog.Log(m_szAppPath, m_eLogType, "DeserializeJsonObject Error: " & ex.Message, SeverityLevel.eError)
                objRet.m_bError = True
                objRet.m_szError = ex.Message
            End Try
        End If

        cLog.Log(m_szAppPath, m_eLogType, "GuestPay GetMaxRefundAmount End")
        Return objRet
    End Function

    ''' <summary>
    ''' Same layout as FormatPaymentJson plus transactionId as the last field. Because currencyCode
    ''' is no longer last, its fourth argument is True here.
    ''' </summary>
    Private Function FormatRefundJson(ByVal szTID As String, ByVal dAmount As Double, ByVal szCurrency As String, ByVal szTransId As String) As String
        Dim szCmd As String = String.Empty

        szCmd = szCmd & "{"

        szCmd = szCmd & cUtilities.AddJSONField("terminalSerialNumber", szTID, True, True)
        szCmd = szCmd & cUtilities.AddJSONField("amount", dAmount, False, True)
        szCmd = szCmd & cUtilities.AddJSONField("currencyCode", szCurrency, True, True)
        szCmd = szCmd & cUtilities.AddJSONField("transactionId", szTransId, True, False)

        szCmd = szCmd & "}"

        Return szCmd
    End Function

    ''' <summary>
    ''' Same flow as SendPayment, but the body carries the original transaction id and is POSTed to
    ''' Refunds/{location}. It returns the same ProcessPaymentResult type, so callers check a refund
    ''' the same way as a payment.
    ''' </summary>
    Public Function RefundPayment(ByVal szTID As String, ByVal dAmount As Double, ByVal szCurrency As String, ByVal szTransId As String) As ProcessPaymentResult
        Dim szJson As String

        cLog.Log(m_szAppPath, m_eLogType, "GuestPay RefundPayment Start TID: " & szTID & " Val: " & dAmount & " Currency: " & szCurrency)

        szJson = FormatRefundJson(szTID, dAmount, szCurrency, szTransId)
        cLog.Log(m_szAppPath, m_eLogType, "GuestPay RefundPayment JSON Payload: " & szJson)

        Dim objHeadersInfo As cHeaderInfo = MakeRequestHeaders()
        Dim objWebRet As cWebRequestResult
        Dim objRet As ProcessPaymentResult = New ProcessPaymentResult

        If m_szBaseURL.Length > 0 Then
            objWebRet = m_objWebRequests.DoPostRequest(MakeURL("Refunds/" + m_szLocation), objHeadersInfo, szJson, "application/json;charset=UTF-8", "application/json;charset=UTF-8")

            If objWebRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eNoError Then
                Try
                    objRet.m_objGuestPayPaymentResult = cSimpleJSONRead.DeserializeJsonObject(Of GuestPayPaymentResult)(objWebRet.m_szData)
                Catch ex As Exception
                    objRet.m_bError = True
                    objRet.m_szError = ex.Message
                End Try
                ' As in SendPayment, an error code or description in a successful HTTP reply still
                ' marks the refund as failed.
                If objWebRet.m_eErrorCode = cWebRequestResult.eNumErrorCodes.eError OrElse (objRet.m_objGuestPayPaymentResult IsNot Nothing AndAlso ((objRet.m_objGuestPayPaymentResult.ErrorCode IsNot Nothing) OrElse (objRet.m_objGuestPayPaymentResult.ErrorDescription IsNot Nothing))) Then
                    objRet.m_bError = True
                    objRet.m_szError = objRet.m_objGuestPayPaymentResult.ErrorDescription
                End If
            Else
                objRet.m_bError = True
                objRet.m_szError = GetError(objWebRet)
            End If
        Else
            objRet.m_bError = True
            objRet.m_szError = "No Configuration In Interfaces GuestPay"
        End If

        If objRet.m_bError Then
            cLog.Log(m_szAppPath, m_eLogType, "GuestPay RefundPayment End Error: " & objRet.m_szError)
        Else
            cLog.Log(m_szAppPath, m_eLogType, "GuestPay RefundPayment End OK")
        End If

        Return objRet

    End Function

    ''' <summary>
    ''' A new header set is built on each call and carries the API key plus a no-cache directive.
    ''' </summary>
    Private Function MakeRequestHeaders() As cHeaderInfo
        Dim objMyHeaders As cHeaderInfo = New cHeaderInfo
        objMyHeaders.AddHeader("cache-control", "no-cache")
        objMyHeaders.AddHeader("ocp-apim-subscription-key", m_szAPIKey)
        Return objMyHeaders
    End Function

    ''' <summary>
    ''' Joins the base URL and endpoint with exactly one slash between them and logs the result. For
    ''' example, a base of "x/api" and endpoint "Payments/L1" give "x/api/Payments/L1", and a base
    ''' of "x/api/" gives the same.
    ''' </summary>
    Private Function MakeURL(szEndPoint As String) As String
        Dim szURL As String = m_szBaseURL
        If Not szURL.EndsWith("/") Then
            szURL = szURL & "/"
        End If
        szURL = szURL & szEndPoint
        cLog.Log(m_szAppPath, m_eLogType, "GuestPay URL: " & szURL)
        Return szURL
    End Function

    ''' <summary>
    ''' All settings are fixed here for the object's lifetime; the web request object gets the
    ''' location, the ECR number as terminal, the company code and the timeout. szVersion is passed
    ''' only to the cWebRequest constructor.
    ''' </summary>
    Public Sub New(objThisEcr As cECRRec, szAppPath As String, szURL As String, iTimeout As Integer, szAPIKey As String, szLocation As String, szCompanyCode As String, szVersion As String)
        m_objThisEcr = objThisEcr
        m_szAppPath = szAppPath
        ' Trimming first keeps stray spaces out of every URL built by MakeURL, and lets the empty
        ' check in SendPayment and RefundPayment detect a base URL that was only blank.
        m_szBaseURL = Trim(szURL)
        m_iTimeout = iTimeout
        m_szAPIKey = szAPIKey
        m_szLocation = Trim(szLocation)
        m_szCompanyCode = szCompanyCode
        ' The API key and base URL are passed through cUtilities.FixField after being stored and
        ' before any request is built.
        cUtilities.FixField(m_szAPIKey)
        cUtilities.FixField(m_szBaseURL)
        m_objWebRequests = New EposWebComms.cWebRequest(m_szAppPath, szVersion)
        m_objWebRequests.Location = m_szLocation
        m_objWebRequests.Terminal = m_objThisEcr.EcrNo
        m_objWebRequests.CompanyCode = m_szCompanyCode
        m_objWebRequests.TimeOutSeconds = m_iTimeout
        m_objWebRequests.CompanyCode = m_szCompanyCode
    End Sub

End Class
