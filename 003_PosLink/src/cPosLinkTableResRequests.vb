' Client for a table-reservation SOAP service. The constructor stores the company, location,
' terminal and credential details, and packs them into one encrypted key that is sent as the first
' argument of every call. Each request method first runs SetupService, which creates the proxy on
' first use. Setup also points the proxy at the base URL plus a fixed .asmx path and applies the
' auth header, timeout, proxy and connection options. The request is sent only if CheckVars also
' passes. A successful call marks the global comms statuses as back online. A failure goes to
' HandleException and the method returns Nothing, except TestWebService, which builds an error
' result instead.
Option Strict On

Imports System
Imports EposDatabase

Imports SoapApis.SoapApis
Imports SoapApis

Public Class cPosLinkTableResRequests
    Inherits cSoapServiceBase
    Implements IDisposable

#Region "Private Variables"

    Private m_objService As cPosLinkTableResSoapRequests = Nothing
    Private m_objThisEcr As cECRRec = Nothing
    ''' <summary>
    ''' Holds the encrypted key built once in the constructor; it is reused unchanged for every
    ''' request.
    ''' </summary>
    Private m_szKey As String = String.Empty

#End Region

#Region "Methods and functions"

    Private Function SetupService(ByVal szURL As String) As cSetupServiceResult

        Dim objResult As New cSetupServiceResult()
        objResult.m_bResult = True
        objResult.m_szError = String.Empty
        ' The result also carries the timeout in seconds, taken from the loyalty web service
        ' timeout option.
        objResult.m_iTimeOutSeconds = cGlobalOptions.GetOption.LoyaltyWebServiceTimeout

        ClearExceptions()

        If m_objService Is Nothing Then
            Try
                m_objService = New cPosLinkTableResSoapRequests()
            Catch ex As Exception
                LastException = ex.Message
                objResult.m_bResult = False
            End Try
        End If

        If m_objService IsNot Nothing Then
            Try
                If Not szURL.EndsWith("/") Then
                    szURL &= "/"
                End If
                m_objService.Url = szURL & "LoyaltyWebService/PosLinkTableResService.asmx"
            Catch ex As Exception
                LastException = ex.Message
                objResult.m_bResult = False
            End Try

            If objResult.m_bResult Then
                m_objService.UserAgent = "PosLink"
                m_objService.AuthHeader = MakeAuthHeader()
            End If


            If objResult.m_bResult Then

                ' Here the timeout is always set from the global option, with seconds converted to
                ' milliseconds.
                m_objService.Timeout = 1000 * cGlobalOptions.GetOption.LoyaltyWebServiceTimeout

                Dim objResult2 As cProxy.cGetProxyResult = cProxy.GetProxy(m_objThisEcr)
                If objResult2.m_bOK Then
                    m_objService.Proxy = objResult2.m_objProxy
                End If

                'These should not be done in the constructor
                m_objService.KeepAliveService = KeepAliveService
                m_objService.SendChunked = SendChunked

            End If

        End If

        If objResult.m_bResult = False Then
            objResult.m_szError = cUsrTxt.Txt("Web Service Error") & vbNewLine & LastException
        End If

        Return objResult

    End Function

#Region "Request Methods"

    ''' <summary>
    ''' Takes the URL as a parameter instead of using the stored URL, so a candidate address can be
    ''' tested; setup still stores that address on the shared proxy.
    ''' </summary>
    Public Function TestWebService(ByVal szURL As String) As PosLinkTableResWebService.cServiceTestResult
        Dim objResult As PosLinkTableResWebService.cServiceTestResult = Nothing


        Dim objSetupResult As cSetupServiceResult = SetupService(szURL)
        If objSetupResult.m_bResult = True Then
            Try
                objResult = m_objService.ServiceTest(m_szKey)
                ' This is reached only when the call returns without throwing, so a successful
                ' reply clears any earlier offline state.
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 994)
            End Try
        End If

        ' if we have got an exception a network error or failure of some sort, so create a response to return.
        If (objResult Is Nothing) Then
            ' Callers never receive Nothing; a failed setup or call produces a result flagged as a
            ' company error that carries the last exception text.
            objResult = New PosLinkTableResWebService.cServiceTestResult()
            objResult.m_bCompanyError = True
            objResult.m_szCompanyError = LastException
            objResult.m_szVersion = String.Empty
        ElseIf Not objResult.m_bCompanyError Then
            'Save the flag in the database so we can do a db only check in future
            cCompanyResultCheck.SetCompanyCodeValid(CompanyCode, True, szURL)
        End If

        Return objResult
    End Function
    Public Function SetCheckedInState(ByVal dtBusDate As DateTime, ByVal lTableNo As Int64, ByVal szBookingRes As String, ByVal eStatus As PosLinkTableResWebService.eCheckInStatus, ByVal lCashedOffTablesID As Int64) As PosLinkTableResWebService.cSetCheckInStatusResult

        Dim objResult As PosLinkTableResWebService.cSetCheckInStatusResult = Nothing

        Dim objSetupResult As cSetupServiceResult = SetupService(URL)
        ' SetupService has already run before CheckVars is checked; both the company and location
        ' check and the setup must succeed for the request to be sent.
        If CheckVars(CompanyCode, LocationCode) AndAlso objSetupResult.m_bResult Then
            Try
                ' The service takes the business date as separate day, month, year, hour and
                ' minute integers rather than a DateTime.
                objResult = m_objService.SetCheckInStatus(m_szKey, szBookingRes, lTableNo, dtBusDate.Day, dtBusDate.Month, dtBusDate.Year, dtBusDate.Hour, dtBusDate.Minute, eStatus, lCashedOffTablesID)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 9092)
            End Try
        End If

        Return objResult
    End Function

    Public Function GetCashedOffTables(ByVal dtBusDate As Date, ByVal eType As PosLinkTableResWebService.eNumCashedOffTablesType) As PosLinkTableResWebService.cGetCashedOffTablesResult

        Dim objResult As PosLinkTableResWebService.cGetCashedOffTablesResult = Nothing

        Dim objSetupResult As cSetupServiceResult = SetupService(URL)
        If CheckVars(CompanyCode, LocationCode) AndAlso objSetupResult.m_bResult Then
            Try
                ' Only the day, month and year are sent, so the time part of dtBusDate has no
                ' effect here.
                objResult = m_objService.GetCashedOffTables(m_szKey, dtBusDate.Day, dtBusDate.Month, dtBusDate.Year, eType)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 9133)
            End Try
        End If

        Return objResult

    End Function

    Public Function GetBookingInfo(ByVal szBookingRef As String) As PosLinkTableResWebService.cGetBookingInfoResult

        Dim objResult As PosLinkTableResWebService.cGetBookingInfoResult = Nothing

        Dim objSetupResult As cSetupServiceResult = SetupService(URL)
        If CheckVars(CompanyCode, LocationCode) AndAlso objSetupResult.m_bResult Then
            Try
                objResult = m_objService.GetBookingInfo(m_szKey, szBookingRef)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 9110)
            End Try
        End If

        Return objResult

    End Function


    Public Function GetBookings(ByVal dtBusDate As DateTime) As PosLinkTableResWebService.cGetBookingsResult
        Dim objResult As PosLinkTableResWebService.cGetBookingsResult = Nothing

        Dim objSetupResult As cSetupServiceResult = SetupService(URL)
        If CheckVars(CompanyCode, LocationCode) AndAlso objSetupResult.m_bResult Then
            Try
                ' Only the date part of dtBusDate is sent, as separate day, month and year values.
                objResult = m_objService.GetLiveResBookings(m_szKey, dtBusDate.Day, dtBusDate.Month, dtBusDate.Year)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 5420)
            End Try
        End If

        Return objResult
    End Function

#End Region

    Private Sub InternetBackOnLine()
        ' Each status object is skipped when Nothing and is written only when it is currently
        ' marked as failed.
        If gblOptions.objInternetCommsStatus IsNot Nothing AndAlso gblOptions.objInternetCommsStatus.CommsOK = False Then
            gblOptions.objInternetCommsStatus.CommsOK = True
        End If
        If gblOptions.objLoyaltyCommsStatus IsNot Nothing AndAlso gblOptions.objLoyaltyCommsStatus.CommsOK = False Then
            gblOptions.objLoyaltyCommsStatus.CommsOK = True
        End If
    End Sub

#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean = False

    ' IDisposable
    Private Sub CloseService()
        If (m_objService IsNot Nothing) Then
            m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            Me.CloseService()
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Constructors"

    Public Sub New(ByVal objThisEcr As cECRRec, ByVal szAppPath As String, ByVal szCompanyCode As String, ByVal szLocation As String, ByVal szUserName As String, ByVal szPassword As String, ByVal objLicenceInfo As cLicenceInfo, ByVal szGblFlagsURL As String)

        m_objThisEcr = objThisEcr
        AppPath = szAppPath
        CompanyCode = szCompanyCode
        UserName = szUserName
        Password = szPassword
        LocationCode = szLocation
        KeepAliveService = Not cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.DoNotKeepAliveWebServices)
        SendChunked = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.SendAsChunkedEncoding)

        ' The base-class URL is kept if already set; otherwise the domain derived from
        ' szGblFlagsURL is used.
        If URL Is Nothing Then
            URL = String.Empty
        End If
        If URL.Length = 0 Then
            URL = cCompanyResultCheck.DomainAndHttpFromURL(szGblFlagsURL)
        End If


        ' Without an ECR record or licence info, TerminalNo or ComputerID keep whatever the base
        ' class already holds when the key is built.
        If objThisEcr IsNot Nothing Then
            TerminalNo = m_objThisEcr.EcrNo
        End If

        If objLicenceInfo IsNot Nothing Then
            ComputerID = objLicenceInfo.PcSerialNo
        End If

        ' Seven values are joined in a fixed order, separated by [cChar].cETX: company, location,
        ' terminal, user name, password, computer ID and the CheckInOut open-on value. Changing
        ' the order or adding a field changes the key sent on every call.
        m_szKey = CompanyCode & [cChar].cETX & LocationCode & [cChar].cETX & CStr(TerminalNo) & [cChar].cETX & UserName & [cChar].cETX & Password & [cChar].cETX & ComputerID & [cChar].cETX & CStr(cConnectionObjects.eOpenOn.CheckInOut)
        ' Only the encrypted form is kept, and that form is what every request sends.
        m_szKey = cUtilities.Encrypt(m_szKey, "ENCRYPTION_KEY_PLACEHOLDER")

    End Sub

#End Region

End Class
