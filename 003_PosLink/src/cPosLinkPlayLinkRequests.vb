''' <summary>
''' Wraps the PlayLink SOAP proxy so the till can test the service, read bookings and check-in data,
''' and send check-in, check-out and booking-update files. Every public call first runs a
''' SetupService overload. That overload creates the proxy once into m_objService, then re-applies
''' the URL, user agent, auth header, timeout, proxy and connection flags on each call. The
''' parameterless overload takes the URL from the global loyalty option, while TestWebService
''' supplies its own. Each request sends m_szKey, the encrypted identity built in the constructor,
''' and a successful reply marks the shared comms status as online. Failures go to HandleException
''' and most calls then return Nothing, while Dispose releases the proxy.
''' </summary>
Public Class cPosLinkPlayLinkRequests
    Inherits cSoapServiceBase

    Implements IDisposable

    ''' <summary>
    ''' Created lazily by the SetupService overloads and reused across calls; CloseService disposes
    ''' it and sets it back to Nothing so the next setup builds a new one.
    ''' </summary>
    Private m_objService As cPosLinkPlayLinkSoapRequests = Nothing
    ''' <summary>
    ''' Kept from the constructor; only its EcrNo is read, to fill TerminalNo for the key.
    ''' </summary>
    Private m_objThisEcr As EposDatabase.cECRRec = Nothing

    ''' <summary>
    ''' Encrypted identity string built once in the constructor and passed as the first argument of
    ''' every service call.
    ''' </summary>
    Private m_szKey As String = String.Empty

    ' To detect redundant calls
    Private disposedValue As Boolean = False

    ''' <summary>
    ''' Checks a caller-supplied base URL rather than the configured one. It always returns a result
    ''' object: either the reply from ServiceTest, or one built locally with ErrorOccurred and the
    ''' last exception text when setup or the call failed. A reply of eNoError also records the
    ''' company code as valid for that URL.
    ''' </summary>
    Public Function TestWebService(szURL As String) As SoapApis.PlayLinkReference.cServiceTestResult

        Dim objReturn As SoapApis.PlayLinkReference.cServiceTestResult = Nothing

        If SetupService(szURL).m_bResult = True Then
            Try
                objReturn = m_objService.ServiceTest(m_szKey)
                Call InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 994)
            End Try
        End If

        ' objReturn is still Nothing if setup failed or the call threw, so a local error result is
        ' built and the caller never receives Nothing.
        If objReturn Is Nothing Then
            objReturn = New SoapApis.PlayLinkReference.cServiceTestResult
            objReturn.m_eCompanyError = SoapApis.PlayLinkReference.eNumErrorStatus.ErrorOccurred
            objReturn.m_szCompanyError = LastException
            objReturn.m_szVersion = String.Empty
        ElseIf objReturn.m_eCompanyError = SoapApis.PlayLinkReference.eNumErrorStatus.eNoError Then
            Call cCompanyResultCheck.SetCompanyCodeValid(CompanyCode, True, szURL)
        End If

        Return objReturn

    End Function


    ''' <summary>
    ''' Prepares the shared proxy for the configured loyalty web service and reports whether it is
    ''' usable; m_szError carries a user-facing message only when m_bResult is False.
    ''' </summary>
    Private Function SetupService() As cSetupServiceResult
        Dim objReturn As New cSetupServiceResult
        objReturn.m_bResult = True
        objReturn.m_szError = String.Empty

        ' Resets the exception state first so the message assembled at the end reflects only this
        ' attempt.
        Call ClearExceptions()

        If m_objService Is Nothing Then
            Try
                m_objService = New cPosLinkPlayLinkSoapRequests
            Catch ex As Exception
                LastException = ex.Message
                objReturn.m_bResult = False
            End Try
        End If

        If m_objService IsNot Nothing Then

            ' A configured URL of five characters or fewer is treated as not set up, and setup
            ' fails without touching the proxy's URL.
            If EposDatabase.cGlobalOptions.GetOption.LoyaltyWebServiceURL.Length > 5 Then

                Try
                    ' Appends the service page, adding a slash only when one is missing, so a base
                    ' ending in /api and one ending in /api/ both become
                    ' .../api/PosLinkPlayLinkService.asmx.
                    m_objService.Url = (If(EposDatabase.cGlobalOptions.GetOption.LoyaltyWebServiceURL.EndsWith("/"), EposDatabase.cGlobalOptions.GetOption.LoyaltyWebServiceURL, EposDatabase.cGlobalOptions.GetOption.LoyaltyWebServiceURL & "/") & "PosLinkPlayLinkService.asmx")
                Catch ex As Exception
                    LastException = ex.Message
                    objReturn.m_bResult = False
                End Try

                If objReturn.m_bResult = True Then
                    m_objService.UserAgent = "PosLink"
                    m_objService.AuthHeader = MakeAuthHeader()
                End If

                If objReturn.m_bResult = True Then
                    ' The option is in seconds and the proxy timeout is in milliseconds, so an
                    ' option of 30 becomes 30000.
                    m_objService.Timeout = (EposDatabase.cGlobalOptions.GetOption.LoyaltyWebServiceTimeout * 1000)
                    m_objService.Proxy = m_objProxy
                    m_objService.KeepAliveService = KeepAliveService
                    m_objService.SendChunked = SendChunked
                End If

            Else
                LastException = "Invalid WebService URL Setup"
                objReturn.m_bResult = False
            End If

        End If

        ' A translated heading and the exception text on the next line form the message shown to
        ' the user.
        If objReturn.m_bResult = False Then
            objReturn.m_szError = EposDatabase.cUsrTxt.Txt("Web Service Error") + vbNewLine + LastException
        End If

        Return objReturn
    End Function

    ''' <summary>
    ''' Follows the same steps as the parameterless overload but uses the caller's URL with no
    ''' length check. A Nothing URL throws inside the Try and is reported as a failed setup. This
    ''' overload also fills m_iTimeOutSeconds in its result.
    ''' </summary>
    Private Function SetupService(szURL As String) As cSetupServiceResult
        Dim objReturn As New cSetupServiceResult
        objReturn.m_bResult = True
        objReturn.m_szError = String.Empty
        objReturn.m_iTimeOutSeconds = EposDatabase.cGlobalOptions.GetOption.LoyaltyWebServiceTimeout

        Call ClearExceptions()

        If m_objService Is Nothing Then
            Try
                m_objService = New cPosLinkPlayLinkSoapRequests
            Catch ex As Exception
                LastException = ex.Message
                objReturn.m_bResult = False
            End Try
        End If

        If m_objService IsNot Nothing Then

            Try
                ' szURL is ByVal, so adding the slash changes only the local copy.
                If szURL.EndsWith("/") = False Then
                    szURL = szURL & "/"
                End If
                m_objService.Url = (szURL & "PosLinkPlayLinkService.asmx")
            Catch ex As Exception
                LastException = ex.Message
                objReturn.m_bResult = False
            End Try

            If objReturn.m_bResult = True Then
                m_objService.UserAgent = "PosLink"
                m_objService.AuthHeader = MakeAuthHeader()
            End If

            If objReturn.m_bResult = True Then
                m_objService.Timeout = (EposDatabase.cGlobalOptions.GetOption.LoyaltyWebServiceTimeout * 1000)
                m_objService.Proxy = m_objProxy
                m_objService.KeepAliveService = KeepAliveService
                m_objService.SendChunked = SendChunked
            End If

        End If

        If objReturn.m_bResult = False Then
            objReturn.m_szError = EposDatabase.cUsrTxt.Txt("Web Service Error") + vbNewLine + LastException
        End If

        Return objReturn
    End Function

    ''' <summary>
    ''' Returns Nothing when setup fails, when CheckVars rejects the company or location code, or
    ''' when the call throws. Because of AndAlso, CheckVars runs only after a successful setup.
    ''' </summary>
    Public Function GetPlayLinkBookings(iBookingArea As Integer, iDay As Integer, iMonth As Integer, iYear As Integer, eStatus As SoapApis.PlayLinkReference.eBookingStatus) As SoapApis.PlayLinkReference.cGetPlayLinkBookingsResult

        Dim objReturn As SoapApis.PlayLinkReference.cGetPlayLinkBookingsResult = Nothing

        If SetupService().m_bResult = True AndAlso Me.CheckVars(CompanyCode, LocationCode) = True Then

            Try
                ' The date goes to the service as separate day, month and year integers rather
                ' than as a Date.
                objReturn = m_objService.GetPlayLinkBookings(m_szKey, iBookingArea, iDay, iMonth, iYear, eStatus)
                Call InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 4256)
            End Try


        End If

        Return objReturn

    End Function

    ''' <summary>
    ''' Uses the same guard and Nothing-on-failure pattern as GetPlayLinkBookings, with the date
    ''' split into three integers.
    ''' </summary>
    Public Function GetCheckInData(iDay As Integer, iMonth As Integer, iyear As Integer) As SoapApis.PlayLinkReference.cGetCheckInDataResult

        Dim objReturn As SoapApis.PlayLinkReference.cGetCheckInDataResult = Nothing

        If SetupService().m_bResult = True AndAlso Me.CheckVars(CompanyCode, LocationCode) = True Then

            Try
                objReturn = m_objService.GetCheckInData(m_szKey, iDay, iMonth, iyear)
                Call InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 4256)
            End Try


        End If

        Return objReturn

    End Function

    ''' <summary>
    ''' Fetches one booking by its reference number and returns Nothing on any failure.
    ''' </summary>
    Public Function GetPlayLinkBooking(lBookingRef As Long) As SoapApis.PlayLinkReference.cGetPlayLinkBookingResult

        Dim objReturn As SoapApis.PlayLinkReference.cGetPlayLinkBookingResult = Nothing

        If SetupService().m_bResult = True AndAlso Me.CheckVars(CompanyCode, LocationCode) = True Then

            Try
                objReturn = m_objService.GetPlayLinkBooking(m_szKey, lBookingRef)
                Call InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 4256)
            End Try


        End If

        Return objReturn

    End Function

    ''' <summary>
    ''' Uses the same pattern, but calls the service's GetPlayLinkBookingsDetail for the one booking
    ''' reference.
    ''' </summary>
    Public Function GetPlayLinkBookingDetail(lBookingRef As Long) As SoapApis.PlayLinkReference.cGetPlayLinkBookingsDetailResult

        Dim objReturn As SoapApis.PlayLinkReference.cGetPlayLinkBookingsDetailResult = Nothing

        If SetupService().m_bResult = True AndAlso Me.CheckVars(CompanyCode, LocationCode) = True Then

            Try
                objReturn = m_objService.GetPlayLinkBookingsDetail(m_szKey, lBookingRef)
                Call InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 4256)
            End Try


        End If

        Return objReturn

    End Function

    ''' <summary>
    ''' Sends a file's name and bytes together with the length to use. eCheckMode, a booking status
    ''' value, is passed through unchanged. Returns Nothing on failure.
    ''' </summary>
    Public Function HandlePlayLinkCheckInCheckOut(sFileName As String, arrBuff() As Byte, lDataLength As Long, eCheckMode As SoapApis.PlayLinkReference.eBookingStatus) As SoapApis.PlayLinkReference.cHandlePlayLinkCheckInCheckOutResult

        Dim objReturn As SoapApis.PlayLinkReference.cHandlePlayLinkCheckInCheckOutResult = Nothing

        If SetupService().m_bResult = True AndAlso Me.CheckVars(CompanyCode, LocationCode) = True Then

            Try
                objReturn = m_objService.HandlePlayLinkCheckInCheckOut(m_szKey, sFileName, arrBuff, lDataLength, eCheckMode)
                Call InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 8071)
            End Try


        End If

        Return objReturn

    End Function

    ''' <summary>
    ''' Uploads booking data as a named byte buffer with an explicit length, and returns Nothing
    ''' when setup, CheckVars or the call fails.
    ''' </summary>
    Public Function UpdatePlayLinkBooking(sFileName As String, arrBuff() As Byte, lDataLength As Long) As SoapApis.PlayLinkReference.cUpdatePlayLinkBookingResult

        Dim objReturn As SoapApis.PlayLinkReference.cUpdatePlayLinkBookingResult = Nothing

        If SetupService().m_bResult = True AndAlso Me.CheckVars(CompanyCode, LocationCode) = True Then

            Try
                objReturn = m_objService.UpdatePlayLinkBooking(m_szKey, sFileName, arrBuff, lDataLength)
                Call InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 4256)
            End Try


        End If

        Return objReturn

    End Function


    ''' <summary>
    ''' Called after each successful service call: a reply means the network answered, so both
    ''' shared comms status objects in gblOptions are set back to OK when they exist and are
    ''' currently False.
    ''' </summary>
    Private Sub InternetBackOnLine()
        'This may not be the only way we can use to detect
        'the internet coming back online.
        '...And it should not be the best way, but it works better than
        'I had hoped....

        If gblOptions.objInternetCommsStatus IsNot Nothing Then
            If gblOptions.objInternetCommsStatus.CommsOK = False Then
                gblOptions.objInternetCommsStatus.CommsOK = True
            End If
        End If

        If gblOptions.objLoyaltyCommsStatus IsNot Nothing Then
            If gblOptions.objLoyaltyCommsStatus.CommsOK = False Then
                gblOptions.objLoyaltyCommsStatus.CommsOK = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Disposing and clearing the field lets a later SetupService create a fresh proxy.
    ''' </summary>
    Private Sub CloseService()
        If m_objService IsNot Nothing Then
            Call m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub

    ' IDisposable
    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        ' disposedValue makes every Dispose after the first do nothing; the disposing argument is
        ' not consulted.
        If Not Me.disposedValue Then

            Call CloseService()

        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Tells the runtime not to finalize this object, since cleanup has already run.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

    ''' <summary>
    ''' Stores the connection identity in base-class properties and chooses connection behaviour.
    ''' With a proxy result, its flags decide keep-alive and chunking; otherwise the global flags
    ''' do. KeepAliveService is the inverse of the disable flag, so a disable flag of False gives
    ''' keep-alive True.
    ''' </summary>
    Public Sub New(ByVal objThisEcr As EposDatabase.cECRRec, szAppPath As String, szCompanyCode As String, szLocation As String, szUserName As String, szPassword As String, ByVal objLicenceInfo As EposDatabase.cLicenceInfo, szVersionString As String, objProxy As SoapApis.SoapApis.cProxy.cGetProxyResult)
        MyBase.New()

        m_objThisEcr = objThisEcr
        AppPath = szAppPath
        CompanyCode = szCompanyCode
        UserName = szUserName
        Password = szPassword
        LocationCode = szLocation
        m_objProxy = objProxy
        If objProxy Is Nothing = False Then
            KeepAliveService = (objProxy.m_bDisableKeepAliveOnWebServices = False)
            SendChunked = objProxy.m_bSendDataInChunksOnWebServices
        Else
            KeepAliveService = (EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.kDISABLEKEEPALIVEONWEBSERVICES) = False)
            SendChunked = EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.kSENDDATAINCHUNKSONWEBSERVICES)
        End If

        ' Without an ECR record, TerminalNo keeps whatever value the base class already holds, and
        ' likewise ComputerID without licence info.
        If objThisEcr Is Nothing = False Then
            TerminalNo = m_objThisEcr.EcrNo
        End If

        If objLicenceInfo Is Nothing = False Then
            ComputerID = objLicenceInfo.PcSerialNo
        End If

        ' Joins the identity fields with Chr(3) between them and a trailing 1. For example,
        ' company C, location L, terminal 2, user U, password P and computer X give C, L, 2, U, P,
        ' X and 1 separated by Chr(3).
        m_szKey = (CompanyCode & Chr(3) & LocationCode & Chr(3) & TerminalNo & Chr(3) & UserName & Chr(3) & Password & Chr(3) & ComputerID & Chr(3) & 1)
        ' The joined string is replaced by its encrypted form, and only that form is sent with
        ' requests.
        m_szKey = EposDatabase.DesEncryption.Encrypt(m_szKey, "CHANGEME")

    End Sub

End Class
