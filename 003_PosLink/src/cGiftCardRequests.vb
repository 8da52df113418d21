' Wraps a gift-card SOAP service: it builds and configures a cGiftCardSoapRequests proxy, obtains
' a session token, and calls service operations with that token. Each public call first runs
' SetupService to create or reconfigure the proxy, then GetTokenProc to reuse or request a token,
' then the service method. If a reply flags the token as invalid, the token is blanked and the
' loop makes one more attempt, which fetches a fresh token. The token and the company it was
' issued for are Shared, so every instance in the process reuses them until they expire or are
' reset. A successful call marks the global comms status as OK, and exceptions go to
' HandleException.
Imports System
Imports EposDatabase
Imports SoapApis.SoapApis
Imports SoapApis.GiftCardReference

Partial Public Class cGiftCardRequests : Inherits cSoapServiceBase : Implements IDisposable

  ''' <summary>
  ''' Created lazily by SetupService and reused by later calls on this instance; CloseService
  ''' disposes it and sets it back to Nothing so the next setup builds a new one.
  ''' </summary>
  Private m_objService As cGiftCardSoapRequests = Nothing
  ''' <summary>
  ''' Shared by all instances, so a token fetched by one object is reused by the others.
  ''' GetTokenProc replaces it when renewal is needed, and callers blank its m_szToken to force a
  ''' renewal on their next attempt.
  ''' </summary>
  Private Shared m_objGiftToken As cRequestTokenResult = Nothing
  ''' <summary>
  ''' Company code in effect when the cached token was stored; the parameterless GetTokenProc renews
  ''' the token when CompanyCode no longer matches it.
  ''' </summary>
  Private Shared m_szGotTokenCompany As String = String.Empty

  Public Class cGiftCardCreditDebitResult
    Public m_eErrorCode As eGiftCardErrorCodes
    Public m_szError As String = String.Empty
    Public m_dNewBalance As Double
    Public m_dtExpireDate As DateTime
  End Class

  ''' <summary>
  ''' Set by the first Dispose so CloseService runs only once.
  ''' </summary>
  Private disposedValue As Boolean = False        ' To detect redundant calls

#Region " IDisposable Support "


  ''' <summary>
  ''' Closes the service proxy on the first call whatever the value of disposing; later calls only
  ''' reassign the flag.
  ''' </summary>
  Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposedValue Then
      CloseService()
    End If
    Me.disposedValue = True
  End Sub

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Overloads Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub
#End Region
  Public Class cGetGiftCardDetailsResult
    Public m_eErrorCode As eGiftCardErrorCodes

    Public m_szError As String = String.Empty
    Public m_dBalance As Double
    Public m_dLastCreditValue As Double
    Public m_dLastUsedValue As Double
    Public m_dtDateIssued As Date
    Public m_dtDateLastCredited As Date
    Public m_dtDateLastUsed As Date
    Public m_dtExpireDate As Date
    Public m_iCreditCount As Integer
    Public m_iDebitCount As Integer
    Public m_dTotalCreditValue As Double
    Public m_dTotalDebitValue As Double
    Public m_lClerkID As Long
    Public m_lIssueReasonCode As Long
    Public m_lPluNo As Long
    Public m_szLastUsedLocation As String = String.Empty
    Public m_szLocation As String = String.Empty

  End Class

  ''' <summary>
  ''' TestWebService compares against the service's own eGiftCardErrorCodes from GiftCardReference,
  ''' not this nested enum. ecNoError is an alias with the same value 0 as eNOError.
  ''' </summary>
  Public Enum eGiftCardErrorCodes As Byte
    eNOError = 0
    eInvalidCompanyCode = 1
    eInvalidKeyDetails = 2
    eDatabaseError = 3
    eEncryptionError = 4
    eError = 5
    eCardNotFound = 6
    eInsufficientFunds = 7
    eCardExpired = 8
      ecNoError = eNOError
  End Enum

  Public Property VersionString() As String
    Get
      Return m_szVersionString
    End Get
    Set(ByVal Value As String)
      m_szVersionString = Value
    End Set
  End Property

  ''' <summary>
  ''' Pulls the text of one element out of raw markup by string search, not by parsing. With the
  ''' start tag present it returns the text up to the next end tag. Example: element "b" in
  ''' "&lt;a&gt;&lt;b&gt;12&lt;/b&gt;&lt;/a&gt;" finds "&lt;b&gt;" at index 3, takes Mid from
  ''' position 7 ("12&lt;/b&gt;&lt;/a&gt;"), finds "&lt;/b&gt;" at 2, and returns "12". With no
  ''' start tag it falls back to the text between the last "&gt;" and the end tag. An empty result
  ''' becomes the whole input when bReturnDefaultIfNotFound is set.
  ''' </summary>
  Private Function getHTTPElement(ByVal szElement As String, ByVal szHTTP As String, ByVal bReturnDefaultIfNotFound As Boolean) As String
    Dim szData As String = String.Empty
    If (Not szHTTP Is Nothing) AndAlso (szHTTP.Length > 0) Then
      Dim szStart As String
      szStart = "<" & szElement & ">"
      Dim szEnd As String
      szEnd = "</" & szElement & ">"
      Dim iPos As Integer
      iPos = szHTTP.IndexOf(szStart)
      ' Retries with the lower-cased start tag; the end tag is still searched only in the case
      ' given.
      If iPos = -1 Then iPos = szHTTP.IndexOf(szStart.ToLower)
      If iPos > -1 Then
        Dim szRest As String
        ' Mid is 1-based, so adding 1 to the 0-based index lands on the first character after the
        ' start tag.
        szRest = Mid(szHTTP, iPos + szStart.Length + 1)
        iPos = szRest.IndexOf(szEnd)
        If iPos > -1 Then
          szData = Mid(szRest, 1, iPos)
        End If
      Else
        iPos = szHTTP.IndexOf(szEnd)
        If iPos > -1 Then
          Dim szBefore As String
          ' Fallback for markup where the start tag carries attributes or differs in case: work
          ' backwards from the end tag.
          szBefore = Mid(szHTTP, 1, iPos - 1)
          iPos = -1
          If szBefore.Length > 0 Then
            Dim i As Integer
            For i = szBefore.Length - 1 To 0 Step -1
              Dim szChar As String
              szChar = szBefore(i)
              If szChar = ">" Then
                iPos = i + 1
                Exit For
              End If
            Next
            If iPos > -1 Then
              ' Accepts the text after the last ">" only when more than two characters follow it;
              ' shorter fragments leave the result empty.
              If szBefore.Length - iPos > 2 Then szData = Mid(szBefore, iPos + 1)
            End If
          End If
        End If
      End If
    End If
    ' If szHTTP was Nothing, this also returns Nothing.
    If bReturnDefaultIfNotFound AndAlso szData.Length = 0 Then szData = szHTTP
    Return szData
  End Function

  ''' <summary>
  ''' Tests the service at szURL rather than the configured URL. The shared token is cleared first
  ''' and last, so the test gets its own token and leaves none behind for normal calls. The
  ''' credential string is DES-encrypted with the token itself as key. An eInvalidKeyDetails reply
  ''' blanks the token and triggers a second try; any other reply, or an exception that leaves
  ''' objRes Nothing, ends the loop.
  ''' </summary>
  Public Function TestWebService(ByVal szURL As String) As cServiceTestResult
    Dim objRes        As cServiceTestResult = Nothing
    Dim objSetup      As cSetupServiceResult = SetupService(szURL)
    m_objGiftToken = Nothing
    If objSetup.m_bResult Then
      If objSetup.m_bResult Then
        Dim iTries As Integer
        For iTries = 1 To 2
          GetTokenProc(szURL)
          ' GetTokenProc never returns Nothing, so only the token text needs checking here.
          If Not m_objGiftToken.m_szToken Is Nothing AndAlso m_objGiftToken.m_szToken.Length > 0 Then
            Dim szEncrypted As String
            szEncrypted = DesEncryption.Encrypt(LocationCode & Chr(3) & TerminalNo & Chr(3) & UserName & Chr(3) & Password, m_objGiftToken.m_szToken)
            Try
              objRes = m_objService.ServiceTest(m_objGiftToken.m_szToken, szEncrypted, cSoapApisGlobals.eLRTransactionFormat.eLRTransactionWinPosV5)
              InternetBackOnLine()
            Catch ex As Exception
              HandleException(ex, 5554)
            End Try
            If (Not objRes Is Nothing) AndAlso (objRes.m_eErrorCode = Global.SoapApis.GiftCardReference.eGiftCardErrorCodes.eInvalidKeyDetails) Then
              m_objGiftToken.m_szToken = String.Empty
            Else
              Exit For
            End If
          Else
            Exit For
          End If
        Next
      End If
    End If
    ' With no reply, an error result is built from LastException so the caller never gets Nothing.
    ' A reply with no company error records the company code as valid for this URL.
    If objRes Is Nothing Then
      objRes = New cServiceTestResult
      objRes.m_eCompanyError = eNumErrorStatus.eError
      objRes.m_szCompanyError = LastException
      objRes.m_szVersion = String.Empty
    ElseIf objRes.m_eCompanyError = eNumErrorStatus.NoError Then
      cCompanyResultCheck.SetCompanyCodeValid(CompanyCode, True, szURL)
    End If
    m_objGiftToken = Nothing
    Return objRes
  End Function

  Private Function SetupService(ByVal szURL As String) As cSetupServiceResult
    Dim oRet As New cSetupServiceResult
    oRet.m_bResult = True
    oRet.m_szError = String.Empty
    oRet.m_iTimeOutSeconds = WebServiceTimeout
    ClearExceptions()
    If m_objService Is Nothing Then
      Try
        m_objService = New cGiftCardSoapRequests()
      Catch ex As Exception
        LastException = ex.Message
        oRet.m_bResult = False
      End Try
    End If
    If Not m_objService Is Nothing Then
      If szURL.Length > 5 Then
        If Not szURL.EndsWith("/") Then szURL &= "/"
        Try
          m_objService.Url = szURL & "GiftCardWebService.asmx"
        Catch ex As Exception
          LastException = ex.Message
          oRet.m_bResult = False
        End Try
        If oRet.m_bResult Then
          m_objService.UserAgent = "PosLink"
          m_objService.AuthHeader = MakeAuthHeader()
        End If
        If oRet.m_bResult Then
          If WebServiceTimeout > 0 Then
            ' The setting is in seconds and the proxy timeout is in milliseconds, so 30 becomes
            ' 30000. A value of zero or less leaves the proxy's existing timeout in place.
            m_objService.Timeout = WebServiceTimeout * 1000
          End If
          m_objService.KeepAliveService = KeepAliveService
          m_objService.SendChunked = SendChunked
        End If
      Else
        LastException = "Invalid WebService URL Setup"
        oRet.m_bResult = False
      End If
    End If
    If Not oRet.m_bResult Then
      oRet.m_szTitle = "Web Service Error"
      oRet.m_szError = LastException
    End If
    Return oRet
  End Function

  ''' <summary>
  ''' Same steps as the overload above, but uses the configured URL property and does not fill
  ''' m_iTimeOutSeconds.
  ''' </summary>
  Private Function SetupService() As cSetupServiceResult
    Dim oRet As New cSetupServiceResult
    oRet.m_bResult = True
    oRet.m_szError = String.Empty
    ClearExceptions()
    If m_objService Is Nothing Then
      Try
        m_objService = New cGiftCardSoapRequests()
      Catch ex As Exception
        LastException = ex.Message
        oRet.m_bResult = False
      End Try
    End If
    If Not m_objService Is Nothing Then
      If URL.Length > 5 Then
        Try
          m_objService.Url = If(URL.EndsWith("/"), URL, URL & "/") & "GiftCardWebService.asmx"
        Catch ex As Exception
          LastException = ex.Message
          oRet.m_bResult = False
        End Try
        If oRet.m_bResult Then
          m_objService.UserAgent = "PosLink"
          m_objService.AuthHeader = MakeAuthHeader()
        End If
        If oRet.m_bResult Then
          If WebServiceTimeout > 0 Then
            m_objService.Timeout = WebServiceTimeout * 1000
          End If
          m_objService.KeepAliveService = KeepAliveService
          m_objService.SendChunked = SendChunked
        End If
      Else
        LastException = "Invalid WebService URL Setup"
        oRet.m_bResult = False
      End If
    End If
    If Not oRet.m_bResult Then
      oRet.m_szTitle = "Web Service Error"
      oRet.m_szError = LastException
    End If
    Return oRet
  End Function

  ''' <summary>
  ''' Needs no token. Returns False when CheckVars or setup fails, or when the call throws.
  ''' </summary>
  Public Function CheckCompanyCode(ByVal szCompanyCode As String) As Boolean
    Dim bRes As Boolean = False
    Dim objSetup As cSetupServiceResult = SetupService()
    If CheckVars(szCompanyCode, Nothing) Then
      If objSetup.m_bResult Then
        Try
          bRes = m_objService.CheckCompanyCode(szCompanyCode)
          InternetBackOnLine()
        Catch ex As Exception
          HandleException(ex, 5755)
        End Try
      End If
    End If
    Return bRes
  End Function


  ''' <summary>
  ''' Fixed key for encrypting the token-request credentials; no token exists yet at that point to
  ''' serve as the key.
  ''' </summary>
  Private Const ENQKEY As String = "XXXXXXXX"

  ''' <summary>
  ''' Reuses the shared token unless it is missing, empty, has zero duration, or has expired. For
  ''' example, a token stamped at 10:00:00 with m_iDuration 600 is reused until 10:10:00. Unlike the
  ''' parameterless overload, it does not check the token's error text or a change of company.
  ''' Company, user and password are joined with Chr(3) and encrypted with ENQKEY before the
  ''' request.
  ''' </summary>
  Public Function GetTokenProc(ByVal szURL As String) As cRequestTokenResult
    Dim objSetup As cSetupServiceResult = SetupService(szURL)
    Dim bGotNewToken As Boolean = False
    If Not m_objGiftToken Is Nothing Then
      If Now >= m_objGiftToken.m_dtIssueTime.AddSeconds(m_objGiftToken.m_iDuration) Then bGotNewToken = True
      If m_objGiftToken.m_szToken.Length = 0 Then bGotNewToken = True
      If m_objGiftToken.m_iDuration = 0 Then bGotNewToken = True
    Else
      bGotNewToken = True
    End If
    If bGotNewToken Then
      Dim szTK As String
      szTK = CompanyCode & Chr(3) & UserName & Chr(3) & Password
      szTK = DesEncryption.Encrypt(szTK, ENQKEY)
      If CheckVars(CompanyCode, LocationCode) Then
        If objSetup.m_bResult Then
          Try
            m_objGiftToken = m_objService.RequestToken(szTK, cSoapApisGlobals.eLRTransactionFormat.eLRTransactionWinPosV5)
            InternetBackOnLine()
          Catch ex As Exception
            HandleException(ex, 4944)
          End Try
          If Not m_objGiftToken Is Nothing Then
            ' The issue time is stamped with the local clock on receipt, so expiry is measured
            ' from this machine's time.
            m_objGiftToken.m_dtIssueTime = Now
            m_szGotTokenCompany = CompanyCode
          End If
        End If
      End If
    End If
    ' Guarantees a non-Nothing result. The placeholder has an empty token and zero duration, so
    ' the next call requests again.
    If m_objGiftToken Is Nothing Then
      m_objGiftToken = New cRequestTokenResult
      m_objGiftToken.m_szToken = String.Empty
      m_objGiftToken.m_iDuration = 0
    End If
    Return m_objGiftToken
  End Function


  ''' <summary>
  ''' Used by the partner calls. Besides the expiry checks of the URL overload, it renews when the
  ''' cached token carries error text, when CompanyCode has changed since it was fetched, or when
  ''' the token text is Nothing.
  ''' </summary>
  Public Function GetTokenProc() As cRequestTokenResult
    Dim objSetup As cSetupServiceResult = SetupService()
    Dim bGotNewToken As Boolean = False
    If Not m_objGiftToken Is Nothing Then
      If Not m_objGiftToken.m_szError Is Nothing AndAlso m_objGiftToken.m_szError.Length > 0 Then bGotNewToken = True
      If Not m_szGotTokenCompany = CompanyCode Then bGotNewToken = True
      If Now >= m_objGiftToken.m_dtIssueTime.AddSeconds(m_objGiftToken.m_iDuration) Then bGotNewToken = True
      If Not m_objGiftToken.m_szToken Is Nothing Then
        If m_objGiftToken.m_szToken.Length = 0 Then bGotNewToken = True
        If m_objGiftToken.m_iDuration = 0 Then bGotNewToken = True
      Else
        bGotNewToken = True
      End If
    Else
      bGotNewToken = True
    End If
    If bGotNewToken Then
      Dim szTK As String
      szTK = CompanyCode & Chr(3) & UserName & Chr(3) & Password
      szTK = DesEncryption.Encrypt(szTK, ENQKEY)
      If CheckVars(CompanyCode, LocationCode) Then
        If objSetup.m_bResult Then
          Try
            m_objGiftToken = m_objService.RequestToken(szTK, cSoapApisGlobals.eLRTransactionFormat.eLRTransactionWinPosV5)
            m_szGotTokenCompany = CompanyCode
            InternetBackOnLine()
          Catch ex As Exception
            HandleException(ex, 4944)
            ' Drops the previous token so a failed request is not mistaken for a still-valid
            ' cached one.
            m_objGiftToken = Nothing
          End Try
          If Not m_objGiftToken Is Nothing Then
            m_objGiftToken.m_dtIssueTime = Now
          End If
        End If
      End If
    End If
    If m_objGiftToken Is Nothing Then
      m_objGiftToken = New cRequestTokenResult
      m_objGiftToken.m_szToken = String.Empty
      m_objGiftToken.m_iDuration = 0
      m_objGiftToken.m_szError = String.Empty
    Else
      ' Nothing strings become empty so callers can test .Length directly. Server error text is
      ' copied to LastException for the caller to report.
      If m_objGiftToken.m_szToken Is Nothing Then m_objGiftToken.m_szToken = String.Empty
      If m_objGiftToken.m_szError Is Nothing Then m_objGiftToken.m_szError = String.Empty
      If m_objGiftToken.m_szError.Length > 0 Then LastException = m_objGiftToken.m_szError
    End If
    Return m_objGiftToken
  End Function

  ''' <summary>
  ''' Up to two attempts. Each gets a token and stops with Nothing if the token has error text or is
  ''' empty. It then calls PartnerCheckBalance with the shared token. Returns Nothing if CheckVars
  ''' or setup fails, no token is obtained, or the call throws.
  ''' </summary>
  Public Function PartnetGetGiftCardDetails(ByVal szCardNo As String, ByVal szCardPin As String, ByVal eNumPartnerType As eNumPartnerType, ByVal lClerkID As Long) As cPartnerCheckBalanceResult
    Dim objRet As cPartnerCheckBalanceResult = Nothing
    Dim objSetup As cSetupServiceResult = SetupService()
    Dim objRes As New cGetGiftCardDetailsResult
    If CheckVars(CompanyCode, LocationCode) Then
      If objSetup.m_bResult Then
        Dim iTries As Integer
        For iTries = 1 To 2
          Dim objToken As cRequestTokenResult = GetTokenProc()
          If objToken.m_szError.Length = 0 Then
            If objToken.m_szError.Length = 0 Then
              If m_objGiftToken.m_szToken.Length > 0 Then
                Try
                  objRet = m_objService.PartnerCheckBalance(m_objGiftToken.m_szToken, LocationCode, TerminalNo, eNumPartnerType, szCardNo, szCardPin, lClerkID)
                  InternetBackOnLine()
                Catch ex As Exception
                  HandleException(ex, 8199)
                End Try
                If Not objRet Is Nothing Then
                  If objRet.m_bInvalidToken Then
                    ' Blanking the shared token makes the next GetTokenProc request a new one. If
                    ' the second attempt is also rejected, the loop ends and that invalid-token
                    ' reply is returned.
                    m_objGiftToken.m_szToken = String.Empty
                  Else
                    Exit For
                  End If
                Else
                  Exit For
                End If
              Else
                Exit For
              End If
            Else
              Exit For
            End If
          Else
            Exit For
          End If
        Next
      End If
    End If
    Return objRet
  End Function


  ''' <summary>
  ''' Same token-and-retry pattern as the balance check. The service method takes the card number,
  ''' value and then PIN, an order that differs from this method's parameter order.
  ''' </summary>
  Public Function PartnerTransaction(ByVal szCardNo As String, ByVal szCardPin As String, ByVal eNumPartnerType As eNumPartnerType, ByVal eTransLineType As eGiftLineType, ByVal dValue As Double, ByVal lClerkID As Long, ByVal szBaseCurrency As String, ByVal szUPC As String) As cPartnerTransactionResult
    Dim objRet As cPartnerTransactionResult = Nothing
    Dim objSetup As cSetupServiceResult = SetupService()
    Dim objRes As New cGetGiftCardDetailsResult
    If CheckVars(CompanyCode, LocationCode) Then
      If objSetup.m_bResult Then
        Dim iTries As Integer
        For iTries = 1 To 2
          Dim objToken As cRequestTokenResult = GetTokenProc()
          If objToken.m_szError.Length = 0 Then
            If objToken.m_szError.Length = 0 Then
              If m_objGiftToken.m_szToken.Length > 0 Then
                Try
                  objRet = m_objService.PartnerTransaction(m_objGiftToken.m_szToken, LocationCode, TerminalNo, eNumPartnerType, eTransLineType, szCardNo, dValue, szCardPin, lClerkID, szBaseCurrency, szUPC)
                  InternetBackOnLine()
                Catch ex As Exception
                  HandleException(ex, 8250)
                End Try
                If Not objRet Is Nothing Then
                  If objRet.m_bInvalidToken Then
                    m_objGiftToken.m_szToken = String.Empty
                  Else
                    Exit For
                  End If
                Else
                  Exit For
                End If
              Else
                Exit For
              End If
            Else
              Exit For
            End If
          Else
            Exit For
          End If
        Next
      End If
    End If
    Return objRet
  End Function

  ''' <summary>
  ''' Same token-and-retry pattern. The two transaction references are passed after the PIN,
  ''' followed by the clerk and base currency.
  ''' </summary>
  Public Function PartnerReverseTransaction(ByVal szCardNo As String, ByVal szCardPin As String, ByVal eNumPartnerType As eNumPartnerType, ByVal dValue As Double, ByVal lClerkID As Long, ByVal szBaseCurrency As String, ByVal szTransRef1 As String, ByVal szTransRef2 As String) As cPartnerReverseTransactionResult
    Dim objRet As cPartnerReverseTransactionResult = Nothing
    Dim objSetup As cSetupServiceResult = SetupService()
    Dim objRes As New cGetGiftCardDetailsResult
    If CheckVars(CompanyCode, LocationCode) Then
      If objSetup.m_bResult Then
        Dim iTries As Integer
        For iTries = 1 To 2
          Dim objToken As cRequestTokenResult = GetTokenProc()
          If objToken.m_szError.Length = 0 Then
            If objToken.m_szError.Length = 0 Then
              If m_objGiftToken.m_szToken.Length > 0 Then
                Try
                  objRet = m_objService.PartnerReverseTransaction(m_objGiftToken.m_szToken, LocationCode, TerminalNo, eNumPartnerType, szCardNo, dValue, szCardPin, szTransRef1, szTransRef2, lClerkID, szBaseCurrency)
                  InternetBackOnLine()
                Catch ex As Exception
                  HandleException(ex, 8301)
                End Try
                If Not objRet Is Nothing Then
                  If objRet.m_bInvalidToken Then
                    m_objGiftToken.m_szToken = String.Empty
                  Else
                    Exit For
                  End If
                Else
                  Exit For
                End If
              Else
                Exit For
              End If
            Else
              Exit For
            End If
          Else
            Exit For
          End If
        Next
      End If
    End If
    Return objRet
  End Function

  ''' <summary>
  ''' Called after each service call that returns without throwing. It flips the global internet and
  ''' loyalty comms flags back to OK when they exist and are currently down.
  ''' </summary>
  Private Sub InternetBackOnLine()
    If (Not gblOptions.objInternetCommsStatus Is Nothing) Then
      If Not gblOptions.objInternetCommsStatus.CommsOK Then
        gblOptions.objInternetCommsStatus.CommsOK = True
      End If
    End If
    If (Not gblOptions.objLoyaltyCommsStatus Is Nothing) Then
      If Not gblOptions.objLoyaltyCommsStatus.CommsOK Then
        gblOptions.objLoyaltyCommsStatus.CommsOK = True
      End If
    End If
  End Sub

  ''' <summary>
  ''' Nulling the field after Dispose lets a later SetupService create a fresh proxy instead of
  ''' reusing a disposed one.
  ''' </summary>
  Private Sub CloseService()
    If Not m_objService Is Nothing Then
      m_objService.Dispose()
      m_objService = Nothing
    End If
  End Sub

  ''' <summary>
  ''' Only stores settings; the proxy is not created until the first SetupService. When a proxy
  ''' result is supplied, its keep-alive and chunking options take precedence over the global flag
  ''' options.
  ''' </summary>
  Public Sub New(ByVal szAppPath As String, ByVal szCompanyCode As String, ByVal szLocation As String, ByVal szUserName As String, ByVal szPassword As String, ByVal iTerminalNo As Integer, ByVal szLoyaltyWebServiceUrl As String, ByVal iTimeout As Integer, ByVal objProxy As cProxy.cGetProxyResult)
    AppPath = szAppPath
    CompanyCode = szCompanyCode
    UserName = szUserName
    Password = szPassword
    LocationCode = szLocation
    TerminalNo = iTerminalNo
    URL = szLoyaltyWebServiceUrl
    WebServiceTimeout = iTimeout
    m_objProxy = objProxy
    If Not objProxy Is Nothing Then
      ' The proxy setting disables keep-alive, so it is negated to get the enable flag.
      KeepAliveService = Not objProxy.m_bDisableKeepAliveOnWebServices
      SendChunked = objProxy.m_bSendDataInChunksOnWebServices
    Else
      KeepAliveService = Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eOption_Flag_3_Off_DisableKeepAliveLoyaltyWebServices)
      SendChunked = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eOption_Flag_4_3_On_UseChunkedDataLinkLoyaltyCalls)
    End If
  End Sub

End Class
