''' <summary>
''' Sends voucher check and redemption requests to a PassBook SOAP service for one till.
''' RedeemVoucher first calls SetupService, which creates the SOAP client on first use and keeps it
''' for later calls. On every call it reapplies the URL, timeout, proxy, keep-alive and chunking
''' settings that the constructor placed in base-class state. When setup fails or the call throws,
''' the reply stays Nothing and the reason goes to LastException or HandleException. Dispose
''' releases the cached client.
''' </summary>
Public Class cPassBookVouchers
    Inherits cSoapServiceBase
    Implements IDisposable
    Private m_objService As SoapApis.SoapApis.cPassBookSoapRequests = Nothing
    Private m_objThisEcr As EposDatabase.cECRRec = Nothing

    ''' <summary>
    ''' Builds a result that starts as success and is flipped to False by any failing step.
    ''' m_szError is filled only on failure, so callers test m_bResult first.
    ''' </summary>
    Private Function SetupService() As PosLink.cSetupServiceResult
        Dim objReply As New PosLink.cSetupServiceResult

        objReply.m_bResult = True
        objReply.m_szError = String.Empty

        ClearExceptions()

        If m_objService Is Nothing Then

            Try
                m_objService = New SoapApis.SoapApis.cPassBookSoapRequests
            Catch ex As Exception
                'Fatal - could not create Ecr object
                LastException = ex.Message
                objReply.m_bResult = False
            End Try

        End If

        ' Runs only when a client exists. If construction just failed, the result is already False
        ' and LastException holds the reason.
        If m_objService Is Nothing = False Then

            'SUCCEED NO WEB SERVICE
            If URL.Length > 5 Then

                'COMPLETE AND SET WEB SERVICE
                Try
                    m_objService.Url = URL
                Catch ex As Exception
                    LastException = ex.Message
                    objReply.m_bResult = False
                End Try

                If objReply.m_bResult Then
                    ' WebServiceTimeout is in seconds and the client timeout is in milliseconds,
                    ' so a setting of 30 becomes 30000.
                    m_objService.Timeout = WebServiceTimeout * 1000
                    m_objService.Proxy = m_objProxy
                    m_objService.KeepAliveService = KeepAliveService
                    m_objService.SendChunked = SendChunked
                End If
            Else
                'FAIL NO WEB SERVICE
                LastException = "Invalid WebService URL Setup"
                objReply.m_bResult = False
            End If
        End If

        'If we get past this stage the webservice is setup and ready to go 
        If objReply.m_bResult = False Then objReply.m_szError = EposDatabase.cUsrTxt.Txt("Web Service Error") & vbNewLine & LastException

        ' Any failure has by now set m_szError to the translated "Web Service Error" text, a line
        ' break, then LastException. An example is the invalid URL message when URL has five
        ' characters or fewer.
        Return objReply
    End Function

    ''' <summary>
    ''' Returns the service's voucher result, or Nothing when setup fails or the call throws.
    ''' Voucher takes the amount before the redemption flag, the reverse of this method's parameter
    ''' order.
    ''' </summary>
    Public Function RedeemVoucher(ByVal szVoucherCode As String, ByVal bDoRedemption As Boolean, ByVal dAmount As Double, ByVal szLocationCode As String, ByVal iTillNo As Integer, ByVal lClerkID As Long) As SoapApis.PassBookReference.cVoucherResult
        Dim objReply As SoapApis.PassBookReference.cVoucherResult = Nothing
        Dim objResult As cSetupServiceResult = SetupService()

        'REDEEM VOUCHER
        If objResult.m_bResult Then
            Try
                objReply = m_objService.Voucher(szVoucherCode, dAmount, bDoRedemption, szLocationCode, iTillNo, lClerkID)
            Catch ex As Exception
                HandleException(ex, 5940)
            End Try
        Else
            ' Copies the setup error text, with its user-facing prefix, into LastException for the
            ' caller.
            LastException = objResult.m_szError
        End If

        If objReply Is Nothing = False Then 'SO IF SOMETHING STRANGE HAPPENS LIKE NO ROUTE TO HOST THEN THE POS WILL CARRY ON
            ' A reply is kept even when its error text is missing. Nothing is replaced by an empty
            ' string so callers can read it without a null check.
            If objReply.m_szErrorText Is Nothing Then objReply.m_szErrorText = String.Empty
        End If

        Return objReply
    End Function

    Private Sub CloseService()
        If m_objService Is Nothing = False Then
            m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub

#Region "IDisposable Support"
    Private m_bdisposedValue As Boolean = False        ' To detect redundant calls

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.m_bdisposedValue Then
            ' Runs only on the first Dispose; later calls just set the flag again.
            CloseService()
        End If
        Me.m_bdisposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Public Sub New(ByVal objThisEcr As EposDatabase.cECRRec, ByVal szAppPath As String, ByVal szURL As String, ByVal iTimeOut As Integer, ByVal objProxy As SoapApis.SoapApis.cProxy.cGetProxyResult)
        m_objThisEcr = objThisEcr
        m_eLogId = EposDatabase.cLog.eLogType.PassBook
        AppPath = szAppPath
        URL = szURL
        WebServiceTimeout = iTimeOut
        m_objProxy = objProxy
        If objProxy Is Nothing = False Then
            ' Keep-alive is the inverse of the disable flag. Whenever a proxy result is supplied,
            ' its settings override the global options.
            KeepAliveService = Not objProxy.m_bDisableKeepAliveOnWebServices
            SendChunked = objProxy.m_bSendDataInChunksOnWebServices
        Else
            KeepAliveService = Not EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.DisableKeepAliveForWebService)
            SendChunked = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.SendWebServeceDataInChunks)
        End If
    End Sub
End Class
