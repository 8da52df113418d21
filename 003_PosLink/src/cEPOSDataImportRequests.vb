' Wraps one SOAP client for the data-import web service and gives one method per remote operation:
' service tests, web sales and pre-sales bookings, till uploads, time and attendance, stock taking
' and resends. Each remote call is preceded by SetupService, which creates the shared client in
' m_objService on first use and then re-applies the URL, auth header, timeout, proxy, keep-alive
' and chunking settings from global options and inherited members. The remote call then runs
' inside a Try that passes failures to the inherited HandleException, and a successful call sets
' the global comms flag back on through InternetBackOnLine. Depending on the method, a failure
' comes back as Nothing, as a default value, or as a locally built result that carries
' LastException. TestWebService and CheckCompany record company-code validity in
' cCompanyResultCheck, and most Receive methods check that record before uploading.
Imports System.IO.Compression
Imports System.IO
Imports EposDatabase
Imports EposWebComms

Public Class cEPOSDataImportRequests
    Inherits cSoapServiceBase
    Implements IDisposable

    ''' <summary>
    ''' Shared client for every call on this instance. SetupService creates it on first use and
    ''' reconfigures it on each call. Abort and KillConnections act on it, and CloseService disposes
    ''' it and sets the field to Nothing.
    ''' </summary>
    Private m_objService As SoapApis.SoapApis.cEposDataImportSoapRequests = Nothing
    ''' <summary>
    ''' Source of the terminal number for TestWebService, AuthTill, GetPreSalesBookingDetail and
    ''' UpdatePreSalesBooking. Each of them uses terminal 0 when this field is Nothing.
    ''' </summary>
    Private m_objThisEcr As cECRRec = Nothing
    ''' <summary>
    ''' Built once at the end of the constructor from the instance codes and credentials. The
    ''' break-in and break-out calls send it in place of separate company, location and login
    ''' arguments.
    ''' </summary>
    Private m_szKey As String '!!!Used for time and attendance

#Region "Service Tests"

    ''' <summary>
    ''' Cancels work on the shared client. Any exception that the client's Abort raises is
    ''' discarded, and nothing happens if no client has been created yet.
    ''' </summary>
    Public Sub Abort()
        If m_objService IsNot Nothing Then
            Try
                m_objService.Abort()
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Unlike Abort, this has no Try, so an exception from the client's KillConnections reaches the
    ''' caller. It does nothing when no client exists.
    ''' </summary>
    Public Sub KillConnections()
        If m_objService IsNot Nothing Then
            m_objService.KillConnections()
        End If
    End Sub

    ''' <summary>
    ''' Overload for callers that supply the base URL themselves, namely TestWebService and
    ''' AuthTill. The result starts as successful. Each failing step sets m_bResult to False and
    ''' records LastException, and the steps after it are skipped.
    ''' </summary>
    Private Function SetupService(szURL As String) As cSetupServiceResult

        Dim objResult As New cSetupServiceResult

        objResult.m_bResult = True
        objResult.m_szError = String.Empty
        ' Only this overload fills m_iTimeOutSeconds. The parameterless overload leaves the field
        ' at its default.
        objResult.m_iTimeOutSeconds = cGlobalOptions.GetOption.EposDataImportTimeout

        ClearExceptions()

        ' The client is created once and reused. If construction throws, the field stays Nothing,
        ' the configuration block below is skipped and setup reports failure. The next call
        ' attempts construction again.
        If m_objService Is Nothing Then
            Try
                m_objService = New SoapApis.SoapApis.cEposDataImportSoapRequests
            Catch ex As Exception
                LastException = ex.Message
                objResult.m_bResult = False
            End Try
        End If

        If m_objService IsNot Nothing Then
            Try
                ' Normalises the base so the endpoint name is appended with exactly one slash. A
                ' base ending in "api" becomes "api/EposDataImport.asmx", and a base already
                ' ending in "/" is not given a second slash.
                If szURL.EndsWith("/") = False Then
                    szURL = szURL + "/"
                End If
                m_objService.Url = szURL + "EposDataImport.asmx"
            Catch ex As Exception
                LastException = ex.Message
                objResult.m_bResult = False
            End Try

            If objResult.m_bResult Then
                ' The user agent and the auth header are set again on every setup, so the header
                ' comes from MakeAuthHeader at the time of each call rather than once per
                ' instance.
                m_objService.UserAgent = "PosLink"
                m_objService.AuthHeader = MakeAuthHeader()
            End If

            If objResult.m_bResult Then
                ' The option is held in seconds and converted to milliseconds, so 30 becomes
                ' 30000. Because every setup writes the timeout again, the per-call overrides in
                ' CheckCompany, TaLogonLogoff and ReSendSales last only until the next
                ' SetupService.
                m_objService.Timeout = cGlobalOptions.GetOption.EposDataImportTimeout * 1000
                m_objService.Proxy = m_objProxy
                m_objService.KeepAliveService = KeepAliveService
                m_objService.SendChunked = SendChunked
            End If

        End If

        ' The error text is the heading returned by cUsrTxt.Txt, then a line break, then
        ' LastException. Callers show or store this text when they build their own failure
        ' results.
        If objResult.m_bResult = False Then
            objResult.m_szError = cUsrTxt.Txt("Web Service Error") + vbCrLf + LastException
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Overload used by most methods. It takes the service root from the SalesPostingServiceURL
    ''' option instead of an argument. Unlike the URL overload, it does not check for a trailing
    ''' slash before appending the endpoint name.
    ''' </summary>
    Private Function SetupService() As cSetupServiceResult

        Dim objResult As New cSetupServiceResult

        objResult.m_bResult = True
        objResult.m_szError = String.Empty

        ClearExceptions()

        If m_objService Is Nothing Then
            Try
                m_objService = New SoapApis.SoapApis.cEposDataImportSoapRequests
            Catch ex As Exception
                LastException = ex.Message
                objResult.m_bResult = False
            End Try
        End If

        If m_objService IsNot Nothing Then
            ' A configured URL of five characters or fewer, including an empty one, counts as not
            ' set up. In that case setup fails with a fixed message and the client is left
            ' unconfigured for this call.
            If cGlobalOptions.GetOption.SalesPostingServiceURL.Length > 5 Then
                Try
                    m_objService.Url = cGlobalOptions.GetOption.SalesPostingServiceURL + "/EposDataImport.asmx"
                Catch ex As Exception
                    LastException = ex.Message
                    objResult.m_bResult = False
                End Try

                If objResult.m_bResult Then
                    m_objService.UserAgent = "PosLink"
                    m_objService.AuthHeader = MakeAuthHeader()
                End If

                If objResult.m_bResult Then
                    m_objService.Timeout = cGlobalOptions.GetOption.EposDataImportTimeout * 1000
                    m_objService.Proxy = m_objProxy
                    m_objService.KeepAliveService = KeepAliveService
                    m_objService.SendChunked = SendChunked
                End If
            Else
                LastException = "Invalid WebService URL Setup"
                objResult.m_bResult = False
            End If

        End If

        If objResult.m_bResult = False Then
            objResult.m_szError = cUsrTxt.Txt("Web Service Error") + vbCrLf + LastException
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Tests an explicit URL and explicit credentials rather than the ones held by this instance.
    ''' The terminal number comes from m_objThisEcr, or is 0 when there is none.
    ''' </summary>
    Public Function TestWebService(szURL As String, szCompanyCode As String, szLocation As String, szWebUser As String, szWebPass As String, szComputerID As String) As SoapApis.EposDataImport.cServiceTestResult

        Dim objResult As SoapApis.EposDataImport.cServiceTestResult = Nothing

        Dim objSetupResult As cSetupServiceResult = SetupService(szURL)

        Dim iTerminalNo As Integer = 0

        If m_objThisEcr IsNot Nothing Then
            iTerminalNo = m_objThisEcr.EcrNo
        End If

        ' If setup failed, the service is not called. objResult stays Nothing and falls through to
        ' the synthesised result below, which carries the setup error in LastException.
        If objSetupResult.m_bResult Then
            Try
                objResult = m_objService.ServiceTest(szCompanyCode, szLocation, iTerminalNo, szWebUser, szWebPass, szComputerID)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 994)
            End Try

        End If

        ' This method never returns Nothing. A missing reply becomes a HandledError result with an
        ' empty version. A reply with NoError marks the company code as valid for the tested URL
        ' in cCompanyResultCheck.
        If objResult Is Nothing Then
            objResult = New SoapApis.EposDataImport.cServiceTestResult
            objResult.m_eCompanyError = SoapApis.EposDataImport.eNumErrorStatus.HandledError
            objResult.m_szCompanyError = LastException
            objResult.m_szVersion = String.Empty
        ElseIf objResult.m_eCompanyError = SoapApis.EposDataImport.eNumErrorStatus.NoError Then
            cCompanyResultCheck.SetCompanyCodeValid(szCompanyCode, True, szURL)
        End If

        Return objResult

    End Function

#End Region

#Region "Web Sales"

    ''' <summary>
    ''' Authorises this till using the instance company, location, ComputerID and credentials. It
    ''' returns Nothing when setup fails or the call throws, so callers must test for Nothing.
    ''' </summary>
    Public Function AuthTill(szURL As String) As SoapApis.EposDataImport.cAuthTillResult
        Dim objResult As SoapApis.EposDataImport.cAuthTillResult = Nothing
        Dim objSetupResult As cSetupServiceResult = SetupService(szURL)

        Dim iTerminalNo As Integer = 0
        If m_objThisEcr IsNot Nothing Then
            iTerminalNo = m_objThisEcr.EcrNo
        End If

        If objSetupResult.m_bResult Then
            Try
                objResult = m_objService.AuthTill(Me.CompanyCode, Me.LocationCode, iTerminalNo, ComputerID, Me.UserName, Me.Password)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 3980)
            End Try
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' The booking headers are the return value, and the status travels through the ByRef
    ''' objResult. If setup fails or the call throws, the array stays Nothing and objResult is
    ''' replaced with a new HandledError result. On success, objResult holds whatever the service
    ''' call left in it.
    ''' </summary>
    Public Function GetPreSalesBookings(szCompanyCode As String, szLocation As String, iEcrNo As Integer, dtDate As Date, ByRef objResult As SoapApis.EposDataImport.cPreSalesBookingResult, szFilterRef As String) As SoapApis.EposDataImport.cPreSalesHeader()
        Dim arrList() As SoapApis.EposDataImport.cPreSalesHeader = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If objSetUp.m_bResult Then
            Try
                arrList = m_objService.ListPreSales(szCompanyCode, szLocation, iEcrNo, dtDate, objResult, True, szFilterRef, Me.UserName, Me.Password)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 964)
                objResult = New SoapApis.EposDataImport.cPreSalesBookingResult
                objResult.m_szError = LastException
                objResult.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.HandledError
            End Try
        Else
            ' The setup error text is used here instead of LastException because it already
            ' includes the heading built in SetupService.
            objResult = New SoapApis.EposDataImport.cPreSalesBookingResult
            objResult.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.HandledError
            objResult.m_szError = objSetUp.m_szError
        End If
        Return arrList
    End Function

    ''' <summary>
    ''' Thin pass-through to GetNutrition. The caller's codes and credentials are forwarded
    ''' unchanged, and the method returns Nothing when setup fails or the call throws.
    ''' </summary>
    Public Function GetNutrition(szCompanyCode As String, szLocation As String, iEcrNo As Integer, szUserName As String, szPassword As String, lPluNo As Long) As SoapApis.EposDataImport.cGetNutritionResult
        Dim objResult As SoapApis.EposDataImport.cGetNutritionResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()
        If objSetUp.m_bResult Then
            Try
                objResult = m_objService.GetNutrition(szCompanyCode, szLocation, iEcrNo, szUserName, szPassword, lPluNo)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 1082)
            End Try
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' The business date is sent as separate Day, Month and Year integers, in that order. The
    ''' service argument order differs from this method's own: the media number goes before the
    ''' voucher code, and the once-only flag goes last. Returns Nothing on any failure.
    ''' </summary>
    Public Function UseVoucher(szCompanyCode As String, szLocation As String, iEcrNo As Integer, szUserName As String, szPassword As String, szVoucherCode As String, dtBusDate As Date, bOnceOnly As Boolean, lMediaNo As Long, dValue As Double) As SoapApis.EposDataImport.cAddMediaVoucherResult
        Dim objResult As SoapApis.EposDataImport.cAddMediaVoucherResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()
        If objSetUp.m_bResult Then
            Try
                objResult = m_objService.AddMediaVoucher(szCompanyCode, szLocation, iEcrNo, szUserName, szPassword, dtBusDate.Day, dtBusDate.Month, dtBusDate.Year, lMediaNo, szVoucherCode, dValue, bOnceOnly)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 2479)
            End Try
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Sends lID to RollBackMediaVoucher and returns the same result type as UseVoucher. Returns
    ''' Nothing on setup failure or exception.
    ''' </summary>
    Public Function ReverseVoucher(szCompanyCode As String, szLocation As String, iEcrNo As Integer, szUserName As String, szPassword As String, lID As Long) As SoapApis.EposDataImport.cAddMediaVoucherResult
        Dim objResult As SoapApis.EposDataImport.cAddMediaVoucherResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()
        If objSetUp.m_bResult Then
            Try
                objResult = m_objService.RollBackMediaVoucher(szCompanyCode, szLocation, iEcrNo, szUserName, szPassword, lID)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 2479)
            End Try
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' In the service call lID is placed before the credentials, although this method takes it
    ''' after them. eType is forwarded unchanged. Returns Nothing on failure.
    ''' </summary>
    Public Function RemovePaidInPaidOut(szCompanyCode As String, szLocation As String, iEcrNo As Integer, szUserName As String, szPassword As String, lID As Long, eType As SoapApis.EposDataImport.eNumPosLinkCommands) As SoapApis.EposDataImport.cRemovePaidInPaidOutResult
        Dim objResult As SoapApis.EposDataImport.cRemovePaidInPaidOutResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()
        If objSetUp.m_bResult Then
            Try
                objResult = m_objService.RemovePaidInPaidOut(szCompanyCode, szLocation, iEcrNo, lID, szUserName, szPassword, eType)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 2479)
            End Try
        End If
        Return objResult
    End Function
    ''' <summary>
    ''' Splits the business date into Day, Month and Year integers and forwards bForceUpdate as the
    ''' last argument. Returns Nothing on failure.
    ''' </summary>
    Public Function GetCurrencyRates(szCompanyCode As String, szLocation As String, iEcrNo As Integer, szUserName As String, szPassword As String, szSourceCurrency As String, szCurrCode As String, dtBusDate As Date, bForceUpdate As Boolean) As SoapApis.EposDataImport.cGetCurrencyRatesResult
        Dim objResult As SoapApis.EposDataImport.cGetCurrencyRatesResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()
        If objSetUp.m_bResult Then
            Try
                objResult = m_objService.GetCurrencyRates(szCompanyCode, szLocation, iEcrNo, szUserName, szPassword, szSourceCurrency, szCurrCode, dtBusDate.Day, dtBusDate.Month, dtBusDate.Year, bForceUpdate)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 2225)
            End Try
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Identifies the caller with the instance codes, Me.TerminalNo and the instance credentials,
    ''' and forwards the filter arguments in their given order. Both Me.TerminalNo and the
    ''' lTerminalNo argument are sent. lStartID and lMaxRecords are passed through for the service
    ''' to use. Returns Nothing on failure.
    ''' </summary>
    Public Function GetReceiptsList(szDateFrom As String, szDateTo As String, szTimeFrom As String, szTimeTo As String, lTerminalNo As Long, lClerkNo As Long, lTrackType As Long, lTrackOffset As Long, lMediaNo As Long, bAdjustedOnly As Boolean, lStartID As Long, lMaxRecords As Long, szCulture As String) As SoapApis.EposDataImport.cGetReceiptsListResult
        Dim objResult As SoapApis.EposDataImport.cGetReceiptsListResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If objSetUp.m_bResult Then
            Try
                objResult = m_objService.GetReceiptsList(Me.CompanyCode, Me.LocationCode, Me.TerminalNo, szDateFrom, szDateTo, szTimeFrom, szTimeTo, lTerminalNo, lClerkNo, lTrackType, lTrackOffset, lMediaNo, bAdjustedOnly, lStartID, lMaxRecords, szCulture, Me.UserName, Me.Password)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 4066)
            End Try
        End If
        Return objResult
    End Function


    ''' <summary>
    ''' Same identification as GetReceiptsList, with the query type, query value and paging values
    ''' forwarded. Returns Nothing on failure.
    ''' </summary>
    Public Function GetTransactionList(eQueryType As SoapApis.EposDataImport.eTransactionQuery, szQueryVal As String, lStartID As Long, lMaxRecords As Long, bThisLocationOnly As Boolean) As SoapApis.EposDataImport.cGetReceiptsListResult

        Dim objResult As SoapApis.EposDataImport.cGetReceiptsListResult = Nothing

        Dim objSetUp As cSetupServiceResult = SetupService()

        If objSetUp.m_bResult Then
            Try
                objResult = m_objService.GetTransactionList(Me.CompanyCode, Me.LocationCode, Me.TerminalNo, eQueryType, szQueryVal, lStartID, lMaxRecords, bThisLocationOnly, Me.UserName, Me.Password)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 4080)
            End Try
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Fetches one receipt by lTransID, identified by the instance codes, terminal and credentials.
    ''' Returns Nothing on failure.
    ''' </summary>
    Public Function GetReceipt(lTransID As Long) As SoapApis.EposDataImport.cGetReceiptResult

        Dim objResult As SoapApis.EposDataImport.cGetReceiptResult = Nothing

        Dim objSetUp As cSetupServiceResult = SetupService()

        If objSetUp.m_bResult Then
            Try
                objResult = m_objService.GetReceipt(Me.CompanyCode, Me.LocationCode, Me.TerminalNo, lTransID, Me.UserName, Me.Password)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 4080)
            End Try
        End If

        Return objResult

    End Function


#End Region

#Region "Go Online Food"

    ''' <summary>
    ''' Sends a fixed key string and the instance codes and terminal, with no user name or password.
    ''' Returns Nothing on failure.
    ''' </summary>
    Public Function GetFonts() As SoapApis.EposDataImport.cGetInstalledFontsResult

        Dim objResult As SoapApis.EposDataImport.cGetInstalledFontsResult = Nothing

        Dim objSetUp As cSetupServiceResult = SetupService()

        If objSetUp.m_bResult Then
            Try
                objResult = m_objService.GetInstalledFonts("SERVICE_KEY", Me.CompanyCode, Me.LocationCode, Me.TerminalNo)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 501)
            End Try
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' This service takes the date as Year, Month, Day, which is the reverse of the Day, Month,
    ''' Year order that most calls in this class use. Keep the argument order matched to each
    ''' service signature. A literal True is passed as the last argument.
    ''' </summary>
    Public Function ExportFourthLocation(szCompanyCode As String, szLocation As String, iEcrNo As Integer, dtBusDate As Date, szUserName As String, szPassword As String) As SoapApis.EposDataImport.cFourthExportResult
        Dim objResult As SoapApis.EposDataImport.cFourthExportResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()
        If objSetUp.m_bResult Then
            Try
                objResult = m_objService.ExportFourthLocation(szCompanyCode, szLocation, iEcrNo, dtBusDate.Year, dtBusDate.Month, dtBusDate.Day, szUserName, szPassword, True)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 2196)
            End Try
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Setup failure and a thrown call both yield a HandledError result. Setup failure carries the
    ''' formatted setup text, and an exception carries LastException.
    ''' </summary>
    Public Function GetPreSalesBookingHeader(szCompanyCode As String, szLocation As String, szBookingRef As String, iEcrNo As Integer) As SoapApis.EposDataImport.cGetPreSalesHeaderResult

        Dim objResult As SoapApis.EposDataImport.cGetPreSalesHeaderResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If objSetUp.m_bResult Then
            Try
                objResult = m_objService.GetPreSalesHeader(szCompanyCode, szLocation, iEcrNo, szBookingRef, Me.UserName, Me.Password)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 1094)
                objResult = New SoapApis.EposDataImport.cGetPreSalesHeaderResult
                objResult.m_szError = LastException
                objResult.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.HandledError
            End Try
        Else
            objResult = New SoapApis.EposDataImport.cGetPreSalesHeaderResult
            objResult.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.HandledError
            objResult.m_szError = objSetUp.m_szError
        End If
        Return objResult

    End Function

    ''' <summary>
    ''' Follows the same contract as GetPreSalesBookings: the details array is returned and the
    ''' status goes through ByRef objResult. bFinalize is forwarded unchanged. The terminal number
    ''' comes from m_objThisEcr, or 0 when there is none.
    ''' </summary>
    Public Function GetPreSalesBookingDetail(szCompanyCode As String, szLocation As String, szBookingRef As String, lClerkID As Long, ByRef objResult As SoapApis.EposDataImport.cPreSalesBookingResult, bFinalize As Boolean) As SoapApis.EposDataImport.cPreSalesDetail()

        Dim arrResults() As SoapApis.EposDataImport.cPreSalesDetail = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        Dim iTerminalNo As Integer = 0
        If m_objThisEcr IsNot Nothing Then
            iTerminalNo = m_objThisEcr.EcrNo
        End If

        If objSetUp.m_bResult Then
            Try
                arrResults = m_objService.GetPreSalesBooking(szCompanyCode, szBookingRef, bFinalize, szLocation, iTerminalNo, lClerkID, objResult, Me.UserName, Me.Password)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 999)
                objResult = New SoapApis.EposDataImport.cPreSalesBookingResult
                objResult.m_szError = LastException
                objResult.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.HandledError
            End Try
        Else
            objResult = New SoapApis.EposDataImport.cPreSalesBookingResult
            objResult.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.HandledError
            objResult.m_szError = objSetUp.m_szError
        End If

        Return arrResults

    End Function

    ''' <summary>
    ''' If setup fails, the method builds a HandledError result. If the service call throws,
    ''' objResult stays Nothing, so callers have to handle both a Nothing reply and an error-coded
    ''' one.
    ''' </summary>
    Public Function UpdatePreSalesBooking(szCompanyCode As String, objPreSalesHeader As SoapApis.EposDataImport.cPreSalesHeader, arrPreSalesDetails As SoapApis.EposDataImport.cPreSalesDetail(), dTotalUseValue As Double) As SoapApis.EposDataImport.cPreSalesBookingResult

        Dim objResult As SoapApis.EposDataImport.cPreSalesBookingResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        Dim iTerminalNo As Integer = 0
        If m_objThisEcr IsNot Nothing Then
            iTerminalNo = m_objThisEcr.EcrNo
        End If

        If objSetUp.m_bResult Then
            Try
                objResult = m_objService.UpdatePreSalesBooking(szCompanyCode, objPreSalesHeader, arrPreSalesDetails, dTotalUseValue, Me.UserName, Me.Password)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 999)
            End Try
        Else
            objResult = New SoapApis.EposDataImport.cPreSalesBookingResult
            objResult.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.HandledError
            objResult.m_szError = objSetUp.m_szError
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' This method never returns Nothing. Any missing reply, whether from setup failure or an
    ''' exception, becomes a HandledError result carrying LastException.
    ''' </summary>
    Public Function GetPluStockLevels(szCompanyCode As String, szLocation As String, iTerminalNo As Integer, szWebUserName As String, szWebPassword As String, lPluNo As Long) As SoapApis.EposDataImport.cGetPluStockLevelsResult

        Dim objResult As SoapApis.EposDataImport.cGetPluStockLevelsResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If objSetUp.m_bResult Then
            Try
                objResult = m_objService.GetPluStockLevels(szCompanyCode, szLocation, iTerminalNo, szWebUserName, szWebPassword, lPluNo)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 1036)
            End Try
        End If

        If objResult Is Nothing Then
            objResult = New SoapApis.EposDataImport.cGetPluStockLevelsResult
            objResult.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.HandledError
            objResult.m_szError = LastException
        End If

        Return objResult

    End Function

#End Region

#Region "Tills"

    ''' <summary>
    ''' Checks the company against the configured sales posting URL. It retries once after TLS
    ''' handling and updates the company-validity record used by the upload methods.
    ''' </summary>
    Public Function CheckCompany(szCompanyCode As String, szLocation As String, iTillNo As Integer, szComputerID As String, iTimeOutSecs As Integer) As SoapApis.EposDataImport.cCheckCompanyResult

        Dim objCheckResult As SoapApis.EposDataImport.cCheckCompanyResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If objSetUp.m_bResult Then

            ' A positive iTimeOutSecs replaces the option value for this call only, so 5 gives
            ' 5000 ms. A value of 0 or less keeps the timeout that SetupService applied.
            If iTimeOutSecs > 0 Then
                m_objService.Timeout = iTimeOutSecs * 1000
            End If

            Try
                objCheckResult = m_objService.CheckCompany(szCompanyCode, szLocation, iTillNo, szComputerID)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 1168)
            End Try

            ' One retry is made, and only when the first attempt produced no result and the
            ' inherited TLSError is set. cHttpsCerts.HandleTLS runs first and exceptions are
            ' cleared before the second call. A second failure is not retried.
            If objCheckResult Is Nothing AndAlso TLSError Then
                cHttpsCerts.HandleTLS()
                ClearExceptions()

                Try
                    objCheckResult = m_objService.CheckCompany(szCompanyCode, szLocation, iTillNo, szComputerID)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 1168)
                End Try

            End If

        End If

        ' A missing reply becomes ErrorOccurred carrying LastException, so the Select below always
        ' has a status to test.
        If objCheckResult Is Nothing Then
            objCheckResult = New SoapApis.EposDataImport.cCheckCompanyResult
            objCheckResult.m_eStatus = SoapApis.EposDataImport.eNumCompanyResult.ErrorOccurred
            objCheckResult.m_szErrorMessage = LastException
        End If

        ' Only the two definite answers change the record. IsOK marks the code as valid and
        ' CompanyNotExistsInEpos marks it as invalid. Every other status, including ErrorOccurred,
        ' leaves the record as it was.
        Select Case objCheckResult.m_eStatus
            Case SoapApis.EposDataImport.eNumCompanyResult.IsOK
                cCompanyResultCheck.SetCompanyCodeValid(szCompanyCode, True, cGlobalOptions.GetOption.SalesPostingServiceURL)
            Case SoapApis.EposDataImport.eNumCompanyResult.CompanyNotExistsInEpos
                cCompanyResultCheck.SetCompanyCodeValid(szCompanyCode, False, cGlobalOptions.GetOption.SalesPostingServiceURL)
        End Select

        Return objCheckResult

    End Function

    ''' <summary>
    ''' The order is SetupService, then the cached company check, then CheckVars, then the setup
    ''' result. SetupService runs first, so when the company is invalid, "Invalid Company Code"
    ''' overwrites any setup message in LastException.
    ''' </summary>
    Public Function ReceivePosLinkFile(szCompanyCode As String, szLocation As String, iTerminalNo As Integer, iDay As Integer, iMonth As Integer, iYear As Integer,
                                       szFileName As String, arrBuff As Byte(), lDataLen As Long, bDeleteFirst As Boolean, lSessionNo As Long, szComputerID As String, iThisTerminlaNo As Integer, iCompressType As Integer) As SoapApis.EposDataImport.eNumReturnStatus

        Dim objResult As SoapApis.EposDataImport.eNumReturnStatus = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If cCompanyResultCheck.CompanyCodeValid(szCompanyCode, cGlobalOptions.GetOption.SalesPostingServiceURL) = False Then
            LastException = "Invalid Company Code"
        Else
            If CheckVars(szCompanyCode, szLocation) Then

                If objSetUp.m_bResult Then

                    Try
                        ' Sends the buffer through the v2 upload operation. lDataLen is passed
                        ' separately from arrBuff, and iCompressType tells the service how the
                        ' bytes were packed.
                        objResult = m_objService.ReceivePosLinkFilev2(szCompanyCode, szLocation, iTerminalNo, iDay, iMonth, iYear, szFileName, arrBuff, lDataLen, bDeleteFirst, lSessionNo, szComputerID, iThisTerminlaNo, iCompressType)
                        InternetBackOnLine()
                    Catch ex As Exception
                        HandleException(ex, 1302)
                    End Try

                End If
            End If
        End If

        ' Every failure path, including an invalid company code, a failed CheckVars and an
        ' exception, comes back as a HandledError status whose message is LastException.
        If objResult Is Nothing Then
            objResult = New SoapApis.EposDataImport.eNumReturnStatus
            objResult.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.HandledError
            objResult.m_szMessage = LastException
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' arrBuff.Length is read inside the Try, so a Nothing buffer throws there and goes to
    ''' HandleException. No company-validity check is made here, and any failure returns Nothing.
    ''' </summary>
    Public Function SendBillTransaction(szCompanyCode As String, szLocation As String, iTerminalNo As Integer, arrBuff As Byte(), iCompressType As Integer) As SoapApis.EposDataImport.cSendBillTransactionResult
        Dim objXfrResult As SoapApis.EposDataImport.cSendBillTransactionResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()
        If CheckVars(szCompanyCode, szLocation) = True Then
            If objSetUp.m_bResult Then

                Try
                    objXfrResult = m_objService.SendBillTransaction(szCompanyCode, szLocation, iTerminalNo, arrBuff, arrBuff.Length, iCompressType)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 2835)
                End Try

            End If
        End If
        Return objXfrResult
    End Function

    ''' <summary>
    ''' Gets a customer feedback ID, using FeedBackID.txt under szAppPath as a one-line cache. The
    ''' line holds day, month, year, company, location, terminal and ID, separated by commas. The
    ''' service is asked only when no usable cached ID is found.
    ''' </summary>
    Public Function GetCustomerFeedBackID(szAppPath As String, szCompanyCode As String, szLocation As String, iTerminalNo As Integer, iDay As Integer, iMonth As Integer, iYear As Integer) As SoapApis.EposDataImport.cGetCustomerFeedBackIDResult
        Dim objIDResult As SoapApis.EposDataImport.cGetCustomerFeedBackIDResult = Nothing
        Dim szFileName As String = szAppPath + "\FeedBackID.txt"
        Dim objStream As StreamReader = Nothing
        Dim szLine As String = Nothing
        Dim lStoredId As Long
        Dim szStoredCompanyCode As String = String.Empty
        Dim szStoredLocation As String = String.Empty
        Dim iStoredTerminalNo As Integer
        ' Only the first line of the file is read, and the reader is closed straight away. A
        ' missing file or an empty line goes directly to the service path.
        If cUtilities.FileExists(szFileName) Then
            objStream = cUtilities.OpenFileStreamReader(szFileName)
        End If
        If objStream IsNot Nothing Then
            szLine = objStream.ReadLine
            cUtilities.CloseStreamReader(objStream)
        End If
        If szLine IsNot Nothing AndAlso szLine.Length > 0 Then
            ' Each field is converted inside its own Try, so one unreadable field leaves only its
            ' variable at the default and the remaining fields are still read. A line with fewer
            ' than seven fields leaves the later values empty or zero.
            Dim arrStr() As String = szLine.Split(","c)
            For iCnt As Integer = 0 To arrStr.Length - 1
                Try
                    Select Case iCnt
                        Case 0
                            Dim iStoredDay As Integer = CInt(arrStr(iCnt))
                        Case 1
                            Dim iStoredMonth As Integer = CInt(arrStr(iCnt))
                        Case 2
                            Dim iStoredYear As Integer = CInt(arrStr(iCnt))
                        Case 3
                            szStoredCompanyCode = arrStr(iCnt)
                        Case 4
                            szStoredLocation = arrStr(iCnt)
                        Case 5
                            iStoredTerminalNo = CInt(arrStr(iCnt))
                        Case 6
                            lStoredId = CLng(arrStr(iCnt))
                    End Select
                Catch ex As Exception

                End Try
            Next
            ' A cached ID is used only when it is above 0 and the stored terminal, location and
            ' company all equal the arguments. For example, stored terminal 3 with ID 41 is reused
            ' for terminal 3, but a request for terminal 4 goes to the service.
            If lStoredId > 0 AndAlso iStoredTerminalNo = iTerminalNo AndAlso szStoredLocation = szLocation AndAlso szStoredCompanyCode = szCompanyCode Then
                objIDResult = New SoapApis.EposDataImport.cGetCustomerFeedBackIDResult
                objIDResult.m_lID = lStoredId
                objIDResult.m_szError = String.Empty
            End If
        End If
        ' On a cache miss, setup and CheckVars run before the remote call. If either fails,
        ' objIDResult stays Nothing and that is what is returned.
        If objIDResult Is Nothing Then
            Dim objSetUp As cSetupServiceResult = SetupService()
            If CheckVars(szCompanyCode, szLocation) = True Then
                If objSetUp.m_bResult Then
                    Try
                        objIDResult = m_objService.GetCustomerFeedBackID(szCompanyCode, szLocation, iTerminalNo, iDay, iMonth, iYear)
                        InternetBackOnLine()
                    Catch ex As Exception
                        HandleException(ex, 2835)
                    End Try
                End If
            End If
            ' The file is overwritten only by an error-free reply with an ID above 0. It is
            ' written in the same field order that the parser above expects, so the next call with
            ' the same company, location and terminal reuses the ID.
            If objIDResult IsNot Nothing AndAlso objIDResult.m_bError = False AndAlso objIDResult.m_lID > 0 Then
                szLine = CStr(iDay) + "," + CStr(iMonth) + "," + CStr(iYear) + "," + szCompanyCode + "," + szLocation + "," + CStr(iTerminalNo) + "," + CStr(objIDResult.m_lID)
                Dim objWriter As StreamWriter = cUtilities.OpenStreamWriter(szFileName, False, False)
                If objWriter IsNot Nothing Then
                    objWriter.WriteLine(szLine)
                    cUtilities.CloseStreamWriter(objWriter)
                End If
            End If
        End If

        Return objIDResult

    End Function

    ''' <summary>
    ''' Follows the same gating as ReceivePosLinkFile: cached company validity, then CheckVars, then
    ''' the setup result. The report operation has no delete-first or session argument.
    ''' </summary>
    Public Function ReceivePosLinkReport(szCompanyCode As String, szLocation As String, iTerminalNo As Integer, iDay As Integer, iMonth As Integer, iYear As Integer, szFileName As String, arrBuff As Byte(), lDataLen As Long, szComputerID As String, iThisTerminlaNo As Integer, iCompressType As Integer) As SoapApis.EposDataImport.eNumReturnStatus

        Dim objResult As SoapApis.EposDataImport.eNumReturnStatus = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If cCompanyResultCheck.CompanyCodeValid(szCompanyCode, cGlobalOptions.GetOption.SalesPostingServiceURL) = False Then
            LastException = "Invalid Company Code"
        Else

            If CheckVars(szCompanyCode, szLocation) Then

                If objSetUp.m_bResult Then

                    Try
                        objResult = m_objService.ReceivePosLinkReport(szCompanyCode, szLocation, iTerminalNo, iDay, iMonth, iYear, szFileName, arrBuff, lDataLen, szComputerID, iThisTerminlaNo, iCompressType)
                        InternetBackOnLine()
                    Catch ex As Exception
                        HandleException(ex, 2225)
                    End Try

                End If
            End If
        End If

        If objResult Is Nothing Then
            objResult = New SoapApis.EposDataImport.eNumReturnStatus
            objResult.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.HandledError
            objResult.m_szMessage = LastException
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Same gating as the other Receive methods. iTerminalNo fills both terminal positions in the
    ''' service call, and a literal False is sent in the position after lDataLen.
    ''' </summary>
    Public Function ReceivePosLinkFingerPrint(szCompanyCode As String, szLocation As String, iTerminalNo As Integer, szFileName As String, arrBuff As Byte(), lDataLen As Long, szComputerID As String) As SoapApis.EposDataImport.eNumReturnStatus

        Dim objResult As SoapApis.EposDataImport.eNumReturnStatus = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If cCompanyResultCheck.CompanyCodeValid(szCompanyCode, cGlobalOptions.GetOption.SalesPostingServiceURL) = False Then
            LastException = "Invalid Company Code"
        Else

            If CheckVars(szCompanyCode, szLocation) Then

                If objSetUp.m_bResult Then

                    Try
                        objResult = m_objService.ReceiveClerkFingerPrint(szCompanyCode, szLocation, iTerminalNo, szFileName, arrBuff, lDataLen, False, szComputerID, iTerminalNo)
                        InternetBackOnLine()
                    Catch ex As Exception
                        HandleException(ex, 1370)
                    End Try

                End If

            End If

        End If

        If objResult Is Nothing Then
            objResult = New SoapApis.EposDataImport.eNumReturnStatus
            objResult.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.HandledError
            objResult.m_szMessage = LastException
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Same gating and fallback as the other Receive methods, with iSessionNo forwarded as the last
    ''' argument.
    ''' </summary>
    Public Function ReceivePosLinkCommandFile(szCompanyCode As String, szLocation As String, iTerminalNo As Integer, iDay As Integer, iMonth As Integer, iYear As Integer, szFileName As String, arrBuff As Byte(), lDataLen As Long, szComputerID As String, iThisTerminlaNo As Integer, iSessionNo As Integer) As SoapApis.EposDataImport.eNumReturnStatus

        Dim objResult As SoapApis.EposDataImport.eNumReturnStatus = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If cCompanyResultCheck.CompanyCodeValid(szCompanyCode, cGlobalOptions.GetOption.SalesPostingServiceURL) = False Then
            LastException = "Invalid Company Code"
        Else

            If CheckVars(szCompanyCode, szLocation) Then

                If objSetUp.m_bResult Then

                    Try
                        objResult = m_objService.ReceivePosLinkCommandFile(szCompanyCode, szLocation, iTerminalNo, iDay, iMonth, iYear, szFileName, arrBuff, lDataLen, szComputerID, iThisTerminlaNo, iSessionNo)
                        InternetBackOnLine()
                    Catch ex As Exception
                        HandleException(ex, 1041)
                    End Try

                End If
            End If
        End If

        If objResult Is Nothing Then
            objResult = New SoapApis.EposDataImport.eNumReturnStatus
            objResult.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.HandledError
            objResult.m_szMessage = LastException
        End If

        ' When the inherited MethodNotFoundException flag is set after the attempt, the error
        ' result is rewritten to NoError with an empty message, so the caller sees success.
        If MethodNotFoundException AndAlso objResult IsNot Nothing Then
            objResult.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.NoError
            objResult.m_szMessage = String.Empty
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Sends a fixed key string with the instance codes and terminal, followed by the font name,
    ''' the bytes and the bCompressed flag. Returns Nothing on failure.
    ''' </summary>
    Public Function AddFont(szFontName As String, arrBytes As Byte(), bCompressed As Boolean) As SoapApis.EposDataImport.cGetInstalledFontsResult

        Dim objResult As SoapApis.EposDataImport.cGetInstalledFontsResult = Nothing

        Dim objSetUp As cSetupServiceResult = SetupService()

        If objSetUp.m_bResult Then
            Try
                objResult = m_objService.AddFont("SERVICE_KEY", Me.CompanyCode, Me.LocationCode, Me.TerminalNo, szFontName, arrBytes, bCompressed)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 1506)
            End Try
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' The service takes the date as Year, Month, Day, although this method receives Day, Month,
    ''' Year. szRequestGuid is forwarded unchanged for the service to use. On any failure the method
    ''' returns a result with m_bError set to True and the text from LastException.
    ''' </summary>
    Public Function AddWastage(szCompanyCode As String, szLocation As String, iTerminalNo As Integer, lWastageNo As Long, iDay As Integer, iMonth As Integer, iYear As Integer, arrRecs As SoapApis.EposDataImport.cPosLinkWastageRow(), szComments As String, lClerkID As Long, lPosReference As Long, szRequestGuid As String) As SoapApis.EposDataImport.cPosLinkWastageResult

        Dim objResult As SoapApis.EposDataImport.cPosLinkWastageResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If CheckVars(szCompanyCode, szLocation) = True Then

            If objSetUp.m_bResult Then
                Try
                    objResult = m_objService.SavePosLinkWastage(szCompanyCode, szLocation, iTerminalNo, lWastageNo, arrRecs, iYear, iMonth, iDay, szComments, lClerkID, szRequestGuid)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 1506)
                End Try
            End If

        End If

        If objResult Is Nothing Then
            objResult = New SoapApis.EposDataImport.cPosLinkWastageResult
            objResult.m_szError = LastException
            objResult.m_bError = True
        End If

        Return objResult

    End Function

#End Region

#Region "Time and Attendance"

    ''' <summary>
    ''' bShortTimeOut shortens this call's timeout. The clock time is sent to the second, and the
    ''' business date is sent separately in Day, Month, Year order.
    ''' </summary>
    Public Function TaLogonLogoff(szCompanyCode As String, szLocation As String, lClerkID As Long, eMode As SoapApis.EposDataImport.eTAMode, lJobCode As Long, szEmployeeID As String, dRate As Double, dtDateOnOrOff As Date, bShortTimeOut As Boolean, bCheckRota As Boolean, dtBusDate As Date) As SoapApis.EposDataImport.cTimeAttendanceRec

        Dim objResult As SoapApis.EposDataImport.cTimeAttendanceRec = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If CheckVars(szCompanyCode, szLocation) Then

            If objSetUp.m_bResult Then

                If bShortTimeOut Then
                    ' 3000 ms is three seconds. SetupService replaces it on the next call.
                    m_objService.Timeout = 3000
                End If
                Try
                    ' dtDateOnOrOff is split in Year, Month, Day, Hour, Minute, Second order,
                    ' while dtBusDate later in the same call is split Day, Month, Year.
                    objResult = m_objService.TaLogOnLogOffV2(szCompanyCode, szLocation, lClerkID, eMode, lJobCode, szEmployeeID, dRate, dtDateOnOrOff.Year, dtDateOnOrOff.Month, dtDateOnOrOff.Day,
                                                             dtDateOnOrOff.Hour, dtDateOnOrOff.Minute, dtDateOnOrOff.Second, bCheckRota, dtBusDate.Day, dtBusDate.Month, dtBusDate.Year)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 1617)
                End Try

            End If

        End If

        ' The failure result is fully populated: its type is Error, its string fields are empty
        ' rather than Nothing, and m_bCommsError is True. This lets callers read it without null
        ' checks.
        If objResult Is Nothing Then
            objResult = New SoapApis.EposDataImport.cTimeAttendanceRec
            objResult.m_eCurrentType = SoapApis.EposDataImport.eLogonLogOffType.Error
            objResult.m_szErrorDesc = LastException
            objResult.m_szJobDescription = String.Empty
            objResult.m_szLocation = String.Empty
            objResult.m_szEmployeeID = String.Empty
            objResult.m_bCommsError = True
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Authenticates with m_szKey instead of separate company, location and credential arguments.
    ''' dtDate is sent to the second, and bStatusOnly is forwarded. There is no CheckVars gate, and
    ''' failure returns Nothing.
    ''' </summary>
    Public Function TaBreakInBreakOut(lClerkID As Long, dtDate As Date, bStatusOnly As Boolean) As SoapApis.EposDataImport.cTaBreakInOutResult

        Dim objResult As SoapApis.EposDataImport.cTaBreakInOutResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If objSetUp.m_bResult Then
            Try
                objResult = m_objService.TaBreakInOut(m_szKey, lClerkID, dtDate.Day, dtDate.Month, dtDate.Year, dtDate.Hour, dtDate.Minute, dtDate.Second, bStatusOnly)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 4624)
            End Try
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Like TaBreakInBreakOut, this uses m_szKey. It sends both timestamps to the second, each as
    ''' Day, Month, Year, Hour, Minute, Second. Returns Nothing on failure.
    ''' </summary>
    Public Function TaBreakInOutOnOff(lClerkID As Long, dtDateOn As Date, dtDateOff As Date) As SoapApis.EposDataImport.cTaBreakInOutResult

        Dim objResult As SoapApis.EposDataImport.cTaBreakInOutResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If objSetUp.m_bResult Then
            Try
                objResult = m_objService.TaBreakInOutOnOff(m_szKey, lClerkID, dtDateOn.Day, dtDateOn.Month, dtDateOn.Year, dtDateOn.Hour, dtDateOn.Minute, dtDateOn.Second, dtDateOff.Day, dtDateOff.Month, dtDateOff.Year, dtDateOff.Hour, dtDateOff.Minute, dtDateOff.Second)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 4746)
            End Try
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Identifies the caller by the instance codes, terminal and credentials, and forwards the
    ''' lookup type and value. Returns Nothing on failure.
    ''' </summary>
    Public Function GetClerkDetails(eClerkDatType As SoapApis.EposDataImport.enumClerkDataType, szVal As String) As SoapApis.EposDataImport.cGetClerkDetailsResult

        Dim objResult As SoapApis.EposDataImport.cGetClerkDetailsResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If objSetUp.m_bResult Then
            Try
                objResult = m_objService.GetClerkDetails(Me.CompanyCode, Me.LocationCode, Me.TerminalNo, Me.UserName, Me.Password, eClerkDatType, szVal)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 4724)
            End Try
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Date and time parts are forwarded exactly as given, down to the minute with no seconds. Any
    ''' failure becomes a HandledError result with LastException.
    ''' </summary>
    Public Function TaLogoffByID(szCompanyCode As String, szLocation As String, iTerminalNo As Integer, lDatabaseID As Long, iDay As Integer, iMonth As Integer, iYear As Integer, iHour As Integer, iMin As Integer) As SoapApis.EposDataImport.cClockOffByIDResult

        Dim objResult As SoapApis.EposDataImport.cClockOffByIDResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If CheckVars(szCompanyCode, szLocation) Then

            If objSetUp.m_bResult Then
                Try
                    objResult = m_objService.ClockOffByID(szCompanyCode, szLocation, iTerminalNo, lDatabaseID, iDay, iMonth, iYear, iHour, iMin)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 1478)
                End Try
            End If

        End If

        If objResult Is Nothing Then
            objResult = New SoapApis.EposDataImport.cClockOffByIDResult
            objResult.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.HandledError
            objResult.m_szMessage = LastException
        End If

        Return objResult

    End Function

#End Region

#Region "StockTaker"

    ''' <summary>
    ''' Each StockTaker method gates on CheckVars with the instance company and location, even when
    ''' it is given its own company and location arguments. Each one returns Nothing on any failure.
    ''' </summary>
    Public Function StockTaker_GetData(szTokenID As String, lBlockNo As Long, bGetAll As Boolean) As SoapApis.EposDataImport.cGetStockTakerDataResult

        Dim objResult As SoapApis.EposDataImport.cGetStockTakerDataResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If CheckVars(Me.CompanyCode, Me.LocationCode) = True Then

            If objSetUp.m_bResult Then
                Try
                    objResult = m_objService.StockTaker_GetData(szTokenID, lBlockNo, bGetAll)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 1754)
                End Try
            End If

        End If

        Return objResult

    End Function

    Public Function StockTaker_SendStockCount(szTokenID As String, objStockRec As SoapApis.EposDataImport.cStockCountRec, iBlockNo As Integer) As SoapApis.EposDataImport.cStockTaker_SendStockCountResult

        Dim objResult As SoapApis.EposDataImport.cStockTaker_SendStockCountResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If CheckVars(Me.CompanyCode, Me.LocationCode) = True Then

            If objSetUp.m_bResult Then
                Try
                    objResult = m_objService.StockTaker_SendStockCount(szTokenID, objStockRec, iBlockNo)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 1754)
                End Try
            End If

        End If

        Return objResult

    End Function

    Public Function StockTaker_SendOrder(szTokenID As String, objHeader As SoapApis.EposDataImport.cOrderHeaderRec, arrDetails As SoapApis.EposDataImport.cOrderDetRec()) As SoapApis.EposDataImport.cStockTaker_SendOrderResult

        Dim objResult As SoapApis.EposDataImport.cStockTaker_SendOrderResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If CheckVars(Me.CompanyCode, Me.LocationCode) = True Then

            If objSetUp.m_bResult Then
                Try
                    objResult = m_objService.StockTaker_SendOrder(szTokenID, objHeader, arrDetails)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 1754)
                End Try
            End If

        End If

        Return objResult

    End Function

    Public Function StockTaker_SendProductUpdates(szTokenID As String, arrUpdates As SoapApis.EposDataImport.cProductUpdateRec()) As SoapApis.EposDataImport.cStockTaker_SendProductUpdatesResult

        Dim objResult As SoapApis.EposDataImport.cStockTaker_SendProductUpdatesResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If CheckVars(Me.CompanyCode, Me.LocationCode) = True Then

            If objSetUp.m_bResult Then
                Try
                    objResult = m_objService.StockTaker_SendProductUpdates(szTokenID, arrUpdates)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 1231)
                End Try
            End If

        End If

        Return objResult

    End Function

    ''' <summary>
    ''' The device ID goes in the terminal position. dtDate is sent to the second, as Day, Month,
    ''' Year, Hour, Minute, Second. The caller's codes and credentials are forwarded.
    ''' </summary>
    Public Function StockTaker_GetProducts2(szCompanyCode As String, szLocation As String, lDeviceID As Integer, dtDate As Date, szUserName As String, szPassword As String) As SoapApis.EposDataImport.cStockTaker_GetStockDataResult

        Dim objResult As SoapApis.EposDataImport.cStockTaker_GetStockDataResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If CheckVars(Me.CompanyCode, Me.LocationCode) = True Then

            If objSetUp.m_bResult Then
                Try
                    objResult = m_objService.StockTaker_GetProducts2(szCompanyCode, szLocation, lDeviceID, dtDate.Day, dtDate.Month, dtDate.Year, dtDate.Hour, dtDate.Minute, dtDate.Second, szUserName, szPassword)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 1755)
                End Try
            End If

        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Same pattern as StockTaker_GetProducts2, sending the supplier list request with the same
    ''' date split.
    ''' </summary>
    Public Function StockTaker_GetSuppliers2(szCompanyCode As String, szLocation As String, lDeviceID As Integer, dtDate As Date, szUserName As String, szPassword As String) As SoapApis.EposDataImport.cStockTaker_GetStockDataResult

        Dim objResult As SoapApis.EposDataImport.cStockTaker_GetStockDataResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If CheckVars(Me.CompanyCode, Me.LocationCode) Then

            If objSetUp.m_bResult Then
                Try
                    objResult = m_objService.StockTaker_GetSuppliers2(szCompanyCode, szLocation, lDeviceID, dtDate.Day, dtDate.Month, dtDate.Year, dtDate.Hour, dtDate.Minute, dtDate.Second, szUserName, szPassword)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 1755)
                End Try
            End If

        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Same pattern as StockTaker_GetProducts2, with the same date split.
    ''' </summary>
    Public Function StockTaker_GetRecipies2(szCompanyCode As String, szLocation As String, lDeviceID As Integer, dtDate As Date, szUserName As String, szPassword As String) As SoapApis.EposDataImport.cStockTaker_GetStockDataResult

        Dim objResult As SoapApis.EposDataImport.cStockTaker_GetStockDataResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If CheckVars(Me.CompanyCode, Me.LocationCode) Then

            If objSetUp.m_bResult Then
                Try
                    objResult = m_objService.StockTaker_GetRecipies2(szCompanyCode, szLocation, lDeviceID, dtDate.Day, dtDate.Month, dtDate.Year, dtDate.Hour, dtDate.Minute, dtDate.Second, szUserName, szPassword)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 17551)
                End Try
            End If

        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Takes no date. szIP and szTillDesc are forwarded after the credentials.
    ''' </summary>
    Public Function StockTaker_GetLocations2(szCompanyCode As String, szLocation As String, lDeviceID As Integer, szUserName As String, szPassword As String, szIP As String, szTillDesc As String) As SoapApis.EposDataImport.cStockTaker_GetStockDataResult

        Dim objResult As SoapApis.EposDataImport.cStockTaker_GetStockDataResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If CheckVars(Me.CompanyCode, Me.LocationCode) Then

            If objSetUp.m_bResult Then
                Try
                    objResult = m_objService.StockTaker_GetLocations2(szCompanyCode, szLocation, lDeviceID, szUserName, szPassword, szIP, szTillDesc)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 1755)
                End Try
            End If

        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Takes no date. The caller's codes, device ID and credentials are forwarded.
    ''' </summary>
    Public Function StockTaker_GetUnits2(szCompanyCode As String, szLocation As String, lDeviceID As Integer, szUserName As String, szPassword As String) As SoapApis.EposDataImport.cStockTaker_GetStockDataResult

        Dim objResult As SoapApis.EposDataImport.cStockTaker_GetStockDataResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If CheckVars(Me.CompanyCode, Me.LocationCode) Then

            If objSetUp.m_bResult Then
                Try
                    objResult = m_objService.StockTaker_GetUnits2(szCompanyCode, szLocation, lDeviceID, szUserName, szPassword)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 1755)
                End Try
            End If

        End If

        Return objResult

    End Function

    ''' <summary>
    ''' The service receives location before supplier, which is the reverse of this method's
    ''' parameter order. lLastID and lRecords come before the date parts, which are split down to
    ''' the second.
    ''' </summary>
    Public Function StockTaker_GetOrders(szTokenID As String, szOrderType As String, szSupplier As String, szLocation As String, dtDate As Date, lLastID As Long, lRecords As Long) As SoapApis.EposDataImport.cStockTaker_GetOrdersResult

        Dim objResult As SoapApis.EposDataImport.cStockTaker_GetOrdersResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If CheckVars(Me.CompanyCode, Me.LocationCode) Then

            If objSetUp.m_bResult Then
                Try
                    objResult = m_objService.StockTaker_GetOrders(szTokenID, szOrderType, szLocation, szSupplier, lLastID, lRecords, dtDate.Day, dtDate.Month, dtDate.Year, dtDate.Hour, dtDate.Minute, dtDate.Second)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 1754)
                End Try
            End If

        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Location is again sent before supplier, the reverse of the parameter order. szNoteNumber
    ''' goes last.
    ''' </summary>
    Public Function StockTaker_GetOrder(szTokenID As String, szOrderType As String, szSupplier As String, szLocation As String, szNoteNumber As String) As SoapApis.EposDataImport.cStockTaker_GetOrderResult

        Dim objResult As SoapApis.EposDataImport.cStockTaker_GetOrderResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If CheckVars(Me.CompanyCode, Me.LocationCode) Then

            If objSetUp.m_bResult Then
                Try
                    objResult = m_objService.StockTaker_GetOrder(szTokenID, szOrderType, szLocation, szSupplier, szNoteNumber)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 4755)
                End Try
            End If

        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Forwards the token, the location and the order type. Returns Nothing on failure.
    ''' </summary>
    Public Function StockTaker_GetNextNo(szTokenID As String, szLocation As String, eOrderType As SoapApis.EposDataImport.eStockTakerFileType) As SoapApis.EposDataImport.cStockTakerNextNoResult

        Dim objResult As SoapApis.EposDataImport.cStockTakerNextNoResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If CheckVars(Me.CompanyCode, Me.LocationCode) Then

            If objSetUp.m_bResult Then
                Try
                    objResult = m_objService.StockTaker_GetNextNo(szTokenID, szLocation, eOrderType)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 4910)
                End Try
            End If

        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Same pattern as the other *2 listing methods, with no date.
    ''' </summary>
    Public Function StockTaker_GetCategories2(szCompanyCode As String, szLocation As String, lDeviceID As Integer, szUserName As String, szPassword As String) As SoapApis.EposDataImport.cStockTaker_GetStockDataResult

        Dim objResult As SoapApis.EposDataImport.cStockTaker_GetStockDataResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If CheckVars(Me.CompanyCode, Me.LocationCode) Then

            If objSetUp.m_bResult Then
                Try
                    objResult = m_objService.StockTaker_GetCategories2(szCompanyCode, szLocation, lDeviceID, szUserName, szPassword)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 1754)
                End Try
            End If

        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Same pattern as the other *2 listing methods, with no date.
    ''' </summary>
    Public Function StockTaker_GetTaxRates2(szCompanyCode As String, szLocation As String, lDeviceID As Integer, szUserName As String, szPassword As String) As SoapApis.EposDataImport.cStockTaker_GetStockDataResult

        Dim objResult As SoapApis.EposDataImport.cStockTaker_GetStockDataResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If CheckVars(Me.CompanyCode, Me.LocationCode) Then

            If objSetUp.m_bResult Then
                Try
                    objResult = m_objService.StockTaker_GetTaxRates2(szCompanyCode, szLocation, lDeviceID, szUserName, szPassword)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 1754)
                End Try
            End If

        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Same pattern as the other *2 listing methods, with no date.
    ''' </summary>
    Public Function StockTaker_GetSubCategories2(szCompanyCode As String, szLocation As String, lDeviceID As Integer, szUserName As String, szPassword As String) As SoapApis.EposDataImport.cStockTaker_GetStockDataResult

        Dim objResult As SoapApis.EposDataImport.cStockTaker_GetStockDataResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If CheckVars(Me.CompanyCode, Me.LocationCode) Then

            If objSetUp.m_bResult Then
                Try
                    objResult = m_objService.StockTaker_GetSubCategories2(szCompanyCode, szLocation, lDeviceID, szUserName, szPassword)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 1754)
                End Try
            End If

        End If

        Return objResult

    End Function

    ''' <summary>
    ''' The Boolean starts as False, so a setup failure, a failed CheckVars or an exception all
    ''' return False. A caller cannot tell these apart from a False reply from the service.
    ''' </summary>
    Public Function StockTaker_Logoff(szTokenID As String) As Boolean

        Dim bresult As Boolean
        Dim objSetUp As cSetupServiceResult = SetupService()

        If CheckVars(Me.CompanyCode, Me.LocationCode) = True Then

            If objSetUp.m_bResult Then
                Try
                    bresult = m_objService.StockTaker_Logoff(szTokenID)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 1754)
                End Try
            End If

        End If

        Return bresult

    End Function

    ''' <summary>
    ''' A Nothing objEcrRec skips the call and returns Nothing. Otherwise the service receives the
    ''' terminal number, IP address and description from the record, along with the global version
    ''' string and a fixed application type.
    ''' </summary>
    Public Function StockTaker_Logon(objEcrRec As cECRRec) As SoapApis.EposDataImport.cStockTakerLogonResult

        Dim objLogonResult As SoapApis.EposDataImport.cStockTakerLogonResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If objEcrRec IsNot Nothing Then

            If CheckVars(Me.CompanyCode, Me.LocationCode) = True Then
                If objSetUp.m_bResult Then
                    Try
                        objLogonResult = m_objService.StockTaker_Logon(Me.CompanyCode, Me.LocationCode, objEcrRec.EcrNo, SoapApis.EposDataImport.eApplicationType.PosLinkStockTaker, gblOptions.szVersionString, objEcrRec.IPAddress, objEcrRec.Description)
                        InternetBackOnLine()
                    Catch ex As Exception
                        HandleException(ex, 1754)
                    End Try
                End If
            End If

        End If

        Return objLogonResult

    End Function

#End Region

#Region "New Resend + New Receive Methods"

    ''' <summary>
    ''' Resends one block of data. iBlockNo, lBytesSent and lTotalFileSize are forwarded so the
    ''' service can place the block within the whole file. The timeout is raised for this call.
    ''' </summary>
    Public Function ReSendSales(szCompanyCode As String, szLocation As String, iTerminalNo As Integer, iDay As Integer, iMonth As Integer, iYear As Integer,
                                arrBuff As Byte(), lDataLen As Long, szComputerID As String, iCompressType As Integer, eType As SoapApis.EposDataImport.eResendDataType, iBlockNo As Integer, lBytesSent As Long, lTotalFileSize As Long) As SoapApis.EposDataImport.eNumReturnStatus

        Dim objResult As SoapApis.EposDataImport.eNumReturnStatus = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()
        If CheckVars(szCompanyCode, szLocation) = True Then

            If objSetUp.m_bResult Then

                Try
                    ' 120 seconds becomes 120000 ms. An exception from setting it is discarded, so
                    ' the upload still goes ahead with the timeout that SetupService applied.
                    m_objService.Timeout = 120 * 1000
                Catch ex As Exception

                End Try

                Try
                    objResult = m_objService.ResendSalesV2(szCompanyCode, szLocation, iTerminalNo, iDay, iMonth, iYear, arrBuff, lDataLen, szComputerID, iCompressType, eType, iBlockNo, lBytesSent, lTotalFileSize)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 1754)
                End Try

            End If

        End If

        ' Any failure becomes a HandledError status carrying LastException.
        If objResult Is Nothing Then
            objResult = New SoapApis.EposDataImport.eNumReturnStatus
            objResult.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.HandledError
            objResult.m_szMessage = LastException
        End If

        Return objResult

    End Function

#End Region

    ''' <summary>
    ''' Called after every remote call that returns without throwing. It sets the global comms flag
    ''' to True and writes the flag only when it is currently False.
    ''' </summary>
    Private Sub InternetBackOnLine()

        If gblOptions.objInternetCommsStatus.CommsOK = False Then
            gblOptions.objInternetCommsStatus.CommsOK = True
        End If

    End Sub

    ''' <summary>
    ''' Same gating and fallback as ReceivePosLinkFile, but sent through the v3 journal operation
    ''' with bDeleteFirst and no session number.
    ''' </summary>
    Public Function ReceivePosLinkJournal(szCompanyCode As String, szLocation As String, iTerminalNo As Integer, iDay As Integer, iMonth As Integer, iYear As Integer, szFileName As String, arrBuff As Byte(), lDataLen As Long, bDeleteFirst As Boolean, szComputerID As String, iThisTerminalNo As Integer, iCompresseType As Integer) As SoapApis.EposDataImport.eNumReturnStatus

        Dim objResult As SoapApis.EposDataImport.eNumReturnStatus = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If cCompanyResultCheck.CompanyCodeValid(szCompanyCode, cGlobalOptions.GetOption.SalesPostingServiceURL) = False Then
            LastException = "Invalid Company Code"
        Else

            If CheckVars(szCompanyCode, szLocation) Then

                If objSetUp.m_bResult Then
                    Try
                        objResult = m_objService.ReceivePosLinkJournalv3(szCompanyCode, szLocation, iTerminalNo, iDay, iMonth, iYear, szFileName, arrBuff, lDataLen, bDeleteFirst, szComputerID, iThisTerminalNo, iCompresseType)
                        InternetBackOnLine()
                    Catch ex As Exception
                        HandleException(ex, 1109)
                    End Try
                End If

            End If
        End If

        If objResult Is Nothing Then
            objResult = New SoapApis.EposDataImport.eNumReturnStatus
            objResult.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.HandledError
            objResult.m_szMessage = LastException
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Same gating as the other Receive methods. szInstanceID goes right after the terminal number
    ''' in the service call. Unlike the other Receive methods, no fallback status is built, so any
    ''' failure returns Nothing.
    ''' </summary>
    Public Function ReceivePosLinkTransaction(szCompanyCode As String, szLocation As String, iTerminalNo As Integer, iDay As Integer, iMonth As Integer, iYear As Integer, szFileName As String, arrBuff As Byte(), lDataLen As Long, bDeleteFirst As Boolean, szComputerID As String, iThisTerminalNo As Integer, szInstanceID As String, iCompressType As Integer) As SoapApis.EposDataImport.eNumReturnStatus

        Dim objResult As SoapApis.EposDataImport.eNumReturnStatus = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If cCompanyResultCheck.CompanyCodeValid(szCompanyCode, cGlobalOptions.GetOption.SalesPostingServiceURL) = False Then
            LastException = "Invalid Company Code"
        Else
            If CheckVars(szCompanyCode, szLocation) Then
                If objSetUp.m_bResult Then
                    Try
                        objResult = m_objService.ReceivePosLinkTransaction(szCompanyCode, szLocation, iTerminalNo, szInstanceID, iDay, iMonth, iYear, szFileName, arrBuff, lDataLen, szComputerID, iThisTerminalNo, iCompressType)
                        InternetBackOnLine()
                    Catch ex As Exception
                        HandleException(ex, 1109)
                    End Try
                End If
            End If
        End If

        Return objResult

    End Function

    ''' <summary>
    ''' Date parts are forwarded as given. A failure becomes a HandledError result carrying
    ''' LastException.
    ''' </summary>
    Public Function GetTAList(szCompanyCode As String, szLocation As String, iTerminalNo As Integer, iDay As Integer, iMonth As Integer, iYear As Integer, bOnlyReturnNotClockedOff As Boolean) As SoapApis.EposDataImport.cGetTARecordsResult

        Dim objResult As SoapApis.EposDataImport.cGetTARecordsResult = Nothing
        Dim objSetUp As cSetupServiceResult = SetupService()

        If CheckVars(szCompanyCode, szLocation) Then

            If objSetUp.m_bResult Then
                Try
                    objResult = m_objService.GetTAListV2(szCompanyCode, szLocation, iTerminalNo, iDay, iMonth, iYear, bOnlyReturnNotClockedOff)
                    InternetBackOnLine()
                Catch ex As Exception
                    HandleException(ex, 1999)
                End Try
            End If

        End If

        If objResult Is Nothing Then
            objResult = New SoapApis.EposDataImport.cGetTARecordsResult
            objResult.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.HandledError
            objResult.m_szMessage = LastException
        End If

        Return objResult

    End Function

#Region " IDisposable Support "

    ''' <summary>
    ''' Disposes the shared client and sets the field to Nothing. Because SetupService creates a new
    ''' client whenever the field is Nothing, a later call on this instance gets a fresh client.
    ''' </summary>
    Private Sub CloseService()

        If m_objService IsNot Nothing Then
            m_objService.Dispose()
            m_objService = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Makes CloseService run only on the first Dispose. Later calls only set the flag again.
    ''' </summary>
    Private disposedValue As Boolean = False ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The disposing argument is not consulted. The client is closed on the first call
        ' whichever value is passed.
        If Not Me.disposedValue Then
            CloseService()
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Stores the identity, credentials and proxy on the inherited members and chooses the
    ''' connection settings. It then builds m_szKey from the values set above it.
    ''' </summary>
    Public Sub New(szCompanyCode As String, szLocation As String, objThisEcr As cECRRec, szAppPath As String, szUserName As String, szPassword As String, objLicenceInfo As cLicenceInfo, szVersionString As String, objProxy As SoapApis.SoapApis.cProxy.cGetProxyResult)

        m_objThisEcr = objThisEcr

        m_eLogId = cLog.eLogType.WebSale
        AppPath = szAppPath

        Me.CompanyCode = szCompanyCode
        Me.LocationCode = szLocation

        Me.UserName = szUserName
        Me.Password = szPassword

        m_objProxy = objProxy

        ' A proxy result, when given, decides keep-alive and chunking. Otherwise the global flags
        ' decide. In both cases keep-alive is the negation of a disable flag.
        If objProxy IsNot Nothing Then
            KeepAliveService = Not (objProxy.m_bDisableKeepAliveOnWebServices)
            SendChunked = objProxy.m_bSendDataInChunksOnWebServices
        Else
            KeepAliveService = Not (EposDatabase.cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.DisableKeepAliveOnWebServices))
            SendChunked = EposDatabase.cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.SendDataInChunksOnWebServices)
        End If

        ' TerminalNo and ComputerID are assigned only when their sources are present. They must be
        ' set before m_szKey is built, because both are part of the key.
        If objThisEcr IsNot Nothing Then
            Me.TerminalNo = objThisEcr.EcrNo
        End If
        If objLicenceInfo IsNot Nothing Then
            ComputerID = objLicenceInfo.PcSerialNo
        End If

        ' Joins company, location, terminal, user name, password, computer ID and a trailing 1,
        ' with Chr(3) between each, then passes the result through DesEncryption.Encrypt. The key
        ' is built once here, so later changes to these members do not reach it.
        m_szKey = Me.CompanyCode + Chr(3) + Me.LocationCode + Chr(3) + CStr(Me.TerminalNo) + Chr(3) + Me.UserName + Chr(3) + Me.Password + Chr(3) + Me.ComputerID + Chr(3) + CStr(1)
        m_szKey = DesEncryption.Encrypt(m_szKey, "CHANGEME")

    End Sub

End Class
