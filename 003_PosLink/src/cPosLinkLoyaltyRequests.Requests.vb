' Wraps the loyalty web service for the till. Most public members make one SOAP call through
' CallService, and the three card-lookup members build REST paths and pass them to RestRequest.
' Before each request, SetupService does three things: it builds the encrypted key once through
' MakeKey, points the shared m_objService client at the configured address with its timeout, proxy
' and connection options, and returns the base URL for REST use. CallService then checks the
' company and location and runs the call. On success it marks the internet as back online; on an
' exception it hands the error to HandleException and returns Nothing. Dispose releases the shared
' client.
Imports EposDatabase
Imports SoapApis
Imports SoapApis.PosLinkLoyaltyWebService

Partial Public Class cPosLinkLoyaltyRequests
    Implements IDisposable

    ''' <summary>
    ''' Created by the first SetupService and reused after that. Its Url is set again on every
    ''' setup, so it always points at the address the latest SetupService was given.
    ''' </summary>
    Private m_objService As cPosLinkLoyaltySoapRequests = Nothing
    ''' <summary>The encrypted credentials each loyalty service call starts with.</summary>
    Private m_szKey As String = String.Empty
    ''' <summary>
    ''' Set by the first Dispose, so the client is released at most once.
    ''' </summary>
    Private disposedValue As Boolean = False

#Region "Service setup"
    ''' <summary>Builds the key from the company, location, terminal, user and PC.</summary>
    Private Sub MakeKey()
        ' Before joining the fields, TerminalNo and ComputerID are refreshed from the current till
        ' and licence objects when they exist. Otherwise the values already held are used.
        If m_objThisEcr IsNot Nothing Then TerminalNo = m_objThisEcr.EcrNo
        If m_objLicenceInfo IsNot Nothing Then ComputerID = m_objLicenceInfo.PcSerialNo
        ' Seven fields are joined by Chr(3), and the last is the constant 1. Changing the field
        ' order or the separator changes every key sent to the service.
        m_szKey = CompanyCode & Chr(3) & LocationCode & Chr(3) & TerminalNo & Chr(3) & UserName & Chr(3) & Password & Chr(3) & ComputerID & Chr(3) & 1
        ' Only the encrypted text is kept in m_szKey; the plain joined fields are overwritten.
        m_szKey = DesEncryption.Encrypt(m_szKey, "CHANGEME")
    End Sub

    ''' <summary>
    ''' Points the SOAP client at szURL (or the loyalty service URL of the options), and gives the
    ''' same address, ending in "/", as the base of the REST calls.
    ''' </summary>
    Private Function SetupService(Optional ByVal szURL As String = "") As cSetupServiceResult
        Dim objResult As New cSetupServiceResult
        objResult.m_bResult = True
        ' The option is in seconds. It is multiplied by 1000 below for the client's millisecond
        ' Timeout, so 30 becomes 30000.
        objResult.m_iTimeOutSeconds = cGlobalOptions.GetOption.LoyaltyWebServiceTimeout
        ' Cleared first, so LastException reflects only this setup and the call that follows it.
        ClearExceptions()
        ' The key is built only while m_szKey is empty. Later calls reuse it, so company, user or
        ' terminal values changed after the first setup do not reach the key.
        If m_szKey.Length = 0 Then MakeKey()

        ' An empty argument falls back to the loyalty service URL in the global options, which is
        ' the path CallService always takes.
        If szURL.Length = 0 Then szURL = cGlobalOptions.GetOption.LoyaltyWebServiceURL
        ' At least six characters are required. A five-character address such as "abc/d" is
        ' rejected, and so is an empty options URL.
        If szURL.Length > 5 Then
            ' The address is normalised to end in "/": "abc/def" becomes "abc/def/". The SOAP
            ' endpoint is then "abc/def/PosLinkLoyaltyService.asmx", and the same base goes to the
            ' REST calls.
            If Not szURL.EndsWith("/") Then szURL &= "/"
            objResult.m_szBaseURL = szURL
            Try
                ' The client is created only once; the later lines reconfigure it on every setup.
                If m_objService Is Nothing Then m_objService = New cPosLinkLoyaltySoapRequests
                m_objService.Url = szURL & "PosLinkLoyaltyService.asmx"
                m_objService.Timeout = objResult.m_iTimeOutSeconds * 1000
                m_objService.Proxy = m_objProxy
                m_objService.KeepAliveService = KeepAliveService
                m_objService.SendChunked = SendChunked
            Catch ex As Exception
                ' Any failure while configuring the client becomes a failed result rather than an
                ' exception, with its message kept for m_szError.
                LastException = ex.Message
                objResult.m_bResult = False
            End Try
        Else
            ' An address that is too short fails without touching the client.
            LastException = "Invalid WebService URL Setup"
            objResult.m_bResult = False
        End If
        ' The error text (the translated heading, a line break and LastException) is filled only
        ' on failure; on success m_szError is left unset.
        If Not objResult.m_bResult Then objResult.m_szError = cUsrTxt.Txt("Web Service Error") & vbCrLf & LastException
        Return objResult
    End Function

    ''' <summary>
    ''' Runs one call of the loyalty SOAP service when the service is set up, marking the internet
    ''' back online; Nothing (LastException set) when it can't be made.
    ''' </summary>
    Private Function CallService(Of T)(ByVal objCall As Func(Of cPosLinkLoyaltySoapRequests, T), ByVal iLineNo As Integer) As T
        ' AndAlso means CheckVars runs only after a successful setup. If either fails, no call is
        ' made and Nothing is returned.
        If SetupService().m_bResult AndAlso CheckVars(CompanyCode, LocationCode) Then
            Try
                ' The delegate gets the configured client, so every public member only supplies
                ' its own service method and arguments.
                Dim objResult As T = objCall(m_objService)
                ' The internet is reported back online only when the call returns without
                ' throwing.
                InternetBackOnLine()
                Return objResult
            Catch ex As Exception
                ' Each public member passes its own distinct number (102 to 131) with the
                ' exception, so the caller that failed can be told apart.
                HandleException(ex, iLineNo)
            End Try
        End If
        ' Reached on every failure path. Callers must test for Nothing, because the service's own
        ' error fields are not available then.
        Return Nothing
    End Function

    ''' <summary>
    ''' Releases the client whatever the value of disposing, and only on the first call. A second
    ''' Dispose does nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue AndAlso m_objService IsNot Nothing Then
            m_objService.Dispose()
            m_objService = Nothing
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Service"
    ''' <summary>
    ''' Checks the address passed in rather than the options URL. Unlike CallService it skips
    ''' CheckVars and never returns Nothing. It leaves m_objService pointing at szURL until the next
    ''' SetupService() call moves it back to the options address.
    ''' </summary>
    Public Function TestWebService(ByVal szURL As String) As Loyalty.ServiceTestResult
        Dim objResult As Loyalty.ServiceTestResult = Nothing
        If SetupService(szURL).m_bResult Then
            Try
                objResult = m_objService.ServiceTest(m_szKey)
                InternetBackOnLine()
            Catch ex As Exception
                ' 101 identifies this test call to HandleException, next to the numbers 102 to 131
                ' used by the CallService members.
                HandleException(ex, 101)
            End Try
        End If
        If objResult Is Nothing Then
            ' Setup and call failures alike are reported as a company error of eError carrying the
            ' LastException text, so callers always get a result to read.
            objResult = New Loyalty.ServiceTestResult With {.m_eCompanyError = Loyalty.eNumErrorStatus.eError, .m_szCompanyError = LastException}
        End If
        Return objResult
    End Function

    Public Function CheckCompanyCode() As Loyalty.ServiceCallResult
        ' Returns Nothing when setup, CheckVars or the call fails.
        Return CallService(Function(s) s.CheckCompanyCode(m_szKey), 102)
    End Function
#End Region

#Region "Cards and points"
    ''' <summary>
    ''' A card's details from the loyalty service: the card, its scheme, rewards, stamp cards and
    ''' restrictions, and its customer. With bOffLine (comms known to be down) nothing is asked
    ''' and Nothing is returned.
    ''' </summary>
    Public Function PosLinkGetCardDetails(ByVal szCardNo As String, ByVal iBusDay As Integer, ByVal iBusMonth As Integer, ByVal iBusYear As Integer,
                                          ByVal bAllowAddCardIfNotFound As Boolean, ByVal lClerkID As Long, ByVal bOffLine As Boolean) As GetCardDetailsResult
        ' Offline lookups return at once, without running SetupService or reaching the service.
        If bOffLine Then Return Nothing
        ' Company, location and card number are URL-escaped. The business date is year-month-day
        ' without zero padding, so month 3, day 5 ends in "-3-5". The Booleans are written as True
        ' or False.
        Dim szPath As String = "loyalty/carddetails/" & Uri.EscapeDataString(CompanyCode) & "/" & Uri.EscapeDataString(LocationCode) & "/" & TerminalNo &
                               "?cardno=" & Uri.EscapeDataString(szCardNo) & "&busdate=" & iBusYear & "-" & iBusMonth & "-" & iBusDay &
                               "&allowadd=" & bAllowAddCardIfNotFound & "&clerk=" & lClerkID
        ' A fresh setup result, with its success flag, base URL, timeout and error text, goes to
        ' RestRequest with the relative path.
        Return RestRequest(Of GetCardDetailsResult)(SetupService(), szPath, False)
    End Function

    ''' <summary>
    ''' The details of the card of the customer with this email (and name, phone and birth date),
    ''' added when not found and bAllowAddCardIfNotFound is set.
    ''' </summary>
    Public Function PosLinkGetCardDetailsByEmail(ByVal szEmail As String, ByVal szFirstName As String, ByVal szLastName As String, ByVal szPhone As String,
                                                 ByVal iDOBDay As Integer, ByVal iDOBMonth As Integer, ByVal iDOBYear As Integer, ByVal iBusDay As Integer,
                                                 ByVal iBusMonth As Integer, ByVal iBusYear As Integer, ByVal bAllowAddCardIfNotFound As Boolean, ByVal lClerkID As Long) As GetCardDetailsResult
        ' Same layout as the card lookup. The text fields are escaped, and both the birth date and
        ' the business date are unpadded year-month-day.
        Dim szPath As String = "loyalty/carddetailsbyemail/" & Uri.EscapeDataString(CompanyCode) & "/" & Uri.EscapeDataString(LocationCode) & "/" & TerminalNo &
                               "?email=" & Uri.EscapeDataString(szEmail) & "&firstname=" & Uri.EscapeDataString(szFirstName) & "&lastname=" & Uri.EscapeDataString(szLastName) &
                               "&phone=" & Uri.EscapeDataString(szPhone) & "&dob=" & iDOBYear & "-" & iDOBMonth & "-" & iDOBDay &
                               "&busdate=" & iBusYear & "-" & iBusMonth & "-" & iBusDay & "&allowadd=" & bAllowAddCardIfNotFound & "&clerk=" & lClerkID
        Return RestRequest(Of GetCardDetailsResult)(SetupService(), szPath, False)
    End Function

    ''' <summary>A customer's cards (active only when asked) and dietary requirements.</summary>
    Public Function PosLinkGetCustomerCards(ByVal lCustomer As Long, ByVal bActiveOnly As Boolean, ByVal dtBusDate As Date, ByVal eSchemeType As eNumSchemeType) As GetCardsResult
        ' Unlike the other two REST paths, the business date here is zero-padded yyyy-MM-dd, and
        ' the scheme type is sent as the enum's integer value.
        Dim szPath As String = "loyalty/customercards/" & Uri.EscapeDataString(CompanyCode) & "/" & Uri.EscapeDataString(LocationCode) & "/" & TerminalNo &
                               "?customer=" & lCustomer & "&activeonly=" & bActiveOnly & "&busdate=" & dtBusDate.ToString("yyyy-MM-dd") & "&schemetype=" & CInt(eSchemeType)
        Return RestRequest(Of GetCardsResult)(SetupService(), szPath, False)
    End Function

    Public Function GetCardDetailsSimple(ByVal szCardNo As String) As Loyalty.CardRec
        ' Returns Nothing when setup, CheckVars or the call fails.
        Return CallService(Function(s) s.PosLinkGetCardDetailsSimple(m_szKey, szCardNo), 103)
    End Function

    Public Function AddNewCard(ByVal lClerkID As Long, ByVal lCustomer As Long, ByVal szCardNo As String, ByVal dPLUValue As Double, ByVal lUsedSchemeNo As Long,
                               ByVal szSignUpCode As String, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer) As Loyalty.CardRec
        ' The arguments are passed in this member's own order; the business date goes as separate
        ' day, month and year values.
        Return CallService(Function(s) s.AddNewCard(m_szKey, lClerkID, lCustomer, szCardNo, dPLUValue, lUsedSchemeNo, szSignUpCode, iDay, iMonth, iYear), 104)
    End Function

    Public Function RenewLoyaltyCard(ByVal lClerkID As Long, ByVal szCardNo As String, ByVal dPLUValue As Double, ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer,
                                     ByVal bCheckOnly As Boolean, ByVal bAllowNonExpiredCard As Boolean, ByVal bAddRemainingDays As Boolean) As Loyalty.RenewLoyaltyCardResult
        ' The service takes dPLUValue before szCardNo, the reverse of this member's parameters, so
        ' keep the order when editing either side.
        Return CallService(Function(s) s.RenewLoyaltyCard(m_szKey, lClerkID, dPLUValue, szCardNo, iDay, iMonth, iYear, bCheckOnly, bAllowNonExpiredCard, bAddRemainingDays), 105)
    End Function

    ''' <summary>Undoes a card renewal: the card gets back its issue and expiry dates and state.</summary>
    Public Function ReverseRenewLoyaltyCard(ByVal lClerkID As Long, ByVal szCardNo As String, ByVal dPLUValue As Double, ByVal dtIssued As Date, ByVal dtExpired As Date,
                                            ByVal bEnabled As Boolean, ByVal lSchemeNo As Long) As Loyalty.ReverseRenewLoyaltyCardResult
        ' Both dates are split into day, month and year. bEnabled sits between the issue date and
        ' the expiry date in the service's argument list.
        Return CallService(Function(s) s.ReverseRenewLoyaltyCard(m_szKey, lClerkID, dPLUValue, szCardNo, dtIssued.Day, dtIssued.Month, dtIssued.Year, bEnabled,
                                                                 dtExpired.Day, dtExpired.Month, dtExpired.Year, lSchemeNo), 106)
    End Function

    Public Function PosLinkGainPoints(ByVal szCardNo As String, ByVal dCashTotalSpent As Double, ByVal lBonusPoints As Long, ByVal iBusDay As Integer, ByVal iBusMonth As Integer,
                                      ByVal iBusYear As Integer, ByVal lSchemeNo As Long, ByVal bOffLineLoyaltyScheme As Boolean, ByVal lCustomerNo As Long, ByVal bFromFile As Boolean,
                                      ByVal lLineKey As Long, ByVal arrBonusItems() As Loyalty.LoyaltyBonusRewardRec) As Loyalty.RedeemStruct
        ' Goes to the service's V2 gain method, which also takes the line key and the bonus item
        ' array.
        Return CallService(Function(s) s.PosLinkGainPointsV2(m_szKey, szCardNo, dCashTotalSpent, lBonusPoints, iBusDay, iBusMonth, iBusYear, lSchemeNo, bOffLineLoyaltyScheme,
                                                             lCustomerNo, bFromFile, lLineKey, arrBonusItems), 107)
    End Function

    Public Function PosLinkUsePoints(ByVal lCustomerNo As Long, ByVal lSchemeNo As Long, ByVal szCardNo As String, ByVal dCashTotalRedeemed As Double, ByVal iBusDay As Integer,
                                     ByVal iBusMonth As Integer, ByVal iBusYear As Integer, ByVal bWasOffLine As Boolean, ByVal bFromFile As Boolean, ByVal lLineKey As Long,
                                     ByVal iHour As Integer, ByVal iMin As Integer, ByVal bIgnoreDailyCreditValue As Boolean) As Loyalty.RedeemStruct
        ' The service takes the card number before the customer number, the reverse of this
        ' member's parameter order.
        Return CallService(Function(s) s.PosLinkUsePoints(m_szKey, szCardNo, lCustomerNo, lSchemeNo, dCashTotalRedeemed, iBusDay, iBusMonth, iBusYear, bWasOffLine, bFromFile,
                                                          lLineKey, iHour, iMin, bIgnoreDailyCreditValue), 108)
    End Function

    Public Function PosLinkUsePointsReward(ByVal lCustomerNo As Long, ByVal szCardNo As String, ByVal lPointsUse As Long, ByVal lRewardNo As Long, ByVal iBusDay As Integer,
                                           ByVal iBusMonth As Integer, ByVal iBusYear As Integer, ByVal bWasOffLine As Boolean, ByVal bFromFile As Boolean, ByVal lReverseID As Long) As Loyalty.RedeemStruct
        ' As in PosLinkUsePoints, szCardNo is passed ahead of lCustomerNo.
        Return CallService(Function(s) s.PosLinkUsePointsReward(m_szKey, szCardNo, lCustomerNo, lPointsUse, lRewardNo, iBusDay, iBusMonth, iBusYear, bWasOffLine, bFromFile, lReverseID), 109)
    End Function

    Public Function TopUpPointsByCard(ByVal szCardNo As String, ByVal iPointsToAdd As Integer) As Loyalty.RedeemStruct
        ' Points are added by card number; the caller must test for Nothing when the call could
        ' not be made.
        Return CallService(Function(s) s.TopUpPointsByCard(m_szKey, szCardNo, iPointsToAdd), 110)
    End Function

    Public Function TopUpCashByCard(ByVal szCardNo As String, ByVal dCashVal As Double) As Loyalty.RedeemStruct
        Return CallService(Function(s) s.TopUpCashByCard(m_szKey, szCardNo, dCashVal), 111)
    End Function

    Public Function TopUpCash(ByVal lCustomer As Long, ByVal dCashVal As Double) As Loyalty.ServiceCallResult
        ' Tops up by customer number rather than by card, and returns only the general call
        ' result.
        Return CallService(Function(s) s.TopUpCash(m_szKey, lCustomer, dCashVal), 112)
    End Function

    Public Function PosLinkAddStamps(ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal szCardNo As String, ByVal lCustomerNo As Long,
                                     ByVal lStampOffset As Long, ByVal lStampCount As Long, ByVal lTransNo As Long) As Loyalty.AddStampsResult
        ' The date is passed as separate parts, followed by card, customer, stamp offset, count
        ' and transaction number.
        Return CallService(Function(s) s.AddStamps(m_szKey, String.Empty, iDay, iMonth, iYear, szCardNo, lCustomerNo, lStampOffset, lStampCount, lTransNo), 113)
    End Function

    Public Function PosLinkUsedStamps(ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal lDatabaseID As Long, ByVal lStampsUsed As Long) As Loyalty.UseStampResult
        ' Stamps are used against the stamp record's database ID rather than a card number.
        Return CallService(Function(s) s.UseStamp(m_szKey, iDay, iMonth, iYear, lDatabaseID, lStampsUsed), 114)
    End Function

    ''' <summary>Sends a file of the day's loyalty transactions (compressed as iCompressType says).</summary>
    Public Function PosLinkAddTransactionDetails(ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal szFileName As String, ByVal arrBuff() As Byte,
                                                 ByVal lDataLength As Long, ByVal iCompressType As Integer) As Loyalty.ServiceCallResult
        ' Goes to the V2 method, with its two extra arguments fixed at False and 0, so callers
        ' cannot change them here.
        Return CallService(Function(s) s.PosLinkAddTransactionDetailsV2(m_szKey, iDay, iMonth, iYear, szFileName, arrBuff, lDataLength, False, 0, iCompressType), 115)
    End Function

    Public Function PosLinkAddWorldPointsDetails(ByVal iDay As Integer, ByVal iMonth As Integer, ByVal iYear As Integer, ByVal szFileName As String, ByVal arrBuff() As Byte,
                                                 ByVal lDataLength As Long, ByVal iCompressType As Integer) As Loyalty.ServiceCallResult
        ' Same argument shape as PosLinkAddTransactionDetails, but it reaches the older method
        ' without the two fixed V2 arguments.
        Return CallService(Function(s) s.PosLinkAddWorldPointsDetails(m_szKey, iDay, iMonth, iYear, szFileName, arrBuff, lDataLength, iCompressType), 116)
    End Function

    Public Function GetGivexPromoCodes(ByVal szCardNo As String) As Loyalty.GetGivexPromoCodesResult
        ' Returns Nothing when setup, CheckVars or the call fails.
        Return CallService(Function(s) s.GetGivexPromoCodes(m_szKey, szCardNo), 117)
    End Function
#End Region

#Region "Customers and employees"
    ''' <summary>Adds or updates the till's customer at the loyalty service, as the service's customer record.</summary>
    Public Function AddEditCustomer(ByVal eCustomerType As eCustomerSearchType, ByVal objCustomer As cCustomerInfo, ByVal lClerkID As Long, ByVal dtBusDate As Date,
                                    ByVal bCheckEmailAddress As Boolean, ByVal eUpdateMode As eUpdateMode) As Loyalty.AddCustomerResult
        ' Copies the till's customer into the service record, renaming fields on the way: first
        ' name becomes forename, last name becomes surname, phone becomes telephone number and
        ' mobile becomes mobile number. Fields not set here stay at their defaults.
        Dim objRec As New Loyalty.CustomerSearchRec With {
            .m_lCustomerNo = objCustomer.m_lCustomerNo, .m_szTitle = objCustomer.m_szTitle, .m_szForename = objCustomer.m_szFirstName, .m_szSurname = objCustomer.m_szLastName,
            .m_szCompanyName = objCustomer.m_szCompanyName, .m_szBuildingName = objCustomer.BuildingName, .m_szAddress1 = objCustomer.m_szAddress1, .m_szAddress2 = objCustomer.m_szAddress2,
            .m_szAddress3 = objCustomer.m_szAddress3, .m_szAddress4 = objCustomer.m_szAddress4, .m_szPostCode = objCustomer.m_szPostCode, .m_szTelephoneNo = objCustomer.m_szPhone,
            .m_szMobileNo = objCustomer.m_szMobile, .m_szFax = objCustomer.m_szFax, .m_szEmail = objCustomer.m_szEmail, .m_szCardNo = objCustomer.CardNo, .m_dtDateOfBirth = objCustomer.m_dtDOB}
        ' The business date is split into day, month and year, and eUpdateMode decides how the
        ' service applies the record.
        Return CallService(Function(s) s.PosLinkUpdateCustomerDetails(m_szKey, objRec, eCustomerType, lClerkID, dtBusDate.Day, dtBusDate.Month, dtBusDate.Year,
                                                                      bCheckEmailAddress, eUpdateMode), 118)
    End Function

    Public Function CustomerSearch(ByVal arrSearchCriteria() As Loyalty.SearchOptions, ByVal eSearchType As eCustomerSearchType, ByVal lFromCustomerNo As Long, ByVal iMaxRecs As Integer,
                                   ByVal bFilterByLocation As Boolean, ByVal bExactMatch As Boolean) As Loyalty.CustomerSearchResult
        ' Paging is by lFromCustomerNo and iMaxRecs, and the criteria array is passed as is.
        Return CallService(Function(s) s.CustomerSearch(m_szKey, arrSearchCriteria, eSearchType, lFromCustomerNo, iMaxRecs, bFilterByLocation, bExactMatch), 119)
    End Function

    Public Function GetSearchFields(ByVal eSearchType As eCustomerSearchType) As Loyalty.SearchOptions()
        ' Returns an array, and Nothing (not an empty array) when the call cannot be made.
        Return CallService(Function(s) s.GetSearchFields(m_szKey, eSearchType), 120)
    End Function

    Public Function GetMandatoryFields(ByVal eType As eNumMandatoryType) As Loyalty.GetMandatoryFieldsResult
        Return CallService(Function(s) s.GetMandatoryFields(m_szKey, eType), 121)
    End Function

    Public Function GetCustomerTransactions(ByVal lCustomerNo As Long, ByVal szLocation As String) As Loyalty.GetCustomerTransactionsResult
        Return CallService(Function(s) s.GetCustomerTransactions(m_szKey, lCustomerNo, szLocation), 122)
    End Function

    Public Function GetCustomerTransactionDetails(ByVal lHeadID As Long) As Loyalty.GetCustomerTransactionsDetailResult
        Return CallService(Function(s) s.GetCustomerTransactionsDetail(m_szKey, lHeadID), 123)
    End Function

    Public Function GetCustomerTransactionItems(ByVal lCustomerNo As Long, ByVal szLocation As String, ByVal lOffsetFilter As Long, ByVal eLineTypeFilter As eNumTransLineTypes,
                                                ByVal bFilterByLineType As Boolean, ByVal iDayFrom As Integer, ByVal iMonthFrom As Integer, ByVal iYearFrom As Integer,
                                                ByVal iDayTo As Integer, ByVal iMonthTo As Integer, ByVal iYearTo As Integer) As Loyalty.GetCustomerTransactionItemsResult
        Return CallService(Function(s) s.GetCustomerTransactionItems(m_szKey, lCustomerNo, szLocation, lOffsetFilter, eLineTypeFilter, bFilterByLineType,
                                                                     iDayFrom, iMonthFrom, iYearFrom, iDayTo, iMonthTo, iYearTo), 124)
    End Function

    Public Function EmployeeSearch(ByVal lClerkID As Long, ByVal iMaxRecords As Integer, ByVal arrFields() As Loyalty.EmployeeSearchField) As Loyalty.EmployeeSearchResult
        ' The service takes the field array first, then the clerk and the record limit: a
        ' different order from this member's parameters.
        Return CallService(Function(s) s.EmployeeSearch(m_szKey, arrFields, lClerkID, iMaxRecords), 125)
    End Function

    Public Function GetEmployeeDetails(ByVal szEmployeeID As String, ByVal lClerkID As Long, ByVal dtBusDate As Date) As Loyalty.GetEmployeeDetailsResult
        Return CallService(Function(s) s.GetEmployeeDetails(m_szKey, szEmployeeID, lClerkID, dtBusDate.Day, dtBusDate.Month, dtBusDate.Year), 126)
    End Function

    ''' <summary>Records a value moved on an employee's scheme (stamped with dtWhen).</summary>
    Public Function AddEmployeeTransaction(ByVal szTransGUID As String, ByVal szEmployeeID As String, ByVal lClerkID As Long, ByVal iSchemeNo As Integer, ByVal dtWhen As Date,
                                           ByVal eTransType As eNumTransType, ByVal eValueType As eNumValueType, ByVal dTransValue As Double, ByVal iQty As Integer,
                                           ByVal szRuleGUID As String) As Loyalty.AddEmployeeTransactionResult
        ' Location and terminal come from this object, not from the arguments. dtWhen is split
        ' down to seconds, and the service takes dTransValue before eValueType, the reverse of
        ' this member's parameters.
        Return CallService(Function(s) s.AddEmployeeTransaction(m_szKey, szTransGUID, szEmployeeID, LocationCode, TerminalNo, lClerkID, iSchemeNo, dtWhen.Day, dtWhen.Month, dtWhen.Year,
                                                                dtWhen.Hour, dtWhen.Minute, dtWhen.Second, eTransType, dTransValue, eValueType, iQty, szRuleGUID), 127)
    End Function
#End Region

#Region "Codes and addresses"
    Public Function GetCodes(ByVal szCodeGroup As String) As Loyalty.GetCodesResult
        Return CallService(Function(s) s.GetCodes(m_szKey, szCodeGroup), 128)
    End Function

    Public Function GetBopzyAdjustmentCode(ByVal szCode As String, ByVal szDesc As String) As Global.SoapApis.PosLinkLoyaltyWebService.cGetBopzyAdjustmentCodeResult
        Return CallService(Function(s) s.GetBopzyAdjustmentCode(m_szKey, szCode, szDesc), 129)
    End Function

    ''' <summary>The service's adjustment number for an integrator's adjustment, added there when new.</summary>
    Public Function GetCylanixAdjustmentCode(ByVal szCode As String, ByVal szDesc As String) As Loyalty.GetCylanixAdjustmentCodeResult
        ' Reuses the Bopzy call and converts its result, so this member inherits that call's
        ' failure number and Nothing result.
        Return AdjustmentCodeResult(GetBopzyAdjustmentCode(szCode, szDesc), szDesc)
    End Function

    ''' <summary>The service's adjustment number for an adjustment described szDesc.</summary>
    Public Function GetAdjustmentCode(ByVal szDesc As String) As Loyalty.GetCylanixAdjustmentCodeResult
        ' The service's general adjustment call returns the same result type as the Bopzy call, so
        ' it goes through the same conversion.
        Return AdjustmentCodeResult(CallService(Function(s) s.GetAdjustmentCode(m_szKey, szDesc), 130), szDesc)
    End Function

    Private Function AdjustmentCodeResult(ByVal objResult As Global.SoapApis.PosLinkLoyaltyWebService.cGetBopzyAdjustmentCodeResult, ByVal szDesc As String) As Loyalty.GetCylanixAdjustmentCodeResult
        ' A failed call stays Nothing rather than becoming an empty result.
        If objResult Is Nothing Then Return Nothing
        ' Only the error flag and the adjustment number come from the service. The description is
        ' copied from the caller's szDesc.
        Return New Loyalty.GetCylanixAdjustmentCodeResult With {.m_bError = objResult.m_bError, .m_lAdjustmentNo = objResult.m_lAdjustmentNo, .m_szDesc = szDesc}
    End Function

    ''' <summary>The address (or only the position when bLngLatOnly) of a post code.</summary>
    Public Function GetAddressFromPostCode(ByVal szPostCode As String, Optional ByVal bLngLatOnly As Boolean = False) As Loyalty.AddressResult
        ' The one call here that sends no key. It still needs a successful setup and CheckVars
        ' before it runs.
        Return CallService(Function(s) s.GetAddressFromPostCode(szPostCode, bLngLatOnly), 131)
    End Function
#End Region

End Class
