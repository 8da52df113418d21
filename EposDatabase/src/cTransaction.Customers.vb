' Builds the customer, card, loyalty and balance lines of a sale for each card, app or account
' scheme the till takes, and answers questions about the ones already on it. Most Add methods take
' a line from NewCustomerLine, or straight from NewInfoLine for balance, stamp and voucher lines,
' copy the scheme's details onto cTransItem properties and pass it to AddLine with the journal and
' rear display. Several schemes reuse the same general properties (OpeningBalance, CardBalance,
' BonusPoints, StringData1, StringData2, UserID) for different values, so a reader must go by the
' line type to know what a value means. The queries skip error-corrected lines and, where several
' lines match, the loyalty ones take the latest. StockLink cards also keep their cLoyaltyInfo in
' m_colLoyalty under the line's key, which GetLoyaltyInfo and GetLastLoyaltyCard read back.
Partial Public Class cTransaction

#Region "Customers and cards"
    ' A customer's line (a loyalty, room or account card): not in the total, its card on the line.
    Private Function NewCustomerLine(ByVal eType As cTransItem.eLineTypes, ByVal szName As String, ByVal szCardNo As String, ByVal objClerk As cClerkRec,
                                     ByVal objEcr As cECRRec, Optional ByVal bHideBalance As Boolean = False) As cTransItem
        ' NewInfoLine builds the bare line. The balance, stamp and voucher methods call it
        ' directly, so they skip the three settings made below.
        Dim objItem As cTransItem = NewInfoLine(eType, szName, objClerk, objEcr)
        ' A Nothing card number is stored as an empty string, so later readers of CardNoUsed, such
        ' as ExistingCustomer and GetLoyaltyInfo, always get a string for lines made here.
        objItem.CardNoUsed = If(szCardNo, String.Empty)
        ' Customer lines may be error corrected. Once ErrorCorrected is set, the lookups here skip
        ' the line (getEmployeePointsUsedTotal only when asked), so a voided customer stops
        ' counting as on the sale.
        objItem.AllowErrorCorrect = True
        ' Only the receipt is affected. The Givex, PlayTech Neon and employee methods pass two
        ' hiding flags ORed together, so either one hides the balance.
        objItem.HiddenOnReceipt = bHideBalance
        Return objItem
    End Function

    ' An existing customer line of the type with the card, else Nothing.
    Private Function ExistingCustomer(ByVal eType As cTransItem.eLineTypes, ByVal szCardNo As String) As cTransItem
        ' Searches Lines and returns the first live match. If card "555" was added and then error
        ' corrected, the corrected line is skipped, so a later Como add with bDuplicate set goes
        ' ahead.
        Return Lines.FirstOrDefault(Function(o) o.LineType = eType AndAlso Not o.ErrorCorrected AndAlso o.CardNoUsed = szCardNo)
    End Function

    Public ReadOnly Property HasLoyaltyCustomer As Boolean
        Get
            ' Uses JournalLineType rather than LineType, so any line type that maps to
            ' ltLoyaltyCard counts, whatever scheme it came from.
            Return Lines.Any(Function(o) Not o.ErrorCorrected AndAlso JournalLineType(o) = CustomControl.CustomJournal.eLineTypes.ltLoyaltyCard)
        End Get
    End Property

    ' The card of the sale's loyalty customer, empty when there is none.
    Public ReadOnly Property LoyaltyCardNo As String
        Get
            ' LastOrDefault makes the latest card win. With card A and then card B on the sale
            ' this gives B, and gives A again once B is error corrected.
            Dim objLine As cTransItem = Lines.LastOrDefault(Function(o) Not o.ErrorCorrected AndAlso JournalLineType(o) = CustomControl.CustomJournal.eLineTypes.ltLoyaltyCard)
            Return If(objLine Is Nothing, String.Empty, objLine.CardNoUsed)
        End Get
    End Property

    ''' <summary>
    ''' Uses the same filter as LoyaltyCardNo, so the name and the card number come from the same
    ''' line. The name is that line's Description, which Update5LoyaltyCustomer can replace.
    ''' </summary>
    Public Function LoyaltyCustomerName() As String
        Dim objLine As cTransItem = Lines.LastOrDefault(Function(o) Not o.ErrorCorrected AndAlso JournalLineType(o) = CustomControl.CustomJournal.eLineTypes.ltLoyaltyCard)
        Return If(objLine Is Nothing, String.Empty, objLine.Description)
    End Function

    ''' <summary>
    ''' Atreemo customer. The points balance goes in OpeningBalance and the cash balance in
    ''' CardBalance. The external ID is kept in UserID and its source in Reference. Returns what
    ''' AddLine returns.
    ''' </summary>
    Public Function AddAtreemoLoyaltyCustomer(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal szCardNo As String, ByVal szName As String,
                                              ByVal objThisEcr As cECRRec, ByVal objCurrentClerk As cClerkRec, ByVal objRearForm As CustomControl.frmRearScreen,
                                              ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                              ByVal lSecurityClerkOverride As Long, ByVal bHideBalance As Boolean, ByVal lPointsBalance As Long, ByVal dCashBalance As Double,
                                              ByVal lCustomerNo As Long, ByVal lLocationID As Long, ByVal lBrandId As Long, ByVal szCardNoHash As String,
                                              ByVal szExternalId As String, ByVal szExternalSource As String) As cTransItem
        Dim objItem As cTransItem = NewCustomerLine(cTransItem.eLineTypes.eAtreemoCustomer, szName, szCardNo, objCurrentClerk, objThisEcr, bHideBalance)
        With objItem
            .OpeningBalance = lPointsBalance
            .CardBalance = dCashBalance
            .CustomerNo = lCustomerNo
            ' Kept as text, so a location of 42 is stored as "42". It shares the PepperLocationID
            ' property with Pepper lines, which store theirs as given.
            .PepperLocationID = CStr(lLocationID)
            .BrandId = lBrandId
            .CardNoHash = szCardNoHash
            .UserID = szExternalId
            .Reference = szExternalSource
        End With
        Return AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Function

    ''' <summary>
    ''' Builds the line and hands every detail to Update5LoyaltyCustomer before AddLine, so a first
    ''' add and a later refresh map the fields the same way.
    ''' </summary>
    Public Function Add5LoyaltyCustomer(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal szCardNo As String, ByVal szDisplayName As String,
                                        ByVal objThisEcr As cECRRec, ByVal objCurrentClerk As cClerkRec, ByVal objRearForm As CustomControl.frmRearScreen,
                                        ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                        ByVal lSecurityClerkOverride As Long, ByVal szOrderID As String, ByVal szUserToken As String,
                                        ByVal eVerifyResult As cTransItem.eVerifyResult, ByVal eVerifyMethod As cTransItem.eVerifyMethod, ByVal szCardHash As String,
                                        ByVal bHideBalance As Boolean, Optional ByVal iAvailableBalance As Integer = 0, Optional ByVal dMinRedemption As Double = 0,
                                        Optional ByVal dPointValue As Double = 0) As cTransItem
        Dim objItem As cTransItem = NewCustomerLine(cTransItem.eLineTypes.e5LoyaltyCustomer, szDisplayName, szCardNo, objCurrentClerk, objThisEcr, bHideBalance)
        ' Runs before AddLine, so the line is complete when it is added. It sets the card and name
        ' again, repeating what NewCustomerLine already set.
        Update5LoyaltyCustomer(objItem, szCurrencySymbol, szCardNo, szDisplayName, objThisEcr, objCurrentClerk, lSecurityClerkOverride, szOrderID, szUserToken,
                               eVerifyResult, eVerifyMethod, szCardHash, iAvailableBalance, dMinRedemption, dPointValue)
        Return AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Function

    ' A 5 Loyalty customer line takes the card's latest details.
    Public Sub Update5LoyaltyCustomer(ByVal objItem As cTransItem, ByVal szCurrencySymbol As String, ByVal szCardNo As String, ByVal szDisplayName As String,
                                      ByVal objThisEcr As cECRRec, ByVal objCurrentClerk As cClerkRec, ByVal lSecurityClerkOverride As Long, ByVal szOrderID As String,
                                      ByVal szUserToken As String, ByVal eVerifyResult As cTransItem.eVerifyResult, ByVal eVerifyMethod As cTransItem.eVerifyMethod,
                                      ByVal szCardHash As String, Optional ByVal iAvailableBalance As Integer = 0, Optional ByVal dMinRedemption As Double = 0,
                                      Optional ByVal dPointValue As Double = 0)
        ' Every field is overwritten on each call, including the optional balance, minimum
        ' redemption and point value. These fall back to 0, so a refresh that leaves them out sets
        ' them to 0 on the line.
        With objItem
            .CardNoUsed = szCardNo
            ' An empty display name keeps the current description, so a refresh without a name
            ' doesn't blank the name already shown.
            If szDisplayName.Length > 0 Then .Description = szDisplayName
            .OrderID = szOrderID
            .UserID = szUserToken
            .VerifyResult = eVerifyResult
            .VerifyMethod = eVerifyMethod
            .CardNoHash = szCardHash
            .OpeningBalance = iAvailableBalance
            ' CInt rounds to the nearest whole number, with halves going to even: 2.5 becomes 2,
            ' 3.5 becomes 4 and 1.49 becomes 1.
            .LoyaltyMinRedemption = CInt(dMinRedemption)
            .LoyaltyPointValue = dPointValue
            .CurrencySymbol = szCurrencySymbol
            .ClerkManagerOverride = lSecurityClerkOverride
        End With
        ' Set on every call. When an existing line is refreshed, no AddLine follows, and this flag
        ' is what records the change.
        TransactionChanged = True
    End Sub

    ''' <summary>
    ''' Como customer. A Sub, so it returns no line, and when the duplicate check below stops it
    ''' nothing at all is added.
    ''' </summary>
    Public Sub AddComoCustomer(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal szCardNo As String,
                               ByVal eIdentifier As cTransItem.eComoIdentifier, ByVal szName As String, ByVal lPointsBalance As Long, ByVal objThisEcr As cECRRec,
                               ByVal objCurrentClerk As cClerkRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                               ByVal bHideBalance As Boolean, ByVal bError As Boolean, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                               ByVal bDuplicate As Boolean, ByVal bNewMember As Boolean, ByVal objAssets As Object, ByVal bManualEntry As Boolean, ByVal bWantNotifications As Boolean,
                               ByVal lSecurityClerkOverride As Long, ByVal bOffLine As Boolean, ByVal szUserID As String, ByVal szVoucherCodes As String,
                               ByVal dCashBalance As Double, ByVal bPhoneIdentifier As Boolean)
        ' A customer already on the sale with the card is not added twice.
        If bDuplicate AndAlso ExistingCustomer(cTransItem.eLineTypes.eComoCustomer, szCardNo) IsNot Nothing Then Exit Sub
        Dim objItem As cTransItem = NewCustomerLine(cTransItem.eLineTypes.eComoCustomer, szName, szCardNo, objCurrentClerk, objThisEcr, bHideBalance)
        With objItem
            ' Records which identifier found the customer.
            .ComoSource = eIdentifier
            .OpeningBalance = lPointsBalance
            .CardBalance = dCashBalance
            .NewMember = bNewMember
            .ManualCardEntry = bManualEntry
            .WantNotifications = bWantNotifications
            ' Either flag marks the line offline: with bOffLine False and bError True, OffLine is
            ' True.
            .OffLine = bOffLine Or bError
            .UserID = szUserID
            ' All the voucher codes are kept as one string.
            .StringData1 = szVoucherCodes
            ' For a phone identifier the number, which arrives as szCardNo, is also kept in
            ' StringData2. Otherwise StringData2 is left as NewCustomerLine made it.
            If bPhoneIdentifier Then .StringData2 = szCardNo
        End With
        ' The added line is not returned to the caller.
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Sub

    ''' <summary>
    ''' ThankQ customer. The serial number is kept in Reference and the scheme ID in StringData1.
    ''' </summary>
    Public Function AddThankQCustomer(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal szCardNo As String, ByVal szDisplayName As String,
                                      ByVal objThisEcr As cECRRec, ByVal objCurrentClerk As cClerkRec, ByVal objRearForm As CustomControl.frmRearScreen,
                                      ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                      ByVal lSecurityClerkOverride As Long, ByVal bHideBalance As Boolean, ByVal szSerialNumber As String, ByVal szSchemeId As String) As cTransItem
        Dim objItem As cTransItem = NewCustomerLine(cTransItem.eLineTypes.eThankQCustomer, szDisplayName, szCardNo, objCurrentClerk, objThisEcr, bHideBalance)
        objItem.Reference = szSerialNumber
        objItem.StringData1 = szSchemeId
        Return AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Function

    Public Function AddPlayTechNeonCustomer(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal eType As cMediaRec.eNumMediaTypes,
                                            ByVal szCardName As String, ByVal objThisEcr As cECRRec, ByVal objCurrentClerk As cClerkRec, ByVal objRearForm As CustomControl.frmRearScreen,
                                            ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                            ByVal lClerkManagerOverride As Long, ByVal szPhoto As String, ByVal bDontReceiptBalance As Boolean, ByVal szCardNo As String,
                                            ByVal dCashBalance As Double, ByVal dCompBalance As Double, ByVal dFreeplayBalance As Double, ByVal bHideBalance As Boolean,
                                            ByVal dLoyaltyBalance As Double, ByVal iLoyaltyAvailable As Integer, ByVal szMembershipType As String, ByVal iCustomerNo As Integer,
                                            ByVal szTierName As String) As cTransItem
        ' The balance is hidden on the receipt if either bHideBalance or bDontReceiptBalance is
        ' set.
        Dim objItem As cTransItem = NewCustomerLine(cTransItem.eLineTypes.ePlaytechNeonCustomer, szCardName, szCardNo, objCurrentClerk, objThisEcr, bHideBalance Or bDontReceiptBalance)
        With objItem
            ' The media type is kept in SalesGroup.
            .SalesGroup = eType
            .CardTypeUsed = cTransItem.eCardType.PlayTechNeon
            .StringData2 = szPhoto
            .CardBalance = dCashBalance
            .NeonPlaytechCompBalance = dCompBalance
            ' On this line type OpeningBalance holds the free-play balance. CardBalance holds cash
            ' and BonusPoints holds the loyalty amount available.
            .OpeningBalance = dFreeplayBalance
            .NeonPlaytechLoyaltyBalance = dLoyaltyBalance
            .BonusPoints = iLoyaltyAvailable
            .MembershipType = szMembershipType
            .CustomerNo = iCustomerNo
            ' The tier name is kept in ValueDescription.
            .ValueDescription = szTierName
        End With
        Return AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lClerkManagerOverride)
    End Function

    ' A Pepper app customer: their tab, balance, points, rewards and check-in details.
    Public Function AddPepperCustomer(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal eMediaType As cMediaRec.eNumMediaTypes,
                                      ByVal szUserID As String, ByVal szFullName As String, ByVal dBalance As Double, ByVal lPoints As Long, ByVal szTabID As String,
                                      ByVal objThisEcr As cECRRec, ByVal objCurrentClerk As cClerkRec, ByVal objRearForm As CustomControl.frmRearScreen,
                                      ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                      ByVal lClerkManagerOverride As Long, ByVal arrRewards() As cTransactionItems.cLoyaltyInfo.cCounterResult, ByVal szOrderID As String,
                                      Optional ByVal bNotificationsSet As Boolean = False, Optional ByVal szPinCode As String = "", Optional ByVal szLocationID As String = "", Optional ByVal szPassPhrase As String = "",
                                      Optional ByVal szPhotoBase64 As String = "", Optional ByVal bHideBalance As Boolean = False) As cTransItem
        ' Passing an empty order ID makes GerPepperCustomer match on user ID alone. A match reuses
        ' that line. No match, or an empty user ID, gives a new line with no card number, so
        ' Pepper lines are found by user or order, not by card.
        Dim objItem As cTransItem = GerPepperCustomer(String.Empty, szUserID)
        If objItem Is Nothing Then objItem = NewCustomerLine(cTransItem.eLineTypes.ePepperCustomer, szFullName, String.Empty, objCurrentClerk, objThisEcr, bHideBalance)
        ' On a reused line these overwrite the earlier values, including the optional ones, which
        ' fall back to False or an empty string.
        With objItem
            .SalesGroup = eMediaType
            .UserID = szUserID
            ' The full name always goes to CheckedInName. Description is set only when a new line
            ' is made, so a reused line keeps the name it first had.
            .CheckedInName = szFullName
            .CardBalance = dBalance
            .OpeningBalance = lPoints
            .TabID = szTabID
            .OrderID = szOrderID
            .WantNotifications = bNotificationsSet
            .PassCode = szPinCode
            .PepperLocationID = szLocationID
            .PassPhrase = szPassPhrase
            .StringData2 = szPhotoBase64
        End With
        ' A Nothing array adds no rewards, and Nothing entries are skipped. On a reused line the
        ' rewards are passed to AddLoyaltyReward again for the same line.
        If arrRewards IsNot Nothing Then
            For Each objReward As cTransactionItems.cLoyaltyInfo.cCounterResult In arrRewards
                If objReward IsNot Nothing Then objItem.AddLoyaltyReward(objReward.m_lAdjustMentNo, objReward.m_dtDateFrom, objReward.m_dtDateTo, objReward.m_lQtyUsed,
                    objReward.m_dValueUsed, objReward.m_eNumDateTypes, objReward.ID, objReward.m_lQtyAllowed, objReward.m_dValueAllowed, objReward.Description,
                    objReward.RewardType, objReward.m_lCost, objReward.m_bMulti)
            Next
        End If
        ' A reused line already in Lines is returned as it is, without going through AddLine
        ' again. GerPepperCustomer searches AllLines, so a line it finds that isn't in Lines still
        ' goes to AddLine.
        If Lines.Contains(objItem) Then Return objItem
        Return AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lClerkManagerOverride)
    End Function

    ' The sale's Pepper customer, by their order or user.
    Public Function GerPepperCustomer(ByVal szOrderID As String, ByVal szUserID As String) As cTransItem
        ' Either ID may match, and an empty ID is ignored. ("", "u7") matches a live Pepper line
        ' whose UserID is "u7". ("o1", "u7") matches order o1 or user u7, and the first such line
        ' in AllLines wins. ("", "") always gives Nothing.
        Return AllLines.FirstOrDefault(Function(o) o.LineType = cTransItem.eLineTypes.ePepperCustomer AndAlso Not o.ErrorCorrected _
                                           AndAlso ((szOrderID.Length > 0 AndAlso o.OrderID = szOrderID) OrElse (szUserID.Length > 0 AndAlso o.UserID = szUserID)))
    End Function

    ' A loyalty card's customer (the card's details, points and cash kept on the line).
    Public Sub AddStockLinkLoyaltyCustomer(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal objLoyalty As cTransactionItems.cLoyaltyInfo,
                                           ByVal objThisEcr As cECRRec, ByVal objCurrentClerk As cClerkRec, ByVal objRearForm As CustomControl.frmRearScreen,
                                           ByVal objRearDisplay As cRearDisplay, ByVal bHouseAccount As Boolean, ByVal bNewCustomer As Boolean,
                                           ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal bManualEntry As Boolean,
                                           ByVal szActivationCode As String, ByVal bAddPoints As Boolean, ByVal objCustomerRec As cCustomerInfo, ByVal bAddValue As Boolean,
                                           ByVal bShowOnJournal As Boolean, ByVal lSecurityClerkOverride As Long, ByVal bHideBalance As Boolean, ByVal szEmail As String)
        ' With no loyalty details, no line is added.
        If objLoyalty Is Nothing Then Exit Sub
        ' The card's name and number come from objLoyalty.
        Dim objItem As cTransItem = NewCustomerLine(cTransItem.eLineTypes.eLoyaltyCustomer, objLoyalty.Name, objLoyalty.CardNo, objCurrentClerk, objThisEcr, bHideBalance)
        With objItem
            .CardTypeUsed = cTransItem.eCardType.StockLink
            .CustomerNo = objLoyalty.m_lCustomerNo
            .SchemeNoUsed = objLoyalty.m_lSchemeNo
            ' The opening points become OpeningBalance and the cash available becomes CardBalance.
            .OpeningBalance = objLoyalty.OpeningPoints
            .CardBalance = objLoyalty.CashAvailable
            .LoyaltyPointValue = objLoyalty.m_dPointValue
            .OffLine = objLoyalty.m_bOffLine
            .OffLineSchemeType = objLoyalty.m_bOffLineSchemeType
            ' A non-empty activation code passed in wins over the one held on objLoyalty.
            .OnLineCode = If(szActivationCode.Length > 0, szActivationCode, objLoyalty.ActivationCode)
            .NewMember = bNewCustomer
            .ManualCardEntry = bManualEntry
            .StringData2 = szEmail
            ' HiddenOnJournal is the inverse of bShowOnJournal.
            .HiddenOnJournal = Not bShowOnJournal
            ' Packs three flags into one decimal, in the order house account, add points, add
            ' value. Readers must unpack them in this same order.
            .ItemFlag1 = cRecordset.ConvertFlagToDecimal(bHouseAccount, bAddPoints, bAddValue)
        End With
        ' Stored under the line's key before AddLine. The indexer replaces any entry already under
        ' that key rather than throwing. GetLoyaltyInfo and GetLastLoyaltyCard find the card
        ' through this entry.
        m_colLoyalty(objItem.Key) = objLoyalty
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Sub

    ' The loyalty details of the sale's cards, by their line's key.
    <Newtonsoft.Json.JsonProperty> Private m_colLoyalty As New Dictionary(Of String, cTransactionItems.cLoyaltyInfo)

    ' The loyalty details of a card in the sale; with bCreate a card not in it gets empty details.
    Public Function GetLoyaltyInfo(ByVal szCardNo As String, ByVal bCreate As Boolean) As cTransactionItems.cLoyaltyInfo
        ' Checks the live lines in AllLines that carry the card, in order, and returns the first
        ' one that has an entry. A line with the same card but no entry, such as a Como line, is
        ' passed over.
        For Each objLine As cTransItem In AllLines.Where(Function(o) Not o.ErrorCorrected AndAlso o.CardNoUsed = szCardNo)
            Dim objInfo As cTransactionItems.cLoyaltyInfo = Nothing
            If m_colLoyalty.TryGetValue(objLine.Key, objInfo) Then Return objInfo
        Next
        ' For card "123" not on the sale, bCreate True gives new details and bCreate False gives
        ' Nothing. An empty card number gives Nothing either way.
        If Not bCreate OrElse szCardNo.Length = 0 Then Return Nothing
        ' The new details are not put into m_colLoyalty. Each such call returns a fresh object,
        ' and later lookups won't see it until it is added through AddStockLinkLoyaltyCustomer.
        Return New cTransactionItems.cLoyaltyInfo With {.CardNo = szCardNo}
    End Function

    ' The loyalty details of the last card taken, Nothing when none.
    Public Function GetLastLoyaltyCard() As cTransactionItems.cLoyaltyInfo
        ' The last live line in Lines that has an entry wins. A line is only considered if it has
        ' an entry in m_colLoyalty.
        Dim objLine As cTransItem = Lines.LastOrDefault(Function(o) Not o.ErrorCorrected AndAlso m_colLoyalty.ContainsKey(o.Key))
        Return If(objLine Is Nothing, Nothing, m_colLoyalty(objLine.Key))
    End Function

    ' The loyalty card lines of the sale.
    Public Function GetLoyaltyCards() As ArrayList
        ' Uses the same JournalLineType test as HasLoyaltyCustomer. The result is a new ArrayList,
        ' so adding to it or removing from it leaves Lines unchanged.
        Return New ArrayList(Lines.Where(Function(o) Not o.ErrorCorrected AndAlso JournalLineType(o) = CustomControl.CustomJournal.eLineTypes.ltLoyaltyCard).ToList)
    End Function

    Public Sub AddGivexCustomer(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal szCardNo As String, ByVal lPromoCode As Long,
                                ByVal szExpiryDate As String, ByVal dSinglePointValue As Double, ByVal dPointsBalance As Double, ByVal objThisEcr As cECRRec,
                                ByVal objCurrentClerk As cClerkRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                                ByVal bHideBalance As Boolean, ByVal bEnter As Boolean, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                ByVal bKeyed As Boolean, ByVal szReplyData As String, ByVal bNewMember As Boolean, ByVal objAssets As Object, ByVal bOffLine As Boolean,
                                ByVal bWantNotifications As Boolean, ByVal lSecurityClerkOverride As Long, ByVal bDontReceiptBalance As Boolean, ByVal szUserID As String)
        ' The description is the translated "Givex" text, a space and the card number. The balance
        ' is hidden on the receipt if either hiding flag is set.
        Dim objItem As cTransItem = NewCustomerLine(cTransItem.eLineTypes.GivexTransaction, cUsrTxt.Txt("Givex") & " " & szCardNo, szCardNo, objCurrentClerk, objThisEcr, bHideBalance Or bDontReceiptBalance)
        With objItem
            .CardTypeUsed = cTransItem.eCardType.eGivex
            ' The promo code is kept in ReasonCode.
            .ReasonCode = lPromoCode
            .GivexExpireDate = szExpiryDate
            .OnePointWorth = dSinglePointValue
            .OpeningBalance = dPointsBalance
            ' The card counts as manually entered if it was keyed or entered.
            .ManualCardEntry = bKeyed Or bEnter
            .GivexReplyData = szReplyData
            .NewMember = bNewMember
            ' Only bOffLine sets this. Givex takes no error flag, unlike Como.
            .OffLine = bOffLine
            .WantNotifications = bWantNotifications
            .UserID = szUserID
        End With
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Sub

    ' The new Givex balance after the sale's points were issued, from the service's reply.
    Public Sub AddGivexNewBalance(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal objCurrentClerk As cClerkRec,
                                  ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                                  ByVal bHideBalance As Boolean, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                  ByVal szReplyData As String, ByVal objLoyaltyLine As cTransItem)
        ' A plain info line, not a customer line, so NewCustomerLine's settings
        ' (AllowErrorCorrect, card number) are not applied. The card comes from the loyalty line
        ' below.
        Dim objItem As cTransItem = NewInfoLine(cTransItem.eLineTypes.eLoyGivexTenderBalance, cUsrTxt.Txt("New Balance"), objCurrentClerk, objThisEcr)
        objItem.GivexAddPointsReplyString = szReplyData
        objItem.HiddenOnReceipt = bHideBalance
        ' Without a loyalty line, the balance line has no link and no card number.
        If objLoyaltyLine IsNot Nothing Then
            objItem.CardNoUsed = objLoyaltyLine.CardNoUsed
            objItem.LinkedItemKey = objLoyaltyLine.Key
            ' The reply is also written onto the loyalty line itself, so both lines carry it.
            objLoyaltyLine.GivexAddPointsReplyString = szReplyData
        End If
        ' Called without a clerk override argument.
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay)
    End Sub

    Public Sub AddLoyaltyNewBalance(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal objCurrentClerk As cClerkRec,
                                    ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                                    ByVal bHideBalance As Boolean, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                    ByVal szMessage As String, ByVal arrBonusOffers() As cLoyaltyBonusOffer.cLoyaltyBonusRewardRec)
        Dim objItem As cTransItem = NewInfoLine(cTransItem.eLineTypes.ltLoyaltyInfoText, cUsrTxt.Txt("New Balance"), objCurrentClerk, objThisEcr)
        ' LoyaltyCardNo is the latest live loyalty card, or empty when there is none. The balance
        ' line is therefore tied to that card, whatever its scheme.
        objItem.CardNoUsed = LoyaltyCardNo
        objItem.PrintText1 = szMessage
        objItem.HiddenOnReceipt = bHideBalance
        ' Stores how many bonus offers there are, not a number of points: 3 offers give 3. A
        ' Nothing array leaves the field as NewInfoLine set it.
        If arrBonusOffers IsNot Nothing Then objItem.BonusPoints = arrBonusOffers.Length
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay)
    End Sub

    Public Sub AddLoyaltyStampsGained(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal objCurrentClerk As cClerkRec,
                                      ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                                      ByVal bHideBalance As Boolean, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                      ByVal iStampsGained As Integer, ByVal objStampRec As cTransactionItems.cLoyaltyInfo.cStampRec)
        ' The description comes from the stamp record.
        Dim objItem As cTransItem = NewInfoLine(cTransItem.eLineTypes.LoyaltyStampGained, objStampRec.m_szStampDescription, objCurrentClerk, objThisEcr)
        objItem.Quantity = iStampsGained
        objItem.Offset = objStampRec.m_lOffset
        ' The running stamp total after this sale. An opening count of 4, a period count of 2 and
        ' 1 stamp gained give 7.
        objItem.CardPointsGained = objStampRec.m_lOpeningStampCount + objStampRec.m_lPeriodStampCount + iStampsGained
        objItem.CardNoUsed = LoyaltyCardNo
        objItem.HiddenOnReceipt = bHideBalance
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay)
    End Sub

    Public Sub AddLoyaltyStampsUsed(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal objCurrentClerk As cClerkRec,
                                    ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                                    ByVal bHideBalance As Boolean, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                    ByVal iQuantity As Integer, ByVal objUsedStampRec As cLoyaltyStampCardHeaderRec, ByVal lCardNo As Long, ByVal lOffset As Long)
        Dim objItem As cTransItem = NewInfoLine(cTransItem.eLineTypes.LoyaltyStampUsed, cUsrTxt.Txt("Stamps Used"), objCurrentClerk, objThisEcr)
        objItem.Quantity = iQuantity
        objItem.Offset = lOffset
        ' The card comes from the numeric argument, so 1234 becomes "1234". Stamps gained take
        ' LoyaltyCardNo instead.
        objItem.CardNoUsed = CStr(lCardNo)
        objItem.HiddenOnReceipt = bHideBalance
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay)
    End Sub

    Public Sub AddLogicGroupCustomer(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal szCardNo As String, ByVal szAccountName As String,
                                     ByVal dPoints As Decimal, ByVal iLastVisit As Integer, ByVal dBudget As Decimal, ByVal dSales As Decimal, ByVal objThisEcr As cECRRec,
                                     ByVal objCurrentClerk As cClerkRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                                     ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal szStringData As String, ByVal lTransNo As Long,
                                     ByVal bHideBalance As Boolean)
        ' LogicGroup customer. Points go in OpeningBalance, last visit in IntData1, budget in
        ' CreditLimit and sales in CardBalance.
        Dim objItem As cTransItem = NewCustomerLine(cTransItem.eLineTypes.eLineTypeLogicGroupCustomer, szAccountName, szCardNo, objCurrentClerk, objThisEcr, bHideBalance)
        With objItem
            .OpeningBalance = dPoints
            .IntData1 = iLastVisit
            .CreditLimit = dBudget
            .CardBalance = dSales
            .StringData1 = szStringData
            ' The scheme's transaction number.
            .LoyaltyTransID = lTransNo
        End With
        ' Called without a clerk override argument.
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay)
    End Sub

    Public Sub AddLogicGroupVoucher(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal szIdentifier As String, ByVal szDescription As String,
                                    ByVal szCardNoUsed As String, ByVal objThisEcr As cECRRec, ByVal objCurrentClerk As cClerkRec, ByVal objRearForm As CustomControl.frmRearScreen,
                                    ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                    ByVal szStringData As String, ByVal lSecurityClerkOverride As Long)
        ' A plain info line, with the voucher identifier in VoucherCodeUsed and the card number
        ' exactly as passed.
        Dim objItem As cTransItem = NewInfoLine(cTransItem.eLineTypes.eLogicGroupLoyalty_B, szDescription, objCurrentClerk, objThisEcr)
        objItem.VoucherCodeUsed = szIdentifier
        objItem.CardNoUsed = szCardNoUsed
        objItem.StringData1 = szStringData
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Sub

    Public Sub AddExternalLoyaltyCard(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal szCardNo As String, ByVal lSchemeNo As Long,
                                      ByVal objThisEcr As cECRRec, ByVal objCurrentClerk As cClerkRec, ByVal objRearForm As CustomControl.frmRearScreen,
                                      ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                      ByVal lSecurityClerkOverride As Long, ByVal szCardName As String, ByVal bManualEntry As Boolean)
        ' The name falls back to the card number when it is empty. No hiding flag is passed, so
        ' the line is not hidden on the receipt.
        Dim objItem As cTransItem = NewCustomerLine(cTransItem.eLineTypes.ExternalLoyalty, If(szCardName.Length > 0, szCardName, szCardNo), szCardNo, objCurrentClerk, objThisEcr)
        objItem.SchemeNoUsed = lSchemeNo
        objItem.ManualCardEntry = bManualEntry
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Sub

    ' A hotel guest whose room the sale may be charged to.
    Public Sub AddRoomCustomer(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal szRoomNo As String, ByVal szSiteID As String,
                               ByVal iPersonID As Integer, ByVal iEventModuleID As Integer, ByVal szAreaID As String, ByVal szGuestName As String, ByVal szFolioID As String,
                               ByVal szBookingRef As String, ByVal dOpeningBalance As Double, ByVal objThisEcr As cECRRec, ByVal objCurrentClerk As cClerkRec,
                               ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast,
                               ByVal objCCTVDevice As cCCTVDevice, ByVal lSecurityClerkOverride As Long, ByVal objRoomSite As Object, ByVal dCreditLimit As Double,
                               ByVal lHotelID As Long, ByVal lReservationID As Long, ByVal iProfileID As Integer, ByVal szInquiryInformation As String,
                               ByVal iRequestType As Integer, ByVal szSurname As String, ByVal lRoomSiteIdOffset As Long)
        ' The description is the translated "Room" text, the room number and the guest name. The
        ' room number is used as the card number, so lookups by card match on the room.
        Dim objItem As cTransItem = NewCustomerLine(cTransItem.eLineTypes.eRoomCustomer, cUsrTxt.Txt("Room") & " " & szRoomNo & " " & szGuestName, szRoomNo, objCurrentClerk, objThisEcr)
        With objItem
            .RoomNo = szRoomNo
            .RoomsSiteID = szSiteID
            .RoomsPersonID = iPersonID
            .RoomsEventModuleID = iEventModuleID
            .RoomsAreaID = szAreaID
            .RoomDescription = szGuestName
            .RoomFolioID = szFolioID
            .BookingRef = szBookingRef
            ' The opening balance and credit limit both come from the hotel system.
            .OpeningBalance = dOpeningBalance
            .CreditLimit = dCreditLimit
            .HotelID = lHotelID
            .ReservationID = lReservationID
            .ProfileID = iProfileID
            ' The inquiry information, request type and surname reuse the generic StringData1,
            ' IntData1 and StringData2.
            .StringData1 = szInquiryInformation
            .IntData1 = iRequestType
            .StringData2 = szSurname
            .RoomSiteIdOffset = lRoomSiteIdOffset
        End With
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Sub

    ' An employee with their spend limits, balances and the texts printed for them.
    Public Function AddEmployee(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal szEmployeeID As String, ByVal szName As String,
                                ByVal objThisEcr As cECRRec, ByVal objCurrentClerk As cClerkRec, ByVal objRearForm As CustomControl.frmRearScreen,
                                ByVal objRearDisplay As cRearDisplay, ByVal bHideBalance As Boolean, ByVal bManualEntry As Boolean, ByVal objSalesBroadcast As cSalesBroadcast,
                                ByVal objCCTVDevice As cCCTVDevice, ByVal bOffLine As Boolean, ByVal lSchemeNo As Long, ByVal bFutureValues As Boolean,
                                ByVal bFuturePoints As Boolean, ByVal lSecurityClerkOverride As Long, ByVal bDontReceiptBalance As Boolean, ByVal szCardNo As String,
                                ByVal dCashBalance As Double, ByVal lPointsBalance As Long, ByVal dCashMaxSpend As Double, ByVal lPointsMaxSpend As Long,
                                ByVal szMediaListString As String, ByVal bPointsMaxSpendEnforced As Boolean, ByVal bCashMaxSpendEnforced As Boolean, ByVal dtCash As Date,
                                ByVal dtPoints As Date, ByVal bAddToTransaction As Boolean, ByVal arrCashText() As cPrintText, ByVal arrPointsText() As cPrintText,
                                ByVal arrSpendLimits() As cEmployeeSpendLimit, ByVal szPointsDescription As String, ByVal szValueDescription As String) As cTransItem
        ' The card number falls back to the employee ID when the card is empty. UserID below
        ' always holds the employee ID.
        Dim objItem As cTransItem = NewCustomerLine(cTransItem.eLineTypes.eEmployee, szName, If(szCardNo.Length > 0, szCardNo, szEmployeeID), objCurrentClerk, objThisEcr, bHideBalance Or bDontReceiptBalance)
        With objItem
            .UserID = szEmployeeID
            .ManualCardEntry = bManualEntry
            .OffLine = bOffLine
            .SchemeNoUsed = lSchemeNo
            ' Cash balance and cash limit go in CardBalance and CreditLimit. Points balance and
            ' points limit go in OpeningBalance and BonusPoints.
            .CardBalance = dCashBalance
            .OpeningBalance = lPointsBalance
            .CreditLimit = dCashMaxSpend
            .BonusPoints = lPointsMaxSpend
            .StringData1 = szMediaListString
            ' The cash date is kept in CardExpireDate and the points date in CardIssuedDate.
            .CardExpireDate = dtCash
            .CardIssuedDate = dtPoints
            .PointsDescription = szPointsDescription
            .ValueDescription = szValueDescription
            ' Packs four flags in the order future values, future points, points limit enforced,
            ' cash limit enforced. Readers must unpack them in the same order.
            .ItemFlag1 = cRecordset.ConvertFlagToDecimal(bFutureValues, bFuturePoints, bPointsMaxSpendEnforced, bCashMaxSpendEnforced)
            ' Each list is joined with ChrW(30) and its Nothing entries are skipped, so texts "A"
            ' and "B" give "A", ChrW(30), "B". An empty array gives an empty string, and a Nothing
            ' array leaves the field untouched.
            If arrCashText IsNot Nothing Then .PrintText1 = String.Join(ChrW(30), arrCashText.Where(Function(o) o IsNot Nothing).Select(Function(o) o.DataString))
            If arrPointsText IsNot Nothing Then .PrintText2 = String.Join(ChrW(30), arrPointsText.Where(Function(o) o IsNot Nothing).Select(Function(o) o.DataString))
            If arrSpendLimits IsNot Nothing Then .EmployeeSpendLimits = String.Join(ChrW(30), arrSpendLimits.Where(Function(o) o IsNot Nothing).Select(Function(o) o.DataString))
        End With
        ' With bAddToTransaction False, the built line is returned but never added to the sale.
        If Not bAddToTransaction Then Return objItem
        Return AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Function

    ' The points the sale's employee lines used (those still to be redeemed only, when asked).
    Public Function getEmployeePointsUsedTotal(ByVal bNotCorrected As Boolean) As Integer
        ' Sums EmployeeRedemptionQty times CardPointsUsed over AllLines. CInt rounds the points
        ' with halves to even, and an overflowing sum throws. A line of 2 × 150 plus a corrected
        ' line of 1 × 50 gives 350, or 300 when bNotCorrected is True.
        Return AllLines.Where(Function(o) Not (bNotCorrected AndAlso o.ErrorCorrected)).Sum(Function(o) o.EmployeeRedemptionQty * CInt(o.CardPointsUsed))
    End Function

    ' The item lines an employee's points paid for.
    Public ReadOnly Property GetEmployeePLUItems As ArrayList
        Get
            ' Only live item lines from Lines with a redemption quantity above zero are included,
            ' returned in a new ArrayList.
            Return New ArrayList(Lines.Where(Function(o) o.LineType = cTransItem.eLineTypes.eItem AndAlso Not o.ErrorCorrected AndAlso o.EmployeeRedemptionQty > 0).ToList)
        End Get
    End Property
    ' An Eagle Eye reward customer: the wallet, its reference and the stamps it holds.
    Public Function AddEagleEyeRewardCustomer(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal szCardNo As String,
                                              ByVal szDescription As String, ByVal szWalletId As String, ByVal szReference As String, ByVal iStampBalance As Integer,
                                              ByVal objThisEcr As cECRRec, ByVal objCurrentClerk As cClerkRec, ByVal objRearForm As CustomControl.frmRearScreen,
                                              ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                              ByVal lSecurityClerkOverride As Long, ByVal bManualEntry As Boolean) As cTransItem
        ' No hiding flag is passed, so the line is not hidden on the receipt.
        Dim objItem As cTransItem = NewCustomerLine(cTransItem.eLineTypes.eEagleEyeRewardCustomer, szDescription, szCardNo, objCurrentClerk, objThisEcr)
        ' A Nothing wallet ID or reference is stored as an empty string.
        objItem.WalletId = If(szWalletId, String.Empty)
        objItem.Reference = If(szReference, String.Empty)
        ' The stamp balance is kept in OpeningBalance.
        objItem.OpeningBalance = iStampBalance
        objItem.ManualCardEntry = bManualEntry
        Return AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Function

    ' An Eagle Eye token (a code the customer showed) kept with the sale.
    Public Function AddEagleEyeToken(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal szCardNo As String, ByVal objThisEcr As cECRRec,
                                     ByVal objCurrentClerk As cClerkRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                                     ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal lSecurityClerkOverride As Long,
                                     ByVal bManualEntry As Boolean) As cTransItem
        ' The description is the translated "Token" text followed by the code, and the code also
        ' serves as the card number.
        Dim objItem As cTransItem = NewCustomerLine(cTransItem.eLineTypes.EagleEyeToken, cUsrTxt.Txt("Token") & " " & szCardNo, szCardNo, objCurrentClerk, objThisEcr)
        objItem.ManualCardEntry = bManualEntry
        Return AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Function
#End Region

End Class
