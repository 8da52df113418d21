' Wraps a SOAP voucher web service so the till can test the service, issue vouchers, use or
' reverse voucher codes and set a last-update date. The constructor builds one encrypted
' credential key, and each public call first runs SetupService to create or refresh a single
' shared service proxy. SetupService then applies the URL, auth header, timeout, proxy and
' keep-alive settings before the service call is made. A successful call marks the internet and
' loyalty comms status as OK again, while a failure goes to HandleException and usually returns
' Nothing. Dispose releases the shared proxy.
Imports System.Xml.Serialization
Imports EposDatabase

Public Class cPosLinkVoucherRequests
    Inherits cSoapServiceBase
    Implements IDisposable
    ''' <summary>
    ''' Created lazily by either SetupService overload and reused by every later call until
    ''' CloseService disposes it.
    ''' </summary>
    Private m_objService As cPosLinkVoucherSoapRequests = Nothing
    ''' <summary>
    ''' Only read in the constructor, where its EcrNo becomes TerminalNo.
    ''' </summary>
    Private m_objThisEcr As EposDatabase.cECRRec = Nothing
    ''' <summary>
    ''' Built once in the constructor, so later changes to CompanyCode, UserName or the other
    ''' properties do not change the key sent with each call.
    ''' </summary>
    Private m_szKey As String = String.Empty

    ''' <summary>
    ''' Reads the service base URL from the global options and requires it to be longer than 5
    ''' characters, failing with "Invalid WebService URL Setup" otherwise. Because every setting is
    ''' re-applied on each call, changes to the options take effect on the next request.
    ''' </summary>
    Private Function SetupService() As cSetupServiceResult

        Dim objResult As New cSetupServiceResult
        objResult.m_bResult = True
        objResult.m_szError = String.Empty
        ClearExceptions()

        '-------------------------------------------------------------------------------------------
        '   Establish access to a Web Service Object.
        '-------------------------------------------------------------------------------------------
        If m_objService Is Nothing Then
            Try
                m_objService = New cPosLinkVoucherSoapRequests
            Catch ex As Exception
                LastException = ex.Message
                objResult.m_bResult = False
            End Try
        End If
        '-------------------------------------------------------------------------------------------
        If m_objService IsNot Nothing Then
            If EposDatabase.cGlobalOptions.GetOption.LoyaltyWebServiceURL.Length > 5 Then
                Try
                    ' Unlike the overload that takes a URL, this one always inserts a slash, so a
                    ' stored URL ending in "/" gives "//" before the asmx name.
                    m_objService.Url = EposDatabase.cGlobalOptions.GetOption.LoyaltyWebServiceURL & "/" & "PosLinkVoucherWebService.asmx"
                Catch ex As Exception
                    LastException = ex.Message
                    objResult.m_bResult = False
                End Try
                If objResult.m_bResult Then
                    m_objService.UserAgent = "PosLink"
                    m_objService.AuthHeader = MakeAuthHeader()
                End If
                If objResult.m_bResult Then
                    ' The option is in seconds and the proxy Timeout is in milliseconds, so 30
                    ' becomes 30000.
                    m_objService.Timeout = EposDatabase.cGlobalOptions.GetOption.LoyaltyWebServiceTimeout * 1000
                    m_objService.Proxy = Me.m_objProxy
                    m_objService.KeepAliveService = Me.KeepAliveService
                    m_objService.SendChunked = Me.SendChunked
                End If
            Else
                LastException = "Invalid WebService URL Setup"
                objResult.m_bResult = False
            End If
        End If
        If objResult.m_bResult = False Then
            ' Callers can show this text directly: the localised "Web Service Error" heading, a
            ' line break, then the last exception message.
            objResult.m_szError = EposDatabase.cUsrTxt.Txt("Web Service Error") & ControlChars.CrLf & LastException
        End If
        Return objResult
    End Function
    ''' <summary>
    ''' Same setup as the parameterless overload, but the base URL comes from the caller rather than
    ''' from the options, and it is not length-checked. A Nothing URL throws inside the Try and
    ''' yields a failed result.
    ''' </summary>
    Private Function SetupService(ByVal szURL As String) As cSetupServiceResult

        Dim objResult As New cSetupServiceResult
        objResult.m_bResult = True
        objResult.m_szError = String.Empty
        objResult.m_iTimeOutSeconds = EposDatabase.cGlobalOptions.GetOption.LoyaltyWebServiceTimeout
        ClearExceptions()

        '-------------------------------------------------------------------------------------------
        '   Establish access to a Web Service Object.
        '-------------------------------------------------------------------------------------------
        If m_objService Is Nothing Then
            Try
                m_objService = New cPosLinkVoucherSoapRequests
            Catch ex As Exception
                LastException = ex.Message
                objResult.m_bResult = False
            End Try
        End If
        '-------------------------------------------------------------------------------------------
        If m_objService IsNot Nothing Then
            Try
                If szURL.EndsWith("/") = False Then szURL &= "/"
                m_objService.Url = szURL & "PosLinkVoucherWebService.asmx"
            Catch ex As Exception
                LastException = ex.Message
                objResult.m_bResult = False
            End Try
            If objResult.m_bResult Then
                m_objService.UserAgent = "PosLink"
                m_objService.AuthHeader = MakeAuthHeader()
            End If
            If objResult.m_bResult Then
                m_objService.Timeout = EposDatabase.cGlobalOptions.GetOption.LoyaltyWebServiceTimeout * 1000
                m_objService.Proxy = Me.m_objProxy
                m_objService.KeepAliveService = Me.KeepAliveService
                m_objService.SendChunked = Me.SendChunked
            End If
        End If
        If objResult.m_bResult = False Then
            objResult.m_szError = EposDatabase.cUsrTxt.Txt("Web Service Error") & ControlChars.CrLf & LastException
        End If
        Return objResult
    End Function
    ''' <summary>
    ''' Never returns Nothing, because a failed setup or call is turned into a result carrying
    ''' WebServiceCallFailed and the last exception text.
    ''' </summary>
    Public Function TestWebService(ByVal szURL As String) As SoapApis.PosLinkVouchersReference.cServiceTestResult
        Dim objResult As SoapApis.PosLinkVouchersReference.cServiceTestResult = Nothing

        If SetupService(szURL).m_bResult Then
            Try
                objResult = m_objService.ServiceTest(m_szKey)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 994)
            Finally
            End Try
        End If
        If objResult Is Nothing Then
            objResult = New SoapApis.PosLinkVouchersReference.cServiceTestResult
            objResult.m_eCompanyError = SoapApis.PosLinkVouchersReference.eNumErrorStatus.WebServiceCallFailed
            objResult.m_szCompanyError = LastException
            objResult.m_szVersion = String.Empty
        ElseIf objResult.m_eCompanyError = SoapApis.PosLinkVouchersReference.eNumErrorStatus.NoError Then
            ' Records the company code as valid for this URL only when the service itself reports
            ' NoError.
            cCompanyResultCheck.SetCompanyCodeValid(CompanyCode, True, szURL)
        End If
        Return objResult

    End Function
    ''' <summary>
    ''' Sends the caller's szKey instead of m_szKey and skips the CheckVars test. It returns Nothing
    ''' on any failure.
    ''' </summary>
    Public Function SetLastUpdateDate(ByVal szKey As String) As SoapApis.PosLinkVouchersReference.cSetUpdateDateResult
        Dim objResult As SoapApis.PosLinkVouchersReference.cSetUpdateDateResult = Nothing

        If SetupService().m_bResult Then
            Try
                objResult = m_objService.SetLastUpdateDate(szKey)
                InternetBackOnLine()
            Catch ex As Exception
                Me.HandleException(ex, 1932)
            Finally
            End Try
        End If
        Return objResult

    End Function
    ''' <summary>
    ''' The business date is split into day, month and year for the service, and the hour and minute
    ''' are passed separately. The method returns Nothing if CheckVars fails, setup fails or the
    ''' call throws.
    ''' </summary>
    Public Function UseVoucherCode(ByVal szVoucherCode As String, ByVal dtBusDate As Date, ByVal lCustomerNo As Long, ByVal iHour As Integer, ByVal iMin As Integer, ByVal bUse As Boolean, ByVal bFromBackupFile As Boolean) As SoapApis.PosLinkVouchersReference.cOnUseVoucherResult
        Dim objResult As SoapApis.PosLinkVouchersReference.cOnUseVoucherResult = Nothing
        ' Setup runs before CheckVars, so the proxy is configured even when the company or
        ' location check then blocks the call.
        Dim objSetupResult As cSetupServiceResult = SetupService()

        If Me.CheckVars(Me.CompanyCode, Me.LocationCode) AndAlso objSetupResult.m_bResult Then
            Try
                objResult = m_objService.OnUseVoucher(m_szKey, szVoucherCode, lCustomerNo, dtBusDate.Day, dtBusDate.Month, dtBusDate.Year, iHour, iMin, bUse, bFromBackupFile)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 5505)
            End Try
        End If
        Return objResult
    End Function
    Public Function ReverseVoucherCode(ByVal szRef As String) As SoapApis.PosLinkVouchersReference.cOnUseVoucherResult
        Dim objResult As SoapApis.PosLinkVouchersReference.cOnUseVoucherResult = Nothing
        ' The proxy is configured before CheckVars is evaluated. A Nothing return means the
        ' reversal was not confirmed by the service.
        Dim objSetupResult As cSetupServiceResult = SetupService()

        If Me.CheckVars(Me.CompanyCode, Me.LocationCode) AndAlso objSetupResult.m_bResult Then
            Try
                objResult = m_objService.OnReverseVoucher(m_szKey, szRef)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 435)
            End Try
        End If
        Return objResult
    End Function
    ''' <summary>
    ''' Issues one voucher by number, along with its print count and the business date and time.
    ''' </summary>
    Public Function IssueVoucher(ByVal lVoucherNo As Long, ByVal dtBusDate As Date, ByVal lCustomerNo As Long, ByVal iHour As Integer, ByVal iMin As Integer, ByVal iPrintCount As Integer) As SoapApis.PosLinkVouchersReference.cOnIssueVoucherResult
        Dim objResult As SoapApis.PosLinkVouchersReference.cOnIssueVoucherResult = Nothing
        Dim objSetupResult As cSetupServiceResult = SetupService()

        If Me.CheckVars(Me.CompanyCode, Me.LocationCode) AndAlso objSetupResult.m_bResult Then
            Try
                objResult = m_objService.OnIssueVoucher(m_szKey, lVoucherNo, lCustomerNo, dtBusDate.Day, dtBusDate.Month, dtBusDate.Year, iHour, iMin, iPrintCount)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 5505)
            End Try
        End If
        Return objResult
    End Function
    ''' <summary>
    ''' szVoucherNos and szPrintCounts are sent to the service as the caller built them. A positive
    ''' iTimeOutSeconds overrides the timeout for this request only.
    ''' </summary>
    Public Function IssueMultiVoucher(ByVal szVoucherNos As String, ByVal dtBusDate As Date, ByVal lCustomerNo As Long, ByVal iHour As Integer, ByVal iMin As Integer, ByVal szPrintCounts As String, Optional ByVal iTimeOutSeconds As Integer = 0) As SoapApis.PosLinkVouchersReference.cOnIssueMultiVoucherResult
        Dim objResult As SoapApis.PosLinkVouchersReference.cOnIssueMultiVoucherResult = Nothing
        Dim objSetupResult As cSetupServiceResult = SetupService()

        If Me.CheckVars(Me.CompanyCode, Me.LocationCode) AndAlso objSetupResult.m_bResult Then
            If iTimeOutSeconds > 0 Then
                ' The override stays on the shared proxy only until the next SetupService call
                ' resets Timeout from the global option. For example, 120 gives 120000 ms here and
                ' reverts afterwards.
                m_objService.Timeout = iTimeOutSeconds * 1000
            End If
            Try
                objResult = m_objService.OnIssueMultiVoucher(m_szKey, szVoucherNos, lCustomerNo, dtBusDate.Day, dtBusDate.Month, dtBusDate.Year, iHour, iMin, szPrintCounts)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 5505)
            End Try
        End If
        Return objResult
    End Function
    ''' <summary>
    ''' Called only after a service call returns without throwing. It flips both the internet and
    ''' loyalty comms flags back to OK and writes each flag only when it is currently False.
    ''' </summary>
    Private Sub InternetBackOnLine()
        If gblOptions.objInternetCommsStatus IsNot Nothing AndAlso gblOptions.objInternetCommsStatus.CommsOK = False Then
            gblOptions.objInternetCommsStatus.CommsOK = True
        End If
        If gblOptions.objLoyaltyCommsStatus IsNot Nothing AndAlso gblOptions.objLoyaltyCommsStatus.CommsOK = False Then
            gblOptions.objLoyaltyCommsStatus.CommsOK = True
        End If
    End Sub
    ''' <summary>
    ''' Nulling the field after Dispose means a later SetupService would create a fresh proxy
    ''' instead of reusing the disposed one.
    ''' </summary>
    Private Sub CloseService()
        If m_objService IsNot Nothing Then
            m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean = False ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The disposing argument is not consulted, and CloseService runs at most once because
        ' disposedValue is set afterwards.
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
    ''' Proxy settings from objProxy take precedence; the global flags supply keep-alive and
    ''' chunking only when no proxy result is given. TerminalNo and ComputerID keep their existing
    ''' values when objThisEcr or objLicenceInfo is Nothing.
    ''' </summary>
    Public Sub New(ByVal objThisEcr As EposDatabase.cECRRec, ByVal szAppPath As String, ByVal szCompanyCode As String, ByVal szLocation As String, ByVal szUserName As String, ByVal szPassword As String, ByVal objLicenceInfo As EposDatabase.cLicenceInfo, ByVal szVersionString As String, ByVal objProxy As SoapApis.SoapApis.cProxy.cGetProxyResult)
        m_objThisEcr = objThisEcr
        Me.AppPath = szAppPath
        Me.CompanyCode = szCompanyCode
        Me.UserName = szUserName
        Me.Password = szPassword
        Me.LocationCode = szLocation
        m_objProxy = objProxy
        If objProxy IsNot Nothing Then
            KeepAliveService = Not objProxy.m_bDisableKeepAliveOnWebServices
            SendChunked = objProxy.m_bSendDataInChunksOnWebServices
        Else
            KeepAliveService = Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eOptionDisableKeepAliveOnWebServices)
            SendChunked = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eOptionSendDataWebServicesInChunks)
        End If
        If objThisEcr IsNot Nothing Then
            Me.TerminalNo = m_objThisEcr.EcrNo
        End If
        If objLicenceInfo IsNot Nothing Then
            Me.ComputerID = objLicenceInfo.PcSerialNo
        End If
        ' The fields are joined with Chr(3) and end with 1. For example, company "C1", location
        ' "L1", terminal 5, user "u", password "p" and PC "X" give C1␃L1␃5␃u␃p␃X␃1.
        m_szKey = Me.CompanyCode & Chr(3) & Me.LocationCode & Chr(3) & Me.TerminalNo & Chr(3) & Me.UserName & Chr(3) & Me.Password & Chr(3) & Me.ComputerID & Chr(3) & 1
        ' The joined key is DES-encrypted by EposDatabase.DesEncryption with a fixed literal. Only
        ' the encrypted form is stored and sent with the service calls.
        m_szKey = EposDatabase.DesEncryption.Encrypt(m_szKey, "ENCRYPTION_KEY_PLACEHOLDER")
    End Sub
End Class
