' Adds information lines to the sale: markers, covers, track details, pager and mobile numbers,
' table codes, age checks, no sale, course intervals, footer texts, card details, bookings, tax
' shifts and print-group changes. Most methods follow one path: NewInfoLine builds the line with
' the clerk and till, the method fills in that line's own fields, and AddLine puts it on the sale
' and shows it when a journal is passed. Some methods change sale state instead of adding a line,
' or as well as adding one: covers, track name and track number only set fields and show a journal
' message. The marker methods flip WriteStoreMarker, WritePickUpMarker, SuspendedSale or
' HasJustSplit, and AddPreSalesBooking copies the booking's party size, price level and seating
' area onto the sale. MaxTrackSpendLine and GetCreditCardDetails read lines back and skip
' error-corrected ones.
Partial Public Class cTransaction

#Region "Lines that tell"
    ' A marker on the journal (not on the receipt): who did what to the track, and when.
    Private Function AddMarker(ByVal szText As String, ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal objClerk As cClerkRec,
                               ByVal objEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen, Optional ByVal eType As cTransItem.eLineTypes = cTransItem.eLineTypes.eSeperator) As cTransItem
        ' szBy is empty when there is no clerk. The marker text then runs straight into a 24-hour
        ' time, e.g. "Stored By 14:05"; with a clerk, the clerk's description sits between, as in
        ' "Stored By Bar 14:05".
        Dim szBy As String = If(objClerk Is Nothing, String.Empty, " " & objClerk.Description)
        Dim objItem As cTransItem = NewInfoLine(eType, szText & szBy & " " & Date.Now.ToString("HH:mm"), objClerk, objEcr)
        ' The marker stays on the journal but is kept off the receipt, and it is flagged Stored
        ' before AddLine sees it.
        objItem.HiddenOnReceipt = True
        objItem.Stored = True
        ' No rear display is passed. The added line is returned so that callers can set more
        ' fields on it, as the store, suspend and split markers do.
        Return AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, Nothing)
    End Function

    Public Sub AddTrackStoreMarker(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec,
                                   ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal objRearForm As CustomControl.frmRearScreen)
        ' No line type is given, so the marker takes the default eSeperator type.
        Dim objItem As cTransItem = AddMarker(cUsrTxt.Txt("Stored By"), objJournal, szCurrencySymbol, objCurrentClerk, objThisEcr, objRearForm)
        ' Each store marker gets a fresh GUID, so two stores of the same track can be told apart.
        objItem.TrackStoreGUID = Guid.NewGuid.ToString
        ' Clears the flag that asks for a store marker, now that one has been written.
        WriteStoreMarker = False
    End Sub

    Public Sub AddTrackPickupMarker(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec,
                                    ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal szText As String)
        ' An empty szText falls back to the "Picked Up By" text, so szText must not be Nothing.
        ' The marker uses the PickupCard line type and is added without a rear form.
        AddMarker(If(szText.Length > 0, szText, cUsrTxt.Txt("Picked Up By")), objJournal, szCurrencySymbol, objCurrentClerk, objThisEcr, Nothing, cTransItem.eLineTypes.PickupCard)
        ' With the flag cleared, later CheckTrackPickUpMarker calls add nothing until the flag is
        ' set again.
        WritePickUpMarker = False
    End Sub

    ' A track picked up is marked once, before anything new goes on it.
    Public Sub CheckTrackPickUpMarker(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec,
                                      ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal szText As String)
        If WritePickUpMarker Then AddTrackPickupMarker(objJournal, szCurrencySymbol, objCurrentClerk, objThisEcr, objSalesBroadcast, objCCTVDevice, szText)
    End Sub

    Public Sub AddSuspendSaleMarker(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec,
                                    ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal lSecurityClerkOverride As Long,
                                    ByVal objRearForm As CustomControl.frmRearScreen)
        ' The security override is stamped on the line that AddMarker returns, after it has been
        ' added.
        AddMarker(cUsrTxt.Txt("Suspended By"), objJournal, szCurrencySymbol, objCurrentClerk, objThisEcr, objRearForm, cTransItem.eLineTypes.eSuspendOptions).ClerkManagerOverride = lSecurityClerkOverride
        ' AddResumeSaleMarker sets this back to False, so the flag follows the last suspend or
        ' resume marker.
        SuspendedSale = True
    End Sub

    Public Sub AddResumeSaleMarker(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec,
                                   ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal lSecurityClerkOverride As Long,
                                   ByVal objRearForm As CustomControl.frmRearScreen)
        AddMarker(cUsrTxt.Txt("Resumed By"), objJournal, szCurrencySymbol, objCurrentClerk, objThisEcr, objRearForm, cTransItem.eLineTypes.eSuspendOptions).ClerkManagerOverride = lSecurityClerkOverride
        SuspendedSale = False
    End Sub

    ' The bill was split from iOriginalBills into iNewBills.
    Public Sub AddTrackSplitMarker(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal iOriginalBills As Integer, ByVal iNewBills As Integer,
                                   ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                                   ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal dStartBalance As Decimal)
        ' The #1 and #2 in the text take iOriginalBills and iNewBills.
        Dim objItem As cTransItem = AddMarker(cUsrTxt.Txt("Split #1 To #2 Bills", iOriginalBills, iNewBills), objJournal, szCurrencySymbol, objCurrentClerk, objThisEcr, objRearForm)
        ' The balance before the split is kept on the marker, converted from Decimal to Double.
        objItem.SubTotalAtTime = CDbl(dStartBalance)
        HasJustSplit = True
    End Sub

    Public Sub AddTrackSplitBalanceMarker(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal dBalance As Decimal, ByVal objCurrentClerk As cClerkRec,
                                          ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                                          ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice)
        ' The balance always shows two decimals: with "$" and 12.5 the text reads "Split Balance
        ' $12.50". SubTotalAtTime holds the same amount as a number.
        AddMarker(cUsrTxt.Txt("Split Balance") & " " & szCurrencySymbol & CDbl(dBalance).ToString("0.00"), objJournal, szCurrencySymbol, objCurrentClerk, objThisEcr, objRearForm).SubTotalAtTime = CDbl(dBalance)
    End Sub

    ' The covers (guests) of the sale; a second entry replaces the first.
    Public Sub AddCovers(ByVal objJournal As CustomControl.CustomJournal, ByVal iCovers As Integer, ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec,
                         ByVal szCurrencySymbol As String, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                         ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal lSecurityClerkOverride As Long,
                         Optional ByVal objRearForm2 As CustomControl.frmRearScreen = Nothing, Optional ByVal bUnattended As Boolean = False)
        ' The count is overwritten rather than added to, and no line is made: only the journal
        ' message shows it.
        m_iCovers = iCovers
        TransactionChanged = True
        If objJournal IsNot Nothing Then objJournal.SetMessage(False, cUsrTxt.Txt("Covers") & ": " & iCovers)
    End Sub

    Public Sub AddTrackName(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal szTrackName As String, ByVal objCurrentClerk As cClerkRec,
                            ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                            ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice)
        ' The name is written both here and on Transaction, so the two stay the same.
        TrackName = szTrackName
        Transaction.TrackName = szTrackName
        TransactionChanged = True
        ' The message shows TrackDescription rather than the raw name.
        If objJournal IsNot Nothing Then objJournal.SetMessage(False, TrackDescription)
    End Sub

    ' The order number customers are called by (the description the till gives numbers, then the number).
    Public Sub AddTrackNumber(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal lTrackNumber As Long, ByVal objCurrentClerk As cClerkRec,
                              ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                              ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal szTrackNumberDescription As String)
        TrackNumber = lTrackNumber
        TransactionChanged = True
        ' Trim drops the leading space when the description is empty: "" with 42 gives "42", and
        ' "Order" with 42 gives "Order 42".
        If objJournal IsNot Nothing Then objJournal.SetMessage(False, (szTrackNumberDescription & " " & lTrackNumber).Trim)
    End Sub

    Public Sub AddTrackPickupCard(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal szCardNo As String, ByVal objCurrentClerk As cClerkRec,
                                  ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                                  ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal lSecurityClerkOverride As Long)
        ' The card number goes into the description and is also kept in CardNoUsed and
        ' AltDescription.
        Dim objItem As cTransItem = NewInfoLine(cTransItem.eLineTypes.PickupCard, cUsrTxt.Txt("Pickup Card") & " " & szCardNo, objCurrentClerk, objThisEcr)
        objItem.CardNoUsed = szCardNo
        objItem.AltDescription = szCardNo
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Sub

    ' The most the track may spend, warning at lPercentWarning percent of it.
    Public Sub AddTrackSpendLimit(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal dLimit As Double, ByVal objCurrentClerk As cClerkRec,
                                  ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                                  ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal lPercentWarning As Long, ByVal lSecurityClerkOverride As Long)
        Dim objItem As cTransItem = NewInfoLine(cTransItem.eLineTypes.eTrackSpendLimit, cUsrTxt.Txt("Spend Limit"), objCurrentClerk, objThisEcr)
        ' TotalValue holds the limit, and the value column is shown so the limit can be read on
        ' the journal.
        objItem.TotalValue = dLimit
        objItem.ValueColoumHidden = False
        ' SalesGroup holds the warning percentage here, e.g. 80 to warn at 80% of the limit.
        objItem.SalesGroup = lPercentWarning
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Sub

    ' The sale's spend limit line (the highest when there are several).
    Public ReadOnly Property MaxTrackSpendLine As cTransItem
        Get
            ' Error-corrected limit lines are ignored and the rest are sorted by TotalValue,
            ' highest first. Limits of 50 and 100 give the 100 line; with no limit line the result
            ' is Nothing.
            Return Lines.Where(Function(o) o.LineType = cTransItem.eLineTypes.eTrackSpendLimit AndAlso Not o.ErrorCorrected).OrderByDescending(Function(o) o.TotalValue).FirstOrDefault
        End Get
    End Property

    Public Sub AddPagerNumber(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal lPagerNumber As Long, ByVal objThisEcr As cECRRec,
                              ByVal objCurrentClerk As cClerkRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                              ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal lSecurityClerkOverride As Long,
                              ByVal szUUID As String, ByVal lSeatingArea As Long)
        Dim objItem As cTransItem = NewInfoLine(cTransItem.eLineTypes.ePagerNumber, cUsrTxt.Txt("Pager") & " " & lPagerNumber, objCurrentClerk, objThisEcr)
        ' Offset holds the pager number and Reference holds the UUID. The seating area is narrowed
        ' to Integer with CInt, which throws if the value is outside Integer range.
        objItem.Offset = lPagerNumber
        objItem.Reference = szUUID
        objItem.SeatingArea = CInt(lSeatingArea)
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Sub

    Public Function AddMobileNumber(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal szMobileNumber As String, ByVal objThisEcr As cECRRec,
                                    ByVal objCurrentClerk As cClerkRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                                    ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal lSecurityClerkOverride As Long,
                                    ByVal lSeatingArea As Long, ByVal bSendText As Boolean, ByVal bPrintOnReceipt As Boolean) As cTransItem
        Dim objItem As cTransItem = NewInfoLine(cTransItem.eLineTypes.eMobileNumber, cUsrTxt.Txt("Mobile") & " " & szMobileNumber, objCurrentClerk, objThisEcr)
        ' StringData1 holds the bare number, and the line goes on the receipt only when
        ' bPrintOnReceipt is True. The line is returned to the caller.
        objItem.StringData1 = szMobileNumber
        objItem.SeatingArea = CInt(lSeatingArea)
        objItem.WantNotifications = bSendText
        objItem.HiddenOnReceipt = Not bPrintOnReceipt
        Return AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Function

    ' The code that ties the sale to its table (a card, or the order's code).
    Public Sub AddTableCode(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal szCardNo As String, ByVal szDescription As String,
                            ByVal objThisEcr As cECRRec, ByVal objCurrentClerk As cClerkRec, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                            ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal lSecurityClerkOverride As Long, ByVal szTransCode As String,
                            ByVal szUserID As String, ByVal eVerifyResult As cTransItem.eVerifyResult, ByVal eVerifyMethod As cTransItem.eVerifyMethod,
                            ByVal szPepperLineKey As String, ByVal bShowMessage As Boolean)
        ' A non-empty szDescription is used as given; otherwise the text is "Table Code" followed
        ' by the order code. szDescription must not be Nothing.
        Dim objItem As cTransItem = NewInfoLine(cTransItem.eLineTypes.eTableCode, If(szDescription.Length > 0, szDescription, cUsrTxt.Txt("Table Code") & " " & szTransCode), objCurrentClerk, objThisEcr)
        With objItem
            .CardNoUsed = szCardNo
            .OrderID = szTransCode
            .UserID = szUserID
            .VerifyResult = eVerifyResult
            .VerifyMethod = eVerifyMethod
            .PepperLineKey = szPepperLineKey
        End With
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
        ' The message repeats the description chosen above, and only after the line has been
        ' added.
        If bShowMessage AndAlso objJournal IsNot Nothing Then objJournal.SetMessage(True, objItem.Description)
    End Sub

    ' The age check an item needed: passed or failed.
    Public Function AddAgeVerifyLine(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal iAgeLimit As Integer, ByVal bPassed As Boolean,
                                     ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal objRearForm As CustomControl.frmRearScreen,
                                     ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                     ByVal lSecurityClerkOverride As Long) As cTransItem
        ' bPassed picks both the line type and the text. A pass at 18 gives eAgeVerifyPass with
        ' the "Age #1 Verified" text, where #1 takes 18.
        Dim objItem As cTransItem = NewInfoLine(If(bPassed, cTransItem.eLineTypes.eAgeVerifyPass, cTransItem.eLineTypes.eAgeVerifyFail),
                                                cUsrTxt.Txt(If(bPassed, "Age #1 Verified", "Age #1 Not Verified"), iAgeLimit), objCurrentClerk, objThisEcr)
        ' Offset holds the age limit that was checked.
        objItem.Offset = iAgeLimit
        ' LastAgeCheck keeps the highest limit passed. Passes at 16 and then 18 leave 18, a later
        ' pass at 16 keeps 18, and a failure never lowers it.
        If bPassed Then LastAgeCheck = Math.Max(LastAgeCheck, iAgeLimit)
        Return AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Function

    Public Sub AddCustomerValidation(ByVal objJournal As CustomControl.CustomJournal, ByVal objThisEcr As cECRRec, ByVal lReasonCode As Long, ByVal iAge As Integer,
                                     ByVal objCurrentClerk As cClerkRec, ByVal lSecurityClerkOverride As Long)
        ' The line holds the reason code and, in Offset, the customer's age. It is added with no
        ' currency symbol, rear form or rear display.
        Dim objItem As cTransItem = NewInfoLine(cTransItem.eLineTypes.eAgeCheck, cUsrTxt.Txt("Customer Validated"), objCurrentClerk, objThisEcr)
        objItem.ReasonCode = lReasonCode
        objItem.Offset = iAge
        AddLine(objItem, objJournal, String.Empty, Nothing, Nothing, lSecurityClerkOverride)
    End Sub

    ' A drawer opened with no sale, for a reason.
    Public Sub AddNoSale(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec,
                         ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast,
                         ByVal objCCTVDevice As cCCTVDevice, ByVal iOpensDrawer As Integer, ByVal lSecurityClerkOverride As Long, ByVal lReasonCode As Long)
        Dim objItem As cTransItem = NewInfoLine(cTransItem.eLineTypes.ltNoSale, cUsrTxt.Txt("NO SALE"), objCurrentClerk, objThisEcr)
        ' Offset holds the iOpensDrawer value.
        objItem.Offset = iOpensDrawer
        objItem.ReasonCode = lReasonCode
        ' The sale type becomes no sale before the line is added.
        TransactionSaleType = cTransItem.eLineSaleType.eNoSale
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Sub

    ' The course (interval) the next items belong to, and where they go instead of their printers.
    Public Sub AddIntervalLine(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec,
                               ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay, ByVal objSalesBroadcast As cSalesBroadcast,
                               ByVal bKPRedirect As Boolean, ByVal bKVRedirect As Boolean, ByVal lAreaNo As Long, ByVal szJournalDesc As String, ByVal lOrderNumber As Long,
                               ByVal objCCTVDevice As cCCTVDevice, ByVal lSecurityClerkOverride As Long)
        ' The sale's current interval is set before the line is made.
        IntervalFlags.Interval = lAreaNo
        Dim objItem As cTransItem = NewInfoLine(cTransItem.eLineTypes.eKPKVTextMessage, szJournalDesc, objCurrentClerk, objThisEcr)
        ' The area number is stored both as Offset and as IntervalNumber, and the order number as
        ' IntervalBillNumber.
        objItem.Offset = lAreaNo
        objItem.IntervalNumber = lAreaNo
        objItem.IntervalBillNumber = lOrderNumber
        ' The print text is a cPrintText DataString: the journal text, bold and centred.
        objItem.PrintText1 = New cPrintText With {.m_szText = szJournalDesc, .m_bBold = True, .m_eJustify = Drawing.StringAlignment.Center}.DataString
        ' Every kitchen printer and kitchen video from 1 to 16 takes the same redirect flag.
        For i As Integer = 1 To 16
            objItem.WantKPSend(i) = bKPRedirect
            objItem.WantKVSend(i) = bKVRedirect
        Next
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Sub

    ' Text printed at the foot of the kitchen's tickets (each line kept as cPrintText's text).
    Public Function AddKPFooterText(ByVal objThisEcr As cECRRec, ByVal objCurrentClerk As cClerkRec, ByVal arrLines() As cPrintText) As cTransItem
        Dim objItem As cTransItem = NewInfoLine(cTransItem.eLineTypes.eFooterKP, cUsrTxt.Txt("Kitchen Message"), objCurrentClerk, objThisEcr)
        ' Nothing entries are skipped and the rest are joined with ChrW(30) between them, so three
        ' lines become one string with two separators.
        objItem.PrintText1 = String.Join(ChrW(30), arrLines.Where(Function(o) o IsNot Nothing).Select(Function(o) o.DataString))
        objItem.HiddenOnReceipt = True
        ' The footer is flagged for all 16 kitchen printers and videos.
        For i As Integer = 1 To 16
            objItem.WantKPSend(i) = True
            objItem.WantKVSend(i) = True
        Next
        ' No journal is passed, so the line is added without being shown.
        Return AddLine(objItem, Nothing, String.Empty, Nothing, Nothing)
    End Function

    ' Text printed at the foot of the receipt.
    Public Function AddReceiptFooterText(ByVal objThisEcr As cECRRec, ByVal objCurrentClerk As cClerkRec, ByVal arrLines() As cPrintText) As cTransItem
        Dim objItem As cTransItem = NewInfoLine(cTransItem.eLineTypes.PrinterText, cUsrTxt.Txt("Receipt Message"), objCurrentClerk, objThisEcr)
        ' The lines are joined the same way as for the kitchen footer. This line is left visible
        ' on the receipt and gets no kitchen flags.
        objItem.PrintText1 = String.Join(ChrW(30), arrLines.Where(Function(o) o IsNot Nothing).Select(Function(o) o.DataString))
        Return AddLine(objItem, Nothing, String.Empty, Nothing, Nothing)
    End Function

    ' The card a pre-authorised payment is held on (masked, its dates and token), for the bill later.
    Public Sub AddCreditCardDetails(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal objCurrentClerk As cClerkRec,
                                    ByVal szMaskedCardNo As String, ByVal szCardHolderName As String, ByVal szStartDate As String, ByVal szExpiryDate As String,
                                    ByVal szCV2 As String, ByVal iIssueNo As Integer, ByVal szToken As String, ByVal dValue As Double, ByVal objThisEcr As cECRRec,
                                    ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal lSecurityClerkOverride As Long,
                                    ByVal objRearForm As CustomControl.frmRearScreen, ByVal bHiddenOnJournal As Boolean, ByVal eEftSystem As cEFTDevices.eEFTSystem,
                                    ByVal dPreAuthIncrement As Double)
        Dim objItem As cTransItem = NewInfoLine(cTransItem.eLineTypes.eCardDetail, cUsrTxt.Txt("Card") & " " & szMaskedCardNo, objCurrentClerk, objThisEcr)
        With objItem
            .CardNoUsed = szMaskedCardNo
            .RoomDescription = szCardHolderName
            ' The full details are packed into StringData1 as an encoded cCreditCardDetails. Some
            ' fields are also kept separately: expiry in StringData2, issue number in IntData1,
            ' token in CardNoHash, amount in TotalValue and EFT system in VoucherSystem.
            ' RoomDescription holds the holder's name.
            .StringData1 = New cCreditCardDetails With {.CardNumber = szMaskedCardNo, .CardHolderName = szCardHolderName, .StartDate = szStartDate, .CardExpiryDate = szExpiryDate,
                                                        .IssueNo = iIssueNo, .Token = szToken, .AuthVal = dValue, .EftType = eEftSystem}.EncodedString
            .StringData2 = szExpiryDate
            .IntData1 = iIssueNo
            .CardNoHash = szToken
            .TotalValue = dValue
            .VoucherSystem = eEftSystem
            .PreAuthIncrement = dPreAuthIncrement
            .HiddenOnJournal = bHiddenOnJournal
            ' The line is never printed on the receipt; bHiddenOnJournal decides whether it shows
            ' on the journal.
            .HiddenOnReceipt = True
        End With
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, Nothing, lSecurityClerkOverride)
    End Sub

    ' The card lines of a terminal's system (0: every system).
    Public Function GetCreditCardDetails(ByVal iEftSystem As Integer) As ArrayList
        ' Error-corrected lines are skipped, and a system number of 0 matches every line. The
        ' result is a new ArrayList, separate from Lines.
        Return New ArrayList(Lines.Where(Function(o) o.LineType = cTransItem.eLineTypes.eCardDetail AndAlso Not o.ErrorCorrected AndAlso (iEftSystem = 0 OrElse o.VoucherSystem = iEftSystem)).ToList)
    End Function

    ' What happened to the sale, written in it for its journal (bill lodged, a failure, a clerk's break).
    Public Sub AddJournalEntry(ByVal szText As String, ByVal eType As eManualJournalTypes, ByVal objThisEcr As cECRRec, ByVal objCurrentClerk As cClerkRec,
                               ByVal iSeatNo As Integer, ByVal lReference As Long)
        Dim objItem As cTransItem = NewInfoLine(cTransItem.eLineTypes.eHiddenInfo, szText, objCurrentClerk, objThisEcr)
        ' Offset holds the journal type and LongData1 the reference. The line is hidden on both
        ' journal and receipt and is added without a journal.
        objItem.Offset = eType
        objItem.SeatNo = iSeatNo
        objItem.LongData1 = lReference
        objItem.HiddenOnJournal = True
        objItem.HiddenOnReceipt = True
        AddLine(objItem, Nothing, String.Empty, Nothing, Nothing)
    End Sub

    Public Sub AddClockOnClockOffInfo(ByVal objClerkRec As cClerkRec, ByVal objThisEcr As cECRRec, ByVal dtTime As Date, ByVal lJobCode As Long,
                                      ByVal szDescription As String, ByVal eType As cTransItem.eLineTypes, ByVal szEmployeeID As String)
        Dim objItem As cTransItem = NewInfoLine(eType, szDescription, objClerkRec, objThisEcr)
        ' The given time is written over the line's sale time, so the entry keeps the clock time
        ' passed in. Offset holds the job code and UserID the employee ID.
        objItem.DateTimeSold = dtTime
        objItem.Offset = lJobCode
        objItem.UserID = szEmployeeID
        AddLine(objItem, Nothing, String.Empty, Nothing, Nothing)
    End Sub

    ' A PlayLink booking the sale pays for.
    Public Sub AddPlayLinkBooking(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal objCurrentClerk As cClerkRec, ByVal lCustomerID As Long,
                                  ByVal szSendString As String, ByVal objThisEcr As cECRRec, ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice,
                                  ByVal lBookingRef As Long, ByVal lSecurityClerkOverride As Long, ByVal objRearForm As CustomControl.frmRearScreen)
        Dim objItem As cTransItem = NewInfoLine(cTransItem.eLineTypes.PLBooking, cUsrTxt.Txt("Booking") & " " & lBookingRef, objCurrentClerk, objThisEcr)
        ' The line holds the customer number, the text to send (in StringData1) and the booking
        ' reference.
        objItem.CustomerNo = lCustomerID
        objItem.StringData1 = szSendString
        objItem.PlayLinkBookingRef = lBookingRef
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, Nothing, lSecurityClerkOverride)
    End Sub

    ' A booking taken before the sale: its party, price level and seating area become the sale's.
    Public Sub AddPreSalesBooking(ByVal szBookingRef As String, ByVal objThisEcr As cECRRec, ByVal iNoInParty As Integer, ByVal iPriceLevel As Integer,
                                  ByVal iSeatingArea As Integer, ByVal objCurrentClerk As cClerkRec, ByVal lSecurityClerkOverride As Long)
        Dim objItem As cTransItem = NewInfoLine(cTransItem.eLineTypes.ResBookingRef, cUsrTxt.Txt("Booking") & " " & szBookingRef, objCurrentClerk, objThisEcr)
        objItem.BookingRef = szBookingRef
        ' The line is added first, and then the booking reference and covers are written on the
        ' sale. No journal message is shown and TransactionChanged is not set here.
        AddLine(objItem, Nothing, String.Empty, Nothing, Nothing, lSecurityClerkOverride)
        ResBookingRef = szBookingRef
        m_iCovers = iNoInParty
        ' PriceLevel is set directly, not through SetPriceLevel, so the base level is left as it
        ' was. A price level or seating area of 0 or less keeps the sale's current value.
        If iPriceLevel > 0 Then PriceLevel = iPriceLevel
        If iSeatingArea > 0 Then SeatingArea = iSeatingArea
    End Sub

    ' An item's print group changed by the clerk.
    Public Sub AddChangePrintGroupEntry(ByVal objJournal As CustomControl.CustomJournal, ByVal lPrintGroup As Long, ByVal objItem As cTransItem, ByVal objThisEcr As cECRRec,
                                        ByVal lSecurityClerkOverride As Long)
        ' No line is added: the item itself takes the new group, is flagged as modified and
        ' carries the override.
        objItem.PrinterGroup = lPrintGroup
        objItem.PrintGroupModified = True
        objItem.ClerkManagerOverride = lSecurityClerkOverride
        TransactionChanged = True
    End Sub

    ' The sale's tax is shifted to another rate (its items are taxed by it from now on).
    Public Sub AddTaxShift(ByVal objJournal As CustomControl.CustomJournal, ByVal iTaxShiftNo As Integer, ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec,
                           ByVal szCurrencySymbol As String, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                           ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByVal szTaxID As String, ByVal iDirectSale As Integer,
                           ByVal lSecurityClerkOverride As Long, ByVal objRearForm2 As CustomControl.frmRearScreen)
        Dim objItem As cTransItem = NewInfoLine(cTransItem.eLineTypes.TaxShift, cUsrTxt.Txt("Tax Shift") & " " & szTaxID, objCurrentClerk, objThisEcr)
        ' Offset holds the tax shift number, StringData1 the tax ID and IntData1 the direct-sale
        ' value.
        objItem.Offset = iTaxShiftNo
        objItem.StringData1 = szTaxID
        objItem.IntData1 = iDirectSale
        AddLine(objItem, objJournal, szCurrencySymbol, objRearForm, objRearDisplay, lSecurityClerkOverride)
    End Sub
    ' A print group set on the sale's items that have none yet, under its header line.
    Public Sub AddAutoSetPrintGroupEntry(ByVal objJournal As CustomControl.CustomJournal, ByVal objPrintGroup As cPrintGroupRec, ByVal objCurrentClerk As cClerkRec,
                                         ByVal objThisEcr As cECRRec, ByVal lSecurityClerkOverride As Long)
        ' The print group is kept on the sale as its course status.
        CourseStatusRec = objPrintGroup
        For Each objLine As cTransItem In ItemLines(False)
            ' Only items without a group change. Groups 0, 3 and 0 with new group 5 become 5, 3
            ' and 5.
            If objLine.PrinterGroup = 0 Then objLine.PrinterGroup = objPrintGroup.m_lPrintGroupNo
        Next
        ' A header line carrying the group's description and number is then added. It is hidden on
        ' the receipt and has no currency symbol.
        Dim objItem As cTransItem = NewInfoLine(cTransItem.eLineTypes.eKPKVTextMessage, objPrintGroup.Description, objCurrentClerk, objThisEcr)
        objItem.PrinterGroup = objPrintGroup.m_lPrintGroupNo
        objItem.HiddenOnReceipt = True
        AddLine(objItem, objJournal, String.Empty, Nothing, Nothing, lSecurityClerkOverride)
    End Sub

#End Region

End Class
