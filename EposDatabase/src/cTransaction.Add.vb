' Builds the money lines of a sale: payments, change, rounding, tips, gratuities, cash back,
' donations, paid in and paid out, deposits, charges and room or ledger settlements. Each method
' first creates a line through NewLine, giving a line type, a localized or caller-given text, a
' value, the clerk and the ECR, and sometimes a quantity and a trailing False. It then fills in
' the fields that kind of line carries and passes the line to AddLine with the journal, currency
' symbol and rear screen objects. The Function variants return what AddLine gives back, and the
' Sub variants discard it. Every method that takes a security clerk override passes it on to
' AddLine. AddPaidIn also changes the transaction's own sale type, and AddMedia reads TotalToPay
' before its line reaches AddLine.
Partial Public Class cTransaction

#Region "Money lines"
    ' No change was given back: the line records what was kept.
    Public Sub AddNoChangeGiven(ByVal objJournal As CustomControl.CustomJournal, ByVal objChangeMedia As cMediaRec, ByVal objCurrentClerk As cClerkRec,
                                ByVal objThisEcr As cECRRec, ByVal dChangeKept As Double, ByVal objRearForm As CustomControl.frmRearScreen,
                                ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal lCIDTotal As Long, ByVal objCCTVDevice As cCCTVDevice)
        ' The kept amount goes in as a cash movement with quantity 1 and a trailing False to
        ' NewLine, the same two arguments AddRoomPostedItem, AddMedia and AddChangeLine pass.
        Dim objItem As cTransItem = NewLine(cTransItem.eLineTypes.eCashMovements, cUsrTxt.Txt("No Change Given"), dChangeKept, objCurrentClerk, objThisEcr, 1, False)
        ' Offset holds the change media's number, the same field AddMedia and AddChangeLine fill
        ' with their media number.
        objItem.Offset = objChangeMedia.m_lMediaNo
        ' MediaRestriction takes lCIDTotal, just as AddMedia stores its own lCIDTotal there.
        objItem.MediaRestriction = lCIDTotal
        ' An empty currency symbol is passed and no security override, so AddLine gets its default
        ' for that argument.
        AddLine(objItem, objJournal, String.Empty, objRearForm, objRearDisplay)
    End Sub

    ' The pennies a rounding media takes off or adds to the sale.
    Public Sub AddSaleRounding(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal objMediaRec As cMediaRec,
                               ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal dSaleDiff As Double, ByVal objRearForm As CustomControl.frmRearScreen,
                               ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice)
        ' A zero difference adds no line at all. Any other value, positive or negative, goes into
        ' the line unchanged, so its sign comes from the caller.
        If dSaleDiff = 0 Then Exit Sub
        Dim objItem As cTransItem = NewLine(cTransItem.eLineTypes.eMediaRound, cUsrTxt.Txt("Rounding"), dSaleDiff, objCurrentClerk, objThisEcr)
        objItem.Offset = objMediaRec.m_lMediaNo
        ' Rounding lines are marked as not error-correctable, as are DRS deposit, change and room
        ' settlement lines in this file.
        objItem.AllowErrorCorrect = False
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay)
    End Sub

    Public Function AddTip(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal dTip As Double, ByVal objCurrentClerk As cClerkRec,
                           ByVal objThisEcr As cECRRec, Optional ByVal objRearForm As CustomControl.frmRearScreen = Nothing, Optional ByVal objRearDisplay As cRearDisplay = Nothing,
                           Optional ByVal objSalesBroadcast As cSalesBroadcast = Nothing, Optional ByVal objCCTVDevice As cCCTVDevice = Nothing, Optional ByVal lTipClerk As Long = 0, Optional ByVal lSecurityClerkOverride As Long = 0,
                           Optional ByVal lEcrLocation As Long = 0, Optional ByVal eSource As cTransItem.eAddSource = cTransItem.eAddSource.eNone) As cTransItem
        ' The optional rear form, rear display and other objects default to Nothing, and the ones
        ' AddLine takes are passed on as they come.
        Dim objItem As cTransItem = NewLine(cTransItem.eLineTypes.eTip, cUsrTxt.Txt("Tip"), dTip, objCurrentClerk, objThisEcr)
        ' Offset takes the tip clerk only when that number is positive. With the default 0 it
        ' keeps whatever NewLine put there.
        If lTipClerk > 0 Then objItem.Offset = lTipClerk
        ' The ECR location is written only when non-zero, so a caller that passes nothing leaves
        ' NewLine's value in place.
        If lEcrLocation <> 0 Then objItem.EcrLocationSoldAt = lEcrLocation
        objItem.AddSource = eSource
        ' The caller gets back the line returned by AddLine, not necessarily the objItem built
        ' here.
        Return AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Function

    Public Sub AddEFTGratuity(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal dGratuity As Double, ByVal objClerk As cClerkRec,
                              ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                              ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal eSource As cTransItem.eAddSource, ByVal szTransRef As String)
        ' The gratuity line keeps its add source and the terminal's transaction reference. Unlike
        ' AddTip, no tip clerk, location or security override is taken.
        Dim objItem As cTransItem = NewLine(cTransItem.eLineTypes.EftGratuity, cUsrTxt.Txt("Gratuity"), dGratuity, objClerk, objThisEcr)
        objItem.AddSource = eSource
        objItem.TransactionRef = szTransRef
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay)
    End Sub

    ' Cash the card terminal paid out: a sale line on the cash back media (and its own media, when given).
    Public Sub AddEFTCashBack(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal dCashBack As Double, ByVal objClerk As cClerkRec,
                              ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                              ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal lCashBackMediaNo As Long, ByVal lMediaSeqNo As Long,
                              ByVal szCardToken As String, ByVal objMediaRec As cMediaRec, ByVal iPointsUsed As Integer, ByVal dCashUsed As Decimal, ByVal bDrawerFired As Boolean,
                              ByVal lSecurityClerkOverride As Long, ByVal szTransRef As String, ByVal lEcrLocation As Long, Optional ByVal eSource As cTransItem.eAddSource = Nothing,
                              Optional ByVal bHiddenOnReceipt As Boolean = False, Optional ByVal szBaseCurrency As String = "")
        ' The cash back amount becomes a Cashback line. Its fields below record the card and media
        ' details that AddMedia also records for a payment.
        Dim objItem As cTransItem = NewLine(cTransItem.eLineTypes.Cashback, cUsrTxt.Txt("Cash Back"), dCashBack, objClerk, objThisEcr)
        With objItem
            ' Offset holds the cash back media number, while the card's own media number (when a
            ' record is given) goes into MediaRestriction below.
            .Offset = lCashBackMediaNo
            .CashBackMedia = True
            ' LongData1 carries the media sequence number, the same field AddMedia uses for its
            ' lMediaSeqNo.
            .LongData1 = lMediaSeqNo
            .CardNoHash = szCardToken
            .CardPointsUsed = iPointsUsed
            ' The cash used arrives as Decimal and is converted to Double for the line; AddMedia
            ' takes it as Double already.
            .CardCashUsed = CDbl(dCashUsed)
            .DrawerFired = bDrawerFired
            .TransactionRef = szTransRef
            .AddSource = eSource
            .HiddenOnReceipt = bHiddenOnReceipt
            ' Here the base currency code goes into OtherCurrencyCode. AddMedia instead puts its
            ' EFT currency code there and the base currency into CurrencySymbol.
            .OtherCurrencyCode = szBaseCurrency
            ' MediaRestriction is set only when a media record is passed; with Nothing it keeps
            ' NewLine's value.
            If objMediaRec IsNot Nothing Then .MediaRestriction = objMediaRec.m_lMediaNo
            ' As in AddTip, a zero location leaves the line's existing EcrLocationSoldAt
            ' untouched.
            If lEcrLocation <> 0 Then .EcrLocationSoldAt = lEcrLocation
        End With
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Sub

    Public Function AddEFTCharityDonation(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal dDonation As Double, ByVal objClerk As cClerkRec,
                                          ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                                          ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal lSecurityClerkOverride As Long,
                                          Optional ByVal eSource As cTransItem.eAddSource = Nothing, Optional ByVal bHiddenOnReceipt As Boolean = False, Optional ByVal iFunctionNo As Integer = 0) As cTransItem
        ' The donation line takes its add source and receipt visibility from the caller. The
        ' optional function number, 0 by default, is stored in Offset.
        Dim objItem As cTransItem = NewLine(cTransItem.eLineTypes.eCharityDonation, cUsrTxt.Txt("Charity Donation"), dDonation, objClerk, objThisEcr)
        objItem.AddSource = eSource
        objItem.HiddenOnReceipt = bHiddenOnReceipt
        objItem.Offset = iFunctionNo
        ' The security override is passed to AddLine and its returned line is handed back to the
        ' caller.
        Return AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Function

    ' Money taken into the drawer for a reason (not a sale).
    Public Function AddPaidIn(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal dValue As Double, ByVal lReasonCode As Long,
                              ByVal szReason As String, ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen,
                              ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                              Optional ByVal szDetails As String = "", Optional ByVal lSecurityClerkOverride As Long = 0) As cTransItem
        ' An empty reason falls back to the localized "Paid In" text; otherwise the reason itself
        ' becomes the line's text.
        Dim objItem As cTransItem = NewLine(cTransItem.eLineTypes.ePaidIn, If(szReason.Length > 0, szReason, cUsrTxt.Txt("Paid In")), dValue, objCurrentClerk, objThisEcr)
        ' The reason code is stored twice, in Offset and in ReasonCode, as AddPaidOut also does.
        objItem.Offset = lReasonCode
        objItem.ReasonCode = lReasonCode
        objItem.PrintText1 = szDetails
        ' This is the only method in this file that changes the transaction itself:
        ' TransactionSaleType becomes AccountPayment as soon as a paid in line is built, before
        ' AddLine runs.
        TransactionSaleType = cTransItem.eLineSaleType.AccountPayment
        Return AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Function

    ' Money taken out of the drawer: the sale's total goes below nothing by it.
    Public Sub AddPaidOut(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal dValue As Double, ByVal lReasonCode As Long,
                          ByVal szReason As String, ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen,
                          ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal szDetails As String,
                          ByVal lSecurityClerkOverride As Long, ByVal lMediaRestriction As Long)
        ' The value is forced negative whatever sign the caller gives: 5 and -5 both give -5, and
        ' 0 gives 0. An empty reason falls back to the localized "Paid Out" text.
        Dim objItem As cTransItem = NewLine(cTransItem.eLineTypes.ePaidOut, If(szReason.Length > 0, szReason, cUsrTxt.Txt("Paid Out")), -Math.Abs(dValue), objCurrentClerk, objThisEcr)
        objItem.Offset = lReasonCode
        objItem.ReasonCode = lReasonCode
        objItem.PrintText1 = szDetails
        ' The caller's media restriction is stored as given, with no default.
        objItem.MediaRestriction = lMediaRestriction
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Sub

    ' Deposit return scheme money paid out for containers brought back.
    Public Function AddDRSPaidOut(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal dValue As Double, ByVal objCurrentClerk As cClerkRec,
                                  ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                                  ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal lSecurityClerkOverride As Long,
                                  Optional ByVal lMediaRestriction As Long = 0, Optional ByVal iQty As Integer = 1) As cTransItem
        ' The value is made negative as in AddPaidOut, and the quantity is clamped to at least 1:
        ' 0 or -3 become 1, 4 stays 4.
        Dim objItem As cTransItem = NewLine(cTransItem.eLineTypes.eDRSPaidOut, cUsrTxt.Txt("DRS Paid Out"), -Math.Abs(dValue), objCurrentClerk, objThisEcr, Math.Max(iQty, 1))
        ' The media restriction defaults to 0 when the caller leaves it out.
        objItem.MediaRestriction = lMediaRestriction
        Return AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Function

    ' The deposit return charge of the sale's containers (the totals worked out by CalcDRSCharges).
    Public Function AddDRSItem(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal objCurrentClerk As cClerkRec,
                               ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                               ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal objTotals As cTotals) As cTransItem
        ' Value, quantity and offset all come from the cTotals passed in. CInt rounds a fractional
        ' quantity to the nearest even number on a half (2.5 gives 2, 3.5 gives 4) and throws
        ' OverflowException beyond the Integer range.
        Dim objItem As cTransItem = NewLine(cTransItem.eLineTypes.DRSItem, cUsrTxt.Txt("DRS Deposit"), objTotals.dValue, objCurrentClerk, objThisEcr, CInt(objTotals.dQty))
        ' Offset carries the lOffset worked out with the totals.
        objItem.Offset = objTotals.lOffset
        objItem.AllowErrorCorrect = False
        Return AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay)
    End Function

    ' A sale put on account: paid later.
    Public Sub AddOnAccount(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal dValue As Double, ByVal objCurrentClerk As cClerkRec,
                            ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                            ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal lSecurityClerkOverride As Long)
        ' The line is built and added in one step. It has no fields beyond those NewLine sets, and
        ' the value goes in with the caller's sign.
        AddLine(NewLine(cTransItem.eLineTypes.OnAccount, cUsrTxt.Txt("On Account"), dValue, objCurrentClerk, objThisEcr), objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Sub

    Public Sub AddDepositReceived(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal dValue As Double, ByVal objCurrentClerk As cClerkRec,
                                  ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                                  ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal lSecurityClerkOverride As Long,
                                  ByVal szAccountAndName As String, ByVal szEmail As String)
        ' The text is the localized "Deposit" followed by a space and the account text, so an
        ' empty account leaves a trailing space.
        Dim objItem As cTransItem = NewLine(cTransItem.eLineTypes.eDeposit, cUsrTxt.Txt("Deposit") & " " & szAccountAndName, dValue, objCurrentClerk, objThisEcr)
        ' The account text is kept separately in StringData1 and the email in StringData2, the
        ' same field AddMedia uses for its email address.
        objItem.StringData1 = szAccountAndName
        objItem.StringData2 = szEmail
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Sub

    ' A payment into a ledger (house) account.
    Public Sub AddLedgerSettlement(ByVal objJournal As CustomControl.CustomJournal, ByVal szGuestName As String, ByVal lSchemeNo As Long, ByVal dtCardExpired As Date,
                                   ByVal szStringData1 As String, ByVal szCurrencySymbol As String, ByVal dValue As Double, ByVal objCurrentClerk As cClerkRec,
                                   ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                                   ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal lSecurityClerkOverride As Long)
        ' The text is the localized "Settlement" followed by the guest name, and the guest name is
        ' also stored in RoomDescription, as AddMedia does with szGuestName.
        Dim objItem As cTransItem = NewLine(cTransItem.eLineTypes.AddLedgerSettlement, cUsrTxt.Txt("Settlement") & " " & szGuestName, dValue, objCurrentClerk, objThisEcr)
        objItem.RoomDescription = szGuestName
        objItem.SchemeNoUsed = lSchemeNo
        objItem.CardExpireDate = dtCardExpired
        objItem.StringData1 = szStringData1
        ' CreditType marks this line as a ledger settlement; AddGiftCardSale uses the same field
        ' for gift card credit.
        objItem.CreditType = cTransItem.eCreditType.eLedgerSettlement
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Sub

    ' A gift card sold or topped up by the value.
    Public Function AddGiftCardSale(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal dValue As Double, ByVal objCurrentClerk As cClerkRec,
                                    ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                                    ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, Optional ByVal lSecurityClerkOverride As Long = 0,
                                    Optional ByVal szCardNo As String = "", Optional ByVal lReasonCode As Long = 0, Optional ByVal szTransRef As String = "",
                                    Optional ByVal eCardType As cTransItem.eCardType = cTransItem.eCardType.eGiftCard) As cTransItem
        ' The text is "Gift Card" plus a space and the card number, so with the default empty
        ' number it ends in a space. The card type defaults to eGiftCard unless the caller gives
        ' another.
        Dim objItem As cTransItem = NewLine(cTransItem.eLineTypes.GiftCardSale, cUsrTxt.Txt("Gift Card") & " " & szCardNo, dValue, objCurrentClerk, objThisEcr)
        objItem.CardNoUsed = szCardNo
        objItem.CardTypeUsed = eCardType
        objItem.TransactionRef = szTransRef
        objItem.ReasonCode = lReasonCode
        ' CreditType marks the line as gift card credit, alongside the card number, type,
        ' transaction reference and reason code.
        objItem.CreditType = cTransItem.eCreditType.eGiftCardCredit
        Return AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Function

    ' A charge keyed on a function: its quantity and its value, the quantity's total.
    Public Sub AddExtraCharge(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal iQty As Integer, ByVal dValue As Double,
                              ByVal szDescription As String, ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen,
                              ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal lSecurityClerkOverride As Long)
        ' Quantity, value and description go straight to NewLine with no fallback text, so an
        ' empty description gives the line empty text.
        AddLine(NewLine(cTransItem.eLineTypes.ltCharges, szDescription, dValue, objCurrentClerk, objThisEcr, iQty), objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Sub

    ' A record of a charge posted to a hotel room: kept on the sale, not in its total (the room media paid it).
    Public Sub AddRoomPostedItem(ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal iQty As Integer, ByVal lReasonCode As Long,
                                 ByVal szDescription As String, ByVal dValue As Double, ByVal lSecurityClerkOverride As Long)
        ' The line is built with the caller's quantity and a trailing False to NewLine, as
        ' AddMedia does, and the reason code is kept on it.
        Dim objItem As cTransItem = NewLine(cTransItem.eLineTypes.RoomCharge, szDescription, dValue, objCurrentClerk, objThisEcr, iQty, False)
        objItem.ReasonCode = lReasonCode
        ' No journal, rear form or rear display is passed and the currency symbol is empty, so
        ' nothing given here lets AddLine print or display the line. The security override still
        ' goes through.
        AddLine(objItem, Nothing, String.Empty, Nothing, Nothing, lSecurityClerkOverride)
    End Sub

    ' A payment: the media's number and type, what it took and the card or voucher behind it. A media of
    ' another currency takes dValue in its currency; the line keeps the rate and its base value (dValue x rate).
    Public Function AddMedia(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal objMediaRec As cMediaRec, ByVal dValue As Double,
                             ByVal objClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                             ByVal objSalesBroadcast As cSalesBroadcast, Optional ByVal lCIDTotal As Long = 0, Optional ByVal szCardRedeemedOn As String = "", Optional ByVal dCardBalance As Double = 0,
                             Optional ByVal objCCTVDevice As cCCTVDevice = Nothing, Optional ByVal dtCardExpireDate As Date = Nothing, Optional ByVal szGuestName As String = "", Optional ByVal lMediaSeqNo As Long = 0,
                             Optional ByVal szCardToken As String = "", Optional ByVal szGivexReplyData As String = "", Optional ByVal szStringData1 As String = "", Optional ByVal iPointsUsed As Integer = 0,
                             Optional ByVal dCashUsed As Double = 0, Optional ByVal lTransID As Long = 0, Optional ByVal lSecurityClerkOverride As Long = 0, Optional ByVal szTransRef As String = "",
                             Optional ByVal iMediaQty As Integer = 1, Optional ByVal bPaymentFromWebOrder As Boolean = False, Optional ByVal lEcrLocation As Long = 0, Optional ByVal iRoomExtraPrinter As Integer = 0,
                             Optional ByVal eFromSource As cTransItem.eAddSource = Nothing, Optional ByVal szReference As String = "", Optional ByVal szEmailAddress As String = "", Optional ByVal lCustomerNo As Long = 0,
                             Optional ByVal szCardNumberHash As String = "", Optional ByVal iEmployeePoints As Integer = 0, Optional ByVal lSchemeNoUsed As Long = 0, Optional ByVal eReaderType As cKeyboardWedge.ReaderTypes = Nothing,
                             Optional ByVal szAuthCode As String = "", Optional ByVal szBaseCurrency As String = "",
                             Optional ByVal eVoucherSystem As FunctionFlags.cRedeemWebVoucher.enumVoucherSystem = Nothing, Optional ByVal szVoucherCode As String = "",
                             Optional ByVal szLinkedReference As String = "", Optional ByVal szDescription As String = "", Optional ByVal dtAuthDateTime As Date = Nothing,
                             Optional ByVal szEFTCurrencyCode As String = "", Optional ByVal szCardIssueCode As String = "", Optional ByVal szCardIssueCodeDesc As String = "",
                             Optional ByVal lRoomsSiteIdOffset As Long = 0, Optional ByVal szPepperLocationId As String = "") As cTransItem
        ' A non-empty szDescription replaces the media's own description as the line text. The
        ' quantity is at least 1: 0 or a negative count becomes 1.
        Dim objItem As cTransItem = NewLine(cTransItem.eLineTypes.eMedia, If(szDescription.Length > 0, szDescription, objMediaRec.Description), dValue, objClerk, objThisEcr,
                                            Math.Max(iMediaQty, 1), False)
        With objItem
            .Offset = objMediaRec.m_lMediaNo
            ' SalesGroup takes the media type, as in AddChangeLine.
            .SalesGroup = objMediaRec.MediaType
            ' The base value is dValue times the rate, rounded to 2 places, only for an
            ' other-currency media with a non-zero rate. For example, 20.00 at 1.15 gives 23.00. A
            ' home-currency media, or a rate of 0, keeps dValue itself.
            .MediaBaseValue = If(objMediaRec.OtherCurrency AndAlso objMediaRec.m_dExchRate <> 0, Math.Round(dValue * objMediaRec.m_dExchRate, 2), dValue)
            ' ExchRate is recorded for every other-currency media, even at rate 0, although in
            ' that case the base value above falls back to dValue.
            If objMediaRec.OtherCurrency Then .ExchRate = objMediaRec.m_dExchRate
            ' TotalToPay is read before AddLine is called, so the line records what was owed just
            ' before this payment was passed on.
            .SubTotalAtTime = CDbl(TotalToPay())
            .CardNoUsed = szCardRedeemedOn
            .CardBalance = dCardBalance
            .CardExpireDate = dtCardExpireDate
            .RoomDescription = szGuestName
            .CardNoHash = szCardNumberHash
            .GivexReplyData = szGivexReplyData
            .StringData1 = szStringData1
            .CardPointsUsed = iPointsUsed
            ' The card cash and points go in as given, with the loyalty transaction id beside
            ' them.
            .CardCashUsed = dCashUsed
            .LoyaltyTransID = lTransID
            .TransactionRef = szTransRef
            ' LongData1 holds the media sequence number, the same as on a cash back line.
            .LongData1 = lMediaSeqNo
            .AddSource = eFromSource
            .Reference = szReference
            .StringData2 = szEmailAddress
            .CustomerNo = lCustomerNo
            ' The employee points are stored in CardPointsGained.
            .CardPointsGained = iEmployeePoints
            .SchemeNoUsed = lSchemeNoUsed
            .ReaderType = eReaderType
            .AuthCode = szAuthCode
            .VoucherSystem = eVoucherSystem
            .VoucherCodeUsed = szVoucherCode
            .LinkedReference = szLinkedReference
            ' The EFT currency code goes into OtherCurrencyCode and the base currency into
            ' CurrencySymbol. The szCurrencySymbol parameter is separate and goes only to AddLine.
            .OtherCurrencyCode = szEFTCurrencyCode
            ' The issue code description lands in AltDescription2 and the issue code itself in
            ' AltDescription3.
            .AltDescription2 = szCardIssueCodeDesc
            .AltDescription3 = szCardIssueCode
            .RoomSiteIdOffset = lRoomsSiteIdOffset
            .RoomsExtraPrinter = iRoomExtraPrinter
            .PepperLocationID = szPepperLocationId
            .CurrencySymbol = szBaseCurrency
            ' lCIDTotal is kept in MediaRestriction, matching AddNoChangeGiven.
            .MediaRestriction = lCIDTotal
            If lEcrLocation <> 0 Then .EcrLocationSoldAt = lEcrLocation
            ' An authorisation time replaces the line's sold time only when its year is after
            ' 1900. The Date default has year 1, so when it is left out NewLine's time stays.
            If dtAuthDateTime.Year > 1900 Then .DateTimeSold = dtAuthDateTime
        End With
        Return AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Function

    ' The change given back on a media, after the media and sale totals it was worked out from.
    Public Function AddChangeLine(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal objMediaRec As cMediaRec,
                                  ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal dChange As Double, ByVal objRearForm As CustomControl.frmRearScreen,
                                  ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                  ByVal dMediaTotal As Double, ByVal dTransTotal As Double, ByVal szBaseCurrency As String) As cTransItem
        ' Zero change adds no line and returns Nothing, so callers must allow for a Nothing
        ' result.
        If dChange = 0 Then Return Nothing
        ' The change goes in as the line value, the base value and ChangeValue alike, with no
        ' exchange rate applied as AddMedia would.
        Dim objItem As cTransItem = NewLine(cTransItem.eLineTypes.eChange, cUsrTxt.Txt("CHANGE"), dChange, objCurrentClerk, objThisEcr, 1, False)
        objItem.Offset = objMediaRec.m_lMediaNo
        objItem.SalesGroup = objMediaRec.MediaType
        objItem.MediaBaseValue = dChange
        objItem.ChangeValue = dChange
        ' The subtotal here is worked from the caller's totals rather than TotalToPay: 18.50 due
        ' and 20.00 tendered give 18.50 - 20.00 = -1.50.
        objItem.SubTotalAtTime = dTransTotal - dMediaTotal
        ' The base currency code goes into OtherCurrencyCode, as on a cash back line.
        objItem.OtherCurrencyCode = szBaseCurrency
        objItem.AllowErrorCorrect = False
        Return AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay)
    End Function

    ' A hotel room's balance settled at the till: the line takes the balance the guest pays.
    Public Sub AddRoomSettleMentBalance(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal szRoomNo As String,
                                        ByVal szSiteID As String, ByVal szBookingRef As String, ByVal iPersonID As Integer, ByVal iEventModuleID As Integer,
                                        ByVal szAreaID As String, ByVal szGuestName As String, ByVal szFolioID As String, ByVal dRoomBalance As Double,
                                        ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen,
                                        ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                        ByVal lBookingRef As Long, ByVal dBalance As Double, ByVal lRoomsSiteIdOffset As Long)
        ' The text is the localized "Room", then the room number and guest name. The line value is
        ' dRoomBalance, while the separate dBalance argument goes into CardBalance.
        Dim objItem As cTransItem = NewLine(cTransItem.eLineTypes.RoomSettlement, cUsrTxt.Txt("Room") & " " & szRoomNo & " " & szGuestName, dRoomBalance, objCurrentClerk, objThisEcr)
        With objItem
            .RoomNo = szRoomNo
            .RoomsSiteID = szSiteID
            ' A positive numeric booking reference wins as text: 1234 gives "1234". Zero or a
            ' negative number falls back to the szBookingRef string.
            .BookingRef = If(lBookingRef > 0, lBookingRef.ToString, szBookingRef)
            .RoomsPersonID = iPersonID
            .RoomsEventModuleID = iEventModuleID
            .RoomsAreaID = szAreaID
            .RoomDescription = szGuestName
            .RoomFolioID = szFolioID
            .CardBalance = dBalance
            .RoomSiteIdOffset = lRoomsSiteIdOffset
            .AllowErrorCorrect = False
        End With
        ' No security override is passed, so AddLine gets its default for that argument.
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay)
    End Sub

#End Region

End Class
