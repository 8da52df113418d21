' Handles iCoupon voucher lookups and redemptions at the till, then offers to finish the sale once
' the balance reaches zero. RedeemWebVoucheriCoupon is the main path. For a refund it posts a
' negative media line built from the chosen refund media record and never calls the service. For a
' sale it fetches the vouchers for the code, picks one, and turns it into a discount or media
' line. It then asks the iCoupon service to mark the voucher redeemed, and removes the line again
' if that update fails. After a successful line it calls PromptForCompleteTransaction, which
' subtotals if needed and then either finalises through ProcessMediaFinal or moves to the payment
' screen.
Imports EposDatabase

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Acts only when the transaction exists, owes exactly zero and has at least one item; in any
    ''' other state it returns without touching the transaction. objPaymentItem is the line that
    ''' settled the balance, and it is used only to look up its media record when it is an internal
    ''' media line. The transaction, key event args, broadcast, CCTV and rear form objects are
    ''' passed on to PrepareSubTotal and ProcessMediaFinal.
    ''' </summary>
    Private Sub PromptForCompleteTransaction(ByVal objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, ByVal objThisEcr As EposDatabase.cECRRec, ByVal objPaymentItem As EposDatabase.cTransItem, _
                                             ByVal objCurrentClerk As EposDatabase.cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByVal bUnattended As Boolean, ByVal objRearDisplay As EposDatabase.cRearDisplay, _
                                             ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, ByRef objCCTVDevice As EposDatabase.cCCTVDevice, ByRef objRearForm As CustomControl.frmRearScreen)
        If objTrans IsNot Nothing Then
            ' These totals are only the entry gate; they are read again after PrepareSubTotal so
            ' the final zero check sees the subtotalled state.
            Dim objTotals As EposDatabase.cGetTotalsResult = objTrans.GetTotals(False)
            ' The comparison with zero is exact, so any non-zero balance (positive or negative)
            ' skips the prompt. An empty basket also skips it.
            If objTotals.m_dTotalToPay = 0 AndAlso objTrans.ItemsCount(False) > 0 Then
                Dim eResult As frmPopupBase.eButtonSelected
                If Not bUnattended Then
                    ' Attended tills ask the clerk. Only eButton1 (Yes) leads on; No or any other
                    ' result leaves the sale open.
                    eResult = SafeShowMsgBox("Finalise Transaction", "Do You Want To Finalise This Transaction ?", 30, "Yes", "No", "", "", frmPopupBase.eButtonSelected.eButton2)
                Else
                    ' An unattended till has nobody to ask, so the answer is taken as Yes and the
                    ' sale is finalised automatically.
                    eResult = frmPopupBase.eButtonSelected.eButton1
                End If

                If eResult = frmPopupBase.eButtonSelected.eButton1 Then
                    Dim objClerkSecurityRec As EposDatabase.cClerkSecurityRec = Nothing
                    Dim objClerkSecurity As New EposDatabase.cClerkSecurity
                    Dim objMediaRec As EposDatabase.cMediaRec = Nothing
                    Dim objMedia As New EposDatabase.cMedia
                    Dim bPaymentScreen As Boolean

                    ' Clerk security comes from the clerk's level on this ECR. With no current
                    ' clerk the record stays Nothing and is passed on as Nothing.
                    If objCurrentClerk IsNot Nothing Then
                        objClerkSecurityRec = objClerkSecurity.FindCache(objCurrentClerk.SecurityLevel(objThisEcr))
                    End If
                    ' The media record is resolved only when the settling line is an internal
                    ' media line, whose Offset holds the media number. Discount lines and a
                    ' Nothing item leave objMediaRec as Nothing.
                    If objPaymentItem IsNot Nothing AndAlso objPaymentItem.LineType = EposDatabase.cTransItem.eLineTypes.eMediaInternal Then
                        objMediaRec = objMedia.FindCache(objPaymentItem.Offset)
                    End If
                    ' bPaymentScreen tells ProcessMediaFinal whether the engine is already in
                    ' payment-screen mode.
                    If CurrentMode = EngineEnums.eMode.ePaymentScreen Then
                        bPaymentScreen = True
                    End If

                    ' When the subtotal step has not run yet, it is run now with the same devices
                    ' and the totals are fetched again.
                    If objTrans.DoneSubTotal = False Then
                        PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, objThisEcr, objKeyEventArgs, bUnattended, False, True, False, cLog.eLogType.ePos)
                        objTotals = objTrans.GetTotals(False)
                    End If

                    ' Only a balance still at zero after subtotalling is finalised.
                    ' ProcessMediaFinal is given 0D as the amount, and its result is not
                    ' inspected.
                    If objTotals.m_dTotalToPay = 0 Then
                        Dim objFinalResult As cProcessMediaFinalResult = ProcessMediaFinal(objThisEcr, gblOptions.szAppPath, objJournal, objTrans, objMediaRec, bPaymentScreen, -1, objPaymentItem, bUnattended, objCurrentClerk, 0D, _
                                                                                            objThisEcr.ReceiptPrinter, objClerkSecurityRec, False, False, objKeyEventArgs, objRearForm, False, False, m_ObjBaseForm, objThisEcr.EcrLocation, _
                                                                                            EposDatabase.cTransItem.eAddSource.eUnknown, objRearDisplay, objSalesBroadcast, objCCTVDevice, False, False, RecieptOn, m_objTabNotifications, False, _
                                                                                            cStockNetConnection.enumOrderType.eUnknown, EposDatabase.cPrinters.eNumPrinterModels.eUnknown, cPepperRequests.ePrintOption.eNone)
                        ' Returning here skips the payment-screen switch below.
                        Return
                    End If

                    ' When subtotalling left something to pay, an attended till is moved to the
                    ' payment screen unless it is already there. Unattended tills stay in their
                    ' current mode.
                    If Not bUnattended AndAlso CurrentMode <> EngineEnums.eMode.ePaymentScreen Then
                        ShowPaymentScreen(objTrans)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks up the vouchers attached to szVoucherCode on the iCoupon REST service. Returns Nothing
    ''' when no URL is configured, so callers must check for Nothing before reading m_bError or
    ''' m_arrCoupons. Otherwise it returns whatever GetVouchers produced, including an error result.
    ''' </summary>
    Private Function GetiCouponVouchers(objThisEcr As cECRRec, szVoucherCode As String) As cICouponRequests.cGetVouchersResult
        Dim objRet As cICouponRequests.cGetVouchersResult = Nothing
        ' Interface settings are loaded afresh on each call from the application path. DirectCast
        ' throws if GetInterFace returns an object of another type.
        Dim objCoupons As cInterfaces.ciCouponInterface = DirectCast(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.ciCoupon_Rest_API, gblOptions.szAppPath), cInterfaces.ciCouponInterface)

        ' An empty URL means iCoupon is not set up and no request is made. URL must not be
        ' Nothing, since its Length is read directly.
        If objCoupons.URL.Length > 0 Then
            ' The request object combines the interface's credentials and references with the
            ' global location and company codes, this engine's location description and the
            ' application version string.
            Dim objICouponRequests As New cICouponRequests(objThisEcr, gblOptions.szAppPath, objCoupons.URL, objCoupons.TimeOut, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                                                           objCoupons.ClientID, objCoupons.APIKey, objCoupons.LocationRef, objCoupons.ServiceProviderRef, objCoupons.TradingOutletRef, Me.LocationDescription, gblOptions.szVersionString)
            objRet = objICouponRequests.GetVouchers(szVoucherCode)
            ' The request object serves this single lookup and is disposed before the result is
            ' returned.
            objICouponRequests.Dispose()
        End If

        GetiCouponVouchers = objRet
    End Function

    ''' <summary>
    ''' Redeems one iCoupon voucher against objTrans and reports the outcome in a
    ''' cRedeemVoucherResult whose title text is set once to iCoupon. A failure sets iRetCode to
    ''' ResultError. szText can be left empty when the clerk cancels or no voucher gets chosen, so
    ''' callers should test iRetCode rather than the text. With bValidateOnly the discount or media
    ''' line is still added, but the voucher is not marked redeemed on the service and no completion
    ''' prompt follows.
    ''' </summary>
    Private Function RedeemWebVoucheriCoupon(ByRef objJournal As CustomControl.CustomJournal, ByRef objFromKeyboard As CustomControl.KeyboardControl, ByRef objTrans As EposDatabase.cTransaction, _
                                ByVal szVoucherCode As String, ByVal bFromMacro As Boolean, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                ByRef objRearForm As CustomControl.frmRearScreen, _
                                ByVal bUnattended As Boolean, _
                                ByVal szLocation As String, _
                                ByVal szCompanyCode As String, ByVal iTerminalNo As Integer, ByVal lAdjustmentNo As Long, ByVal lCustomerNo As Long, _
                                ByVal arrItems() As cWebVoucherRedeem.cLineItems, _
                                ByVal objRearDisplay As EposDatabase.cRearDisplay, ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, ByRef objCCTVDevice As EposDatabase.cCCTVDevice, _
                                ByVal objThisEcr As EposDatabase.cECRRec, ByVal objVRec As EposDatabase.cTransaction.cRefundMediaRec, ByVal szAppPath As String, ByVal bValidateOnly As Boolean) As cRedeemVoucherResult

        ' Settings are read before any check, so the refund path also relies on this cast even
        ' though it never calls the service.
        Dim objCoupons As cInterfaces.ciCouponInterface = DirectCast(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.ciCoupon_Rest_API, gblOptions.szAppPath), cInterfaces.ciCouponInterface)
        ' Every later stage is guarded by iRetCode still equalling ResultOK, so the first error
        ' set stops all further work.
        Dim objRet As New cRedeemVoucherResult()
        objRet.szMsgBoxTitleText = "iCoupon"

        ' A refund is allowed only when refunding by transaction and when a refund media record
        ' (objVRec) was chosen. Either failure sets the error and skips everything below.
        If objTrans.RefundFlags.IsRefund Then
            If objTrans.RefundFlags.m_bRefundnByTransaction = False Then
                objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                objRet.szText = cUsrTxt.Txt("Only Allowed Using Refund By Transaction")
            ElseIf objVRec Is Nothing Then
                objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                objRet.szText = cUsrTxt.Txt("No Refund Media Selected")
            End If
        End If

        If objRet.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
            ' Both refund and sale need a configured URL, though only the sale path contacts the
            ' service.
            If objCoupons.URL.Length > 0 Then
                ' In the refund path there is no voucher lookup. The media number, description,
                ' voucher code and value all come from objVRec and are posted back as a negative
                ' media line.
                If objTrans.RefundFlags.IsRefund Then
                    ' The media is found in the cache by the number stored on the refund record.
                    ' If it is missing, the error text names that number.
                    Dim objMediaRec As EposDatabase.cMediaRec = (New EposDatabase.cMedia).FindCache(objVRec.m_lMediaNo)
                    If objMediaRec IsNot Nothing Then
                        Dim objMedia As EposDatabase.cMediaRec = objMediaRec.Clone()
                        objMedia.Description = objVRec.m_szDescription
                        ' szVoucherCode is replaced by the refunded voucher's code. It is passed
                        ' ByVal, so the caller's variable is unchanged.
                        szVoucherCode = objVRec.m_szVoucherCode
                        ' TotalToPay is rounded to 2 places and negated, and the value posted is
                        ' capped at that amount, then negated again. For example, TotalToPay -7.50
                        ' gives 7.50; a 10.00 voucher is cut to 7.50 and posted as -7.50, while a
                        ' 5.00 voucher posts -5.00.
                        Dim dTotalToPay As Double = Math.Round(objTrans.TotalToPay, 2) * -1.0#
                        Dim dSaveValue As Double = objVRec.m_dValue
                        Dim lMediaSeqNo As Long = objTrans.MediaSeqNo
                        If objVRec.m_dValue > dTotalToPay Then
                            dSaveValue = dTotalToPay
                        End If
                        dSaveValue *= -1.0#
                        Dim objLine As EposDatabase.cTransItem = objTrans.AddMedia(objJournal, Me.CurrencySymbolFormatted, objMedia, dSaveValue, objCurrentClerk, objThisEcr, objRearForm, objRearDisplay, _
                                                                                   objSalesBroadcast, 0, String.Empty, 0.0#, objCCTVDevice, Nothing, String.Empty, lMediaSeqNo, String.Empty, String.Empty, String.Empty, _
                                                                                   0, 0.0#, 0, objKeyEventArgs.SecurityClerkOverride, String.Empty, 1, False, objThisEcr.EcrLocation, 0, EposDatabase.cTransItem.eAddSource.eUnknown, _
                                                                                   String.Empty, String.Empty, 0, String.Empty, 0, 0, EposDatabase.cKeyboardWedge.ReaderTypes.None, String.Empty, Me.BaseCurrency, _
                                                                                   EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eWebVoucher_iCoupon, objVRec.m_szVoucherCode, String.Empty, "", Nothing, String.Empty, _
                                                                                   String.Empty, String.Empty, 0, String.Empty)
                        ' A line that was added is linked back to the original voucher line
                        ' number, tagged as an iCoupon reward, and followed by the completion
                        ' prompt. If AddMedia returns Nothing, the call still returns ResultOK.
                        If objLine IsNot Nothing Then
                            objLine.OriginalLineNum = objVRec.m_lLineNo
                            objLine.AdjustmentRewardType = EposDatabase.cTransItem.enumAdjustmentRewardType.eiCouponVoucher
                            PromptForCompleteTransaction(objJournal, objTrans, objThisEcr, objLine, objCurrentClerk, objKeyEventArgs, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objRearForm)
                        End If
                        Return objRet
                    Else
                        objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objRet.szText = "Media Not Found " & objVRec.m_lMediaNo
                        Return objRet
                    End If
                Else
                    ' In the sale path, one request object serves both the voucher lookup and the
                    ' later redeem update. It is disposed at the end of this branch.
                    Dim objICouponRequests As New cICouponRequests(objThisEcr, gblOptions.szAppPath, objCoupons.URL, objCoupons.TimeOut, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                                                                   objCoupons.ClientID, objCoupons.APIKey, objCoupons.LocationRef, objCoupons.ServiceProviderRef, objCoupons.TradingOutletRef, Me.LocationDescription, gblOptions.szVersionString)

                    ' GetClerkSecurity is called for the current clerk and ECR; its return value
                    ' is not kept.
                    Call (New EposDatabase.cClerkSecurity).GetClerkSecurity(objCurrentClerk, objThisEcr)
                    ' GetVouchers returns every voucher found for the code. On a failed call it
                    ' sets m_bError and gives the reason in m_szError.
                    Dim objVouchers As cICouponRequests.cGetVouchersResult = objICouponRequests.GetVouchers(szVoucherCode)

                    ' A failed call returns the service's error text. A successful call with
                    ' Nothing or an empty coupon array both report No Vouchers Available.
                    If objVouchers.m_bError = False Then
                        If objVouchers.m_arrCoupons IsNot Nothing Then
                            If objVouchers.m_arrCoupons.Length > 0 Then
                                Dim arrAvailableVouchers As New ArrayList
                                Dim arrVouchers As New ArrayList
                                ' arrVouchers keeps every returned voucher. arrAvailableVouchers
                                ' keeps only those neither redeemed nor expired, and only these
                                ' can be redeemed below.
                                For Each objVoucher As cICouponRequests.cCouponRec In objVouchers.m_arrCoupons
                                    arrVouchers.Add(objVoucher)
                                    If objVoucher.m_bredeemed = False AndAlso objVoucher.m_bexpired = False Then
                                        arrAvailableVouchers.Add(objVoucher)
                                    End If
                                Next

                                ' The expiry, used and type checks with their specific messages
                                ' run only when the code matched exactly one voucher. With several
                                ' vouchers, unusable ones are just filtered out and the type is
                                ' checked after selection.
                                If arrVouchers.Count = 1 Then
                                    Dim objVoucherStatus As cICouponRequests.cCouponRec = DirectCast(arrVouchers(0), cICouponRequests.cCouponRec)
                                    ' Expired is tested before redeemed, so a voucher that is both
                                    ' reports Voucher Expired.
                                    If objRet.iRetCode = EngineEnums.eNumRetCode.ResultOK AndAlso objVoucherStatus.m_bexpired = True Then
                                        objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                        objRet.szText = "Voucher Expired"
                                    End If

                                    If objRet.iRetCode = EngineEnums.eNumRetCode.ResultOK AndAlso objVoucherStatus.m_bredeemed = True Then
                                        objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                        objRet.szText = "Voucher Already Used"
                                    End If

                                    If objRet.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                                        ' Only adjustment vouchers pass. On an attended till the
                                        ' clerk must confirm with OK; Cancel sets ResultError with
                                        ' empty text.
                                        If objVoucherStatus.m_eVoucherType = cICouponRequests.eVoucherType.eAdjustment Then
                                            If objRet.iRetCode = EngineEnums.eNumRetCode.ResultOK AndAlso (Not bUnattended) Then
                                                If SafeShowMsgBox("iCoupon", "Redeem " & objVoucherStatus.m_szcouponTypeName & " Voucher", 30, "OK", "Cancel", "", "", frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton2 Then
                                                    objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                    objRet.szText = String.Empty
                                                End If
                                            End If
                                        Else
                                            objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                            objRet.szText = cUsrTxt.Txt("iCoupon Voucher Is Not A Discount Voucher")
                                        End If
                                    End If
                                End If

                                ' This is reached with ResultOK when the single-voucher checks
                                ' passed, or when several vouchers were returned.
                                If objRet.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                                    If arrAvailableVouchers.Count > 0 Then
                                        Dim objToRedeem As cICouponRequests.cCouponRec = Nothing
                                        ' One available voucher is used without asking, and
                                        ' several are offered in a list on attended tills. An
                                        ' unattended till cannot choose, so objToRedeem stays
                                        ' Nothing and the call ends in ResultError with no text.
                                        If arrAvailableVouchers.Count = 1 Then
                                            objToRedeem = DirectCast(arrAvailableVouchers(0), cICouponRequests.cCouponRec)
                                        Else
                                            If Not bUnattended Then
                                                Dim objForm As New frmListSelection
                                                objForm.AddCol(1, "XXXXXX", "Code")
                                                objForm.AddCol(2, "XXXXXXXXXXXXXXXXXXXXXXXX", "Description")
                                                objForm.AddCol(3, "XXXXXX", "Value")
                                                objForm.ShowHeaders = True
                                                For Each objAVoucher As cICouponRequests.cCouponRec In arrAvailableVouchers
                                                    Dim objListItem As New CustomControl.RoundedListview.RoundedListViewItem
                                                    ' Each row carries its cCouponRec in ItemData, and
                                                    ' on OK SelectedItem is cast straight back to
                                                    ' cCouponRec.
                                                    objListItem.ItemData = objAVoucher
                                                    objListItem.SetItem(1, 1, objAVoucher.m_szcouponRef)
                                                    objListItem.SetItem(2, 1, objAVoucher.m_szcouponTypeName)
                                                    objListItem.SetItem(3, 1, objAVoucher.m_dvalue)
                                                    objForm.AddItem(objListItem)
                                                Next
                                                objForm.ShowDialog(m_ObjBaseForm)
                                                If objForm.DialogResult = Windows.Forms.DialogResult.OK Then
                                                    objToRedeem = DirectCast(objForm.SelectedItem, cICouponRequests.cCouponRec)
                                                Else
                                                    ' Closing the list without OK sets ResultError and
                                                    ' leaves the text unchanged.
                                                    objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                End If
                                                objForm.Dispose()
                                                objForm = Nothing
                                            End If
                                        End If

                                        If objToRedeem IsNot Nothing Then
                                            ' A voucher picked from the list meets the type check
                                            ' here for the first time; anything but an adjustment
                                            ' voucher is rejected.
                                            If objToRedeem.m_eVoucherType = cICouponRequests.eVoucherType.eAdjustment Then
                                                Dim iAppliedTo As cICouponRequests.eApplyType
                                                Dim lOffsetNo As Long
                                                Dim lAdjustmentGroup As Long
                                                ' m_szobjectRef is split on colons into apply type,
                                                ' offset number and adjustment group. Missing parts
                                                ' keep their zero default and parts beyond the third
                                                ' are ignored. For example, "1:25:3" gives apply
                                                ' type 1, offset 25 and group 3, while "2" gives
                                                ' apply type 2 with offset and group left at 0.
                                                Dim arrVariables() As String = objToRedeem.m_szobjectRef.Split(":"c)
                                                For iPtr As Integer = 0 To arrVariables.Length - 1
                                                    Select Case iPtr
                                                        Case 0
                                                            iAppliedTo = EposDatabase.cUtilities.StringToInt(arrVariables(iPtr))
                                                        Case 1
                                                            lOffsetNo = EposDatabase.cUtilities.StringToLong(arrVariables(iPtr))
                                                        Case 2
                                                            lAdjustmentGroup = EposDatabase.cUtilities.StringToLong(arrVariables(iPtr))
                                                    End Select
                                                Next
                                                ' A group below 1 falls back to the interface's
                                                ' AdjustmentGroup. For example, with "2" above and a
                                                ' configured group of 4, group 4 is used.
                                                If lAdjustmentGroup < 1 Then lAdjustmentGroup = objCoupons.AdjustmentGroup

                                                ' A missing offset falls back to the interface
                                                ' setting for the voucher's type: AdjustmentNo for
                                                ' adjustment vouchers, MediaNo for media vouchers.
                                                ' If that is also below 1, the call fails with No
                                                ' Offset Configured.
                                                If lOffsetNo < 1 Then
                                                    Select Case objToRedeem.m_eVoucherType
                                                        Case cICouponRequests.eVoucherType.eAdjustment
                                                            lOffsetNo = objCoupons.AdjustmentNo
                                                        Case cICouponRequests.eVoucherType.eMedia
                                                            lOffsetNo = objCoupons.MediaNo
                                                    End Select
                                                End If

                                                If lOffsetNo > 0 Then
                                                    ' BasketTotal is called with the resolved group. A
                                                    ' Nothing item array means nothing qualifies.
                                                    Dim objBasketTotal As EposDatabase.cTransaction.cBasketTotalResult = objTrans.BasketTotal(lAdjustmentGroup, True, True)
                                                    Dim objDiscount As EposDatabase.cTransItem = Nothing

                                                    ' The error names the group when it is in the cache
                                                    ' and calls it invalid when it is not. When the
                                                    ' group is 0 or less, the error refers to the
                                                    ' voucher instead.
                                                    If objBasketTotal.m_arrItems Is Nothing Then
                                                        objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                        If lAdjustmentGroup > 0 Then
                                                            Dim objAdjGroup As EposDatabase.cAdjustMentGroupsRec = (New EposDatabase.cAdjustMentGroups).FindCache(lAdjustmentGroup)
                                                            If objAdjGroup IsNot Nothing Then
                                                                objRet.szText = cUsrTxt.Txt("No Items Sold For Group " & objAdjGroup.Description)
                                                            Else
                                                                objRet.szText = cUsrTxt.Txt("Invalid Adjustment Group " & lAdjustmentGroup)
                                                            End If
                                                        Else
                                                            objRet.szText = cUsrTxt.Txt("No Items Sold For This Voucher")
                                                        End If
                                                    Else
                                                        ' arrSoldItems collects the basket lines behind the
                                                        ' total. It is passed to AddDiscount and, for media
                                                        ' vouchers, used afterwards to spread the media
                                                        ' value across those lines.
                                                        Dim arrSoldItems As New ArrayList
                                                        For Each objBItem As EposDatabase.cTransaction.cBasketTotalResult.cItem In objBasketTotal.m_arrItems
                                                            arrSoldItems.Add(objBItem.m_objItem)
                                                        Next

                                                        ' A voucher with zero or negative face value is
                                                        ' rejected before anything is added. Otherwise
                                                        ' GetICouponUseValue works out the amount to apply
                                                        ' from the apply type, basket total, voucher and
                                                        ' transaction.
                                                        If objToRedeem.m_dvalue > 0 Then
                                                            Dim dValue As Double = Me.GetICouponUseValue(iAppliedTo, objBasketTotal, objToRedeem, objTrans)
                                                            Dim objUpdateResult As cICouponRequests.cUpdateCouponResult = Nothing
                                                            Select Case objToRedeem.m_eVoucherType
                                                                Case cICouponRequests.eVoucherType.eAdjustment
                                                                    ' The adjustment record for the offset must exist in
                                                                    ' the cache; otherwise the error names the offset
                                                                    ' number.
                                                                    Dim objDiscountAdjustment As EposDatabase.cAdjustmentsRec = (New EposDatabase.cAdjustments).FindCache(lOffsetNo)
                                                                    If objDiscountAdjustment IsNot Nothing Then
                                                                        Dim bSubTotal As Boolean = False
                                                                        ' If the sale was already subtotalled, the subtotal
                                                                        ' lines are removed first and PrepareSubTotal runs
                                                                        ' again after the discount, so the discount goes
                                                                        ' into an un-subtotalled basket and the subtotal is
                                                                        ' rebuilt after it.
                                                                        If objTrans.DoneSubTotal = True Then
                                                                            bSubTotal = True
                                                                            objTrans.RemoveSubTotalLines(gblOptions.szAppPath, cLog.eLogType.ePos, objJournal, Me.CurrencySymbolFormatted, Nothing, objCurrentClerk, objThisEcr, objSalesBroadcast, True, objRearForm, objRearDisplay, objCCTVDevice)
                                                                        End If
                                                                        ' AddDiscount receives the use value negated, so
                                                                        ' 2.50 becomes -2.50. The line is labelled with the
                                                                        ' coupon type name and tagged with the iCoupon
                                                                        ' system and coupon ref, the same pair
                                                                        ' GetVoucherItems is queried with if the redeem
                                                                        ' update fails.
                                                                        Dim objDiscResult As EposDatabase.cTransaction.AddDiscountResult = objTrans.AddDiscount(objJournal, objCurrentClerk, lOffsetNo, objToRedeem.m_szcouponTypeName, _
                                                                                             dValue * -1.0#, objThisEcr, objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast, arrSoldItems, objThisEcr.EcrLocation, EposDatabase.cTransItem.eAddSource.eUnknown, Me.CurrencySymbolFormatted, String.Empty, _
                                                                                             EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eWebVoucher_iCoupon, objToRedeem.m_szcouponRef, cTransItem.enumAdjustmentRewardType.eiCouponVoucher, False, szAppPath, "RedeemWebVoucheriCoupon")
                                                                        ' If AddDiscount returns no item, objDiscount stays
                                                                        ' Nothing. That skips the service update and the
                                                                        ' completion prompt, while the result stays
                                                                        ' ResultOK.
                                                                        If objDiscResult.m_objDiscitem IsNot Nothing Then
                                                                            objDiscount = objDiscResult.m_objDiscitem
                                                                            objDiscount.AdjustmentRewardType = EposDatabase.cTransItem.enumAdjustmentRewardType.eiCouponVoucher
                                                                        End If
                                                                        If bSubTotal = True Then
                                                                            PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, objThisEcr, objKeyEventArgs, bUnattended, False, True, False, cLog.eLogType.ePos)
                                                                        End If
                                                                        ' An attended till already showing the payment
                                                                        ' screen gets its payment keyboard re-initialised
                                                                        ' after the discount change.
                                                                        If bUnattended = False Then
                                                                            If CurrentMode = EngineEnums.eMode.ePaymentScreen Then
                                                                                SafeInitPaymentKeyboard(objJournal, True, False, objTrans)
                                                                            End If
                                                                        End If
                                                                    Else
                                                                        objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                                        objRet.szText = cUsrTxt.Txt("Adjustment " & lOffsetNo & " Not Found")
                                                                    End If
                                                                ' A media voucher posts a positive media line of
                                                                ' dValue under a clone of the configured media,
                                                                ' renamed to the coupon type name when one is given.
                                                                ' A zero use value is reported as an error and no
                                                                ' line is added.
                                                                Case cICouponRequests.eVoucherType.eMedia
                                                                    Dim objMedia As EposDatabase.cMediaRec = (New EposDatabase.cMedia).FindCache(lOffsetNo)
                                                                    If objMedia IsNot Nothing Then
                                                                        If dValue = 0 Then
                                                                            objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                                            objRet.szText = cUsrTxt.Txt("No Value To Use On Transaction")
                                                                        Else
                                                                            Dim objICouponMedia As EposDatabase.cMediaRec = objMedia.Clone()
                                                                            If objToRedeem.m_szcouponTypeName IsNot Nothing AndAlso objToRedeem.m_szcouponTypeName.Length > 0 Then
                                                                                objICouponMedia.Description = objToRedeem.m_szcouponTypeName
                                                                            End If
                                                                            Dim lMediaSeqNo As Long = objTrans.MediaSeqNo()
                                                                            objDiscount = objTrans.AddMedia(objJournal, Me.CurrencySymbolFormatted, objICouponMedia, dValue, objCurrentClerk, objThisEcr, objRearForm, _
                                                                                                            objRearDisplay, objSalesBroadcast, 0, String.Empty, 0.0#, objCCTVDevice, Nothing, String.Empty, lMediaSeqNo, String.Empty, String.Empty, _
                                                                                                            String.Empty, 0, 0.0#, 0, objKeyEventArgs.SecurityClerkOverride, String.Empty, 1, False, objThisEcr.EcrLocation, 0, EposDatabase.cTransItem.eAddSource.eUnknown, _
                                                                                                            String.Empty, String.Empty, 0, String.Empty, 0, 0, EposDatabase.cKeyboardWedge.ReaderTypes.None, String.Empty, Me.BaseCurrency, EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eWebVoucher_iCoupon, _
                                                                                                            objToRedeem.m_szcouponRef, String.Empty, String.Empty, Nothing, String.Empty, _
                                                                                                            String.Empty, String.Empty, 0, String.Empty)
                                                                            If objDiscount IsNot Nothing Then
                                                                                objDiscount.AdjustmentRewardType = EposDatabase.cTransItem.enumAdjustmentRewardType.eiCouponVoucher
                                                                            End If
                                                                        End If

                                                                    Else
                                                                        objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                                        objRet.szText = cUsrTxt.Txt("Media " & lOffsetNo & " Not Found")
                                                                    End If
                                                                Case Else
                                                                    objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                                    objRet.szText = cUsrTxt.Txt("Unknown Voucher Type " & objToRedeem.m_eVoucherType)
                                                            End Select
                                                            ' The service is told to redeem only after a line
                                                            ' exists, when not validating, and while the line is
                                                            ' not yet burned. This keeps this path from
                                                            ' redeeming the same line twice.
                                                            If objRet.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                                                                If objDiscount IsNot Nothing AndAlso bValidateOnly = False AndAlso objDiscount.VoucherBurned = False Then
                                                                    objUpdateResult = objICouponRequests.UpdateCoupon(objToRedeem.m_szcouponRef, cICouponRequests.enumAction.eRedeem)
                                                                    ' If the redeem update fails, the service error text
                                                                    ' is returned. Every transaction line tagged with
                                                                    ' this iCoupon ref is then removed through
                                                                    ' ErrorCorrect, undoing the discount or media just
                                                                    ' added.
                                                                    If objUpdateResult.m_bError Then
                                                                        objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                                        objRet.szText = objUpdateResult.m_szError
                                                                        Dim arrVoucherItems As ArrayList = objTrans.GetVoucherItems(EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eWebVoucher_iCoupon, objToRedeem.m_szcouponRef)
                                                                        If arrVoucherItems.Count > 0 Then
                                                                            For Each objPItem As EposDatabase.cTransItem In arrVoucherItems
                                                                                objTrans.ErrorCorrect(gblOptions.szAppPath, cLog.eLogType.ePos, objJournal, Me.CurrencySymbolFormatted, objPItem, objCurrentClerk, objThisEcr, objSalesBroadcast, cTransItem.eCorrectionType.eRemove, objRearForm, objRearDisplay, objCCTVDevice, False, 0, False, False, objKeyEventArgs.SecurityClerkOverride, True, False)
                                                                            Next
                                                                        End If
                                                                    Else
                                                                        ' On success the line is marked burned. For a media
                                                                        ' voucher its total is portioned across the sold
                                                                        ' items, and each item records its share against
                                                                        ' this media line.
                                                                        objDiscount.VoucherBurned = True
                                                                        If arrSoldItems IsNot Nothing Then
                                                                            If objToRedeem.m_eVoucherType = cICouponRequests.eVoucherType.eMedia Then
                                                                                Dim arrAddMediaOn As ArrayList = objTrans.PortionDiscount(objDiscount.TotalValue, arrSoldItems)
                                                                                For Each objAddMedia As EposDatabase.cTransItem.cAddAdjustmentTotal In arrAddMediaOn
                                                                                    objAddMedia.m_objTransItem.AddMedia(objDiscount, objAddMedia.m_dValue)
                                                                                Next
                                                                            End If
                                                                            ' Completion is offered in both cases, but only an
                                                                            ' internal media line is passed as the settling
                                                                            ' item, so PromptForCompleteTransaction can look up
                                                                            ' its media record.
                                                                            If objDiscount.LineType = EposDatabase.cTransItem.eLineTypes.eMediaInternal Then
                                                                                PromptForCompleteTransaction(objJournal, objTrans, objThisEcr, objDiscount, objCurrentClerk, objKeyEventArgs, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objRearForm)
                                                                            Else
                                                                                PromptForCompleteTransaction(objJournal, objTrans, objThisEcr, Nothing, objCurrentClerk, objKeyEventArgs, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objRearForm)
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        Else
                                                            ' This branch is reached when the voucher's own
                                                            ' value is zero or negative; no line has been added.
                                                            objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                            objRet.szText = cUsrTxt.Txt("No Value For This Voucher")
                                                        End If
                                                    End If
                                                Else
                                                    objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                    objRet.szText = cUsrTxt.Txt("No Offset Configured In Interfaces - iCoupon")
                                                End If
                                            Else
                                                objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                objRet.szText = cUsrTxt.Txt("iCoupon Voucher Is Not A Discount Voucher")
                                            End If
                                        Else
                                            objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                        End If
                                    Else
                                        objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                        objRet.szText = cUsrTxt.Txt("No Vouchers Available To Redeem")
                                    End If
                                End If
                            Else
                                objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                                objRet.szText = cUsrTxt.Txt("No Vouchers Available")
                            End If
                        Else
                            objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                            objRet.szText = cUsrTxt.Txt("No Vouchers Available")
                        End If
                    Else
                        objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objRet.szText = objVouchers.m_szError
                    End If
                    ' The request object is disposed for every sale-path outcome. The refund path
                    ' returns earlier and never creates one.
                    objICouponRequests.Dispose()
                    objICouponRequests = Nothing
                End If
            Else
                ' Without a URL in the iCoupon interface settings, neither refunds nor sales go
                ' ahead.
                objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                objRet.szText = cUsrTxt.Txt("No URL Configured In Interfaces/iCoupon")
            End If
        End If
        ' ResultOK here means a line was added, and redeemed unless validating, or that
        ' AddDiscount or AddMedia returned no line. Every error sets ResultError.
        Return objRet
    End Function
End Class
