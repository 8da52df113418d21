' Client for the PosLink ledger deposit SOAP service. It lists deposits by date, description or
' customer, creates customer ledgers, adds and removes deposits, uploads transaction detail files
' and tests the service. Each call runs SetupService to create or reuse one
' cPosLinkLedgerSoapRequests aimed at LoyaltyWebServiceURL (TestWebService may take an explicit
' URL), then checks company and location through CheckVars. The encrypted key built once in the
' constructor is passed as the caller identity. Success marks both internet and loyalty comms
' online. On failure most methods return Nothing, while TestWebService and
' PosLinkAddTransactionDetails return an error object carrying LastException.
Imports SoapApis.SoapApis
Imports SoapApis.LedgerReference
Imports EposDatabase

Public Class cPosLinkLedgerDepositRequests
    Inherits cSoapServiceBase
    Implements IDisposable

    ''' <summary>
    ''' Created by the first SetupService call and reused, with Url and Timeout reapplied each time,
    ''' until CloseService disposes it.
    ''' </summary>
    Private m_objService As cPosLinkLedgerSoapRequests = Nothing
    Private m_objThisEcr As EposDatabase.cECRRec = Nothing
    ''' <summary>
    ''' Encrypted identity string built once in the constructor and sent as the first argument of
    ''' every service call. Later changes to CompanyCode, UserName and the like are not reflected in
    ''' it.
    ''' </summary>
    Private m_szKey As String = String.Empty

    ''' <summary>
    ''' Date and time arrive as separate integers. The list is always requested with the
    ''' enabled-on-POS selection _1 and show-complete _TXT_YES, whatever the caller wants.
    ''' </summary>
    Public Function GetLedgerDepositList(ByVal iDay As Integer, ByVal iMonth As Integer, _
                                         ByVal iYear As Integer, ByVal iHour As Integer, _
                                         ByVal iMin As Integer, ByVal eLedgerListMode As enumLedgerDepositListMode) As cGetLedgerDepositListResult

        Dim objResult As cGetLedgerDepositListResult = Nothing
        ' Setup runs before CheckVars, so the client is created and configured even when the check
        ' then fails and Nothing is returned.
        Dim objSetupService As cSetupServiceResult = SetupService()
        ' When CheckVars rejects the company or location, no request is sent and the result stays
        ' Nothing.
        If CheckVars(CompanyCode, LocationCode) Then
            If objSetupService.m_bResult Then
                Try

                    objResult = m_objService.GetLedgerDepositList(m_szKey, iDay, iMonth, iYear, iHour, _
                                                     iMin, eLedgerListMode, eNumEnabledOnPosSelection._1, eNumShowCompleteSelection._TXT_YES)
                    InternetBackOnLine()
                Catch ex As Exception

                    HandleException(ex, 4158)
                End Try
            End If
        End If
        Return objResult

    End Function
    Public Function GetLedgerDepositListByDescription(ByVal iDay As Integer, ByVal iMonth As Integer, _
                                                 ByVal iYear As Integer, ByVal iHour As Integer, _
                                                 ByVal iMin As Integer, ByVal eLedgerListMode As enumLedgerDepositListMode, _
                                                 ByVal szDescription As String) As cGetLedgerDepositListResult

        Dim objResult As cGetLedgerDepositListResult = Nothing
        Dim objSetupService As cSetupServiceResult = SetupService()
        If CheckVars(CompanyCode, LocationCode) Then
            If objSetupService.m_bResult Then
                Try

                    ' This service call is sent the day, month and year, the list mode and the
                    ' description filter, but not the hour or minute.
                    objResult = m_objService.GetLedgerDepositListByDescription(m_szKey, iDay, iMonth, iYear, eLedgerListMode, eNumEnabledOnPosSelection._1, szDescription)
                    InternetBackOnLine()
                Catch ex As Exception

                    HandleException(ex, 4151)
                End Try
            End If
        End If
        Return objResult

    End Function

    ''' <summary>
    ''' Same fixed selection flags as GetLedgerDepositList; the customer number goes after the time
    ''' fields in the service call's argument order.
    ''' </summary>
    Public Function GetLedgerDepositListByCustomer(ByVal lCustomerNo As Long, ByVal iDay As Integer, ByVal iMonth As Integer, _
                                         ByVal iYear As Integer, ByVal iHour As Integer, _
                                         ByVal iMin As Integer, ByVal eLedgerListMode As enumLedgerDepositListMode) As cGetLedgerDepositListResult

        Dim objResult As cGetLedgerDepositListResult = Nothing
        Dim objSetupService As cSetupServiceResult = SetupService()
        If CheckVars(CompanyCode, LocationCode) Then
            If objSetupService.m_bResult Then
                Try

                    objResult = m_objService.GetLedgerDepositListByCustomer(m_szKey, iDay, iMonth, iYear, iHour, _
                                                     iMin, lCustomerNo, eLedgerListMode, eNumEnabledOnPosSelection._1, eNumShowCompleteSelection._TXT_YES)
                    InternetBackOnLine()
                Catch ex As Exception

                    HandleException(ex, 14782)
                End Try
            End If
        End If
        Return objResult
    End Function

    Public Function CreateLedgerForCustomer(ByVal lCustomerNo As Long, ByVal iDay As Integer, ByVal iMonth As Integer, _
                                         ByVal iYear As Integer) As cCreateLedgerForCustomerResult

        Dim objResult As cCreateLedgerForCustomerResult = Nothing
        Dim objSetupService As cSetupServiceResult = SetupService()
        If CheckVars(CompanyCode, LocationCode) Then
            If objSetupService.m_bResult Then
                Try

                    ' The service takes year, month, day, which is the reverse of this method's
                    ' parameter order; swapping them here would still compile.
                    objResult = m_objService.CreateLedgerForCustomer(m_szKey, lCustomerNo, iYear, iMonth, iDay)
                    InternetBackOnLine()
                Catch ex As Exception

                    HandleException(ex, 14782)
                End Try
            End If
        End If
        Return objResult
    End Function
#Region "Setup Service Functions"
    ''' <summary>
    ''' returns boolean result true for good setup, false for bad
    ''' </summary>
    ''' <param name="szURL">fully defined URL of service, null to read from global options</param>
    ''' <returns>true if setup</returns>
    ''' <remarks></remarks>
    Private Function SetupService(ByVal szURL As String) As cSetupServiceResult
        ' Passing Nothing falls back to the parameterless overload and LoyaltyWebServiceURL.
        If szURL Is Nothing Then
            Return SetupService()
        End If
        Dim objResult As New cSetupServiceResult
        objResult.m_bResult = True
        objResult.m_szError = String.Empty
        objResult.m_iTimeOutSeconds = cGlobalOptions.GetOption.LoyaltyWebServiceTimeout
        ClearExceptions()
        If m_objService Is Nothing Then
            Try
                m_objService = New cPosLinkLedgerSoapRequests
            Catch ex As Exception
                LastException = ex.Message
                objResult.m_bResult = False
            End Try
        End If
        If Not m_objService Is Nothing Then

            Try
                If Not szURL.EndsWith("/") Then
                    szURL &= "/"
                End If
                m_objService.Url = szURL & "PosLinkLedgerDepositService.asmx"
            Catch ex As Exception
                LastException = ex.Message

                objResult.m_bResult = False
            End Try
            If objResult.m_bResult Then

                ' The loyalty timeout option is in seconds, so 30 becomes a 30000 ms client
                ' timeout.
                m_objService.Timeout = cGlobalOptions.GetOption.LoyaltyWebServiceTimeout * 1000
                m_objService.Proxy = m_objProxy
                m_objService.KeepAliveService = KeepAliveService
                m_objService.SendChunked = SendChunked
            End If


        End If
        If Not objResult.m_bResult Then
            objResult.m_szError = cUsrTxt.Txt("Web Service Error") & vbCrLf & LastException
        End If
        Return objResult
    End Function

    ''' <summary>
    ''' Never returns Nothing: if setup fails or the call throws, an error result holding
    ''' _TXT_ERROR, LastException and an empty version is built. CheckVars is not consulted here.
    ''' </summary>
    Public Function TestWebService(ByVal szURL As String) As cServiceTestResult
        Dim objResult As cServiceTestResult = Nothing
        Dim objSetupService As cSetupServiceResult = SetupService(szURL)

        If objSetupService.m_bResult Then
            Try
                objResult = m_objService.ServiceTest(m_szKey)
                InternetBackOnLine()
            Catch ex As Exception
                HandleException(ex, 994)
            End Try
        End If

        If objResult Is Nothing Then
            objResult = New cServiceTestResult
            objResult.m_eCompanyError = eNumErrorStatus._TXT_ERROR
            objResult.m_szCompanyError = LastException
            objResult.m_szVersion = String.Empty
        ElseIf objResult.m_eCompanyError = eNumErrorStatus.NoError Then
            ' Only a NoError reply records the company code as valid for this URL. When szURL is
            ' Nothing, the configured URL was tested, but Nothing is what gets recorded.
            cCompanyResultCheck.SetCompanyCodeValid(CompanyCode, True, szURL)
        End If
        Return objResult

    End Function
#End Region


    ''' <summary>
    ''' Sends a byte buffer, its length and a file name for the given date. Instead of Nothing,
    ''' failure yields a cServiceCallResult with _TXT_ERROR and the last exception text, so callers
    ''' can always read m_eErrorCode.
    ''' </summary>
    Public Function PosLinkAddTransactionDetails(ByVal iDay As Integer, ByVal iMonth As Integer, _
                                      ByVal iYear As Integer, _
                                      ByVal szFileName As String, ByVal arrBuff As Byte(), _
                                      ByVal lDataLen As Long) As cServiceCallResult

        Dim objResult As cServiceCallResult = Nothing
        Dim objSetupService As cSetupServiceResult = SetupService()
        If CheckVars(CompanyCode, LocationCode) Then
            If objSetupService.m_bResult Then
                Try
                    objResult = m_objService.PosLinkAddTransactionDetails(m_szKey, iDay, iMonth, iYear, szFileName, arrBuff, lDataLen)
                    InternetBackOnLine()
                Catch ex As Exception

                    HandleException(ex, 10651)
                End Try

            End If
        End If
        If objResult Is Nothing Then
            objResult = New cServiceCallResult
            objResult.m_eErrorCode = eNumErrorStatus._TXT_ERROR
            objResult.m_szError = LastException
        End If
        Return objResult
    End Function
    Public Function AddNewLedgerDeposit(ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, _
                                        ByVal iHour As Integer, ByVal iMin As Integer, ByVal lClerkID As Long, _
                                        ByVal szClerkDesc As String, ByVal dValue As Double, _
                                        ByVal objRec As cLedgerDepositListRec, _
                                        ByVal eUseType As eLedgerDepositTakeUseType, _
                                        ByVal iMediaNo As Integer, _
                                        ByVal bIsRefund As Boolean, _
                                        ByVal szCurrency As String) As cLedgerDepositResult

        Dim objResult As cLedgerDepositResult = Nothing
        Dim objSetupService As cSetupServiceResult = SetupService()

        ' Location must be filled before sending: a Nothing or zero-length location becomes this
        ' client's LocationCode. The Nothing check has to come first because reading Length on
        ' Nothing would throw. The caller's record is changed in place.
        If objRec.m_szLocation Is Nothing Then ' cause sql field null but xml field nullable
            objRec.m_szLocation = LocationCode
        End If
        If objRec.m_szLocation.Length = 0 Then
            objRec.m_szLocation = LocationCode
        End If
        If CheckVars(CompanyCode, LocationCode) Then
            If objSetupService.m_bResult Then
                Try

                    ' The argument after iMediaNo is always True here; the other arguments pass
                    ' straight through in the service's order.
                    objResult = m_objService.AddNewLedgerDeposit(m_szKey, iDay, iMonth, iYear, iHour, _
                                iMin, lClerkID, szClerkDesc, dValue, _
                                                    objRec, eUseType, iMediaNo, True, bIsRefund, szCurrency)

                    InternetBackOnLine()
                Catch ex As Exception

                    HandleException(ex, 4208)
                End Try
            End If
        End If
        Return objResult

    End Function


    Public Function RemoveLedgerDeposit(ByVal lDetID As Long, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, _
                                                        ByVal iHour As Integer, ByVal iMin As Integer, ByVal szCurrency As String) As cLedgerDepositResult

        Dim objResult As cLedgerDepositResult = Nothing
        Dim objSetupService As cSetupServiceResult = SetupService()
        If CheckVars(CompanyCode, LocationCode) Then
            If objSetupService.m_bResult Then
                Try

                    ' The deposit line is identified by lDetID; the date, time and currency go
                    ' with it, and the result is Nothing on any failure.
                    objResult = m_objService.RemoveLedgerDeposit(m_szKey, lDetID, iDay, iMonth, iYear, iHour, _
                                                     iMin, szCurrency)

                    InternetBackOnLine()
                Catch ex As Exception

                    HandleException(ex, 17652)
                End Try
            End If
        End If
        Return objResult

    End Function

    ''' <summary>
    ''' returns boolean result true for good setup, false for bad
    ''' uses default webservice address from global options
    ''' </summary>
    ''' <returns>true if setup</returns>
    ''' <remarks></remarks>
    Private Function SetupService() As cSetupServiceResult
        Dim objResult As New cSetupServiceResult
        objResult.m_bResult = True
        objResult.m_szError = String.Empty
        ClearExceptions()
        If m_objService Is Nothing Then
            Try
                m_objService = New cPosLinkLedgerSoapRequests
            Catch ex As Exception
                LastException = ex.Message
                objResult.m_bResult = False
            End Try
        End If
        If Not m_objService Is Nothing Then

            ' Here a configured URL of five characters or fewer fails with "Invalid WebService URL
            ' Setup", while the URL overload has no such check.
            If (cGlobalOptions.GetOption.LoyaltyWebServiceURL.Length > 5) Then

                Try
                    m_objService.Url = If(cGlobalOptions.GetOption.LoyaltyWebServiceURL.EndsWith("/"), cGlobalOptions.GetOption.LoyaltyWebServiceURL, cGlobalOptions.GetOption.LoyaltyWebServiceURL & "/") & "PosLinkLedgerDepositService.asmx"
                Catch ex As Exception
                    LastException = ex.Message
                    objResult.m_bResult = False
                End Try
                If objResult.m_bResult Then
                    m_objService.Timeout = cGlobalOptions.GetOption.LoyaltyWebServiceTimeout * 1000
                    m_objService.Proxy = m_objProxy
                    m_objService.KeepAliveService = KeepAliveService
                    m_objService.SendChunked = SendChunked
                End If

            Else
                LastException = "Invalid WebService URL Setup"
                objResult.m_bResult = False
            End If
        End If
        If Not objResult.m_bResult Then
            objResult.m_szError = cUsrTxt.Txt("Web Service Error") & vbCrLf & LastException
        End If
        Return objResult
    End Function


    ''' <summary>
    ''' Unlike the connection client, a successful ledger call sets both the general internet flag
    ''' and the loyalty comms flag back to OK, each only if its status object exists.
    ''' </summary>
    Private Sub InternetBackOnLine()
        If Not gblOptions.objInternetCommsStatus Is Nothing Then
            If gblOptions.objInternetCommsStatus.CommsOK = False Then
                gblOptions.objInternetCommsStatus.CommsOK = True

            End If
        End If
        If Not gblOptions.objLoyaltyCommsStatus Is Nothing Then
            If gblOptions.objLoyaltyCommsStatus.CommsOK = False Then
                gblOptions.objLoyaltyCommsStatus.CommsOK = True

            End If
        End If
    End Sub
    Private Sub CloseService()
        If Not m_objService Is Nothing Then
            ' After disposing, the field is cleared so that a later SetupService would build a
            ' fresh client.
            m_objService.Dispose()
            m_objService = Nothing
        End If
    End Sub

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' CloseService runs only the first time; further Dispose calls just leave disposedValue
        ' True.
        If Not Me.disposedValue Then
            CloseService()
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Proxy handling matches the connection client: a given proxy result decides keep-alive and
    ''' chunking, otherwise the global flags do. ComputerID comes from the licence PC serial number
    ''' when licence info is supplied.
    ''' </summary>
    Public Sub New(ByVal objThisEcr As cECRRec, ByVal szAppPath As String, ByVal szCompanyCode As String, ByVal szLocation As String, ByVal szUserName As String, _
                   ByVal szPassword As String, ByVal objLicenceInfo As cLicenceInfo, ByVal szVersionString As String, ByVal objProxy As cProxy.cGetProxyResult)

        m_objThisEcr = objThisEcr
        AppPath = szAppPath
        CompanyCode = szCompanyCode
        UserName = szUserName
        Password = szPassword
        LocationCode = szLocation
        m_objProxy = objProxy
        If Not objProxy Is Nothing Then
            KeepAliveService = Not objProxy.m_bDisableKeepAliveOnWebServices
            SendChunked = objProxy.m_bSendDataInChunksOnWebServices
        Else
            KeepAliveService = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.DisableWebServiceKeepalive) = False
            SendChunked = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.WebServiceSendChunk)
        End If

        If Not objThisEcr Is Nothing Then
            TerminalNo = m_objThisEcr.EcrNo
        End If
        If Not objLicenceInfo Is Nothing Then
            ComputerID = objLicenceInfo.PcSerialNo
        End If

        ' Fields are joined with ChrW(3) in a fixed order: company, location, terminal, user,
        ' password, computer ID, then 1. For example, company "AB", location "01", terminal 3,
        ' user "u", password "p" and ID "X9" give AB|01|3|u|p|X9|1, with | standing for ChrW(3). A
        ' missing ECR record or licence leaves the terminal or ID field at its default.
        m_szKey = CompanyCode & ChrW(3) & LocationCode & ChrW(3) & TerminalNo & _
                    ChrW(3) & UserName & ChrW(3) & Password _
               & ChrW(3) & ComputerID & ChrW(3) & 1
        ' Only the encrypted form from DesEncryption.Encrypt is kept in m_szKey, and that is what
        ' every call sends.
        m_szKey = DesEncryption.Encrypt(m_szKey, "XXXXXXXX")
    End Sub
End Class
