' Wraps a SOAP cashless-payment web service for one terminal: it looks up cards, credits or debits
' funds, and uploads transaction files. Every public call first runs SetupService, which lazily
' creates the shared proxy and configures its URL, auth header, timeout and proxy settings. Each
' call then obtains a token through GetCashLessToken, which reuses a cached token until it expires
' or the credentials change. Service calls run in a loop of at most two attempts, and the second
' attempt runs only when the server reports the token expired. A successful call marks the comms
' status objects as online, and Dispose releases the proxy.
Option Strict On

Imports EposDatabase

Public Class cCashLessRequests
    Inherits cSoapServiceBase
    Implements IDisposable

    ''' <summary>
    ''' Created on first use by SetupService and reused by later calls, which re-apply URL, headers
    ''' and timeout each time; CloseService disposes it and sets it to Nothing.
    ''' </summary>
    Private m_objService As cPosLinkCashLessSoapRequests = Nothing
    ''' <summary>
    ''' Kept only so the constructor can copy its EcrNo into TerminalNo.
    ''' </summary>
    Private m_objThisEcr As cECRRec = Nothing

    ''' <summary>
    ''' Key passed to DesEncryption.Encrypt when the credential payload for a token request is
    ''' encrypted.
    ''' </summary>
    Private Const ENQKEY As String = "<ENQKEY>"
    ''' <summary>
    ''' Shared, so every instance in the process reads and replaces the same cached token;
    ''' GetCashLessToken decides whether it can be reused for the current instance's credentials.
    ''' </summary>
    Private Shared m_objCashLessToken As SoapApis.CashLessReference.cRequestCashLessTokenResult = Nothing

  ''' <summary>
  ''' Checks a given base URL by requesting a token and calling ServiceTest with it. It always
  ''' returns a result: on any failure it returns one with FailCommunication and the last exception
  ''' text.
  ''' </summary>
  Public Function TestWebService(ByVal szURL As String) As SoapApis.CashLessReference.cServiceTestResult
    Dim objTest As SoapApis.CashLessReference.cServiceTestResult = Nothing
    Dim objResult As cSetupServiceResult = SetupService(szURL)
    ' Drops any cached token so the test must request a fresh one from szURL rather than reuse one
    ' issued by the configured service.
    m_objCashLessToken = Nothing

    If objResult.m_bResult Then
      If objResult.m_bResult Then
        GetCashLessToken(szURL)
        ' GetCashLessToken never leaves the shared field as Nothing, so no null check is needed
        ' here; an empty token skips the test call and leads to the failure result below.
        If m_objCashLessToken.m_szToken IsNot Nothing AndAlso m_objCashLessToken.m_szToken.Length > 0 Then
          Try
            objTest = m_objService.ServiceTest(m_objCashLessToken.m_szToken, Me.UserName, Me.Password)
            Call InternetBackOnLine()
          Catch ex As Exception
            HandleException(ex, 5554)
          End Try
        End If
      End If
    End If

    ' Reached when setup failed, no token was obtained, or ServiceTest threw, so the error text
    ' comes from LastException.
    If objTest Is Nothing Then
      objTest = New SoapApis.CashLessReference.cServiceTestResult
      objTest.m_eCompanyError = SoapApis.CashLessReference.eNumErrorStatus.FailCommunication
      objTest.m_szCompanyError = MyBase.LastException
      objTest.m_szVersion = String.Empty
    Else
      ' Only a non-null ServiceTest result marks the company code as valid for this URL.
      cCompanyResultCheck.SetCompanyCodeValid(MyBase.CompanyCode, True, szURL)
    End If

    ' Clears the token again, because the cache checks do not compare URLs and a later call to the
    ' configured service must not pick up a token issued by the tested one.
    m_objCashLessToken = Nothing
    Return objTest

  End Function

    ''' <summary>
    ''' Returns its argument unchanged; both SetupService overloads route the final endpoint through
    ''' it.
    ''' </summary>
    Private Function MakeURL(ByVal szURL As String) As String
        Return szURL
    End Function

    ''' <summary>
    ''' Prepares the proxy against an explicit base URL. It returns m_bResult False with a
    ''' user-facing m_szError when the proxy cannot be created, the URL is too short, or assigning
    ''' it throws.
    ''' </summary>
    Private Function SetupService(ByVal szURL As String) As cSetupServiceResult
        Dim objResult As New cSetupServiceResult

        objResult.m_bResult = True
        objResult.m_szError = String.Empty
        ' Only this overload fills m_iTimeOutSeconds; the proxy timeout itself is set further
        ' down.
        objResult.m_iTimeOutSeconds = cGlobalOptions.GetOption.LoyaltyWebServiceTimeout

        ' Resets the base exception state so that any error reported by this call comes only from
        ' this call.
        Me.ClearExceptions()

        ' If construction throws, m_objService stays Nothing and the configuration block below is
        ' skipped.
        If m_objService Is Nothing Then
            Try
                m_objService = New cPosLinkCashLessSoapRequests
            Catch ex As System.Exception
                MyBase.LastException = ex.Message
                objResult.m_bResult = False
            End Try
        End If

        If m_objService IsNot Nothing Then
            ' URLs of five characters or fewer are rejected with "Invalid WebService URL Setup"
            ' before any proxy property is touched.
            If szURL.Length > 5 Then
                ' A trailing slash is added before the endpoint name, so a base of "abc" becomes
                ' "abc/PosLinkCashLessService.asmx" and "abc/" gives the same result.
                If szURL.EndsWith("/") = False Then szURL &= "/"
                Try
                    m_objService.Url = MakeURL(szURL & "PosLinkCashLessService.asmx")
                Catch ex As System.Exception
                    MyBase.LastException = ex.Message
                    objResult.m_bResult = False
                End Try

                If objResult.m_bResult Then
                    m_objService.UserAgent = "PosLink"
                    m_objService.AuthHeader = Me.MakeAuthHeader
                End If
                If objResult.m_bResult Then
                    ' The option is in seconds and the proxy expects milliseconds, so a setting of
                    ' 30 becomes 30000.
                    m_objService.Timeout = (cGlobalOptions.GetOption.LoyaltyWebServiceTimeout * 1000)

                    m_objService.Proxy = Me.m_objProxy
                    m_objService.KeepAliveService = Me.KeepAliveService
                    m_objService.SendChunked = Me.SendChunked
                End If
            Else
                MyBase.LastException = "Invalid WebService URL Setup"
                objResult.m_bResult = False
            End If
        End If
        ' Combines the localized "Web Service Error" text with the recorded exception on a new
        ' line, so callers can show it directly.
        If objResult.m_bResult = False Then objResult.m_szError = cUsrTxt.Txt("Web Service Error") & vbNewLine & MyBase.LastException

        Return objResult
    End Function

    ''' <summary>
    ''' Same steps as the URL overload, but the base URL comes from the LoyaltyWebServiceURL option
    ''' and m_iTimeOutSeconds is left unset.
    ''' </summary>
    Private Function SetupService() As cSetupServiceResult

        Dim objResult As New cSetupServiceResult
        objResult.m_bResult = True
        objResult.m_szError = String.Empty
        Me.ClearExceptions()

        If m_objService Is Nothing Then
            Try
                m_objService = New cPosLinkCashLessSoapRequests
            Catch ex As System.Exception
                MyBase.LastException = ex.Message
                objResult.m_bResult = False
            End Try
        End If

        If m_objService IsNot Nothing Then
            ' The same length rule applies to the configured URL, and the slash is appended inline
            ' before the endpoint name.
            If cGlobalOptions.GetOption.LoyaltyWebServiceURL.Length > 5 Then
                Try
                    m_objService.Url = MakeURL(If(cGlobalOptions.GetOption.LoyaltyWebServiceURL.EndsWith("/"), cGlobalOptions.GetOption.LoyaltyWebServiceURL, cGlobalOptions.GetOption.LoyaltyWebServiceURL & "/") & "PosLinkCashLessService.asmx")
                Catch ex As System.Exception
                    MyBase.LastException = ex.Message
                    objResult.m_bResult = False
                End Try

                If objResult.m_bResult Then
                    m_objService.UserAgent = "PosLink"
                    m_objService.AuthHeader = Me.MakeAuthHeader
                End If
                If objResult.m_bResult Then
                    m_objService.Timeout = (cGlobalOptions.GetOption.LoyaltyWebServiceTimeout * 1000)

                    m_objService.Proxy = Me.m_objProxy
                    m_objService.KeepAliveService = Me.KeepAliveService
                    m_objService.SendChunked = Me.SendChunked
                End If
            Else
                MyBase.LastException = "Invalid WebService URL Setup"
                objResult.m_bResult = False
            End If
        End If
        If objResult.m_bResult = False Then objResult.m_szError = cUsrTxt.Txt("Web Service Error") & vbNewLine & MyBase.LastException

        Return objResult
    End Function

    ''' <summary>
    ''' Returns the cached token for the service at szURL, requesting a new one when needed, and
    ''' never returns Nothing. Unlike the parameterless overload, it does not treat a stored
    ''' m_szError as a reason to refresh.
    ''' </summary>
    Public Function GetCashLessToken(ByVal szURL As String) As SoapApis.CashLessReference.cRequestCashLessTokenResult
        Dim objResult As cSetupServiceResult = SetupService(szURL)
        Dim bGetNewToken As Boolean = False

        'check if local token still ok
        If m_objCashLessToken IsNot Nothing Then
            ' Expiry is measured from the local time when the token was received: with a duration
            ' of 600 and an issue time of 10:00:00, a call at 10:10:00 or later requests a new
            ' token.
            If Date.Now >= m_objCashLessToken.m_dtIssueTime.AddSeconds(m_objCashLessToken.m_iDuration) Then bGetNewToken = True

            If m_objCashLessToken.m_iDuration = 0 Then bGetNewToken = True

            ' A token issued for a different company, location, terminal, user or password is
            ' never reused, which matters because the cache is shared by all instances.
            If m_objCashLessToken.m_szCompanyCode <> Me.CompanyCode Then bGetNewToken = True
            If m_objCashLessToken.m_szLocationCode <> Me.LocationCode Then bGetNewToken = True
            If m_objCashLessToken.m_iTerminalNo <> Me.TerminalNo Then bGetNewToken = True
            If m_objCashLessToken.m_szUserName <> Me.UserName Then bGetNewToken = True
            If m_objCashLessToken.m_szPassword <> Me.Password Then bGetNewToken = True

            If m_objCashLessToken.m_szToken IsNot Nothing Then
                If m_objCashLessToken.m_szToken.Length = 0 Then bGetNewToken = True
                If m_objCashLessToken.m_iDuration = 0 Then bGetNewToken = True
            Else
                bGetNewToken = True
            End If
        Else
            bGetNewToken = True
        End If

        If bGetNewToken Then
            ' The credentials are joined with ChrW(3) as the separator, so company C1, user U,
            ' password P, location L and terminal 4 give C1, U, P, L and 4 separated by that
            ' control character.
            Dim szToEnc As String = Me.CompanyCode & ChrW(3) & Me.UserName & ChrW(3) & Me.Password
            szToEnc &= ChrW(3) & Me.LocationCode & ChrW(3) & Me.TerminalNo

            szToEnc = DesEncryption.Encrypt(szToEnc, ENQKEY)

            ' When CheckVars rejects the codes or setup failed, no request is made and the
            ' fallback below supplies an empty token.
            If CheckVars(Me.CompanyCode, Me.LocationCode) Then
                If objResult.m_bResult Then
                    Try
                        m_objCashLessToken = m_objService.RequestToken(szToEnc)
                        Call InternetBackOnLine()
                    Catch ex As Exception
                        HandleException(ex, 4944)
                    End Try


                    If m_objCashLessToken IsNot Nothing Then
                        ' The issue time is stamped locally on receipt, so the expiry test above
                        ' uses the client clock.
                        m_objCashLessToken.m_dtIssueTime = Date.Now
                    End If
                End If
            End If
        End If

        ' An empty placeholder is stored rather than Nothing, so callers can read m_szToken and
        ' the other string fields without null checks; its zero duration forces a refresh on the
        ' next call.
        If m_objCashLessToken Is Nothing Then
            m_objCashLessToken = New SoapApis.CashLessReference.cRequestCashLessTokenResult
            m_objCashLessToken.m_szToken = String.Empty
            m_objCashLessToken.m_iDuration = 0
            m_objCashLessToken.m_szPassword = String.Empty
            m_objCashLessToken.m_szLocationCode = String.Empty
            m_objCashLessToken.m_szCompanyCode = String.Empty
            m_objCashLessToken.m_szError = String.Empty
            m_objCashLessToken.m_szIP = String.Empty
            m_objCashLessToken.m_szUserName = String.Empty
        End If

        Return m_objCashLessToken
    End Function


    ''' <summary>
    ''' Returns the cached token for the configured service, requesting a new one when needed. All
    ''' the fund, card and upload methods call it. Its result always has non-null m_szToken and
    ''' m_szError, so callers can test their Length directly.
    ''' </summary>
    Public Function GetCashLessToken() As SoapApis.CashLessReference.cRequestCashLessTokenResult
        Dim objResult As cSetupServiceResult = SetupService()
        Dim bGetNewToken As Boolean = False

        'check if local token still ok
        If m_objCashLessToken IsNot Nothing Then
            ' A cached token that carries a server error is never reused.
            If m_objCashLessToken.m_szError IsNot Nothing AndAlso m_objCashLessToken.m_szError.Length > 0 Then bGetNewToken = True
            If Date.Now >= m_objCashLessToken.m_dtIssueTime.AddSeconds(m_objCashLessToken.m_iDuration) Then bGetNewToken = True
            If m_objCashLessToken.m_iDuration = 0 Then bGetNewToken = True
            If m_objCashLessToken.m_szCompanyCode <> Me.CompanyCode Then bGetNewToken = True
            If m_objCashLessToken.m_szLocationCode <> Me.LocationCode Then bGetNewToken = True
            If m_objCashLessToken.m_iTerminalNo <> Me.TerminalNo Then bGetNewToken = True
            If m_objCashLessToken.m_szUserName <> Me.UserName Then bGetNewToken = True
            If m_objCashLessToken.m_szPassword <> Me.Password Then bGetNewToken = True

            If m_objCashLessToken.m_szToken IsNot Nothing Then
                If m_objCashLessToken.m_szToken.Length = 0 Then bGetNewToken = True
                If m_objCashLessToken.m_iDuration = 0 Then bGetNewToken = True
            Else
                bGetNewToken = True
            End If

        Else
            bGetNewToken = True
        End If

        If bGetNewToken Then
            Dim szToEnc As String = Me.CompanyCode & ChrW(3) & Me.UserName & ChrW(3) & Me.Password
            szToEnc &= ChrW(3) & Me.LocationCode & ChrW(3) & Me.TerminalNo

            szToEnc = DesEncryption.Encrypt(szToEnc, ENQKEY)

            If CheckVars(Me.CompanyCode, Me.LocationCode) Then
                If objResult.m_bResult Then
                    Try
                        m_objCashLessToken = m_objService.RequestToken(szToEnc)
                        Call InternetBackOnLine()
                    Catch ex As Exception
                        HandleException(ex, 4944)
                        ' Nulling the token after a failed request makes the fallback below
                        ' produce an empty token, rather than leaving a stale one in the cache.
                        m_objCashLessToken = Nothing
                    End Try


                    If m_objCashLessToken IsNot Nothing Then
                        m_objCashLessToken.m_dtIssueTime = Date.Now
                    End If
                End If
            End If

        End If

        ' The placeholder has an empty token and zero duration, so callers skip the service call
        ' and the next request tries again.
        If m_objCashLessToken Is Nothing Then
            m_objCashLessToken = New SoapApis.CashLessReference.cRequestCashLessTokenResult
            m_objCashLessToken.m_szToken = String.Empty
            m_objCashLessToken.m_iDuration = 0
            m_objCashLessToken.m_szError = String.Empty
        Else
            If m_objCashLessToken.m_szToken Is Nothing Then m_objCashLessToken.m_szToken = String.Empty
            If m_objCashLessToken.m_szError Is Nothing Then m_objCashLessToken.m_szError = String.Empty
            ' A server-reported token error is copied into LastException, so callers see it when
            ' the token is unusable.
            If m_objCashLessToken.m_szError.Length > 0 Then Me.LastException = m_objCashLessToken.m_szError
        End If

        Return m_objCashLessToken
    End Function

    ''' <summary>
    ''' Looks up a card for a business date, which is sent as separate day, month and year values.
    ''' It returns Nothing when CheckVars fails, setup fails, no token is available, or the service
    ''' call throws.
    ''' </summary>
    Public Function GetCardDetails(ByVal szCardNo As String, ByVal dtBusDate As Date) As SoapApis.CashLessReference.cGetCardDetailsResult
        Dim objResult As SoapApis.CashLessReference.cGetCardDetailsResult = Nothing
        Dim objSetup As cSetupServiceResult = SetupService()

        If CheckVars(Me.CompanyCode, Me.LocationCode) Then
            If objSetup.m_bResult Then
                Dim objToken As SoapApis.CashLessReference.cRequestCashLessTokenResult

                ' At most two attempts are made. The first attempt leaves the loop unless the
                ' service returns an error flagged as token expired; in that case the token is
                ' emptied and the second pass fetches a new one.
                For iCount As Integer = 1 To 2
                    objToken = Me.GetCashLessToken()
                    If objToken.m_szError.Length = 0 Then
                        If objToken.m_szError.Length = 0 Then
                            ' Reads the shared field rather than objToken; both refer to the same
                            ' object, since GetCashLessToken returns the field.
                            If m_objCashLessToken.m_szToken.Length > 0 Then
                                Try
                                    objResult = m_objService.GetCardDetails(m_objCashLessToken.m_szToken, szCardNo, _
                                                                                     dtBusDate.Day, dtBusDate.Month, dtBusDate.Year)
                                    Call InternetBackOnLine()
                                Catch ex As Exception
                                    Me.HandleException(ex, 5554)
                                End Try

                                ' Clearing m_szToken makes the next GetCashLessToken call treat
                                ' the cache as empty and request a new token. If the retry then
                                ' throws, objResult still holds the first attempt's expired-token
                                ' result, and that result is returned.
                                If (objResult Is Nothing = False) AndAlso (objResult.m_bError) AndAlso (objResult.m_bTokenExpired) Then
                                    m_objCashLessToken.m_szToken = String.Empty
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

        Return objResult
    End Function
    ''' <summary>
    ''' Credits or debits one fund for a customer and sub-customer, using the same setup, token and
    ''' two-attempt retry pattern as GetCardDetails. It returns Nothing if no call completes.
    ''' </summary>
    Public Function CreditDebitFund(ByVal szTransID As String, ByVal iFundNo As Integer, _
                                    ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer, _
                                    ByVal iHour As Integer, ByVal iMin As Integer, _
                                    ByVal lCustomerNo As Long, ByVal lSubCustomerNo As Long, _
                                    ByVal eTransType As SoapApis.CashLessReference.enumTransType, ByVal eTransSource As SoapApis.CashLessReference.enumTransSource, _
                                    ByVal iReasonCode As Integer, ByVal dValue As Double, ByVal lMediaNo As Long, ByVal szLinkedTransID As String) As SoapApis.CashLessReference.cCreditDebitFundResult

        Dim objResult As SoapApis.CashLessReference.cCreditDebitFundResult = Nothing
        Dim objSetup As cSetupServiceResult = SetupService()

        If CheckVars(Me.CompanyCode, Me.LocationCode) Then
            If objSetup.m_bResult Then
                Dim objToken As SoapApis.CashLessReference.cRequestCashLessTokenResult

                For iCount As Integer = 1 To 2
                    objToken = Me.GetCashLessToken()
                    If objToken.m_szError.Length = 0 Then
                        If objToken.m_szError.Length = 0 Then
                            If m_objCashLessToken.m_szToken.Length > 0 Then
                                Try
                                    objResult = m_objService.CreditDebitFund(m_objCashLessToken.m_szToken, szTransID, 1, iFundNo, _
                                                                                     iBusDay, iBusMonth, iBusYear, iHour, iMin, _
                                                                                     lCustomerNo, lSubCustomerNo, eTransType, eTransSource, iReasonCode, dValue, _
                                                                                     lMediaNo, szLinkedTransID)
                                    Call InternetBackOnLine()
                                Catch ex As Exception
                                    Me.HandleException(ex, 5554)
                                End Try

                                If (objResult Is Nothing = False) AndAlso (objResult.m_bError) AndAlso (objResult.m_bTokenExpired) Then
                                    m_objCashLessToken.m_szToken = String.Empty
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

        Return objResult
    End Function

    ''' <summary>
    ''' Uploads a buffer and its length as a named transaction file for a business date, using the
    ''' token and retry pattern shared by the other calls.
    ''' </summary>
    Public Function AddTransactionDetails(ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer, ByVal szFileName As String, ByVal arrBuff() As Byte, ByVal lDataLength As Long) As SoapApis.CashLessReference.cAddTransactionDetailsResult

        Dim objResult As SoapApis.CashLessReference.cAddTransactionDetailsResult = Nothing
        Dim objSetup As cSetupServiceResult = SetupService()

        If CheckVars(Me.CompanyCode, Me.LocationCode) Then
            If objSetup.m_bResult Then
                Dim objToken As SoapApis.CashLessReference.cRequestCashLessTokenResult

                For iCount As Integer = 1 To 2
                    objToken = Me.GetCashLessToken()
                    If objToken.m_szError.Length = 0 Then
                        If objToken.m_szError.Length = 0 Then
                            If m_objCashLessToken.m_szToken.Length > 0 Then
                                Try

                                    objResult = m_objService.AddTransactionDetails(m_objCashLessToken.m_szToken, iBusDay, iBusMonth, iBusYear, szFileName, arrBuff, lDataLength)
                                    Call InternetBackOnLine()
                                Catch ex As Exception
                                    Me.HandleException(ex, 5554)
                                End Try

                                If (objResult Is Nothing = False) AndAlso (objResult.m_bError) AndAlso (objResult.m_bTokenExpired) Then
                                    m_objCashLessToken.m_szToken = String.Empty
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

        Return objResult

    End Function

    ''' <summary>
    ''' Applies one credit or debit across several funds in a single service call, passing arrFunds
    ''' through unchanged, with the same token retry pattern.
    ''' </summary>
    Public Function CreditDebitMultiFund(ByVal szTransID As String, _
                                  ByVal arrFunds() As SoapApis.CashLessReference.cUseFundRec, _
                                  ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer, _
                                  ByVal iHour As Integer, ByVal iMin As Integer, _
                                  ByVal lCustomerNo As Long, ByVal lSubCustomerNo As Long, _
                                        ByVal eTransType As SoapApis.CashLessReference.enumTransType, ByVal eTransSource As SoapApis.CashLessReference.enumTransSource, _
                                  ByVal iReasonCode As Integer, ByVal dValue As Double, ByVal szLinkedTransID As String) As SoapApis.CashLessReference.cCreditDebitMultiFundResult


        Dim objResult As SoapApis.CashLessReference.cCreditDebitMultiFundResult = Nothing
        Dim objSetup As cSetupServiceResult = SetupService()

        If CheckVars(Me.CompanyCode, Me.LocationCode) Then
            If objSetup.m_bResult Then
                Dim objToken As SoapApis.CashLessReference.cRequestCashLessTokenResult

                For iCount As Integer = 1 To 2
                    objToken = Me.GetCashLessToken()
                    If objToken.m_szError.Length = 0 Then
                        If objToken.m_szError.Length = 0 Then
                            If m_objCashLessToken.m_szToken.Length > 0 Then
                                Try

                                    objResult = m_objService.CreditDebitMultiFund(m_objCashLessToken.m_szToken, szTransID, 1, arrFunds, _
                                                          iBusDay, iBusMonth, iBusYear, iHour, iMin, lCustomerNo, lSubCustomerNo, _
                                                          eTransType, eTransSource, iReasonCode, dValue, szLinkedTransID)
                                    Call InternetBackOnLine()
                                Catch ex As Exception
                                    Me.HandleException(ex, 5554)
                                End Try

                                If (objResult Is Nothing = False) AndAlso (objResult.m_bError) AndAlso (objResult.m_bTokenExpired) Then
                                    m_objCashLessToken.m_szToken = String.Empty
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

        Return objResult

    End Function

    ''' <summary>
    ''' Overload that identifies the account by card number instead of customer numbers and calls
    ''' the service's CreditDebitFundByCard operation.
    ''' </summary>
    Public Function CreditDebitFund(ByVal szTransGUID As String, ByVal iFundNo As Integer, _
                                    ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer, _
                                    ByVal iHour As Integer, ByVal iMin As Integer, _
                                    ByVal szCardNo As String, _
                                    ByVal eTransType As SoapApis.CashLessReference.enumTransType, _
                                    ByVal eTransSource As SoapApis.CashLessReference.enumTransSource, _
                                    ByVal iReasonCode As Integer, ByVal dValue As Double, ByVal lMediaNo As Long, ByVal szLinkedTransGUID As String) As SoapApis.CashLessReference.cCreditDebitFundResult

        Dim objResult As SoapApis.CashLessReference.cCreditDebitFundResult = Nothing
        Dim objSetup As cSetupServiceResult = SetupService()

        If CheckVars(Me.CompanyCode, Me.LocationCode) Then
            If objSetup.m_bResult Then
                Dim objToken As SoapApis.CashLessReference.cRequestCashLessTokenResult

                For iCount As Integer = 1 To 2
                    objToken = Me.GetCashLessToken()
                    If objToken.m_szError.Length = 0 Then
                        If objToken.m_szError.Length = 0 Then
                            If m_objCashLessToken.m_szToken.Length > 0 Then
                                Try
                                    objResult = m_objService.CreditDebitFundByCard(m_objCashLessToken.m_szToken, szTransGUID, 1, iFundNo, _
                                                                                     iBusDay, iBusMonth, iBusYear, iHour, iMin, _
                                                                                     szCardNo, _
                                                                                     eTransType, eTransSource, iReasonCode, dValue, _
                                                                                     lMediaNo, szLinkedTransGUID)
                                    Call InternetBackOnLine()
                                Catch ex As Exception
                                    Me.HandleException(ex, 5554)
                                End Try

                                ' Only a non-null result with both m_bError and m_bTokenExpired
                                ' set triggers the retry; any other error result is returned to
                                ' the caller as it is.
                                If (objResult Is Nothing = False) AndAlso (objResult.m_bError) AndAlso (objResult.m_bTokenExpired) Then
                                    m_objCashLessToken.m_szToken = String.Empty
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

        Return objResult
    End Function


#Region "Function Utilities"

    ''' <summary>
    ''' Called after each service call that returns without throwing, so a status object that was
    ''' marked offline is set back to online. A flag is written only while it is False.
    ''' </summary>
    Private Sub InternetBackOnLine()
        If gblOptions.objInternetCommsStatus IsNot Nothing Then
            If gblOptions.objInternetCommsStatus.CommsOK = False Then gblOptions.objInternetCommsStatus.CommsOK = True
        End If
        If gblOptions.objLoyaltyCommsStatus IsNot Nothing Then
            If gblOptions.objLoyaltyCommsStatus.CommsOK = False Then gblOptions.objLoyaltyCommsStatus.CommsOK = True
        End If

    End Sub
    ''' <summary>
    ''' Disposes the proxy and clears the field, so a later SetupService call would create a new
    ''' proxy.
    ''' </summary>
    Private Sub CloseService()
        If m_objService IsNot Nothing Then
            Call m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub

#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' Makes repeated Dispose calls skip CloseService after the first one.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            Call Me.CloseService()
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Copies the credentials and proxy into the base class, which SetupService and
    ''' GetCashLessToken read on every call.
    ''' </summary>
    Public Sub New(ByVal objThisEcr As cECRRec, ByVal szAppPath As String, ByVal szCompanyCode As String, ByVal szLocation As String, ByVal szUserName As String, ByVal szPassword As String, ByVal objProxy As SoapApis.SoapApis.cProxy.cGetProxyResult)
        MyBase.New()
        m_objThisEcr = objThisEcr
        MyBase.m_eLogId = cLog.eLogType.LOYALTYSOAP
        MyBase.AppPath = szAppPath
        MyBase.CompanyCode = szCompanyCode
        MyBase.UserName = szUserName
        MyBase.Password = szPassword
        MyBase.LocationCode = szLocation
        MyBase.m_objProxy = objProxy
        If objProxy IsNot Nothing Then
            ' The proxy record's flag disables keep-alive, so it is inverted here; without a proxy
            ' record, the same two settings come from the global flags.
            MyBase.KeepAliveService = (objProxy.m_bDisableKeepAliveOnWebServices = False)
            MyBase.SendChunked = objProxy.m_bSendDataInChunksOnWebServices
        Else
            MyBase.KeepAliveService = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.DisableKeepAliveOnWebServices) = False
            MyBase.SendChunked = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.SendDataInChunksOnWebServices)
        End If

        ' TerminalNo is set only when an ECR record is given; otherwise the base class value
        ' stays, and it still takes part in the token cache checks.
        If objThisEcr IsNot Nothing Then
            MyBase.TerminalNo = m_objThisEcr.EcrNo
        End If

    End Sub
End Class
