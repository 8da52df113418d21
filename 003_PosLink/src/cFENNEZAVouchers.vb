' Wraps one voucher-redemption SOAP call. The constructor only stores the endpoint URL, timeout,
' terminal record and connection options in base-class state, so nothing touches the network until
' a request is made. RedeemVoucher calls SetupService first, which creates the SOAP proxy on first
' use and configures it. It then sends the request. A setup failure leaves a message in
' LastException, and a failed call goes to HandleException; either way the method returns Nothing.
' Dispose releases the proxy.
Option Strict On
Imports System
Imports System.Runtime.InteropServices.Marshal
Imports EposDatabase
Imports SoapApis.SoapApis
Imports SoapApis

Public Class cFENNEZAVouchers
    Inherits cSoapServiceBase
    Implements IDisposable

#Region "Private Variables"

    ''' <summary>
    ''' Created on the first SetupService call and reused by later requests until CloseService
    ''' disposes it and clears it.
    ''' </summary>
    Private m_objService As cFENNEZAVouchersSoapRequests = Nothing
    Private m_objThisEcr As cECRRec = Nothing

#End Region

#Region "Property Getters and Setters"

#End Region

#Region "Methods and functions"

    Private Function SetupService() As cSetupServiceResult

        Dim objResult As New cSetupServiceResult()
        objResult.m_bResult = True
        objResult.m_szError = String.Empty

        ClearExceptions()

        If m_objService Is Nothing Then
            Try
                m_objService = New cFENNEZAVouchersSoapRequests()
            Catch ex As Exception
                LastException = ex.Message
                objResult.m_bResult = False
            End Try
        End If

        ' This is tested again because creating the proxy above may have failed and left it
        ' Nothing.
        If m_objService IsNot Nothing Then

            ' A URL of five characters or fewer counts as not configured, so an empty URL fails
            ' setup with the message below.
            If URL.Length > 5 Then

                Try
                    m_objService.Url = URL
                Catch ex As Exception
                    LastException = ex.Message
                    objResult.m_bResult = False
                End Try

                If objResult.m_bResult Then
                    If WebServiceTimeout > 0 Then
                        ' The timeout setting is in seconds and the proxy needs milliseconds, so
                        ' 30 becomes 30000; zero or a negative value leaves the proxy's own
                        ' default.
                        m_objService.Timeout = 1000 * WebServiceTimeout
                    End If
                    ' The proxy is applied only when the lookup reports success; otherwise the
                    ' request uses the default connection.
                    Dim objResult2 As cProxy.cGetProxyResult = cProxy.GetProxy(m_objThisEcr)
                    If objResult2.m_bOK Then
                        m_objService.Proxy = objResult2.m_objProxy
                    End If

                    'These should not be done in the constructor
                    m_objService.KeepAliveService = KeepAliveService
                    m_objService.SendChunked = SendChunked

                End If
            Else
                LastException = "Invalid WebService URL Setup"
                objResult.m_bResult = False
            End If
        End If

        If objResult.m_bResult = False Then
            ' Callers get a translated heading followed by the last recorded exception message.
            objResult.m_szError = cUsrTxt.Txt("Web Service Error") & vbNewLine & LastException
        End If
        Return objResult
    End Function

#Region "Request Methods"

    Public Function RedeemVoucher(ByVal szVoucherCode As String, ByVal bDoRedemption As Boolean) As fennezaVouchers.SOAPServiceResponse

        Dim objResult As fennezaVouchers.SOAPServiceResponse = Nothing
        Dim objSetupResult As cSetupServiceResult = SetupService()
        Dim iDoRedeem As Integer = 0

        ' The service takes the redemption switch as an integer, 1 when bDoRedemption is True and
        ' 0 otherwise.
        If bDoRedemption Then
            iDoRedeem = 1
        End If
        If objSetupResult.m_bResult = True Then
            Try
                ' Callers must check for Nothing, which is returned both when setup fails and when
                ' this call throws.
                objResult = m_objService.RedeemVoucher("YOUR_API_KEY", szVoucherCode, iDoRedeem)
            Catch ex As Exception
                HandleException(ex, 6148)
            End Try
        End If
        Return objResult
    End Function


#End Region

#End Region

#Region "IDisposable Support"
    Private m_bdisposedValue As Boolean = False

    ' IDisposable
    Private Sub CloseService()
        If (m_objService IsNot Nothing) Then
            m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The flag makes repeated Dispose calls close the service only once.
        If Not Me.m_bdisposedValue Then
            Me.CloseService()
        End If
        Me.m_bdisposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


    Public Sub New(ByVal objThisEcr As cECRRec, ByVal szAppPath As String, ByVal szURL As String, iTimeOut As Integer)

        URL = szURL

        m_eLogId = cLog.eLogType.fennezaVouchers
        WebServiceTimeout = iTimeOut
        m_objThisEcr = objThisEcr
        AppPath = szAppPath
        KeepAliveService = Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.DoNotKeepAliveWebServices)
        SendChunked = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.SendAsChunkedEncoding)
    End Sub

End Class
