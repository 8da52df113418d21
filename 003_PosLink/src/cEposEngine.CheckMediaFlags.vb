' Checks whether a chosen payment media may be tendered against the current transaction, and works
' out how much it may tender. CheckMediaFlags1 runs a fixed sequence of rule checks and stops at
' the first failure that returns early. Those checks cover refund media limits, paid-out
' restrictions, mandatory adjustments, employee restrictions, rounding, deposit and ledger
' conflicts, seating area, empty sales, prompt groups and optional adjustment removal.
' CheckMediaFlagsA settles the amount itself: it forces exact tenders, requires pre-pay amounts,
' prompts for a quantity or amount, then applies the over-tender and partial-tender rules. Both
' report through a KEYRETURN_STRUCT in which ResultOK means carry on, and both pass their changes
' back through ByRef parameters such as dValue, objMediaRec, szSwipeNo and iMediaQty.
Imports CustomControl
Imports PosLink.cMessage
Imports PosLink.mainModule
Imports EposWebComms
Imports Newtonsoft.Json
Imports NWML
Imports EposDatabase
Imports EposDatabase.cMediaRec
Imports System.Drawing.Imaging
Imports Speech
Imports SoapApis
Imports PosLink.cEngineBase.eCashMoveReason

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "EPOS Events"

    ''' <summary>
    ''' Returns ResultOK unless a rule rejects the media; on error, szText holds the message or is
    ''' empty when the user simply cancelled. During a refund the user may pick a different allowed
    ''' media, in which case objMediaRec, dValue and szSwipeNo are replaced through ByRef and the
    ''' remaining checks run against the new media.
    ''' </summary>
    Public Function CheckMediaFlags1(ByRef objJournal As CustomJournal, ByRef dValue As Decimal, ByRef objTrans As cTransaction, ByRef objMediaRec As cMediaRec, bUnattended As Boolean, objThisEcr As cECRRec, ByRef szSwipeNo As String, bFromIntelligentMedia As Boolean, objCurrentClerk As cClerkRec, objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, ByRef objRearForm As frmRearScreen, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT
        ' Working copy of the settlement value, so that a zero dValue can stand for the full
        ' balance without altering the caller's value until a later step chooses to.
        Dim dNewValue As Double
        Dim lSeatingArea As Integer
        Dim objSeatingAreaRestrictions As cSeatingAreaRestrictions
        Dim objIsAllowed As cSeatingAreaRestrictions.cIsAllowedResult
        Dim KeyRet As KEYRETURN_STRUCT
        Dim objMedia As cMedia
        Dim objOther As cMediaRec
        Dim szDescriptions As String
        Dim objAllowedMedia As cTransaction.cRefundMediaRec
        Dim objAllowed As cTransaction.cRefundFlags.cMediaAllowedTotals
        Dim sortedList As SortedList(Of String, cTransaction.cRefundFlags.cMediaAllowedTotals)
        Dim bFoundOne As Boolean
        Dim arrayOfPreviouslyUsedVouchers As ArrayList
        Dim bMediaAllowed As Boolean
        Dim objAllowed2 As cTransaction.cRefundFlags.cMediaAllowedTotals
        Dim dMediaAmount As Decimal

        ' Starts as a pass, so any check that does not apply leaves the result as ResultOK.
        KeyRet = New KEYRETURN_STRUCT
        KeyRet.iRetCode = eNumRetCode.ResultOK
        KeyRet.szText = String.Empty

        ' With no transaction or media record, nothing is checked and the initial pass is
        ' returned.
        If objTrans Is Nothing OrElse objMediaRec Is Nothing Then Return KeyRet
        ' These totals are read once here and used by the deposit and ledger checks further down;
        ' only the adjustment removal block refreshes them.
        Dim objTotals As cGetTotalsResult = objTrans.GetTotals(False)

        dNewValue = dValue
        ' A zero value means tender the whole balance. For example, TotalToPay 12.3456 becomes
        ' 12.35, or -12.35 when the transaction is a refund.
        If dNewValue = 0 Then
            dNewValue = Math.Round(objTrans.TotalToPay(), 2)
            If objTrans.RefundFlags.IsRefund Then dNewValue = -dNewValue
        End If

        ' The refund media checks only run when there is a non-zero amount to settle.
        If dNewValue <> 0 Then ' Only check if settlement value not 0 

            'Do not run refund media checks if this is unattended function
            If bUnattended = False AndAlso objTrans.RefundFlags.IsRefund Then

                ' Sign-flipped total used as the ceiling for amounts offered or accepted from an
                ' allowed refund media. For example, TotalToPay -20 gives 20, so a voucher with 35
                ' available is offered at 20.
                dMediaAmount = objTrans.TotalToPay() * -1

                objMedia = New cMedia
                ' Providore media skip all refund media restrictions.
                If objMediaRec.MediaType <> eNumMediaTypes.eProvidore Then

                    'If this media is not in the list of allowed medias then stop  and return an error
                    If Not objTrans.RefundFlags.MediaOK(objMediaRec.m_lMediaNo) Then

                        ' Builds the error text from the allowed medias, preferring the cached
                        ' media description and falling back to the one stored on the refund
                        ' record. If AllowedMedias is Nothing or empty, no error is raised.
                        If objTrans.RefundFlags.AllowedMedias IsNot Nothing Then

                            szDescriptions = String.Empty
                            For Each objAllowedMedia In objTrans.RefundFlags.AllowedMedias
                                objOther = objMedia.FindCache(objAllowedMedia.m_lMediaNo)
                                If objOther IsNot Nothing Then
                                    szDescriptions &= vbCrLf & objOther.Description
                                Else
                                    szDescriptions &= vbCrLf & objAllowedMedia.m_szDescription
                                End If
                            Next objAllowedMedia
                            If szDescriptions.Length > 0 Then
                                KeyRet.iRetCode = eNumRetCode.ResultError
                                KeyRet.szMsgBoxTitleText = "Media Not Allowed"
                                KeyRet.szText = "You Can Only Refund To The Following Medias" & szDescriptions
                            End If

                        End If

                    Else

                        ' The media itself is allowed. The code now looks for an allowed-totals
                        ' entry that matches either by media number or by media type and still has
                        ' enough balance for this tender.
                        sortedList = objTrans.RefundFlags.GetMediaAllowedTotals
                        If sortedList.Count > 0 Then

                            bFoundOne = False
                            ' Uncorrected card detail lines are refunds already tendered earlier
                            ' in this transaction; they are used to work out how much of each
                            ' entry has been used.
                            arrayOfPreviouslyUsedVouchers = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.eCardDetail)

                            For Each objAllowed In sortedList.Values

                                bMediaAllowed = False
                                If objAllowed.m_lMediaNo = objMediaRec.m_lMediaNo Then bMediaAllowed = True
                                If objAllowed.m_eMediaType = objMediaRec.MediaType Then bMediaAllowed = True

                                If bMediaAllowed = True Then

                                    'Determine correct current value from already previously refunded amounts
                                    objAllowed.m_dUsedInTrans = 0

                                    If arrayOfPreviouslyUsedVouchers.Count > 0 Then
                                        For Each objActualCardRefund As cTransItem In arrayOfPreviouslyUsedVouchers
                                            ' A line counts against an entry only when media
                                            ' number, voucher code and voucher system all match.
                                            If objActualCardRefund.Offset = objAllowed.m_lMediaNo Then
                                                If objActualCardRefund.VoucherCodeUsed = objAllowed.m_szVoucherCode Then
                                                    If objActualCardRefund.VoucherSystem = objAllowed.m_iVoucherSystem Then    '*** Added 12/4/2012 to take into account of multiple swipe cards with same card number but issued on a Fuel System ***
                                                        objAllowed.m_dUsedInTrans += objActualCardRefund.TotalValue
                                                    End If
                                                End If
                                            End If
                                        Next objActualCardRefund
                                    End If

                                    ' The first matching entry, in the sorted list's key order,
                                    ' whose Available covers the value wins. Mag cards take the
                                    ' card number hash as the swipe number; other media take the
                                    ' voucher code.
                                    If objAllowed.Available >= dNewValue Then
                                        bFoundOne = True
                                        If objMediaRec Is Nothing Then Exit For

                                        Select Case objMediaRec.MediaType
                                            Case eNumMediaTypes.eMagCard
                                                szSwipeNo = objAllowed.m_szCardNoHash
                                            Case Else
                                                szSwipeNo = objAllowed.m_szVoucherCode
                                        End Select
                                        Exit For
                                    End If

                                End If

                            Next objAllowed

                            ' No entry can cover the value. Every entry with a non-zero balance is
                            ' listed, not only those matching this media, each capped at
                            ' dMediaAmount.
                            If Not bFoundOne Then

                                'If we have got details for them already then present a list of matching vouchers/cards to choose
                                Dim frm As frmListSelection = New frmListSelection()
                                frm.AddCol(1, "XXXXXXXXXXXXXXXXXXXX", "Media")
                                frm.AddCol(2, "£XXXX.XX", "Value")
                                frm.AddCol(3, "XXXXXXXXXXXXXXXXXXXXXXXXX", "Voucher")
                                frm.ShowHeaders = True
                                frm.Title = cUsrTxt.Txt("You Can Only Refund To The Following Medias")
                                For Each objAllowed In sortedList.Values
                                    If objAllowed.Available <> 0 Then
                                        Dim dAvailable As Decimal = objAllowed.Available
                                        If dAvailable > dMediaAmount Then dAvailable = dMediaAmount
                                        Dim objItem As RoundedListview.RoundedListViewItem = New RoundedListview.RoundedListViewItem
                                        ' Stores the totals object on the row so the selection can
                                        ' be cast straight back to it below.
                                        objItem.ItemData = objAllowed
                                        objItem.SetItem(1, 1, objAllowed.m_szDescription)
                                        objItem.SetItem(2, 1, FormatVal(dAvailable))
                                        objItem.SetItem(3, 1, objAllowed.m_szVoucherCode)
                                        frm.AddItem(objItem)
                                    End If
                                Next objAllowed
                                frm.ShowDialog(m_ObjBaseForm)
                                ' A confirmed choice switches the tender to the chosen media at
                                ' its capped balance. Cancelling, or confirming without a
                                ' selection, gives an error with empty text.
                                If frm.DialogResult = DialogResult.OK Then
                                    objAllowed2 = CType(frm.SelectedItem, cTransaction.cRefundFlags.cMediaAllowedTotals)
                                    If objAllowed2 IsNot Nothing Then
                                        objOther = objMedia.FindCache(objAllowed2.m_lMediaNo)
                                        If objOther IsNot Nothing Then
                                            Dim dAvailable As Decimal = objAllowed2.Available
                                            If dAvailable > dMediaAmount Then dAvailable = dMediaAmount
                                            dValue = dAvailable
                                            objMediaRec = objOther
                                            Select Case objMediaRec.MediaType
                                                Case eNumMediaTypes.eMagCard
                                                    szSwipeNo = objAllowed2.m_szCardNoHash
                                                Case Else
                                                    szSwipeNo = objAllowed2.m_szVoucherCode
                                            End Select
                                            KeyRet.iRetCode = eNumRetCode.ResultOK
                                            KeyRet.szText = String.Empty
                                        Else
                                            ' The chosen media number has no cached media record,
                                            ' so it cannot be used.
                                            KeyRet.iRetCode = eNumRetCode.ResultError
                                            KeyRet.szText = cUsrTxt.Txt("Media Does Not Exist In PosLink")
                                        End If
                                    Else
                                        KeyRet.iRetCode = eNumRetCode.ResultError
                                        KeyRet.szText = String.Empty
                                    End If
                                Else
                                    KeyRet.iRetCode = eNumRetCode.ResultError
                                    KeyRet.szText = String.Empty
                                End If
                                frm.Dispose()
                                frm = Nothing

                            End If

                        End If

                    End If

                End If

            End If

        End If

        ' Each uncorrected paid-out line whose media restriction resolves to a cached media forces
        ' this tender onto that media. The first mismatch returns an error; restriction numbers
        ' missing from the cache are ignored.
        If KeyRet.iRetCode = eNumRetCode.ResultOK Then

            'If loyalty redeem points is final tender only item then do not let any other item to be tendered
            Dim Items As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.ePaidOut)
            If Items.Count > 0 Then
                Dim objMedia2 As cMedia = New cMedia
                For Each objTransItem As cTransItem In Items
                    If objTransItem.MediaRestriction > 0 Then
                        Dim objM As cMediaRec = objMedia2.FindCache(objTransItem.MediaRestriction)
                        If objM IsNot Nothing Then
                            If objMediaRec.m_lMediaNo <> objTransItem.MediaRestriction Then
                                KeyRet.iRetCode = eNumRetCode.ResultError
                                KeyRet.szText = cUsrTxt.Txt("Paid Out Only Allowed With Media #1", objM.Description)
                                Return KeyRet
                            End If
                        End If
                    End If
                Next
            End If

            ' Same rule as above, applied to DRS paid-out lines with their own message.
            Items = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.eDRSPaidOut)
            If Items.Count > 0 Then
                Dim objM1 As cMedia = New cMedia
                For Each objTransItem As cTransItem In Items
                    If objTransItem.MediaRestriction > 0 Then
                        Dim objM2 As cMediaRec = objM1.FindCache(objTransItem.MediaRestriction)
                        If objM2 IsNot Nothing Then
                            If objMediaRec.m_lMediaNo <> objTransItem.MediaRestriction Then
                                KeyRet.iRetCode = eNumRetCode.ResultError
                                KeyRet.szText = cUsrTxt.Txt("DRS Paid Out Only Allowed With Media #1", objM2.Description)
                                Return KeyRet
                            End If
                        End If
                    End If
                Next
            End If

        End If

        If KeyRet.iRetCode = eNumRetCode.ResultOK Then

            ' A media with a mandatory adjustment needs an uncorrected line for that adjustment
            ' already in the transaction. The check is skipped if the adjustment is not in the
            ' cache.
            If objMediaRec.MandatoryAdjustment > 0 Then

                Dim objAdj As cAdjustments = New cAdjustments
                Dim objAdjustment As cAdjustmentsItem = objAdj.FindCache(objMediaRec.MandatoryAdjustment)
                If objAdjustment IsNot Nothing Then

                    Dim Adjustments As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.eAdjustments, objMediaRec.MandatoryAdjustment)
                    If Adjustments.Count < 1 Then
                        KeyRet.iRetCode = eNumRetCode.ResultError
                        KeyRet.szText = cUsrTxt.Txt("This payment type can only be used in conjunction with the #1 Adjustment, please apply this first and try again", objAdjustment.Description(False))
                        Return KeyRet
                    End If
                End If

            End If

        End If

        'Check, and prevent(in one order/voice type transaction) the tender of media restricted against a certain employee
        If KeyRet.iRetCode = eNumRetCode.ResultOK Then
            ' The voice type line's StringData2 holds a comma-separated list of media numbers
            ' restricted for the employee. For example, "3,7" blocks media 7.
            Dim objTransItem As cTransItem = objTrans.GetLineItem(cTransItem.eLineTypes.eVoiceType)
            If objTransItem IsNot Nothing Then
                If objTransItem.StringData2.Length > 0 Then
                    Dim szTokens() As String = objTransItem.StringData2.Split(",")
                    If szTokens.Length > 0 Then
                        For Each MediaNumber As String In szTokens
                            If MediaNumber.StringToLong = objMediaRec.m_lMediaNo Then

                                KeyRet.iRetCode = eNumRetCode.ResultError
                                KeyRet.szText = cUsrTxt.Txt("Media #1 Restricted On Employee", objMediaRec.m_lMediaNo.ToString())
                                Return KeyRet

                            End If
                        Next
                    End If
                End If
            End If
        End If

        ' This check and those after it run whatever the result so far. A later failure replaces
        ' an earlier error; otherwise an earlier error is carried through to the end. Any non-zero
        ' rounding amount on dValue rejects the tender.
        Dim dRoundingAmount As Double = 0
        objMediaRec.HandleRounding(dValue, dRoundingAmount, objTrans.RefundFlags.IsRefund)
        If dRoundingAmount <> 0 Then
            KeyRet.iRetCode = eNumRetCode.ResultError
            KeyRet.szText = cUsrTxt.Txt("You Cannot Tender #1 To This Media As Rounding Is Enabled", FormatVal(dValue))
            Return KeyRet
        End If

        ' Uses the totals read at the start, so a deposit or ledger settlement added by the
        ' prompts further down is not seen here.
        If objMediaRec.NotAllowedWithDepositReceived Then
            If objTotals.m_bHasDepositRecieved Then
                KeyRet.iRetCode = eNumRetCode.ResultError
                KeyRet.szText = cUsrTxt.Txt("Not Allowed With Deposit Received")
                Return KeyRet
            End If
        End If

        If objMediaRec.NotAllowedWithLedgerSettlements Then
            If objTotals.m_bHasLedgerSettlement Then
                KeyRet.iRetCode = eNumRetCode.ResultError
                KeyRet.szText = cUsrTxt.Txt("Not Allowed With Ledger Settlement")
                Return KeyRet
            End If
        End If

        'See if seating area restriction exists for this media
        objSeatingAreaRestrictions = New cSeatingAreaRestrictions
        lSeatingArea = objTrans.SeatingArea
        ' A transaction without a seating area falls back to the terminal's default area; without
        ' a terminal record, the original value is passed on to IsAllowed.
        If lSeatingArea < 1 Then
            If objThisEcr IsNot Nothing Then lSeatingArea = objThisEcr.DefaultSeatArea
        End If
        objIsAllowed = objSeatingAreaRestrictions.IsAllowed(cSeatingAreaRestrictionsRec.eNumRestrictionTypes.eMediaSeating, objMediaRec.m_lMediaNo, lSeatingArea)
        If Not objIsAllowed.m_bOK Then
            KeyRet.iRetCode = eNumRetCode.ResultError
            KeyRet.szText = objIsAllowed.m_szError
            Return KeyRet
        End If

        ' Type-based versions of the two flag checks above: open account media are blocked by a
        ' ledger settlement, and payment on account is blocked by a deposit received.
        Select Case objMediaRec.MediaType
            Case eNumMediaTypes.eOpenAccount
                If objTotals.m_bHasLedgerSettlement Then
                    KeyRet.iRetCode = eNumRetCode.ResultError
                    KeyRet.szText = cUsrTxt.Txt("Not Allowed With Ledger Settlement")
                    Return KeyRet
                End If
            Case eNumMediaTypes.ePaymentOnAccount
                If objTotals.m_bHasDepositRecieved Then
                    KeyRet.iRetCode = eNumRetCode.ResultError
                    KeyRet.szText = cUsrTxt.Txt("Not Allowed With Deposit Received")
                    Return KeyRet
                End If
        End Select

        ' A non pre-pay media on a new transaction with no subtotal items is rejected only while
        ' this global option is switched on.
        If Not objMediaRec.PrePayMedia AndAlso objTrans.SubTotalItemCount() = 0 AndAlso Not objTrans.RecalledTransaction Then
            If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.AllowAmendedTranToBeStartedIfBonuskeyCodeIsPressed) Then
                KeyRet.iRetCode = eNumRetCode.ResultError
                KeyRet.szText = cUsrTxt.Txt("No Items Have Been Sold")
                Return KeyRet
            End If
        End If

        ' ask user to enter a prompt value etc
        If bUnattended = False Then
            ' Prompt groups run only for attended tenders that are still passing. A cancelled
            ' prompt fails with empty text, so no message is shown.
            If KeyRet.iRetCode = eNumRetCode.ResultOK Then
                Dim objDisplayMediaRes As cDisplayMediaPromptGroupsResult
                objDisplayMediaRes = DisplayMediaPromptGroups(objJournal, objTrans, objMediaRec, bUnattended)
                If objDisplayMediaRes.m_szError.Length > 0 Then
                    KeyRet.iRetCode = eNumRetCode.ResultError
                    KeyRet.szText = objDisplayMediaRes.m_szError
                Else
                    If objDisplayMediaRes.m_bCancel Then
                        KeyRet.iRetCode = eNumRetCode.ResultError
                    End If
                End If
            End If
        End If

        ' Remove adujstment lines? Only do if not previously passed in value
        If KeyRet.iRetCode = eNumRetCode.ResultOK AndAlso objMediaRec.RemoveAllAdjustments Then

            ' Totals are re-read because the prompts may have changed the transaction.
            objTotals = objTrans.GetTotals

            If objTotals.m_dAdjustmentTotal <> 0 Then

                Dim dAdjustmentTotal As Decimal = objTotals.m_dAdjustmentTotal
                Dim bRecalcValue As Boolean = False
                ' bRecalcValue marks a specific amount that differs from the full total to pay,
                ' which is a partial tender. When dValue was zero, it takes the computed full
                ' value here.
                If dValue <> 0 AndAlso objTotals.m_dTotalToPay <> dNewValue Then bRecalcValue = True
                dValue = dNewValue
                Dim res As frmPopupBase.eButtonSelected = frmPopupBase.eButtonSelected.eButton1
                ' Unattended tenders act as if Continue was chosen; the attended prompt defaults
                ' to Cancel.
                If Not bUnattended Then res = SafeShowMsgBox("Remove Adjustments", "This transaction contains adjustments. Adjustments are not allowed with this payment type. If you continue, adjustments will be removed and the transaction settlement value will be " & FormatVal(objTotals.m_dTotalToPayNoAdjustments), 30, "Contine", "Cancel", "", "", frmPopupBase.eButtonSelected.eButton2)
                If res = frmPopupBase.eButtonSelected.eButton1 Then

                    Dim bReSub As Boolean = False
                    ' Subtotal lines are removed before the adjustments and rebuilt afterwards, so
                    ' the subtotal reflects the new totals.
                    If objTrans.DoneSubTotal = True Then
                        bReSub = True
                        Call objTrans.RemoveSubTotalLines(gblOptions.szAppPath, cLog.eLogType.Normal, objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, objThisEcr, objSalesBroadcast, True, objRearForm, objRearDisplay, objCCTVDevice)
                    End If

                    Call objTrans.RemoveAllAdjustments(gblOptions.szAppPath, cLog.eLogType.Normal, objJournal, CurrencySymbolFormatted, objCurrentClerk, objThisEcr, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, String.Empty, objKeyEventArgs.SecurityClerkOverride)

                    If bReSub Then PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, objThisEcr, objKeyEventArgs, bUnattended, False, False, False, cLog.eLogType.Normal)

                    Dim bOK As Boolean = True
                    'If the recalculated amount is less than the old settlement amount the trans becomes voided so no negative PP's allowed(FR)
                    objTotals = objTrans.GetTotals()
                    ' With a partial amount, the new total after removal must not exceed it. For
                    ' example, a 90 total with a -10 adjustment becomes 100; a 50 tender is then
                    ' below 100 and stops here.
                    If bRecalcValue AndAlso dValue < objTotals.m_dTotalToPay Then
                        bOK = False
                    End If

                    If bOK Then
                        ' For a partial tender, an attended user re-enters the amount, pre-filled
                        ' with the new total. Unattended, the old adjustment total is added to
                        ' dValue; for example, 50 plus -10 gives 40.
                        If bRecalcValue Then
                            If bUnattended = False Then
                                Dim frmEntry As frmEntry = New frmEntry(cUsrTxt.Txt("Enter Value"), cMagCardConfig.eNumCardTypes.eNumCards, 5, False, False, String.Empty)
                                frmEntry.DecimalPlaces = 2
                                frmEntry.SetValue(objTotals.m_dTotalToPay)
                                frmEntry.ShowDialog(m_ObjBaseForm)
                                If frmEntry.DialogResult = DialogResult.OK Then
                                    dValue = frmEntry.ReturnValue
                                Else
                                    KeyRet.iRetCode = eNumRetCode.ResultError
                                End If
                                frmEntry.Dispose()
                                frmEntry = Nothing
                            Else
                                dValue += dAdjustmentTotal
                            End If
                        Else
                            ' For a full tender, the value follows the new total to pay after the
                            ' adjustments are removed.
                            dValue = objTotals.m_dTotalToPay
                        End If
                    Else
                        'If we can't remove then stop the tendering
                        KeyRet.iRetCode = eNumRetCode.ResultError
                    End If

                Else
                    ' Cancelling the prompt leaves the adjustments in place and fails with empty
                    ' text.
                    KeyRet.iRetCode = eNumRetCode.ResultError
                End If

            End If

        End If

        Return KeyRet

    End Function

    ''' <summary>
    ''' Resolves the amount to tender for a media before it is applied, prompting the user where the
    ''' media requires an entered amount. dValue and iMediaQty are updated through ByRef; an error
    ''' result stops the tender, with empty text when the user cancelled.
    ''' </summary>
    Private Function CheckMediaFlagsA(objMediaRec As cMediaRec, _
                                      bForceAsPrePay As Boolean, _
                                      ByRef dValue As Double, _
                                     objTrans As cTransaction, _
                                     ByRef iMediaQty As Integer) As KEYRETURN_STRUCT

        Dim dTotalToPay As Decimal
        Dim dSaleTotal As Decimal

        Dim KeyRet As KEYRETURN_STRUCT
        KeyRet = New KEYRETURN_STRUCT
        KeyRet.iRetCode = eNumRetCode.ResultOK
        KeyRet.szText = String.Empty

        ' ensure at least a qty of 1 for a media (does not set media qty to 1)
        If iMediaQty < 1 Then iMediaQty = 1

        Dim objTotals As cGetTotalsResult = objTrans.GetTotals
        dTotalToPay = objTotals.m_dTotalToPay
        dSaleTotal = objTotals.m_dSaleTotal

        Select Case objMediaRec.MediaType
            ' Exact media always tender the full total to pay, whatever value was passed in.
            Case eNumMediaTypes.eExact
                dValue = dTotalToPay
            Case Else
        End Select

        ' take items to pay could change transaction total

        Dim dNewValue As Double
        Dim bPrePay As Boolean

        '** Check what the user wants to change... **
        dNewValue = dValue
        ' dNewValue is the signed value used for comparisons; on a negative-type sale, an entry of
        ' 10 becomes -10.
        If objTrans.NegativeTypeSale Then dNewValue = dNewValue * -1

        bPrePay = objMediaRec.PrePayMedia
        If bForceAsPrePay Then bPrePay = True

        ' Pre-pay, whether set on the media or forced, requires a positive amount, except for open
        ' account media.
        If bPrePay = True And dValue <= 0 Then
            If objMediaRec.MediaType <> eNumMediaTypes.eOpenAccount Then
                KeyRet.iRetCode = eNumRetCode.ResultError
                KeyRet.szText = cUsrTxt.Txt("Enter Pre-Pay Amount")
                Return KeyRet
            End If
        End If

        'If settlement amount is zero then don't prompt for any amounts here. 
        'dValue remains as zero and then later the total amount to pay with be calculated.(Fixed rate bug).
        If dTotalToPay <> 0 Then

            ' The user is prompted only when the media enforces an amount and none has been
            ' supplied.
            If objMediaRec.m_bEnforceAmountTendered = True And dNewValue = 0 Then

                Dim frmEntry As frmEntry

                ' A quantity factor turns the entry into a count. For example, 3 at 5.00 gives a
                ' value of 15.00. A cancelled entry or a quantity below 1 fails with empty text.
                If objMediaRec.MediaQtyFactor > 0 Then

                    frmEntry = New frmEntry(cUsrTxt.Txt("Enter Qty") & " @" & FormatVal(objMediaRec.MediaQtyFactor), cMagCardConfig.eNumCardTypes.eNumCards, 7, False, False, String.Empty)
                    frmEntry.DecimalPlaces = 0
                    frmEntry.ShowDialog(m_ObjBaseForm)
                    Dim dRes As DialogResult = frmEntry.DialogResult
                    iMediaQty = frmEntry.ReturnInt
                    frmEntry.Dispose()
                    frmEntry = Nothing

                    If dRes <> DialogResult.OK Then KeyRet.iRetCode = eNumRetCode.ResultError
                    If iMediaQty <= 0 Then KeyRet.iRetCode = eNumRetCode.ResultError

                    If KeyRet.iRetCode = eNumRetCode.ResultOK Then
                        dValue = iMediaQty * objMediaRec.MediaQtyFactor
                        dNewValue = dValue
                        If objTrans.NegativeTypeSale Then dNewValue = dNewValue * -1
                    Else
                        Return KeyRet
                    End If

                Else

                    Dim dEntered As Double = 0
                    Dim dRes As DialogResult

                    Select Case objMediaRec.MediaType
                        ' Direct payment takes the full total to pay without asking.
                        Case eNumMediaTypes.eDirectPayment
                            dRes = DialogResult.OK
                            dEntered = dTotalToPay
                        Case eNumMediaTypes.eLoyalty_Points_Redeem
                            ' Uses the first uncorrected loyalty customer line with a non-empty
                            ' UserID; other loyalty lines are skipped.
                            Dim arr As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.eLoyaltyCustomer)
                            Dim objTransItem As cTransItem = Nothing
                            If arr.Count > 0 Then
                                For Each objLoyaltyItem As cTransItem In arr
                                    If objLoyaltyItem.UserID.Length > 0 Then   '*** Replaced 19/1/2016 extra check - If loyalty customer has userid then it is used for loyalty else is used for linking to sales ledger customer *** 
                                        objTransItem = objLoyaltyItem
                                        Exit For
                                    End If
                                Next
                            End If
                            ' The redeem dialog receives the customer's balance, point value,
                            ' minimum redemption, the amount due and the refund flag, and returns
                            ' the value to redeem.
                            If objTransItem IsNot Nothing Then
                                Dim frm As frmLoyaltyRedeemPoints = New frmLoyaltyRedeemPoints( _
                                objTransItem.Description, CInt(objTransItem.OpeningBalance), _
                                objTransItem.LoyaltyPointValue, objTransItem.LoyaltyMinRedemption, _
                                dTotalToPay, objTrans.RefundFlags.IsRefund)
                                frm.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                                frm.ShowDialog(m_ObjBaseForm)
                                dRes = frm.DialogResult
                                If dRes = DialogResult.OK Then
                                    ' got redeem value
                                    dEntered = frm.RedeemValue
                                End If
                                frm.Dispose()
                                frm = Nothing
                            Else
                                KeyRet.iRetCode = eNumRetCode.ResultError
                                KeyRet.szText = cUsrTxt.Txt("No 5Loyalty Customer Assigned")
                                dRes = DialogResult.Cancel
                            End If
                        Case Else
                            ' Any other media asks for the amount due to two decimal places, with
                            ' the global dialog timeout.
                            Dim frmAmount As frmEntry = New frmEntry(cUsrTxt.Txt("Enter Amount Due"), cMagCardConfig.eNumCardTypes.eNumCards, 7, False, False, String.Empty)
                            frmAmount.DecimalPlaces = 2
                            frmAmount.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                            frmAmount.ShowDialog(m_ObjBaseForm)
                            dRes = frmAmount.DialogResult
                            dEntered = frmAmount.ReturnValue
                            frmAmount.Dispose()
                    End Select

                    ' Cancelling or entering zero or less aborts. The loyalty error text set above
                    ' survives because only the return code is overwritten.
                    If dRes <> DialogResult.OK Then KeyRet.iRetCode = eNumRetCode.ResultError
                    If dEntered <= 0 Then KeyRet.iRetCode = eNumRetCode.ResultError

                    If KeyRet.iRetCode = eNumRetCode.ResultOK Then
                        dValue = dEntered
                        dNewValue = dEntered
                        If objTrans.NegativeTypeSale Then dNewValue = dNewValue * -1
                    Else
                        Return KeyRet
                    End If

                End If

            End If

        End If

        ' Over-tendering is compared on absolute values, so the sign flip does not matter. For
        ' example, a total of 20 with 25 entered is rejected.
        If objMediaRec.m_bInhibitOverTender And (Fabs(dNewValue) > Fabs(dTotalToPay)) Then
            KeyRet.iRetCode = eNumRetCode.ResultError
            KeyRet.szText = cUsrTxt.Txt("Over Tendering Not Allowed")
            Return KeyRet
        End If

        ' A value still zero at this point stands for the full total to pay.
        If dNewValue = 0 Then dNewValue = dTotalToPay

        ' Partial tender is measured against the sale total, not the total to pay, and needs an
        ' exact match. For example, a sale total of 30 rejects a tender of 20.
        If objMediaRec.m_bInhibitPartialTender And (dNewValue <> dSaleTotal) Then
            KeyRet.iRetCode = eNumRetCode.ResultError
            KeyRet.szText = cUsrTxt.Txt("Partial Amounts Not Allowed")
            Return KeyRet
        End If

        ' All amount rules passed; dValue and iMediaQty hold the resolved entry.
        Return KeyRet

    End Function

#End Region

End Class
