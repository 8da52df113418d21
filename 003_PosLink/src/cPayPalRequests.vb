' Calls a PayPal SOAP web service for a till: it lists tabs, checks in pay codes, reads
' transactions, takes payments and issues refunds. Every public method follows the same sequence.
' SetupService builds or reconfigures this instance's SOAP proxy from global options, CheckVars
' validates the company and location codes, and GetPayPalToken logs on when no usable token is
' cached. The service is then called with the token. On success the comms status is marked online.
' On failure the method returns Nothing with LastException set, either from HandleException or
' from an error result. The logon token is Shared across every instance. It is dropped when it
' carries an error, when the location code changes, or when GetTabs gets an "invalid token ip"
' reply.
Imports EposDatabase
Imports EposComms
Imports PosLink.PayPalWebService
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Threading
Imports System.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports Newtonsoft.Json
Imports System.Web.Services.Protocols
Imports System.IO.Compression


''' <summary>
''' One instance owns one SOAP proxy. The proxy is created on first use, reconfigured before every
''' call and released by Dispose. Credentials, exception flags and LastException come from
''' cSoapServiceBase.
''' </summary>
Public Class cPayPalRequests
    Inherits cSoapServiceBase
    Implements System.IDisposable

    ''' <summary>
    ''' Created lazily by SetupService and kept until CloseService, so URL, timeout and proxy
    ''' settings are reapplied to the same object on each call.
    ''' </summary>
    Private m_objService As cPayPalSoapRequests = Nothing
    Private m_objThisEcr As cECRRec = Nothing
    Private m_iMerchantOffset As Integer = 0

    ''' <summary>
    ''' Shared, so one logon result serves every cPayPalRequests in the process until GetPayPalToken
    ''' or GetTabs clears it.
    ''' </summary>
    Public Shared m_objPayPalToken As cLogonResult = Nothing
    ''' <summary>
    ''' Location code the cached token was obtained for. It is compared with LocationCode on each
    ''' logon check.
    ''' </summary>
    Public Shared m_objPayPalTokenLocation As String = String.Empty


    ''' <summary>
    ''' Logs on only when no token is cached. Its own SetupService call also clears the exception
    ''' flags, and any logon failure is left for the caller to read through the token or
    ''' LastException.
    ''' </summary>
    Private Sub GetPayPalToken()

        Dim objRet As cSetupServiceResult = SetupService()

        ' An error result is never reused, so a failed logon is retried on the next call instead
        ' of failing forever.
        If m_objPayPalToken IsNot Nothing AndAlso m_objPayPalToken.m_bError Then
            m_objPayPalToken = Nothing
        End If

        ' Tokens are tied to a location. With a token cached for location "A" and LocationCode now
        ' "B", the token is dropped, "B" is recorded and a fresh logon follows.
        If m_objPayPalTokenLocation <> LocationCode Then
            m_objPayPalToken = Nothing
            m_objPayPalTokenLocation = LocationCode
        End If
        ' If Logon throws, the token stays Nothing and HandleException fills LastException.
        ' Callers then skip the service call.
        If m_objPayPalToken Is Nothing AndAlso CheckVars(CompanyCode, LocationCode) AndAlso objRet.m_bResult Then
            Try
                m_objPayPalToken = m_objService.Logon(CompanyCode, LocationCode, TerminalNo, UserName, Password)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 4944)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns the service's tabs result, or Nothing when setup, codes, logon or the call fail.
    ''' </summary>
    Public Function GetTabs() As cGetTabsResult
        GetTabs = Nothing
        ' SetupService runs first, so the exception state is cleared before CheckVars. CheckVars
        ' only records a missing code when no setup error is pending.
        Dim objRet As cSetupServiceResult = SetupService()

        If CheckVars(CompanyCode, LocationCode) Then
            If objRet.m_bResult Then
                GetPayPalToken()
                ' A Nothing token means Logon threw, and LastException already holds that message.
                If m_objPayPalToken IsNot Nothing Then
                    If Not m_objPayPalToken.m_bError Then
                        Try
                            GetTabs = m_objService.GetTabs(m_objPayPalToken.m_szToken)
                            InternetBackOnLine()
                        Catch ex As Exception
                            HandleException(ex, 5554)
                        End Try
                    Else
                        ' The logon returned an error result, and its message becomes the caller's
                        ' error text.
                        LastException = m_objPayPalToken.m_szError
                    End If
                End If
            Else
                LastException = objRet.m_szError
            End If
        End If

        ' The service rejected the token for this IP. Clearing the Shared token forces a new logon
        ' on the next call from any instance.
        If GetTabs IsNot Nothing AndAlso GetTabs.m_bError Then
            If GetTabs.m_szError IsNot Nothing AndAlso GetTabs.m_szError.ToLower = "invalid token ip" Then
                m_objPayPalToken = Nothing
            End If
        End If
    End Function

    ''' <summary>
    ''' Same setup, token and error sequence as GetTabs, passing the pay code through unchanged.
    ''' </summary>
    Public Function PayCodeCheckin(szPaycode As String) As cPayCodePaymentResult
        PayCodeCheckin = Nothing
        Dim objRet As cSetupServiceResult = SetupService()

        If CheckVars(CompanyCode, LocationCode) Then
            If objRet.m_bResult Then
                GetPayPalToken()
                If m_objPayPalToken IsNot Nothing Then
                    If Not m_objPayPalToken.m_bError Then
                        Try
                            PayCodeCheckin = m_objService.PayCodeCheckIn(m_objPayPalToken.m_szToken, szPaycode)
                            InternetBackOnLine()
                        Catch ex As Exception
                            HandleException(ex, 9675)
                        End Try
                    Else
                        LastException = m_objPayPalToken.m_szError
                    End If
                End If
            Else
                LastException = objRet.m_szError
            End If
        End If
    End Function


    ''' <summary>
    ''' The business date is sent to the service as separate Day, Month and Year integers rather
    ''' than as a Date.
    ''' </summary>
    Public Function GetTransactions(szCustomerID As String, dtBusDate As Date) As cGetTransactionsResult
        GetTransactions = Nothing
        Dim objRet As cSetupServiceResult = SetupService()

        If CheckVars(CompanyCode, LocationCode) Then
            If objRet.m_bResult Then
                GetPayPalToken()
                If m_objPayPalToken IsNot Nothing Then
                    If Not m_objPayPalToken.m_bError Then
                        Try
                            GetTransactions = m_objService.GetTransactions(m_objPayPalToken.m_szToken, szCustomerID, dtBusDate.Day, dtBusDate.Month, dtBusDate.Year)
                            InternetBackOnLine()
                        Catch ex As Exception
                            HandleException(ex, 5554)
                        End Try
                    Else
                        LastException = m_objPayPalToken.m_szError
                    End If
                End If
            Else
                LastException = objRet.m_szError
            End If
        End If
    End Function


    ''' <summary>
    ''' Value and tips stay Doubles and the item array is passed as given. The date is split into
    ''' day, month and year as in GetTransactions.
    ''' </summary>
    Public Function MakePayment(dValue As Double, dTips As Double, szCurrencyCode As String, arrItems() As cTranItems, szTabID As String, szCustomerID As String, szCustomerName As String, dtBusDate As Date) As cMakePaymentResult
        MakePayment = Nothing
        Dim objRet As cSetupServiceResult = SetupService()

        If CheckVars(CompanyCode, LocationCode) Then
            If objRet.m_bResult Then
                GetPayPalToken()
                If m_objPayPalToken IsNot Nothing Then
                    If Not m_objPayPalToken.m_bError Then
                        Try
                            MakePayment = m_objService.MakePayment(m_objPayPalToken.m_szToken, dValue, dTips, szCurrencyCode, arrItems, szTabID, szCustomerID, szCustomerName, dtBusDate.Day, dtBusDate.Month, dtBusDate.Year)
                            InternetBackOnLine()
                        Catch ex As Exception
                            HandleException(ex, 5554)
                        End Try
                    Else
                        LastException = m_objPayPalToken.m_szError
                    End If
                End If
            Else
                LastException = objRet.m_szError
            End If
        End If
    End Function

    ''' <summary>
    ''' The service method takes currency and pay code before the amount, and takes the amount as
    ''' Decimal, hence CDec on dValue.
    ''' </summary>
    Public Function MakePaycodePayment(dValue As Double, szCurrencyCode As String, szPayCode As String, dtBusDate As Date) As cPayCodePaymentResult
        MakePaycodePayment = Nothing
        Dim objRet As cSetupServiceResult = SetupService()

        If CheckVars(CompanyCode, LocationCode) Then
            If objRet.m_bResult Then
                GetPayPalToken()
                If m_objPayPalToken IsNot Nothing Then
                    If Not m_objPayPalToken.m_bError Then
                        Try
                            MakePaycodePayment = m_objService.PayCodePayment(m_objPayPalToken.m_szToken, szCurrencyCode, szPayCode, CDec(dValue), dtBusDate.Day, dtBusDate.Month, dtBusDate.Year)
                            InternetBackOnLine()
                        Catch ex As Exception
                            HandleException(ex, 5554)
                        End Try
                    Else
                        LastException = m_objPayPalToken.m_szError
                    End If
                End If
            Else
                LastException = objRet.m_szError
            End If
        End If
    End Function

    ''' <summary>
    ''' Refund against the transaction szTxnNo, also carrying the invoice ID. It returns the same
    ''' result type as MakePayment.
    ''' </summary>
    Public Function IssueRefund(dValue As Double, szTxnNo As String, szCurrencyCode As String, arrItems() As cTranItems, szTabID As String, szCustomerID As String, szCustomerName As String, dtBusDate As Date, szInvID As String) As cMakePaymentResult
        IssueRefund = Nothing
        Dim objRet As cSetupServiceResult = SetupService()

        If CheckVars(CompanyCode, LocationCode) Then
            If objRet.m_bResult Then
                GetPayPalToken()
                If m_objPayPalToken IsNot Nothing Then
                    If Not m_objPayPalToken.m_bError Then
                        Try
                            IssueRefund = m_objService.IssueRefund(m_objPayPalToken.m_szToken, dValue, szTxnNo, szCurrencyCode, arrItems, szTabID, szCustomerID, szCustomerName, dtBusDate.Day, dtBusDate.Month, dtBusDate.Year, szInvID)
                            InternetBackOnLine()
                        Catch ex As Exception
                            HandleException(ex, 5554)
                        End Try
                    Else
                        LastException = m_objPayPalToken.m_szError
                    End If
                End If
            Else
                LastException = objRet.m_szError
            End If
        End If
    End Function

    ''' <summary>
    ''' Pay-code variant of IssueRefund without items, tab or customer name.
    ''' </summary>
    Public Function PayCodeIssueRefund(dValue As Double, szTxnNo As String, szCurrencyCode As String, szCustomerID As String, dtBusDate As Date, szInvID As String) As cPayCodePaymentResult
        PayCodeIssueRefund = Nothing
        Dim objRet As cSetupServiceResult = SetupService()

        If CheckVars(CompanyCode, LocationCode) Then
            If objRet.m_bResult Then
                GetPayPalToken()
                If m_objPayPalToken IsNot Nothing Then
                    If Not m_objPayPalToken.m_bError Then
                        Try
                            PayCodeIssueRefund = m_objService.IssueRefundPayCode(m_objPayPalToken.m_szToken, dValue, szTxnNo, szCurrencyCode, szCustomerID, dtBusDate.Day, dtBusDate.Month, dtBusDate.Year, szInvID)
                            InternetBackOnLine()
                        Catch ex As Exception
                            HandleException(ex, 9820)
                        End Try
                    Else
                        LastException = m_objPayPalToken.m_szError
                    End If
                End If
            Else
                LastException = objRet.m_szError
            End If
        End If
    End Function
    ''' <summary>
    ''' The result starts as success. Each failing step sets m_bResult False and LastException, and
    ''' the final step turns that into a user-facing message.
    ''' </summary>
    Private Function SetupService() As cSetupServiceResult
        SetupService = New cSetupServiceResult()
        SetupService.m_bResult = True
        SetupService.m_szError = String.Empty

        ' Resets the flags and message from the previous call, so each request reports only its
        ' own errors.
        ClearExceptions()

        If m_objService Is Nothing Then
            Try
                m_objService = New cPayPalSoapRequests()
            Catch ex As Exception
                LastException = ex.Message
                SetupService.m_bResult = False
            End Try
        End If

        If m_objService IsNot Nothing Then
            ' A configured URL of five characters or fewer is treated as not set up.
            If cGlobalOptions.GetOption.PayPalServiceURL.Length > 5 Then
                Try
                    ' Adds a trailing slash only when missing, then the endpoint name. For example
                    ' "srv/api" and "srv/api/" both become "srv/api/PayPalService.asmx".
                    m_objService.Url = If(cGlobalOptions.GetOption.PayPalServiceURL.EndsWith("/"), cGlobalOptions.GetOption.PayPalServiceURL, cGlobalOptions.GetOption.PayPalServiceURL & "/") & "PayPalService.asmx"
                Catch ex As Exception
                    LastException = ex.Message
                    SetupService.m_bResult = False
                End Try
                If SetupService.m_bResult Then
                    m_objService.UserAgent = "PosLink"
                    ' Base64 of "user:password" from MakeAuthHeader. It is empty when either
                    ' credential is empty.
                    m_objService.AuthHeader = MakeAuthHeader()
                End If
                If SetupService.m_bResult Then
                    ' The option is in seconds and the proxy expects milliseconds, so 30 becomes
                    ' 30000.
                    m_objService.Timeout = cGlobalOptions.GetOption.PayPalWebServiceTimeout * 1000
                    ' The proxy is only assigned when GetProxy reports OK. Otherwise the service
                    ' keeps whatever proxy it already had.
                    Dim objProxy As cProxy.cGetProxyResult = cProxy.GetProxy(m_objThisEcr)
                    If objProxy.m_bOK Then
                        m_objService.Proxy = objProxy.m_objProxy
                    End If
                    m_objService.KeepAliveService = Me.KeepAliveService
                    m_objService.SendChunked = Me.SendChunked
                End If
            Else
                LastException = "Invalid WebService URL Setup"
                SetupService.m_bResult = False
            End If
        End If

        ' Prefixes the translated "Web Service Error" heading and a line break to the last
        ' exception text.
        If Not SetupService.m_bResult Then
            SetupService.m_szError = cUsrTxt.Txt("Web Service Error") & vbCrLf & LastException
        End If
    End Function

    ''' <summary>
    ''' This class's own version also marks the loyalty comms status as OK, which the base version
    ''' does not.
    ''' </summary>
    Private Sub InternetBackOnLine()
        If gblOptions.objInternetCommsStatus IsNot Nothing Then
            If Not gblOptions.objInternetCommsStatus.CommsOK Then
                gblOptions.objInternetCommsStatus.CommsOK = True
            End If
        End If
        If gblOptions.objLoyaltyCommsStatus IsNot Nothing Then
            If Not gblOptions.objLoyaltyCommsStatus.CommsOK Then
                gblOptions.objLoyaltyCommsStatus.CommsOK = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Disposes the proxy and clears the field, so a later SetupService would create a new one.
    ''' </summary>
    Private Sub CloseService()
        If m_objService IsNot Nothing Then
            m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The flag makes repeated Dispose calls no-ops after the first one closes the service.
        If Not Me.disposedValue Then
            CloseService()
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


    ''' <summary>
    ''' Copies credentials into the base properties and reads keep-alive and chunking from global
    ''' flags. The terminal number comes from the ECR record when one is given and stays 0
    ''' otherwise.
    ''' </summary>
    Public Sub New(objThisEcr As cECRRec, szAppPath As String, szCompanyCode As String, szLocation As String, szUserName As String, szPassword As String, iMerchantOffset As Integer)
        m_objThisEcr = objThisEcr
        AppPath = szAppPath
        CompanyCode = szCompanyCode
        UserName = szUserName
        Password = szPassword
        LocationCode = szLocation
        m_iMerchantOffset = iMerchantOffset
        ' The global flag disables keep-alive, so its inverse is stored through KeepAliveService.
        Me.KeepAliveService = Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.DisableKeepAliveOnWebServices)
        Me.SendChunked = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.SendChunked)
        If objThisEcr IsNot Nothing Then
            Me.TerminalNo = m_objThisEcr.EcrNo
        End If
    End Sub

End Class
