' Posts single and bulk charges and settlements to a guest room, checks a room out, and reads
' checked-in rooms, room info and room accounts through the room SOAP service. Each public method
' first calls a SetupService overload. That overload creates the proxy once into m_objService and
' re-applies the URL, auth header, timeout, proxy and connection flags every time. The
' parameterless overload reads the URL from the global loyalty option, while TestWebService passes
' its own. Requests carry m_szKey, the encrypted identity built in the constructor, and a
' successful reply marks the shared comms status as online. The two posting methods and
' TestWebService always return an object, while the others return Nothing on failure.
Imports SoapApis.SoapApis
Imports SoapApis.RoomsReference

''' <summary>
''' Each instance owns one lazily created room-service proxy, which Dispose releases.
''' </summary>
Public Class cPosLinkRoomRequests
    Inherits cSoapServiceBase

    Implements IDisposable

    ''' <summary>
    ''' Built on first use by either SetupService overload and kept for later calls until
    ''' CloseService disposes it and clears it.
    ''' </summary>
    Private m_objService As cPosLinkRoomSoapRequests = Nothing
    ''' <summary>
    ''' Only EcrNo is read from it, once, in the constructor.
    ''' </summary>
    Private m_objThisEcr As EposDatabase.cECRRec = Nothing

    ''' <summary>
    ''' Encrypted identity string from the constructor, sent first in every request.
    ''' </summary>
    Private m_szKey As String = String.Empty

    ' To detect redundant calls
    Private disposedValue As Boolean = False

    ''' <summary>
    ''' SetupService always runs first, and CheckVars is then tested before the setup result, so
    ''' CheckVars runs even when setup failed. Returns Nothing on failure.
    ''' </summary>
    Public Function CheckOutRoom(iClerkID As Integer, iSiteID As Integer, lBookingRef As Long, dtBusDate As Date) As cCheckOutRoomResult

        Dim objReturn As cCheckOutRoomResult = Nothing

        Dim objSetup As cSetupServiceResult = SetupService()

        If Me.CheckVars(CompanyCode, LocationCode) = True AndAlso objSetup.m_bResult = True Then
            Try
                Dim dtNow As Date = Date.Now
                ' The business date is sent as its day, month and year, but hour and minute come
                ' from the local clock at the moment of the call. The service takes site, booking
                ' and then clerk, unlike this method's clerk-first signature.
                objReturn = m_objService.CheckOutRoom(m_szKey, iSiteID, lBookingRef, iClerkID, dtBusDate.Day, dtBusDate.Month, dtBusDate.Year, dtNow.Hour, dtNow.Minute)
                Call InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 8323)
            End Try
        End If

        Return objReturn

    End Function


    ''' <summary>
    ''' Returns Nothing on failure. Both dates follow the same split as CheckOutRoom: day, month and
    ''' year from dtBusDate, hour and minute from the current clock.
    ''' </summary>
    Public Function AddRoomSettlement(iClerkID As Integer, iSiteID As Integer, iRoomNo As Integer, lBookingRef As Long, ByVal dtBusDate As Date, lOffset As Long, ByVal szDescription As String, dTotalVal As Decimal) As cAddRoomSettleMentResult

        Dim objReturn As cAddRoomSettleMentResult = Nothing

        Dim objSetup As cSetupServiceResult = SetupService()

        If Me.CheckVars(CompanyCode, LocationCode) = True AndAlso objSetup.m_bResult = True Then

            Try
                Dim dtNow As Date = Date.Now
                ' The clerk ID goes after the total value and the offset and description go last,
                ' so this argument order differs from the method's parameters and must be kept
                ' when the call is edited.
                objReturn = m_objService.AddRoomSettleMent(m_szKey, iSiteID, iRoomNo, lBookingRef, dTotalVal, iClerkID, dtBusDate.Day, dtBusDate.Month, dtBusDate.Year, dtNow.Hour, dtNow.Minute, lOffset, szDescription)
                Call InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 4256)
            End Try

        End If

        Return objReturn

    End Function

    ''' <summary>
    ''' Never returns Nothing: a missing reply becomes a result carrying LocalWebServiceError and
    ''' the last exception text.
    ''' </summary>
    Public Function PostToRoom(iClerkID As Integer, iSiteID As Integer, iRoomNo As Integer, lBookingRef As Long, dtBusDate As Date, eItemType As EposDatabase.cTransItem.eLineTypes, lOffset As Long, iQty As Integer, szDescription As String, dTotalVal As Decimal, iPriceLevel As Integer, iModifier As Integer) As cAddRoomChargeResult

        Dim objReturn As cAddRoomChargeResult = Nothing

        ' With holds the setup result so that its success flag can be read as .m_bResult inside
        ' the block.
        With SetupService()
            If Me.CheckVars(CompanyCode, LocationCode) = True AndAlso .m_bResult = True Then
                Try
                    Dim dtNow As Date = Date.Now
                    ' iModifier is sent before iPriceLevel, the reverse of this method's parameter
                    ' order.
                    objReturn = m_objService.AddRoomCharge(m_szKey, iSiteID, iRoomNo, lBookingRef, eItemType, lOffset, iQty, szDescription, dTotalVal, iClerkID, dtBusDate.Day, dtBusDate.Month, dtBusDate.Year, dtNow.Hour, dtNow.Minute, iModifier, iPriceLevel)

                    Call InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 4302)
                End Try

            End If
        End With

        ' Covers a setup failure, a CheckVars rejection and a thrown call alike.
        If objReturn Is Nothing = True Then
            objReturn = New cAddRoomChargeResult
            objReturn.m_eErrorCode = eNumRoomChargeStatus.LocalWebServiceError
            objReturn.m_szError = LastException
        End If

        Return objReturn

    End Function


    ''' <summary>
    ''' Sends all charge lines in one request carrying only the business date, with no time of day.
    ''' Neither the result nor its m_szError is ever Nothing, so callers can read both directly.
    ''' </summary>
    Public Function PostToRoomBulk(iSiteID As Integer, iRoomNo As Integer, lBookingRef As Long, dtBusDate As Date, lClerkID As Long, arrItems() As cRoomChargeItem) As cAddRoomChargeBulkResult

        Dim objReturn As cAddRoomChargeBulkResult = Nothing

        With SetupService()
            If Me.CheckVars(CompanyCode, LocationCode) = True AndAlso .m_bResult = True Then
                Try
                    objReturn = m_objService.AddRoomChargeBulk(m_szKey, iSiteID, iRoomNo, lBookingRef, dtBusDate.Day, dtBusDate.Month, dtBusDate.Year, lClerkID, arrItems)

                    Call InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 8431)
                End Try

            End If
        End With

        If objReturn Is Nothing = True Then
            objReturn = New cAddRoomChargeBulkResult
            objReturn.m_eErrorCode = eNumRoomChargeStatus.LocalWebServiceError
            objReturn.m_szError = LastException
        End If

        ' A reply from the service may leave m_szError as Nothing, so it is normalised to an empty
        ' string.
        If objReturn.m_szError Is Nothing Then
            objReturn.m_szError = String.Empty
        End If

        Return objReturn

    End Function

    ''' <summary>
    ''' Lists checked-in rooms for one site; returns Nothing when setup, CheckVars or the call
    ''' fails.
    ''' </summary>
    Public Function GetCheckedInRooms(iSiteID As Integer) As SoapApis.RoomsReference.cGetCheckedInRoomsResult

        Dim objReturn As SoapApis.RoomsReference.cGetCheckedInRoomsResult = Nothing

        With SetupService()
            If Me.CheckVars(CompanyCode, LocationCode) = True AndAlso .m_bResult = True Then

                Try
                    objReturn = m_objService.GetCheckedInRooms(m_szKey, iSiteID)
                    Call InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 4357)
                End Try


            End If
        End With

        Return objReturn
    End Function


    ''' <summary>
    ''' Identifies the room by site and room number; returns Nothing on any failure.
    ''' </summary>
    Public Function GetRoomInfo(iSiteID As Integer, iRoomNo As Integer) As cGetRoomInfoResult

        Dim objReturn As cGetRoomInfoResult = Nothing

        With SetupService()
            If Me.CheckVars(CompanyCode, LocationCode) = True AndAlso .m_bResult = True Then
                Try
                    objReturn = m_objService.GetRoomInfo(m_szKey, iSiteID, iRoomNo)
                    Call InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 4357)
                End Try
            End If
        End With

        Return objReturn
    End Function


    ''' <summary>
    ''' bItemLevel and lBookingRef are passed straight through to the service; returns Nothing on
    ''' any failure.
    ''' </summary>
    Public Function GetRoomAccounts(iSiteID As Integer, iRoomNo As Integer, bItemLevel As Boolean, lBookingRef As Long) As cGetRoomAccountsResult
        Dim objReturn As cGetRoomAccountsResult = Nothing

        With SetupService()
            If Me.CheckVars(CompanyCode, LocationCode) = True AndAlso .m_bResult = True Then

                Try
                    objReturn = m_objService.GetRoomAccounts(m_szKey, iSiteID, iRoomNo, bItemLevel, lBookingRef)
                    Call InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 4406)
                End Try


            End If
        End With

        Return objReturn
    End Function

    ''' <summary>
    ''' Points the shared proxy at the configured loyalty base URL and refreshes its settings on
    ''' every call. m_bResult tells callers whether to go on, and m_szError holds a user-facing
    ''' message only on failure.
    ''' </summary>
    Private Function SetupService() As cSetupServiceResult
        Dim objReturn As New cSetupServiceResult
        objReturn.m_bResult = True
        objReturn.m_szError = String.Empty

        ' Clears earlier exception state so that the final message reflects only this setup.
        Call ClearExceptions()

        If m_objService Is Nothing Then
            Try
                m_objService = New cPosLinkRoomSoapRequests
            Catch ex As Exception
                LastException = ex.Message
                objReturn.m_bResult = False
            End Try
        End If

        If m_objService IsNot Nothing Then

            ' A URL option of five characters or fewer counts as not configured and fails with a
            ' fixed message.
            If EposDatabase.cGlobalOptions.GetOption.LoyaltyWebServiceURL.Length > 5 Then

                Try
                    ' Adds a slash only when the base lacks one, then appends
                    ' PosLinkRoomService.asmx, so bases ending in /api and /api/ give the same
                    ' address.
                    m_objService.Url = (If(EposDatabase.cGlobalOptions.GetOption.LoyaltyWebServiceURL.EndsWith("/"), EposDatabase.cGlobalOptions.GetOption.LoyaltyWebServiceURL, EposDatabase.cGlobalOptions.GetOption.LoyaltyWebServiceURL & "/") & "PosLinkRoomService.asmx")
                Catch ex As Exception
                    LastException = ex.Message
                    objReturn.m_bResult = False
                End Try

                If objReturn.m_bResult = True Then
                    m_objService.UserAgent = "PosLink"
                    m_objService.AuthHeader = MakeAuthHeader()
                End If

                If objReturn.m_bResult = True Then
                    ' Converts the timeout option from seconds to the milliseconds the proxy
                    ' expects; for example, 45 becomes 45000.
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

        ' The user-facing error joins a translated heading and the exception text on a new line.
        If objReturn.m_bResult = False Then
            objReturn.m_szError = EposDatabase.cUsrTxt.Txt("Web Service Error") + vbNewLine + LastException
        End If

        Return objReturn
    End Function


    ''' <summary>
    ''' Tests a caller-given base URL and always returns a result. When setup fails or the call
    ''' throws, a local result is built with ErrorOccurred and the last exception text. A NoError
    ''' reply marks the company code as valid for that URL.
    ''' </summary>
    Public Function TestWebService(szURL As String) As cServiceTestResult

        Dim objReturn As cServiceTestResult = Nothing

        If SetupService(szURL).m_bResult = True Then
            Try
                objReturn = m_objService.ServiceTest(m_szKey)
                Call InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 5705)
            End Try
        End If

        If objReturn Is Nothing Then
            objReturn = New cServiceTestResult
            objReturn.m_eCompanyError = eNumErrorStatus.ErrorOccurred
            objReturn.m_szCompanyError = LastException
            objReturn.m_szVersion = String.Empty
        ElseIf objReturn.m_eCompanyError = eNumErrorStatus.NoError Then
            Call cCompanyResultCheck.SetCompanyCodeValid(CompanyCode, True, szURL)
        End If

        Return objReturn

    End Function

    ''' <summary>
    ''' Works like the parameterless overload but with the caller's URL and no minimum-length check.
    ''' A Nothing URL throws inside the Try and becomes a failed result. It also copies the timeout
    ''' option into m_iTimeOutSeconds.
    ''' </summary>
    Private Function SetupService(szURL As String) As cSetupServiceResult
        Dim objReturn As New cSetupServiceResult
        objReturn.m_bResult = True
        objReturn.m_szError = String.Empty
        objReturn.m_iTimeOutSeconds = EposDatabase.cGlobalOptions.GetOption.LoyaltyWebServiceTimeout

        Call ClearExceptions()

        If m_objService Is Nothing Then
            Try
                m_objService = New cPosLinkRoomSoapRequests
            Catch ex As Exception
                LastException = ex.Message
                objReturn.m_bResult = False
            End Try
        End If

        If m_objService IsNot Nothing Then

            Try
                ' Only the local copy of szURL changes, because the parameter is ByVal.
                If szURL.EndsWith("/") = False Then
                    szURL = szURL & "/"
                End If
                m_objService.Url = (szURL & "PosLinkRoomService.asmx")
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
    ''' Runs after each successful request. Both shared comms status objects in gblOptions, when
    ''' present, are switched back to OK if they were marked down, since a reply shows the
    ''' connection works.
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
    ''' After disposal the field is cleared so that SetupService can build a new proxy later.
    ''' </summary>
    Private Sub CloseService()
        If m_objService IsNot Nothing Then
            Call m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub

    ' IDisposable
    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        ' The first Dispose call closes the service and sets disposedValue, so any repeated call
        ' does nothing.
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
        ' Cleanup has already run, so the runtime is told not to finalize this object.
        GC.SuppressFinalize(Me)
    End Sub

#End Region


    ''' <summary>
    ''' Copies the identity into base-class properties. Keep-alive and chunked sending come from the
    ''' proxy result when one is given, and from the global flags otherwise. Keep-alive is the
    ''' negation of the disable flag.
    ''' </summary>
    Public Sub New(ByVal objThisEcr As EposDatabase.cECRRec, szAppPath As String, szCompanyCode As String, szLocation As String, szUserName As String, szPassword As String, ByVal objLicenceInfo As EposDatabase.cLicenceInfo, szVersionString As String, objProxy As cProxy.cGetProxyResult)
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

        ' When there is no ECR record or licence info, TerminalNo or ComputerID keeps the value
        ' already held by the base class.
        If objThisEcr Is Nothing = False Then
            TerminalNo = m_objThisEcr.EcrNo
        End If

        If objLicenceInfo Is Nothing = False Then
            ComputerID = objLicenceInfo.PcSerialNo
        End If

        ' Builds the identity as the company, location, terminal, user, password and computer
        ' fields followed by 1, each separated by Chr(3); for example, C, L, 2, U, P and X give
        ' seven Chr(3)-separated parts ending in 1.
        m_szKey = (CompanyCode & Chr(3) & LocationCode & Chr(3) & TerminalNo & Chr(3) & UserName & Chr(3) & Password & Chr(3) & ComputerID & Chr(3) & 1)
        ' Only the encrypted form of the identity is kept and sent with each request.
        m_szKey = EposDatabase.DesEncryption.Encrypt(m_szKey, "CHANGEME")

    End Sub

End Class
