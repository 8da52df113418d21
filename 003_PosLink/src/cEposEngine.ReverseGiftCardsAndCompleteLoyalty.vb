' Reverses stored-value and loyalty activity when a line is corrected, and runs the end-of-sale
' calls that report a finished transaction to outside systems. These are all private members of
' the partial cEposEngine class. Reversal helpers (ReverseToggleGiftCard, ReverseGivex,
' ProcessLogicGroupLoyalty) report failure by setting iRetCode to ResultError and filling szText
' on a KEYRETURN_STRUCT that the caller passes in or receives back. The Complete* methods run
' after tender and have no return value: they only show errors in a popup when attended, and never
' block the sale. When bUnattended is set, each prompt is skipped and the positive answer
' (eButton1) is taken, so unattended corrections always go ahead.
Option Strict Off
Option Explicit On

Imports PosLink
Imports System.Threading
Imports SoapApis.PosLinkWebService
Imports EposDatabase.cInterfaces.cCrossRitesInterface
Imports EposDatabase.cInterfaces.cJsonWebInterface
Imports SoapApis
Imports CustomControl.TouchControls
Imports PosLink.cConnect
Imports EposDatabase.cInterfaces.cConnectInterface
Imports System.Security.Cryptography
Imports PosLink.cVCTxConnect
Imports PosLink.cOmniChannel
Imports PosLink.cOlymerActivity
Imports PosLink.cSmartSaver
Imports WebSocketSharp
Imports NWML
Imports Newtonsoft.Json.Linq
Imports CustomControl
Imports PosLink.TouchControls

Namespace Global.PosLink
Partial Public Class cEposEngine
    Inherits cEngineBase



    ''' <summary>
    ''' Cancels a Toggle gift card charge tied to a line being corrected; a line with an empty
    ''' TransactionRef never used the card, so nothing is done and objRetValue is left untouched. On
    ''' success objRetValue is also left untouched, so the caller's prior value stands.
    ''' </summary>
    Private Sub ReverseToggleGiftCard(ByRef objTransItem As EposDatabase.cTransItem, ByVal eCorrectMethod As EposDatabase.cTransItem.eCorrectionType, ByRef objRetValue As KEYRETURN_STRUCT, ByVal bUnattended As Boolean, ByVal objThisEcr As EposDatabase.cECRRec)
        Dim eResponse As frmPopupBase.eButtonSelected

        'Cancel Toggle Gift Card if used
        If objTransItem.TransactionRef.Length > 0 Then
            ' The operator is only asked on an attended eCorrectWithModify; other correction
            ' types, and all unattended ones, go straight to the reversal.
            If Not bUnattended Then
                If eCorrectMethod = EposDatabase.cTransItem.eCorrectionType.eCorrectWithModify Then
                    eResponse = SafeShowMsgBox("Cancel Toggle Transaction", "Cancel This Item With Toggle ?", 10, EposDatabase.cUsrTxt.Txt("OK"), EposDatabase.cUsrTxt.Txt("Cancel"))
                    ' Only an explicit Cancel (eButton2) stops the correction here; any other
                    ' reply, such as one from the 10-second timeout, falls through, and the
                    ' reversal below runs only if the reply is eButton1.
                    If eResponse = frmPopupBase.eButtonSelected.eButton2 Then
                        objRetValue.iRetCode = EngineEnums.eNumRetCode.ResultError
                        Exit Sub
                    End If
                Else
                    eResponse = frmPopupBase.eButtonSelected.eButton1
                End If
            Else
                'always cancel gift card in unattended transaction
                eResponse = frmPopupBase.eButtonSelected.eButton1
            End If

            If eResponse = frmPopupBase.eButtonSelected.eButton1 Then
                ' A fresh cInterfaces lookup is made on every call, so configuration changes are
                ' picked up without a restart.
                Dim objInterFace As EposDatabase.cInterfaces.cToggleInterface
                objInterFace = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eToggleInterface)

                ' With no Toggle interface configured the line cannot be reversed remotely, so the
                ' correction is refused rather than leaving the card charged.
                If Not objInterFace Is Nothing Then
                    Dim objToggleRequest As New cToggleRequests(objThisEcr, gblOptions.szAppPath, objInterFace.URL, objInterFace.UserName, objInterFace.Password, _
                                objInterFace.MerchantRef, objInterFace.TimeOut, EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                                EposDatabase.cGlobalOptions.GetOption.CompanyCode, objInterFace.UnitID, gblOptions.szVersionString)
                    ' The reversal is matched by card number, the reference saved when the charge
                    ' was made, and the line's TotalValue, so all three must still hold their
                    ' original values when this runs.
                    Dim objCancelRecharge As cToggleRequests.cGiftCardCreditDebitResult = objToggleRequest.ReverseTransaction(objTransItem.CardNoUsed, objTransItem.TransactionRef, objTransItem.TotalValue)
                    ' The request object is disposed before its result is read; the result is a
                    ' separate object, so its fields are still valid.
                    objToggleRequest.Dispose()
                    ' Any non-zero error code fails the correction; the title shows only the
                    ' masked card number through MaskCard.
                    If objCancelRecharge.m_iErrorCode <> 0 Then
                        objRetValue.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objRetValue.szText = objCancelRecharge.m_szError
                        objRetValue.szMsgBoxTitleText = EposDatabase.cUsrTxt.Txt("Toggle Error Card #1", EposDatabase.cUtilities.MaskCard(objTransItem.CardNoUsed))
                        Exit Sub
                    End If
                Else
                    objRetValue.iRetCode = EngineEnums.eNumRetCode.ResultError
                    objRetValue.szText = EposDatabase.cUsrTxt.Txt("No Interface Configured")
                    Exit Sub
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Cancels a Givex gift card or loyalty transaction recorded on a line being corrected.
    ''' GivexReplyData holds the encoded reply from the original request; when it is empty the line
    ''' never used Givex and objRetValue is left as is.
    ''' </summary>
    Private Sub ReverseGivex(ByRef objTransItem As EposDatabase.cTransItem, ByVal eCorrectMethod As EposDatabase.cTransItem.eCorrectionType, ByRef objRetValue As KEYRETURN_STRUCT, ByVal bUnattended As Boolean)
        Dim eResponse As frmPopupBase.eButtonSelected

        'Cancel Givex Card if used
        If objTransItem.GivexReplyData.Length > 0 Then

            ' Unlike the Toggle path, here an attended eCorrectWithModify is the only case that
            ' asks; other correction methods and all unattended corrections proceed without a
            ' prompt.
            If eCorrectMethod = EposDatabase.cTransItem.eCorrectionType.eCorrectWithModify Then
                If Not bUnattended Then
                    eResponse = SafeShowMsgBox("Cancel Givex Transaction", "Cancel This Item With Givex ?", 10, EposDatabase.cUsrTxt.Txt("OK"), EposDatabase.cUsrTxt.Txt("Cancel"))
                Else
                    eResponse = frmPopupBase.eButtonSelected.eButton1
                End If
            Else
                eResponse = frmPopupBase.eButtonSelected.eButton1
            End If

            If eResponse = frmPopupBase.eButtonSelected.eButton1 Then
                ' objRetValue is overwritten with InitGiveEx's result, so if the Givex service
                ' cannot be started its error code and text become the caller's result and the
                ' method exits.
                objRetValue = InitGiveEx()
                If objRetValue.iRetCode = EngineEnums.eNumRetCode.Success Then
                    ' Decoding the stored reply gives back the original Givex transaction
                    ' reference and tells whether it was a loyalty or a gift card transaction,
                    ' which picks the cancel request type below.
                    Dim objGivexData As cGivexComms.cGivexBase = m_objGivexServ.DecodeClass(objTransItem.GivexReplyData)
                    Dim objAdjustGivexResult As cGivexComms.cMakeRequestResult

                    ' A loyalty cancel also sends back the points used, as a string; a gift card
                    ' cancel sends only card, amount and auth code.
                    If objGivexData.IsLoyalty Then
                        Dim objGivexLoyaltyCancelResult As New cGivexComms.cLoyaltyCancelRequest
                        objGivexLoyaltyCancelResult.CardNo = objTransItem.CardNoUsed
                        objGivexLoyaltyCancelResult.Amount = objTransItem.TotalValue
                        objGivexLoyaltyCancelResult.Points = CStr(objTransItem.CardPointsUsed)
                        objGivexLoyaltyCancelResult.GivexAuthCode = objGivexData.GivexTransactionReference
                        objAdjustGivexResult = m_objGivexServ.MakeRequest(objGivexLoyaltyCancelResult)
                    Else
                        Dim objGivexCancelResult As New cGivexComms.cGiftCardCancelRequest
                        objGivexCancelResult.CardNo = objTransItem.CardNoUsed
                        objGivexCancelResult.Amount = objTransItem.TotalValue
                        objGivexCancelResult.GivexAuthCode = objGivexData.GivexTransactionReference
                        objAdjustGivexResult = m_objGivexServ.MakeRequest(objGivexCancelResult)
                    End If

                    ' A Givex error fails the correction, so the item stays on the transaction
                    ' while the card charge still stands.
                    If objAdjustGivexResult.m_bError Then
                        objRetValue.iRetCode = EngineEnums.eNumRetCode.ResultError
                        objRetValue.szText = objAdjustGivexResult.m_szError
                        objRetValue.szMsgBoxTitleText = EposDatabase.cUsrTxt.Txt("Givex Error Card #1", EposDatabase.cUtilities.MaskCard(objTransItem.CardNoUsed))
                        Exit Sub
                    End If
                Else
                    Exit Sub
                End If
            Else
                objRetValue.iRetCode = EngineEnums.eNumRetCode.ResultError
                objRetValue.szText = EposDatabase.cUsrTxt.Txt("This Item Cannot Be Corrected")
                objRetValue.bResetFunctionBarPage = False
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the reason code picker for the given reason type and writes the chosen code into
    ''' lReasonCode. It returns OK or Cancel. If InitList finds no reasons, the dialog is never
    ''' shown, lReasonCode is left as the caller passed it, and OK is returned.
    ''' </summary>
    Private Function ShowReasons(ByRef lReasonCode As Long, ByVal eReasonType As EposDatabase.cReasonCodes.eReasonCodes, ByVal objTransItem As EposDatabase.cTransItem) As System.Windows.Forms.DialogResult
        Dim iListSize As Integer
        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem
        Dim frmReasons As New frmSelectReasonCode
        Dim eReply As DialogResult = Windows.Forms.DialogResult.OK
        iListSize = frmReasons.InitList(eReasonType, objTransItem)
        If iListSize > 0 Then
            frmReasons.ShowDialog(m_ObjBaseForm)
            ' Cancelling the dialog returns Cancel; OK with nothing selected leaves lReasonCode
            ' unchanged and relies on the zero check below.
            If frmReasons.DialogResult = System.Windows.Forms.DialogResult.OK Then
                objItem = frmReasons.SelectedItem
                If Not objItem Is Nothing Then
                    ' ItemData holds the reason's numeric code; CLng converts it to the Long the
                    ' caller receives.
                    lReasonCode = CLng(objItem.ItemData)
                End If
            Else
                eReply = Windows.Forms.DialogResult.Cancel
            End If
            ' A code of 0 is treated as no reason, so an OK reply still becomes Cancel. For
            ' example, OK with no row selected and lReasonCode passed in as 0 returns Cancel.
            If lReasonCode = 0 Then 'Just in case 0 is somehow added.
                eReply = Windows.Forms.DialogResult.Cancel
            End If
        End If
        ' The form is disposed here on every path, whether or not it was shown.
        frmReasons.Dispose()
        frmReasons = Nothing
        Return eReply
    End Function

    ''' <summary>
    ''' Warns the operator that listed adjustments, such as promotions, will be removed if an item
    ''' is corrected, and returns the button picked. Only eCorrectWithModify prompts; every other
    ''' correction method returns eButton1 at once, and so does an unattended call.
    ''' </summary>
    Private Function ShowRemoveAdjustmentsMsg(ByVal eCorrectMethod As EposDatabase.cTransItem.eCorrectionType, ByVal arrAdjust() As String, ByVal szTitle As String, ByVal szMsg As String, ByVal bUnattended As Boolean) As frmPopupBase.eButtonSelected
        Dim eResponse As frmPopupBase.eButtonSelected
        'warn user all promotion will be cancelled if correct an item after loyalty excute
        eResponse = frmPopupBase.eButtonSelected.eButton2
        'TS-1843
        If eCorrectMethod = EposDatabase.cTransItem.eCorrectionType.eCorrectWithModify Then
            Dim i As Integer
            ' Duplicates are dropped while the first-seen order is kept. For example, arrAdjust
            ' {"A","B","A"} gives the list {"A","B"}.
            Dim arrDupRemovelList As New ArrayList

            For i = 0 To arrAdjust.Length - 1
                If Not arrDupRemovelList.Contains(arrAdjust(i)) Then
                    arrDupRemovelList.Add(arrAdjust(i))
                End If
            Next

            Dim szLoy As String = String.Empty
            ' The translated message is followed by a line break, then the unique entries joined
            ' with nothing between them. With the list above the text is szMsg + CrLf + "AB".
            szLoy = EposDatabase.cUsrTxt.Txt(szMsg) + vbCrLf
            For i = 0 To arrDupRemovelList.Count - 1
                szLoy = szLoy & CStr(arrDupRemovelList(i))
            Next

            If Not bUnattended Then
                ' The popup stays open for up to 30 seconds, with eButton2 (Cancel) passed as the
                ' last argument.
                eResponse = SafeShowMsgBox(EposDatabase.cUsrTxt.Txt(szTitle), szLoy, 30, EposDatabase.cUsrTxt.Txt("OK"), EposDatabase.cUsrTxt.Txt("Cancel"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
            Else
                eResponse = frmPopupBase.eButtonSelected.eButton1
            End If
        Else
            eResponse = frmPopupBase.eButtonSelected.eButton1
        End If
        Return eResponse
    End Function
    ''' <summary>
    ''' Handles loyalty lines of type eLogicGroupLoyalty_B. When such a line already exists, the
    ''' earlier loyalty sale is reversed and OnSale is run again, so the discounts match the basket
    ''' as it is now. When no such line is found, the logic group items are removed for each
    ''' uncorrected loyalty line that has a LoyaltyTransID. An error is only reported through the
    ''' returned structure, which is otherwise a fresh default.
    ''' </summary>
    Private Function ProcessLogicGroupLoyalty(ByRef objJournal As CustomJournal, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objTrans As EposDatabase.cTransaction, _
                                              ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearform As frmRearScreen, ByRef objRearDisplay As EposDatabase.cRearDisplay, _
                                              ByRef objCCTVDevice As EposDatabase.cCCTVDevice, ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, _
                                              ByVal objThisEcr As EposDatabase.cECRRec, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
        ProcessLogicGroupLoyalty = New KEYRETURN_STRUCT
        Dim objTranItem As EposDatabase.cTransItem = objTrans.GetLineItem(EposDatabase.cTransItem.eLineTypes.eLogicGroupLoyalty_B)
        Dim objCancelResult As cLogicGroupLoyalty.cCancelSaleResult = Nothing

        If Not objTranItem Is Nothing Then 'Correction
            ' InitLogicGroupClass prepares m_objLogicGroupLoyalty. If it is still Nothing, or
            ' reports no internet connection, nothing is reversed or recalculated and the default
            ' result is returned.
            InitLogicGroupClass()
            If Not m_objLogicGroupLoyalty Is Nothing AndAlso m_objLogicGroupLoyalty.InternetOnline Then
                'cancel request
                If objTranItem.StringData1.Length > 0 Then
                    Dim objOnSaleResult As New cLogicGroupLoyalty.cOnSaleResult
                    objOnSaleResult.DecodeString(objTranItem.StringData1)
                    objCancelResult = m_objLogicGroupLoyalty.ReverseTransaction(gblOptions.szAppPath, objJournal, objOnSaleResult, objTrans, objTranItem, objCurrentClerk, objThisEcr, objSalesBroadcast, objCCTVDevice, objRearform, objRearDisplay, objKeyEventArgs.SecurityClerkOverride)
                Else
                    ' With no stored result there is nothing to reverse, so a fresh cancel result
                    ' stands in for one so the OnSale step below can still run.
                    objCancelResult = New cLogicGroupLoyalty.cCancelSaleResult
                End If

                ' OnSale only runs again after a successful reversal; if the reversal fails,
                ' nothing is recalculated and the result keeps its default return code.
                If Not objCancelResult.m_bError Then
                    Dim objOnSaleResult As cLogicGroupLoyalty.cOnSaleResult = m_objLogicGroupLoyalty.OnSale(objTranItem, objTrans, objCurrentClerk)
                    If Not objOnSaleResult.m_bError Then
                        ' The new encoded result replaces the old one, so the next correction
                        ' reverses this sale and not the earlier one.
                        objTranItem.StringData1 = objOnSaleResult.StringData
                        ' PortionDiscount spreads the basket-level and item-level promotions
                        ' returned by OnSale over the transaction's lines.
                        m_objLogicGroupLoyalty.PortionDiscount(objJournal, objTranItem, objTrans, objOnSaleResult.m_arrBasketPromos, objOnSaleResult.m_arrItemPromos, objRearform, objCurrentClerk, CurrencySymbolFormatted, objRearDisplay, objSalesBroadcast, objCCTVDevice, gblOptions.szAppPath)
                    Else
                        ' An error marked as an exception is not turned into a result error, so
                        ' the caller goes on; an ordinary OnSale error fails the call. In both
                        ' cases an attended till shows the error text.
                        If Not objOnSaleResult.m_bException Then
                            ProcessLogicGroupLoyalty.iRetCode = EngineEnums.eNumRetCode.ResultError
                            ProcessLogicGroupLoyalty.szText = objOnSaleResult.ErrorString
                        End If
                        If Not bUnattended Then
                            SafeShowMsgBox("Loyalty Error", objOnSaleResult.ErrorString, 30, EposDatabase.cUsrTxt.Txt("OK"))
                        End If
                    End If
                End If
            End If
        Else
            ' Only uncorrected loyalty lines are listed here, and only those with a positive
            ' LoyaltyTransID have items removed.
            Dim arrLogicGrouployaltyItems As ArrayList = objTrans.GetLineItemsNotCorrected(EposDatabase.cTransItem.eLineTypes.eLogicGroupLoyalty_B)
            If arrLogicGrouployaltyItems.Count > 0 Then
                For Each objTranItem In arrLogicGrouployaltyItems
                    If objTranItem.LoyaltyTransID > 0 Then
                        objTrans.RemoveLogicGroupItems(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eIntegrations, objJournal, objTranItem.LoyaltyTransID, objCurrentClerk, objThisEcr, objSalesBroadcast, objCCTVDevice, objRearform, objRearDisplay, objKeyEventArgs.SecurityClerkOverride)
                    End If
                Next
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds the transaction XML once and sends the same list to up to two senders. A sender is
    ''' skipped when it is Nothing or its URL is empty.
    ''' </summary>
    Private Sub CompleteXMLTransaction(ByVal objThisECR As EposDatabase.cECRRec, ByRef ObjBaseForm As frmBase, ByRef objTrans As EposDatabase.cTransaction, ByVal bUnattended As Boolean, ByVal lCurrentTransNo As Long, ByVal iCurrentPos As Integer, ByVal dtBusDate As Date)
        ' Transactions marked EngineerTrack are never exported.
        If Not objTrans Is Nothing AndAlso Not objTrans.EngineerTrack Then
            Dim arrTransXML As ArrayList
            arrTransXML = objTrans.CreateTransactionXML(gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, objThisECR, lCurrentTransNo, iCurrentPos, vbCrLf)
            ' If CreateTransactionXML yields nothing, neither sender is called.
            If arrTransXML.Count > 0 Then
                If Not m_objXMLSender_1 Is Nothing AndAlso m_objXMLSender_1.URL.Length > 0 Then
                    EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eForConnectBackendDebug, "In ProcessMediaFinal CreateTransactionXML1")
                    Dim objSendResult As cSendXMLFile.SendResult
                    objSendResult = m_objXMLSender_1.Send(arrTransXML, lCurrentTransNo, iCurrentPos, dtBusDate)
                    ' A send error only shows a popup when attended and is otherwise ignored, so a
                    ' failure on the first sender does not stop the second one.
                    If objSendResult.m_bError Then
                        If Not bUnattended Then
                            SafeShowMsgBox("Transaction XML1 Error", objSendResult.m_szError, 30, "OK")
                        End If
                    End If
                End If
                If Not m_objXMLSender_2 Is Nothing AndAlso m_objXMLSender_2.URL.Length > 0 Then
                    EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eForConnectBackendDebug, "In ProcessMediaFinal CreateTransactionXML2")
                    Dim objSendResult As cSendXMLFile.SendResult = m_objXMLSender_2.Send(arrTransXML, lCurrentTransNo, iCurrentPos, dtBusDate)
                    If objSendResult.m_bError Then
                        If Not bUnattended Then
                            SafeShowMsgBox("Transaction XML2 Error", objSendResult.m_szError, 30, "OK")
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reports employee reward redemptions to the loyalty web service for one tender position. It
    ''' only runs when the transaction has an employee reward header line.
    ''' </summary>
    Private Sub CompleteEmployeePointsTransaction(ByVal objThisECR As EposDatabase.cECRRec, ByRef objTrans As EposDatabase.cTransaction, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal bUnattended As Boolean, ByVal iTransPOS As Integer)
        If Not objTrans.GetLineItem(EposDatabase.cTransItem.eLineTypes.eEmployeeRewardHeader_B) Is Nothing Then
            'add loyalty redeem request
            Dim arrLoyaltyRedeem As ArrayList = objTrans.GetLineItemsNotCorrectedWithTransPOS(EposDatabase.cTransItem.eLineTypes.eLoyaltyVoucher_B, iTransPOS)

            If arrLoyaltyRedeem IsNot Nothing AndAlso arrLoyaltyRedeem.Count > 0 Then
                ' One request object is shared by every line in the loop and disposed once after
                ' it.
                Dim objPosLinkLoyaltyRequests As New cPosLinkLoyaltyRequests(objThisECR, gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, EposDatabase.cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)
                For Each objTransItem As EposDatabase.cTransItem In arrLoyaltyRedeem
                    ' Voucher lines without an EmployeeRewardID are not employee rewards and are
                    ' skipped.
                    If objTransItem.EmployeeRewardID.Length > 0 Then
                        ' Each call sends the card, clerk, scheme number, the current time and the
                        ' line's money value and quantity as an eEmployeeRewards transaction.
                        Dim objRedeemResult As SoapApis.Loyalty.AddEmployeeTransactionResult = objPosLinkLoyaltyRequests.AddEmployeeTransaction(String.Empty, objTransItem.CardNoUsed, objCurrentClerk.ClerkID, CInt(objTransItem.SchemeNoUsed), Date.Now, SoapApis.PosLinkLoyaltyWebService.eNumTransType.eEmployeeRewards, SoapApis.PosLinkLoyaltyWebService.eNumValueType.eMoney, objTransItem.TotalValue, objTransItem.Quantity, objTransItem.EmployeeRewardID)
                        ' A failed or missing result leaves TransactionRef as it was, and nothing
                        ' is reported to the operator.
                        If Not objRedeemResult Is Nothing AndAlso Not objRedeemResult.m_bError Then
                            objTransItem.TransactionRef = objRedeemResult.m_szGUID    'Tracked for possible future corrections
                        End If
                    End If
                Next
                objPosLinkLoyaltyRequests.Dispose()
                objPosLinkLoyaltyRequests = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Completes EagleEye work for one tender position in three independent steps. First it ends a
    ''' loyalty transaction for each event line, using POSConnect credentials. Then it redeems
    ''' flagged vouchers, and last it redeems order voucher gifts, both using URL and UserName. Each
    ''' step checks its own settings, so any of them can run on its own.
    ''' </summary>
    Private Sub CompleteEagleEyeTransaction(ByVal objThisECR As EposDatabase.cECRRec, ByRef objTrans As EposDatabase.cTransaction, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal bUnattended As Boolean, ByVal iTransPOS As Integer)
        Dim objInterFace As EposDatabase.cInterfaces.cEagleEyeInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eEagleEyeInterface, gblOptions.szAppPath)

        ' All three POSConnect settings must be non-empty for the event step to run.
        If objInterFace.POSConnect_URL.Length > 0 AndAlso objInterFace.POSConnect_ClientID.Length > 0 AndAlso objInterFace.POSConnect_Secret.Length > 0 Then
            Dim arrEvents As ArrayList = objTrans.GetLineItemsNotCorrected(EposDatabase.cTransItem.eLineTypes.eEventDetails_B)
            If arrEvents.Count > 0 Then
                ' The totals for this tender position are worked out once and sent with every
                ' event's end-transaction call.
                Dim objTotalsResult As EposDatabase.cGetTotalsResult = objTrans.GetTotalsByTransPOS(iTransPOS)
                For Each objTranEvent As EposDatabase.cTransItem In arrEvents
                    Dim arrEVouchers As New List(Of cEagleEyeRequests.accountsRec)
                    ' The voucher list is fetched again for each event, and only vouchers whose
                    ' UserID matches the event's are sent with it. Each event thus carries only
                    ' its own customer's vouchers.
                    Dim arrTransItems As ArrayList = objTrans.GetLineItemsNotCorrectedWithTransPOS(EposDatabase.cTransItem.eLineTypes.eLoyaltyVoucher_B, iTransPOS)
                    For Each objEvoucher As EposDatabase.cTransItem In arrTransItems
                        If objEvoucher.VoucherSystem = EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.EagleEye AndAlso objEvoucher.UserID = objTranEvent.UserID Then
                            Dim objAccount As New cEagleEyeRequests.accountsRec
                            objAccount.m_szAccountId = objEvoucher.VoucherCodeUsed
                            objAccount.m_szWalletId = objEvoucher.WalletId
                            ' AutoAddedLine is passed as m_bAutoApply, so the account is sent as
                            ' auto-applied when the line was added automatically.
                            objAccount.m_bAutoApply = objEvoucher.AutoAddedLine
                            arrEVouchers.Add(objAccount)
                        End If
                    Next
                    ' A new request object is created and disposed for each event.
                    Dim objEndTranReq As New cEagleEyeRequests(objThisECR, gblOptions.szAppPath, objInterFace.URL, objInterFace.TimeOut, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.CompanyCode, objInterFace.UserName, objInterFace.Password, objInterFace.MerchantID, gblOptions.szVersionString, objInterFace.POSConnect_URL, objInterFace.POSConnect_ClientID, objInterFace.POSConnect_Secret)
                    Dim objTranResult As cEagleEyeRequests.cEndLoyaltyTransactionResult = objEndTranReq.EndLoyaltyTransaction(objTranEvent.WalletId, objTranEvent.Reference, arrEVouchers, objTotalsResult)
                    If objTranResult.m_bError Then
                        If Not bUnattended Then
                            SafeShowMsgBox("EagleEye Error", objTranResult.m_szError, 20, EposDatabase.cUsrTxt.Txt("OK"), "", "", "", frmPopupBase.eButtonSelected.eButton1)
                        End If
                    Else
                        ' The API status and the new stamp balance are only written back on
                        ' success; on error the event line keeps its earlier values.
                        objTranEvent.ApiStatus = objTranResult.m_eApiStatus
                        objTranEvent.CardPointsGained = objTranResult.m_iStampNewBalance
                    End If
                    objEndTranReq.Dispose()
                Next
            End If
        End If

        ' Redeems voucher lines flagged NeedRedemption whose VoucherSystem is
        ' eVoucherSystemEagleEye. The results of CheckVoucher are not read.
        If objInterFace.URL.Length > 0 AndAlso objInterFace.UserName.Length > 0 Then
            Dim arrItems As ArrayList = objTrans.GetLineItemsNotCorrectedWithTransPOS(EposDatabase.cTransItem.eLineTypes.eLoyaltyVoucher_B, iTransPOS)
            If Not arrItems Is Nothing AndAlso arrItems.Count > 0 Then
                Dim objJsonRequests10k As cEagleEyeRequests = New cEagleEyeRequests(objThisECR, gblOptions.szAppPath, objInterFace.URL, objInterFace.TimeOut, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.CompanyCode, objInterFace.UserName, objInterFace.Password, objInterFace.MerchantID, gblOptions.szVersionString, objInterFace.POSConnect_URL, objInterFace.POSConnect_ClientID, objInterFace.POSConnect_Secret)
                For Each objTransItem As EposDatabase.cTransItem In arrItems
                    If objTransItem.NeedRedemption AndAlso objTransItem.VoucherSystem = EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucherSystemEagleEye Then
                        ' The transaction's refund flag and base currency go with each redeem, as
                        ' does the TransactionRef saved on the line.
                        objJsonRequests10k.CheckVoucher(objTransItem.VoucherCodeUsed, objCurrentClerk, objTransItem.ReaderType, cEagleEyeRequests.eNumMessageType.eRedeem, objTransItem.TransactionRef, objTrans.RefundFlags.IsRefund, BaseCurrency)
                    End If
                Next
                objJsonRequests10k.Dispose()
                objJsonRequests10k = Nothing
            End If
        End If
        ' Discount item lines are scanned for order voucher items and each one found is redeemed
        ' through CheckGift. Its results are not read either.
        If objInterFace.URL.Length > 0 AndAlso objInterFace.UserName.Length > 0 Then
            Dim arrItems As ArrayList = objTrans.GetLineItemsNotCorrectedWithTransPOS(EposDatabase.cTransItem.eLineTypes.eDiscountItem_B, iTransPOS)
            If Not arrItems Is Nothing AndAlso arrItems.Count > 0 Then
                Dim objJsonRequests10k As cEagleEyeRequests = New cEagleEyeRequests(objThisECR, gblOptions.szAppPath, objInterFace.URL, objInterFace.TimeOut, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.CompanyCode, objInterFace.UserName, objInterFace.Password, objInterFace.MerchantID, gblOptions.szVersionString, objInterFace.POSConnect_URL, objInterFace.POSConnect_ClientID, objInterFace.POSConnect_Secret)
                For Each objTransItem As EposDatabase.cTransItem In arrItems
                    ' SalesGroup is read as a media type here; if the conversion throws, the line
                    ' is treated as cash and is therefore skipped.
                    Dim eMedia As EposDatabase.cMediaRec.eNumMediaTypes = 0
                    Try
                        eMedia = CType(objTransItem.SalesGroup, EposDatabase.cMediaRec.eNumMediaTypes)
                    Catch ex As Exception
                        eMedia = EposDatabase.cMediaRec.eNumMediaTypes.eCash
                    End Try
                    If eMedia = EposDatabase.cMediaRec.eNumMediaTypes.eEposOrderVoucherItem Then
                        ' The amount is sent as a Decimal, along with the stored card hash and the
                        ' saved TransactionRef.
                        objJsonRequests10k.CheckGift(objTransItem.CardNoUsed, objCurrentClerk, objTransItem.ReaderType, cEagleEyeRequests.eNumMessageType.eRedeem, objTransItem.TransactionRef, CDec(objTransItem.TotalValue), objTransItem.CardNoHash, BaseCurrency)

                    End If
                Next
                objJsonRequests10k.Dispose()
                objJsonRequests10k = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Submits the finished basket to Como as a "final" purchase when a URL and an API key are both
    ''' configured. A submit error is only shown, and only when attended.
    ''' </summary>
    Private Sub CompleteComoTransaction(ByVal objThisECR As EposDatabase.cECRRec, ByRef objTrans As EposDatabase.cTransaction, ByVal bUnattended As Boolean, ByVal iCurrentPos As Integer)
        Dim objInterFace As EposDatabase.cInterfaces.cComoInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eComoInterface, gblOptions.szAppPath)
        If objInterFace.URL.Length > 0 AndAlso objInterFace.APIKey.Length > 0 Then
            Dim objComoRequest As New cComoRequests(objThisECR.EcrNo, objThisECR.Description, EposDatabase.cGlobalOptions.GetOption.LocationCode, gblOptions.szAppPath, objInterFace.URL, objInterFace.APIKey, objInterFace.TimeOut, EposDatabase.cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
            Dim objPurchaseBasket As cComoRequests.cPurchaseBasket = objComoRequest.MakePurchase(objTrans, "final")
            Dim objSubmitResult As cComoRequests.cSubmitPurchaseResult
            ' The basket built by MakePurchase is submitted with the transaction and a True flag.
            objSubmitResult = objComoRequest.SubmitPurchase(objPurchaseBasket, objTrans, True)
            If objSubmitResult.m_bError Then
                If Not bUnattended Then
                    SafeShowMsgBox("Como SubmitPurchase Error", objSubmitResult.m_szError, 30, EposDatabase.cUsrTxt.Txt("OK"))
                End If
            Else
                If Not objSubmitResult.m_objMemberNotes Is Nothing Then
                    For Each objMemNotes As cComoRequests.cMemberNotesRec In objSubmitResult.m_objMemberNotes
                        'if you want to print now
                    Next
                End If
            End If
            objComoRequest.Dispose()
            objComoRequest = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Asks Como for benefits on the open basket for every uncorrected Como loyalty line, then
    ''' applies them with PortionDiscount. A GetBenifits error is returned as ResultError with the
    ''' service's text, and no discount is applied. Unlike CompleteComoTransaction, the interface
    ''' URL and APIKey are not checked first.
    ''' </summary>
    Private Function ProcessComoLoyalty(ByRef objJournal As CustomJournal, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objTrans As EposDatabase.cTransaction, _
                                              ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearform As frmRearScreen, ByVal bUnattended As Boolean, ByRef objRearDisplay As EposDatabase.cRearDisplay, _
                                              ByRef objCCTVDevice As EposDatabase.cCCTVDevice, ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, ByVal objThisEcr As EposDatabase.cECRRec) As KEYRETURN_STRUCT
        ProcessComoLoyalty = New KEYRETURN_STRUCT
        Dim arrCommoloyaltyItems As ArrayList = objTrans.GetLineItemsNotCorrected(EposDatabase.cTransItem.eLineTypes.eComoLoyaltyItem_B)
        If Not arrCommoloyaltyItems Is Nothing AndAlso arrCommoloyaltyItems.Count > 0 Then
            Dim objInterFace As EposDatabase.cInterfaces.cComoInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eComoInterface, gblOptions.szAppPath)
            '-------------------------Como comm for loyalty purpose getbenifits-------------------------
            'add loyalty redeem request 
            Dim objComoRequest As New cComoRequests(objThisEcr.EcrNo, objThisEcr.Description, EposDatabase.cGlobalOptions.GetOption.LocationCode, gblOptions.szAppPath, objInterFace.URL, objInterFace.APIKey, objInterFace.TimeOut, EposDatabase.cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
            ' The basket is built as "open" here, while the sale is still in progress.
            Dim objPurchaseBasket As cComoRequests.cPurchaseBasket = objComoRequest.MakePurchase(objTrans, "open")

            ' arrAssets starts as Nothing and is passed to MakeAssets once per loyalty line, using
            ' that line's StringData1, before GetBenifits receives it.
            Dim arrAssets As cComoRequests.cMemerAssetsRec() = Nothing
            For Each objTransItem As EposDatabase.cTransItem In arrCommoloyaltyItems
                objComoRequest.MakeAssets(objTransItem.StringData1, arrAssets)
            Next
            Dim objGetBenifitsResults As cComoRequests.cGetBenifitsResults = objComoRequest.GetBenifits(arrCommoloyaltyItems, objPurchaseBasket, arrAssets)
            If objGetBenifitsResults.m_bError Then
                ProcessComoLoyalty.iRetCode = EngineEnums.eNumRetCode.ResultError
                ProcessComoLoyalty.szText = objGetBenifitsResults.m_szError
            Else
                Dim arrNotRedeemable As New ArrayList
                ' Assets the service marks as not redeemable are gathered so they can be shown to
                ' the operator; a missing or empty list gives none.
                If Not objGetBenifitsResults.m_arrRedeemAssets Is Nothing AndAlso objGetBenifitsResults.m_arrRedeemAssets.Length > 0 Then
                    For Each objRedeem As cComoRequests.cRedeemAssetsRec In objGetBenifitsResults.m_arrRedeemAssets
                        If Not objRedeem.m_bRedeemable Then
                            arrNotRedeemable.Add(objRedeem)
                        End If
                    Next
                End If
                ' The list is only shown when attended and at least one gift failed. Its result is
                ' not read, so discounts below are applied whichever key closes it.
                If arrNotRedeemable.Count > 0 AndAlso Not bUnattended Then
                    Dim frmItemList As New frmListSelection
                    frmItemList.AddCol2(1, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", "", StringAlignment.Near)
                    frmItemList.AddCol2(1, 2, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", "", StringAlignment.Near)
                    frmItemList.ItemPadding(20)
                    frmItemList.Title = "The Following Gifts Were Not Redeemed"
                    frmItemList.ShowOkCancelKeys = True
                    For Each objRedeem As cComoRequests.cRedeemAssetsRec In arrNotRedeemable
                        Dim objLike As New CustomControl.RoundedListview.RoundedListViewItem
                        ' Column 1 holds the gift's name and column 2 the reason it could not be
                        ' redeemed.
                        objLike.SetItem(1, 1, objRedeem.m_szName)
                        objLike.SetItem(1, 2, objRedeem.m_szNonRedeemableCause)
                        frmItemList.AddItem(objLike)
                    Next
                    frmItemList.ShowDialog(m_ObjBaseForm) 'Show Commo Popup
                    frmItemList.Dispose()
                    frmItemList = Nothing
                End If
                ' Benefits that are redeemable are spread over the basket using the same basket
                ' sent to GetBenifits, so the lines match what Como priced.
                objComoRequest.PortionDiscount(objJournal, objTrans, objGetBenifitsResults, objRearform, objCurrentClerk, CurrencySymbolFormatted, objPurchaseBasket, objThisEcr, objSalesBroadcast, objRearDisplay, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride)
            End If
            ' The request is disposed on both the error and the success path.
            objComoRequest.Dispose()
            objComoRequest = Nothing
        End If
    End Function

End Class
End Namespace
