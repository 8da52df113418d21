' Handles three kinds of tender: Como payments, iCoupon voucher media, and a short gift card
' balance. HandleComoMedia reads the Como interface settings and may prompt for the amount. It
' then prompts for a verification code and submits a payment with the transaction's basket.
' HandleiCouponMedia either picks a voucher recorded on the original sale for a refund by
' transaction, or fetches the customer's vouchers from iCoupon. In the second case it works out
' the usable value with GetICouponUseValue and redeems the voucher unless only calculating. Every
' path reports through a cMediaCardResult, where m_iRetCode tells the caller whether to tender and
' m_szText holds any message; an error with empty text means the operator cancelled.
Imports EposDatabase
Imports CustomControl
Imports System.Windows.Forms
Imports EposCommsLib
Imports EposDatabase.FunctionFlags
Imports EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem
Imports System.Text.RegularExpressions
Imports Interfaces.Speech
Imports System.Threading
Imports EposDatabase.cInterfaces
Imports EposWebComms
Imports System.IO.Ports
Imports PosLink.EngineEnums
Imports PosLink.EngineEnums.eCashbackInref
Imports EposDatabase.cTransItemExtraInfo.eExtraInfoFields
Imports EposDatabase.cTransItem
Imports EposDatabase.cTransaction
Imports System.ComponentModel
Imports EposDatabase.cOnlineSubscriptions.cResponse
Imports Newtonsoft.Json
Imports System.Security.Cryptography
Imports Microsoft.VisualBasic.ApplicationServices
Imports BioMetricsV2
Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Takes a Como payment for this media and returns the authorised amount in m_dValue, or
    ''' ResultError with a message. The caller's dValue is only a starting amount, because the
    ''' cashier can change it in the amount dialog. Nothing is sent to Como until both dialogs have
    ''' been confirmed.
    ''' </summary>
    Private Function HandleComoMedia(ByVal objThisEcr As EposDatabase.cECRRec, _
                                ByRef objJournal As CustomControl.CustomJournal, _
                                ByRef objTrans As EposDatabase.cTransaction, _
                                ByVal dValue As Double, _
                                ByVal objMediaRec As cMediaRec, _
                                ByVal bErrorOnInsuffienctBalance As Boolean, _
                                ByRef objCurrentClerk As cClerkRec, _
                                ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                ByRef objRearForm As CustomControl.frmRearScreen, _
                                ByVal bUnattended As Boolean) As cMediaCardResult

        ' The result starts as OK with empty texts, so any later branch only has to set the error
        ' code and text.
        Dim objretValue As New cMediaCardResult
        objretValue.m_szText = String.Empty
        objretValue.m_iRetCode = eNumRetCode.ResultOK
        objretValue.m_szCardRedeemedOn = String.Empty
        objretValue.m_szJournalText = String.Empty

        ' Both the URL and the API key must be set before any dialog is shown; if either is blank
        ' the result is "Como Not Configured".
        Dim objInterfaceComo As cInterfaces.cComoInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eComoInterface, gblOptions.szAppPath)
        If (objInterfaceComo.URL.Length > 0) Then
            If objInterfaceComo.APIKey.Length > 0 Then

                'Get  info
                Dim objComoCustomerInfo As cTransItem = Nothing
                Dim szVoucherCode As String = String.Empty
                Dim szObjectRef As String = String.Empty
                Dim eComoIdentifier As cTransItem.eComoIdentifier

                ' The customer lookup and amount dialog happen only for the Como media type. For
                ' other media types (such as Givex) objComoCustomerInfo stays Nothing, so the code
                ' entry runs with an empty card reference and the identifier's default value.
                If objMediaRec.MediaType = cMediaRec.eNumMediaTypes.eComo Then
                    'Need the card number entered by a cashier
                    objComoCustomerInfo = GetComoCustomer(objTrans)
                    ' The dialog opens pre-filled with the requested amount to two decimal places
                    ' and closes itself after the configured dialog timeout.
                    Dim dlgComoPayment As New frmComoPayment(objTrans, String.Empty, objComoCustomerInfo, cUsrTxt.Txt("Enter Amount Due"), cMagCardConfig.eNumCardTypes.eCardNone, eTextFormat.eSingles, False, False, String.Empty) With {.DecimalPlaces = 2}
                    dlgComoPayment.SetValue(CStr(dValue))
                    dlgComoPayment.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                    dlgComoPayment.ShowDialog(m_ObjBaseForm)
                    Dim eResponse As System.Windows.Forms.DialogResult
                    eResponse = dlgComoPayment.DialogResult
                    ' ReturnValue is read before Dispose, and it replaces dValue, so the amount
                    ' sent to Como is the one the cashier confirmed, not the one passed in.
                    dValue = dlgComoPayment.ReturnValue
                    dlgComoPayment.Dispose()
                    ' Any result other than OK ends with an error and empty text, so the caller
                    ' shows no message box for a cancel.
                    If eResponse <> System.Windows.Forms.DialogResult.OK Then
                        objretValue.m_iRetCode = eNumRetCode.ResultError
                        Return objretValue
                    End If
                End If

                ' The card number and source from the customer item are handed to the verification
                ' dialog as its object reference and identifier.
                If Not objComoCustomerInfo Is Nothing Then
                    szObjectRef = objComoCustomerInfo.CardNoUsed
                    eComoIdentifier = objComoCustomerInfo.ComoSource
                End If

                ' Get the verification code 
                Dim dlgCard As New frmComoVerificationEntry(objTrans, szObjectRef, eComoIdentifier, "Enter Verification Code", cMagCardConfig.eNumCardTypes.eComo, eTextFormat.eComoNo, False)
                ' The verification dialog is created with the customer card reference and
                ' identifier, and it gets a backspace key before it is shown.
                dlgCard.InitWithBkSpace()
                ' For a Givex media type only the title changes; the same verification dialog and
                ' Como request are used.
                If objMediaRec.MediaType = cMediaRec.eNumMediaTypes.eCardGivex Then
                    dlgCard.Title = "Enter Giftcard Number"
                End If
                If Not objComoCustomerInfo Is Nothing Then
                    ' The Generate Code key is added only when a Como customer is known, since
                    ' generating a code needs that customer's card reference.
                    dlgCard.InitKey(1, 5, cGlobalOptions.GetOption.m_ButtonColour, True, Keypad.Keypadkey.enumButtonType.eGenerate, "Generate Code", Nothing, Theme.ImagePosition.eImageLeft, False, 3, String.Empty, Nothing, 0)
                End If
                dlgCard.ShowDialog(m_ObjBaseForm)
                Dim eResBtn As System.Windows.Forms.DialogResult
                eResBtn = dlgCard.DialogResult
                ' When the dialog is not OK the code is cleared, and the later check on eResBtn
                ' turns this into an error with no text.
                If eResBtn = System.Windows.Forms.DialogResult.OK Then
                    szVoucherCode = dlgCard.ReturnString
                Else
                    szVoucherCode = String.Empty
                End If
                dlgCard.Dispose()
                dlgCard = Nothing

                If eResBtn = System.Windows.Forms.DialogResult.OK Then
                    If objretValue.m_iRetCode = eNumRetCode.ResultOK Then

                        ' The card number and source are read again from the customer item; for
                        ' non-Como media both stay at their empty or default values.
                        Dim szSwipeCardNum As String = String.Empty
                        If Not objComoCustomerInfo Is Nothing Then
                            szSwipeCardNum = objComoCustomerInfo.CardNoUsed
                            eComoIdentifier = objComoCustomerInfo.ComoSource
                        End If

                        'Connect To Como Which Handles Both Giftcard And CustomerTopup
                        Dim objRequests As cComoRequests = New cComoRequests(objThisEcr.EcrNo, objThisEcr.Description, cGlobalOptions.GetOption.LocationCode, gblOptions.szAppPath, objInterfaceComo.URL, objInterfaceComo.APIKey, objInterfaceComo.TimeOut, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)

                        ' The basket is built from the transaction with status "open" and sent
                        ' with the "pay" action, so Como sees the items being paid for together
                        ' with the card and verification code.
                        Dim objPurchaseBasket As cComoRequests.cPurchaseBasket = objRequests.MakePurchase(objTrans, "open")
                        Dim eAction As String = "pay"
                        'Perform a pay sale, redeem giftcard
                        Dim objResult As cComoRequests.cSubmitPaymentResult = objRequests.SubmitPayment(szSwipeCardNum, szVoucherCode, eAction, dValue, objPurchaseBasket, eComoIdentifier)
                        ' On failure the service's error text goes straight back to the caller; on
                        ' success the amount Como authorised, not the requested one, becomes the
                        ' tender value.
                        If objResult.m_bError Then
                            objretValue.m_iRetCode = eNumRetCode.ResultError
                            objretValue.m_szText = objResult.m_szError
                        Else
                            'This value needs to be correct for tender and store in the tender table
                            objretValue.m_dValue = objResult.m_dAuthAmount
                            ' The confirmation string is kept in m_szGivexReplyData for the caller
                            ' to store with the tender.
                            objretValue.m_szGivexReplyData = objResult.m_szConfirmation
                            If Not objComoCustomerInfo Is Nothing Then
                                ' The customer item's balance is reduced locally by the authorised
                                ' amount. For example, a balance of 20.00 with 7.50 authorised
                                ' leaves 12.50.
                                objComoCustomerInfo.CardBalance -= objResult.m_dAuthAmount
                            End If
                        End If
                        objRequests.Dispose()
                    End If

                Else
                    objretValue.m_iRetCode = eNumRetCode.ResultError
                End If

            Else
                objretValue.m_iRetCode = eNumRetCode.ResultError
                objretValue.m_szText = "Como Not Configured"
            End If

        Else
            ' A missing URL and a missing API key both give the same "Como Not Configured"
            ' message.
            objretValue.m_iRetCode = eNumRetCode.ResultError
            objretValue.m_szText = "Como Not Configured"

        End If

        Return objretValue

    End Function

    ''' <summary>
    ''' Works out how much a voucher can take off the basket. It starts from the voucher's face
    ''' value. For a percentage voucher, the value is replaced by the percentage of each qualifying
    ''' item's total, summed and rounded to two places. The result is then capped at the basket
    ''' total. Example: a 10 percent voucher on items of 12.34 and 5.00 gives 1.234 + 0.5 = 1.734,
    ''' which rounds to 1.73.
    ''' </summary>
    Private Function GetICouponUseValue(ByVal iApplyType As cICouponRequests.eApplyType, ByVal objBasketTotal As cTransaction.cBasketTotalResult, ByVal objSelectedVoucher As cICouponRequests.cCouponRec, ByVal objTrans As cTransaction) As Double
        Dim dUseValue As Double = Convert.ToDouble(objSelectedVoucher.m_dvalue)

        If iApplyType = cICouponRequests.eApplyType.ePercentage Then
            'Basket total may change the actual discount amount
            Dim dItemDiscount As Double = 0
            Dim dModifiedValue As Double = 0
            ' Each item's discount is worked out on its own and the sum is rounded only once at
            ' the end, so per-item fractions of a penny are kept until the final rounding.
            For Each obj As cTransaction.cBasketTotalResult.cItem In objBasketTotal.m_arrItems
                dItemDiscount = Convert.ToDouble((CDec(obj.TotalIncDrs / 100)) * objSelectedVoucher.m_dvalue)
                dModifiedValue += dItemDiscount
            Next
            dModifiedValue = Math.Round(dModifiedValue, 2)

            dUseValue = EposDatabase.cUtilities.FormatDouble(dModifiedValue)
        End If

        ' A refund basket total is negative, so it is negated before the comparison. For example,
        ' with a basket total of -20.00 a 25.00 voucher is capped at 20.00.
        If objTrans.RefundFlags.IsRefund Then
            Dim dAbsBasketTotal As Double = Convert.ToDouble(objBasketTotal.TotalIncDrs * -1)
            If dAbsBasketTotal < dUseValue Then
                dUseValue = dAbsBasketTotal
            End If
        Else
            ' On a sale a 10.00 voucher against a 6.00 qualifying basket is cut to 6.00, so the
            ' voucher never tenders more than the items it covers.
            If Convert.ToDouble(objBasketTotal.TotalIncDrs) < dUseValue Then
                dUseValue = Convert.ToDouble(objBasketTotal.TotalIncDrs)
            End If
        End If

        Return dUseValue

    End Function

    ''' <summary>
    ''' Resolves an iCoupon voucher into a tender value. On a refund by transaction it picks a
    ''' voucher recorded on the original sale and returns its value as a negative amount without
    ''' contacting iCoupon. On a sale it gets a voucher code (passed in as szSwipeNo or typed by the
    ''' cashier), fetches that customer's vouchers and checks the chosen one. It then fills in the
    ''' value and the qualifying items, and redeems the voucher on the server unless bCalcOnly is
    ''' set.
    ''' </summary>
    Private Function HandleiCouponMedia(ByVal objThisEcr As EposDatabase.cECRRec, _
                                            ByRef objJournal As CustomControl.CustomJournal, _
                                            ByRef objTrans As EposDatabase.cTransaction, _
                                            ByVal dValue As Double, _
                                            ByVal objMediaRec As cMediaRec, _
                                            ByVal bErrorOnInsuffienctBalance As Boolean, _
                                            ByRef objCurrentClerk As cClerkRec, _
                                            ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                            ByRef objRearForm As CustomControl.frmRearScreen, _
                                            ByVal bUnattended As Boolean, _
                                            ByVal szSwipeNo As String, _
                                            ByVal eReaderType As EposDatabase.cKeyboardWedge.ReaderTypes, _
                                            ByVal objSalesBroadcast As EposDatabase.cSalesBroadcast, _
                                            ByVal objRearDisplay As cRearDisplay, _
                                            ByVal objCCTVDevice As cCCTVDevice, _
                                            ByVal bCalcOnly As Boolean) As cMediaCardResult

        Dim objretValue As New cMediaCardResult
        objretValue.m_szText = String.Empty
        objretValue.m_iRetCode = eNumRetCode.ResultOK
        objretValue.m_szCardRedeemedOn = String.Empty
        objretValue.m_szCardNumberHash = String.Empty
        ' m_dValue starts as the requested amount and is only replaced on the refund path or once
        ' a usable voucher value is found.
        objretValue.m_dValue = dValue
        objretValue.m_szJournalText = String.Empty
        objretValue.m_eReaderType = eReaderType
        objretValue.m_eVoucherSystem = cRedeemWebVoucher.enumVoucherSystem.eiCoupon
        objretValue.m_szVoucherCode = String.Empty
        objretValue.m_eAdjustmentRewardType = cTransItem.enumAdjustmentRewardType.eNone
        objretValue.m_szGuestName = String.Empty

        ' The interface settings are loaded before the refund branch, but the URL is checked only
        ' on the sale path, so refunds by transaction work without a configured URL.
        Dim objInterfaceiCoupon As cInterfaces.ciCouponInterface = New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eiCouponInterface, gblOptions.szAppPath)

        objretValue.m_szMsgBoxTitleText = "iCoupon"

        'Are we doing a refund by trans here
        If objTrans.RefundFlags.IsRefund Then
            ' A refund that is not by transaction is rejected outright, because only that kind of
            ' refund has the original voucher records to choose from.
            If Not objTrans.RefundFlags.m_bRefundnByTransaction Then
                objretValue.m_iRetCode = eNumRetCode.ResultError
                objretValue.m_szText = cUsrTxt.Txt("Only Allowed Using Refund By Transaction")
                Return objretValue
            Else
                'Loop through media we collected at the start of refund
                Dim arrVouchers As ArrayList = objTrans.RefundFlags.GetVouchers(cRedeemWebVoucher.enumVoucherSystem.eiCoupon)
                ' These are the iCoupon vouchers collected from the original transaction when the
                ' refund started.
                If arrVouchers.Count > 0 Then
                    'Build a list we can use in the selection routine
                    Dim arrItems As New ArrayList

                    ' Filter the media
                    For Each refundMedia As cTransaction.cRefundMediaRec In arrVouchers
                        ' A voucher is a candidate only if it was tendered on this media number
                        ' and, when a code was passed in, only if that code matches exactly.
                        If refundMedia.m_lMediaNo = objMediaRec.m_lMediaNo Then
                            Dim bAllowed As Boolean = True
                            'Have we swiped a voucher number if so is it what we want
                            If szSwipeNo.Length > 0 Then
                                If refundMedia.m_szVoucherCode <> szSwipeNo Then
                                    bAllowed = False
                                End If
                            End If

                            'Has it been returned already
                            If bAllowed Then
                                'We are allowed to return it
                                Dim arrExistingMedia As ArrayList = objTrans.GetVoucherItems(cRedeemWebVoucher.enumVoucherSystem.eiCoupon, refundMedia.m_szVoucherCode)
                                ' If the current transaction already holds an item with this
                                ' voucher code, the voucher is left out, so the same voucher
                                ' cannot be refunded twice in one transaction.
                                If arrExistingMedia.Count = 0 Then
                                    'We are allowed to return it
                                    Dim objItem As New RoundedListview.RoundedListViewItem
                                    ' The refund record rides in ItemData, so whichever list row
                                    ' is picked gives back the original record directly.
                                    objItem.ItemData = refundMedia
                                    objItem.SetItem(1, 1, refundMedia.m_szVoucherCode)
                                    objItem.SetItem(2, 1, EposDatabase.cUtilities.FormatVal(refundMedia.m_dValue))
                                    arrItems.Add(objItem)
                                End If
                            End If

                        End If
                    Next

                    If arrItems.Count > 0 Then
                        Dim objRefundRec As cTransaction.cRefundMediaRec = Nothing
                        ' With one candidate no list is shown, even when attended.
                        If arrItems.Count = 1 Then
                            objRefundRec = CType(DirectCast(arrItems.Item(0), RoundedListview.RoundedListViewItem).ItemData, cTransaction.cRefundMediaRec)
                        Else
                            ' Unattended mode cannot show a list, so several candidates give the
                            ' "Multiple Vouchers" error.
                            If Not bUnattended Then
                                'Put up a selection list
                                Dim objSelect As New frmListSelection
                                objSelect.AddCol(1, "XXXXXXXXXXXXXXXXXXXXXXXXX", "Voucher")
                                objSelect.AddCol(2, "£XXXX.XX", "Value")
                                objSelect.ShowHeaders = True
                                objSelect.Title = cUsrTxt.Txt("Select Voucher To Refund")
                                For Each objItem As RoundedListview.RoundedListViewItem In arrItems
                                    objSelect.AddItem(objItem)
                                Next
                                objSelect.ShowDialog(m_ObjBaseForm)
                                If objSelect.DialogResult = Windows.Forms.DialogResult.OK Then
                                    objRefundRec = CType(objSelect.SelectedItem(), cTransaction.cRefundMediaRec)
                                End If
                                objSelect.Dispose()
                                objSelect = Nothing
                            Else
                                objretValue.m_iRetCode = eNumRetCode.ResultError
                                objretValue.m_szText = cUsrTxt.Txt("Multiple Vouchers Cant Be Selected")
                            End If
                        End If

                        ' This is reached when the list is cancelled, or when several vouchers are
                        ' found unattended. A cancelled list returns an error with empty text.
                        If objRefundRec Is Nothing Then
                            If objretValue.m_iRetCode = eNumRetCode.ResultOK Then
                                objretValue.m_szText = String.Empty
                            End If
                            objretValue.m_iRetCode = eNumRetCode.ResultError
                            Return objretValue
                        End If

                        ' The subtotal is prepared first so that TotalToPay is current before the
                        ' refund is capped against it.
                        If objTrans.DoneSubTotal = False Then
                            PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, gblOptions.cThisECR, objKeyEventArgs, bUnattended, False, True, False, cLog.eLogType.eNone)
                        End If

                        'The value we are going to round to two decimal places, to negative, as if its got more digits we cant get the precise value
                        Dim dValueRounded As Double = Math.Round(objTrans.TotalToPay, 2) * -1
                        ' TotalToPay is negative on a refund, so dValueRounded is the positive
                        ' amount still due back. Example: with -12.50 due and a 15.00 voucher, the
                        ' refund is capped at 12.50 and returned as -12.50.
                        Dim dRefundValue As Double = objRefundRec.m_dValue

                        'If the value i want to return is more than the balance, just get the balance
                        If objRefundRec.m_dValue > dValueRounded Then
                            dRefundValue = dValueRounded
                        End If
                        'Now negate, as its back to money we given out
                        dRefundValue *= -1

                        ' The original line number, voucher description (as guest name) and card
                        ' hash are passed back so the caller can link the refund tender to the
                        ' original voucher line.
                        objretValue.m_szVoucherCode = objRefundRec.m_szVoucherCode
                        objretValue.m_dValue = dRefundValue
                        objretValue.m_eVoucherSystem = eiCoupon
                        objretValue.m_iOriginalLineNum = objRefundRec.m_lLineNo
                        objretValue.m_szGuestName = objRefundRec.m_szDescription
                        objretValue.m_szCardNumberHash = objRefundRec.m_szCardNoHash

                        ' The refund path returns here and never reaches the iCoupon service, so
                        ' the voucher is not changed on the server.
                        Return objretValue
                    Else
                        ' This message means vouchers were recorded but none passed the media,
                        ' code and already-returned filters. The message below means none were
                        ' recorded at all.
                        objretValue.m_iRetCode = eNumRetCode.ResultError
                        objretValue.m_szText = cUsrTxt.Txt("No Media Vouchers In Transaction Available To Use")
                    End If
                Else
                    objretValue.m_iRetCode = eNumRetCode.ResultError
                    objretValue.m_szText = cUsrTxt.Txt("No Media Vouchers In Transaction")
                End If

            End If
        End If

        ' Only the sale path gets here with OK, because every refund branch either returns or sets
        ' an error.
        If objretValue.m_iRetCode = eNumRetCode.ResultOK Then
            'Check the interface has interface info populated 
            If objInterfaceiCoupon.URL.Length > 0 Then
                'Check we dont already have a swipe 

                If szSwipeNo.Length = 0 Then
                    ' With no code passed in, an unattended till cannot prompt, so it fails with
                    ' "No Card Number".
                    If Not bUnattended Then
                        ' EntryMethodUsed replaces the reader type passed in, so the result
                        ' records how the code was actually entered.
                        Dim dlgAlpha As New frmAlphaEntry("Enter iCoupon Voucher Code", cMagCardConfig.eNumCardTypes.eComo, 255, False, True, True, False)
                        dlgAlpha.ShowDialog(m_ObjBaseForm)
                        If dlgAlpha.DialogResult = System.Windows.Forms.DialogResult.OK Then
                            szSwipeNo = dlgAlpha.ReturnString
                            objretValue.m_eReaderType = dlgAlpha.EntryMethodUsed
                        Else
                            szSwipeNo = String.Empty
                        End If
                        dlgAlpha.Dispose()
                        dlgAlpha = Nothing
                    Else
                        objretValue.m_iRetCode = eNumRetCode.ResultError
                        objretValue.m_szText = cUsrTxt.Txt("No Card Number")
                    End If
                End If

                ' A cancelled entry leaves the code empty and ends with an error and no message.
                If szSwipeNo.Length > 0 Then
                    'Connect To iCoupon
                    Dim objRequests As New cICouponRequests(objThisEcr, gblOptions.szAppPath, objInterfaceiCoupon.URL, objInterfaceiCoupon.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, objInterfaceiCoupon.ClientID, objInterfaceiCoupon.APIKey, objInterfaceiCoupon.LocationRef, objInterfaceiCoupon.ServiceProviderRef, objInterfaceiCoupon.TradingOutletRef, LocationDescription, gblOptions.szVersionString)

                    'Get the customers vouchers
                    Dim objResult As cICouponRequests.cGetVouchersResult = objRequests.GetVouchers(szSwipeNo)
                    ' The service returns every voucher for this code; a service failure passes
                    ' its own error text back.
                    If Not objResult.m_bError Then
                        If Not objResult.m_arrCoupons Is Nothing Then
                            If objResult.m_arrCoupons.Length > 0 Then
                                ' Two lists are kept: every voucher returned, and only those
                                ' neither redeemed nor expired. The full list drives the
                                ' single-voucher messages and the unused list drives the choice.
                                Dim arrUnUsedVouchers As New ArrayList
                                Dim arrListVouchers As New ArrayList

                                For Each objVoucher As cICouponRequests.cCouponRec In objResult.m_arrCoupons
                                    arrListVouchers.Add(objVoucher)
                                    If objVoucher.m_bredeemed = False AndAlso objVoucher.m_bexpired = False Then
                                        arrUnUsedVouchers.Add(objVoucher)
                                    End If
                                Next

                                ' The specific expired, already-used and wrong-type messages, and
                                ' the confirmation prompt, apply only when exactly one voucher
                                ' came back. With several, the choice is made only from the unused
                                ' list. A voucher that is both expired and redeemed reports
                                ' "Voucher Expired", because that check comes first.
                                If arrListVouchers.Count = 1 Then
                                    Dim objSingleVoucher As cICouponRequests.cCouponRec = arrListVouchers.Item(0)

                                    If objretValue.m_iRetCode = eNumRetCode.ResultOK AndAlso objSingleVoucher.m_bexpired Then
                                        objretValue.m_iRetCode = eNumRetCode.ResultError
                                        objretValue.m_szText = "Voucher Expired"
                                    End If

                                    If objretValue.m_iRetCode = eNumRetCode.ResultOK AndAlso objSingleVoucher.m_bredeemed Then
                                        objretValue.m_iRetCode = eNumRetCode.ResultError
                                        objretValue.m_szText = "Voucher Already Used"
                                    End If

                                    If objretValue.m_iRetCode = eNumRetCode.ResultOK Then
                                        If objSingleVoucher.m_eVoucherType = cICouponRequests.eVoucherType.eMedia Then
                                            If objretValue.m_iRetCode = eNumRetCode.ResultOK AndAlso bUnattended = False Then
                                                ' Choosing Cancel (the second button) ends with an
                                                ' error and empty text; unattended tills skip this
                                                ' prompt.
                                                If SafeShowMsgBox("iCoupon", "Redeem " & objSingleVoucher.m_szcouponTypeName & " Voucher", eDefaultButtonTimeout.SomeUserInput, "OK", "Cancel", String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton2 Then
                                                    objretValue.m_iRetCode = eNumRetCode.ResultError
                                                    objretValue.m_szText = String.Empty
                                                End If
                                            End If

                                        Else
                                            objretValue.m_iRetCode = eNumRetCode.ResultError
                                            objretValue.m_szText = cUsrTxt.Txt("Voucher Is Not A Payment Type Voucher")
                                        End If
                                    End If

                                End If

                                If objretValue.m_iRetCode = eNumRetCode.ResultOK Then
                                    If arrUnUsedVouchers.Count > 0 Then

                                        Dim objVoucher As cICouponRequests.cCouponRec = Nothing

                                        ' A single unused voucher is taken without a list; several
                                        ' need an attended till and a selection.
                                        If arrUnUsedVouchers.Count = 1 Then
                                            objVoucher = arrUnUsedVouchers.Item(0)
                                        Else
                                            If Not bUnattended Then
                                                'Put up a selection list
                                                Dim objSelect As New frmListSelection
                                                objSelect.AddCol(1, "XXXXXX", "Code")
                                                objSelect.AddCol(2, "XXXXXXXXXXXXXXXXXXXXXXXX", "Description")
                                                objSelect.AddCol(3, "XXXXXX", "Value")
                                                objSelect.ShowHeaders = True
                                                For Each objICouponVoucher As cICouponRequests.cCouponRec In arrUnUsedVouchers
                                                    Dim objItem As New RoundedListview.RoundedListViewItem
                                                    objItem.ItemData = objICouponVoucher
                                                    objItem.SetItem(1, 1, objICouponVoucher.m_szcouponRef)
                                                    objItem.SetItem(2, 1, objICouponVoucher.m_szcouponTypeName)
                                                    objItem.SetItem(3, 1, objICouponVoucher.m_dvalue)
                                                    objSelect.AddItem(objItem)
                                                Next
                                                objSelect.ShowDialog(m_ObjBaseForm)
                                                If objSelect.DialogResult = Windows.Forms.DialogResult.OK Then
                                                    objVoucher = CType(objSelect.SelectedItem(), cICouponRequests.cCouponRec)
                                                Else
                                                    ' Cancelling the list gives an error with no text.
                                                    objretValue.m_iRetCode = eNumRetCode.ResultError
                                                End If
                                                objSelect.Dispose()
                                                objSelect = Nothing
                                            Else
                                                objretValue.m_iRetCode = eNumRetCode.ResultError
                                                objretValue.m_szText = cUsrTxt.Txt("Multiple Vouchers Cant Be Selected")
                                            End If
                                        End If
                                        If Not objVoucher Is Nothing Then
                                            ' The voucher type is checked again here because a
                                            ' voucher chosen from the list never went through the
                                            ' single-voucher checks.
                                            If objVoucher.m_eVoucherType = cICouponRequests.eVoucherType.eMedia Then
                                                'Parse out the offset and number
                                                Dim eApplyType As cICouponRequests.eApplyType
                                                Dim lMediaNo As Long
                                                Dim lMediaOffSet As Long
                                                Dim szVals As String()
                                                ' The object reference holds up to three
                                                ' colon-separated numbers: apply type, media number
                                                ' and adjustment group. For example "1:5:3" gives
                                                ' apply type 1, media 5 and group 3. Missing parts
                                                ' stay 0 and fall back to the interface settings
                                                ' below.
                                                szVals = objVoucher.m_szobjectRef.Split(":"c)
                                                For i As Integer = 0 To szVals.Length - 1
                                                    Select Case i
                                                        Case 0
                                                            eApplyType = CType(EposDatabase.cUtilities.StringToInt(szVals(i)), cICouponRequests.eApplyType)
                                                        Case 1
                                                            lMediaNo = EposDatabase.cUtilities.StringToLong(szVals(i))
                                                        Case 2
                                                            lMediaOffSet = EposDatabase.cUtilities.StringToLong(szVals(i))
                                                    End Select

                                                Next
                                                ' With no group in the reference, the interface's
                                                ' adjustment group decides which items qualify.
                                                If lMediaOffSet < 1 Then
                                                    lMediaOffSet = objInterfaceiCoupon.AdjustmentGroup
                                                End If

                                                ' A media voucher with no media number in its
                                                ' reference takes the media number configured on the
                                                ' interface.
                                                If lMediaNo < 1 Then
                                                    Select Case objVoucher.m_eVoucherType
                                                        Case cICouponRequests.eVoucherType.eMedia
                                                            lMediaNo = objInterfaceiCoupon.MediaNo
                                                        Case cICouponRequests.eVoucherType.eAdjustment
                                                            lMediaNo = objInterfaceiCoupon.AdjustmentNo
                                                    End Select
                                                End If

                                                ' If no media number is found from the voucher or
                                                ' the interface, the voucher cannot be tendered and
                                                ' the message refers to the interface settings.
                                                If lMediaNo > 0 Then

                                                    ' This Select has only a Case Else branch, so its
                                                    ' body runs in every mode.
                                                    Select Case CurrentMode
                                                        Case Else
                                                            'Get the items that qualify for this adjustment group
                                                            Dim objBasketTotal As cTransaction.cBasketTotalResult
                                                            ' BasketTotal limits the basket to items in the
                                                            ' adjustment group. A Nothing item array means
                                                            ' nothing qualifies, and the message names the
                                                            ' group, or says the group is invalid when the
                                                            ' lookup finds nothing.
                                                            objBasketTotal = objTrans.BasketTotal(lMediaOffSet, True, True)
                                                            If objBasketTotal.m_arrItems Is Nothing Then
                                                                objretValue.m_iRetCode = eNumRetCode.ResultError
                                                                If lMediaOffSet > 0 Then
                                                                    Dim objGroup As EposDatabase.cAdjustMentGroupsRec = New EposDatabase.cAdjustMentGroups().FindCache(lMediaOffSet)
                                                                    If Not objGroup Is Nothing Then
                                                                        objretValue.m_szText = cUsrTxt.Txt("No Items Sold For Group " & objGroup.Description)
                                                                    Else
                                                                        objretValue.m_szText = cUsrTxt.Txt("Invalid Adjustment Group " & lMediaOffSet)
                                                                    End If
                                                                Else
                                                                    objretValue.m_szText = cUsrTxt.Txt("No Items Sold For This Voucher")
                                                                End If
                                                            Else
                                                                For Each objItemTest In objBasketTotal.m_arrItems
                                                                    ' The qualifying items are handed back in
                                                                    ' m_arrApplyItems so the caller knows which lines
                                                                    ' the voucher covers.
                                                                    objretValue.m_arrApplyItems.Add(objItemTest.m_objItem)
                                                                Next

                                                                Select Case CurrentMode
                                                                    Case Else
                                                                        ' A voucher with a zero or negative face value is
                                                                        ' refused before any use value is worked out.
                                                                        If objVoucher.m_dvalue > 0 Then
                                                                            'Get the value left on the voucher
                                                                            Dim dUseValue As Double = GetICouponUseValue(eApplyType, objBasketTotal, objVoucher, objTrans)

                                                                            'UPdate the voucher
                                                                            Dim objUpdateResult As cICouponRequests.cUpdateCouponResult = Nothing
                                                                            Select Case objVoucher.m_eVoucherType
                                                                                Case cICouponRequests.eVoucherType.eMedia
                                                                                    If Not objMediaRec Is Nothing Then
                                                                                        ' A use value of 0, such as when the qualifying
                                                                                        ' items total 0, is refused rather than tendered.
                                                                                        If dUseValue <> 0 Then
                                                                                            objretValue.m_szVoucherCode = objVoucher.m_szcouponRef
                                                                                            objretValue.m_dValue = dUseValue
                                                                                            ' The entered voucher code itself is stored in the
                                                                                            ' card hash field.
                                                                                            objretValue.m_szCardNumberHash = szSwipeNo
                                                                                            objretValue.m_eVoucherSystem = cRedeemWebVoucher.enumVoucherSystem.eiCoupon
                                                                                            ' The coupon type name becomes the guest name only
                                                                                            ' when the service supplied one; otherwise it stays
                                                                                            ' empty.
                                                                                            If Not objVoucher.m_szcouponTypeName Is Nothing AndAlso objVoucher.m_szcouponTypeName.Length > 0 Then
                                                                                                objretValue.m_szGuestName = objVoucher.m_szcouponTypeName
                                                                                            End If
                                                                                        Else
                                                                                            objretValue.m_iRetCode = eNumRetCode.ResultError
                                                                                            objretValue.m_szText = cUsrTxt.Txt("No Value To Use On Transaction")
                                                                                        End If
                                                                                    Else
                                                                                        objretValue.m_iRetCode = eNumRetCode.ResultError
                                                                                        objretValue.m_szText = cUsrTxt.Txt("Media Not Found")
                                                                                    End If

                                                                                Case Else
                                                                                    objretValue.m_iRetCode = eNumRetCode.ResultError
                                                                                    objretValue.m_szText = cUsrTxt.Txt("Unknown Voucher Type " & objVoucher.m_eVoucherType)
                                                                            End Select
                                                                            If objretValue.m_iRetCode = eNumRetCode.ResultOK Then
                                                                                ' The redeem call runs only after every check has
                                                                                ' passed, and is skipped when bCalcOnly is set. So a
                                                                                ' calculation returns the value and items without
                                                                                ' using up the voucher, and a server failure returns
                                                                                ' the server's error instead of a tender.
                                                                                If Not bCalcOnly Then
                                                                                    objUpdateResult = objRequests.UpdateCoupon(objVoucher.m_szcouponRef, cICouponRequests.enumAction.eRedeem)
                                                                                    If objUpdateResult.m_bError Then
                                                                                        objretValue.m_iRetCode = eNumRetCode.ResultError
                                                                                        objretValue.m_szText = objUpdateResult.m_szError
                                                                                    End If
                                                                                End If
                                                                            End If

                                                                        Else
                                                                            objretValue.m_iRetCode = eNumRetCode.ResultError
                                                                            objretValue.m_szText = cUsrTxt.Txt("No Value For This Voucher")
                                                                        End If
                                                                End Select

                                                            End If
                                                    End Select

                                                Else
                                                    objretValue.m_iRetCode = eNumRetCode.ResultError
                                                    objretValue.m_szText = cUsrTxt.Txt("No Offset Configured In Interfaces - iCoupon")
                                                End If

                                            Else
                                                objretValue.m_iRetCode = eNumRetCode.ResultError
                                                objretValue.m_szText = cUsrTxt.Txt("Voucher Is Not A Payment Type Voucher")
                                            End If
                                        Else
                                            objretValue.m_iRetCode = eNumRetCode.ResultError
                                        End If

                                    Else
                                        objretValue.m_iRetCode = eNumRetCode.ResultError
                                        objretValue.m_szText = cUsrTxt.Txt("No Vouchers Available To Redeem")
                                    End If
                                End If

                            Else
                                objretValue.m_iRetCode = eNumRetCode.ResultError
                                objretValue.m_szText = cUsrTxt.Txt("No Vouchers Available")
                            End If
                        Else
                            objretValue.m_iRetCode = eNumRetCode.ResultError
                            objretValue.m_szText = cUsrTxt.Txt("No Vouchers Available")
                        End If
                    Else
                        objretValue.m_iRetCode = eNumRetCode.ResultError
                        objretValue.m_szText = objResult.m_szError
                    End If
                    ' The request object is released on every path that reached the service,
                    ' whatever the result.
                    objRequests.Dispose()
                    objRequests = Nothing

                Else
                    objretValue.m_iRetCode = eNumRetCode.ResultError
                End If

            Else
                objretValue.m_iRetCode = eNumRetCode.ResultError
                ' The sale path cannot run without an iCoupon URL, so it stops here before asking
                ' for a code.
                objretValue.m_szText = cUsrTxt.Txt("No URL Configured In Interfaces/iCoupon")
            End If
        End If

        Return objretValue

    End Function

    ''' <summary>
    ''' Adjusts a gift card result when the balance may not cover the amount. With a positive
    ''' balance on an attended till, an amount above the balance brings up a prompt whose default is
    ''' Cancel. The other button, Use, changes m_dValue to the balance; for example, a balance of
    ''' 8.00 against 10.00 offers "Use 8.00". An amount within the balance leaves the result as it
    ''' is. Unattended tills always get an error when the balance is positive, and a zero or
    ''' negative balance always gives an error showing the balance.
    ''' </summary>
    Private Sub HandleGiftCardBalanceResult(dGiftBalance As Decimal, dUseAmount As Decimal, bUnattended As Boolean, ByRef objRetValue As cMediaCardResult)
        If dGiftBalance > 0 Then
            If bUnattended = False Then
                If dUseAmount > dGiftBalance Then
                    If SafeShowMsgBox(cGlobalOptions.GetOption.GiftCardDescription & " " & cUsrTxt.Txt("Error"), cUsrTxt.Txt("Insufficient Funds") & vbCrLf &
                                        cUsrTxt.Txt("Current Balance") & ": " & FormatVal(dGiftBalance), eDefaultButtonTimeout.SomeUserInput,
                                        cUsrTxt.Txt("Cancel"), cUsrTxt.Txt("Use") & " " & FormatVal(dGiftBalance), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1) = frmPopupBase.eButtonSelected.eButton2 Then
                        ' Only the value changes here; the return code stays as it was, so the
                        ' caller tenders the reduced amount.
                        objRetValue.m_dValue = dGiftBalance
                    Else
                        objRetValue.m_iRetCode = eNumRetCode.ResultError
                        ' Cancelling clears the text so the caller shows no second message after
                        ' the prompt.
                        objRetValue.m_szText = String.Empty
                    End If
                End If
            Else
                ' Unattended, there is no way to accept a partial amount, so the balance is
                ' reported in the error text.
                objRetValue.m_iRetCode = eNumRetCode.ResultError
                objRetValue.m_szText = cUsrTxt.Txt("Insufficient Funds - Current Balance") & ": " & FormatVal(dGiftBalance)
            End If
        Else
            objRetValue.m_iRetCode = eNumRetCode.ResultError
            objRetValue.m_szText = cUsrTxt.Txt("Insufficient Funds") & vbCrLf & cUsrTxt.Txt("Current Balance") & ": " & FormatVal(dGiftBalance)
        End If
    End Sub

End Class
