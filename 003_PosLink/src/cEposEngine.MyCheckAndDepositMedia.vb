' Adds three media handlers to the engine, each returning a cMediaCardResult whose return code,
' text and value the caller reads. Every handler presets the result to OK with the requested value
' and then overwrites it on failure. The MyCheck handler asks for a session code and sends the
' transaction's lines, plus a balancing line, through a web service dialog. It then applies any
' returned tip and discounts back into the transaction, rebuilding the subtotal around them. The
' LoyTek handler needs a configured external device and runs a loyalty redeem form, and the
' deposit handler blocks training and engineer transactions before routing to StockLink or
' StockNet.
Imports PosLink.mainModule
Imports EposDatabase.cTransItem.eAddSource
Imports EposDatabase.cMediaGroup.eMediaGroupType
Imports EposDatabase.EnumerationsMod.eMediaGenericType
Imports EposDatabase.EnumerationsMod.eMediaLinkAction
Imports EposDatabase.cMiscItem.eTypeOfMisc
Imports EposDatabase.EnumerationsMod.eMedia1Q
Imports PosLink.cEngineBase
Imports CustomControl

Imports OS = System.Environment

Imports EposWebComms
Imports Microsoft.VisualBasic
Imports System.Security
Imports EposComms.cTill

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Settles a MyCheck payment for dValue, and on success may also change the transaction by
    ''' adding a tip and discount lines, so the caller's objTrans can differ afterwards.
    ''' </summary>
    Private Function HandleMyCheckMedia(ByVal objThisEcr As cECRRec, ByRef objJournal As CustomJournal, ByVal dValue As Double, ByVal objMediaRec As cMediaRec, ByRef objTrans As cTransaction, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal bUnattended As Boolean, ByVal eSource As cTransItem.eAddSource, ByRef objRearDisplay As cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast, ByVal szAppPath As String) As cMediaCardResult

        Dim objRes As New cMediaCardResult

        ' Only the failure branches below need to set the code, because OK is the default; on
        ' success the value is later replaced by the authorised amount.
        objRes.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
        objRes.m_szText = String.Empty
        objRes.m_dValue = dValue
        objRes.m_szGuestName = String.Empty
        objRes.m_szJournalText = String.Empty

        Dim szMyCheckSessionID As String = String.Empty
        ' If the dialog is cancelled or returns an empty string, the session ID stays empty and
        ' the outer Else returns ResultError with no text.
        Dim objEntryForm As New frmEntry("Enter Code", 0, 4, False, False, String.Empty)
        objEntryForm.ShowDialog(m_ObjBaseForm)
        If objEntryForm.DialogResult = DialogResult.OK Then
            szMyCheckSessionID = objEntryForm.ReturnString
        End If
        objEntryForm.Dispose()
        objEntryForm = Nothing
        If szMyCheckSessionID.Length > 0 Then

            Dim objBaseCurrency As cCurrencylist
            ' GBP is kept only when the currency lookup below returns Nothing.
            Dim szCurrency As String = "GBP"
            Dim objCurrency As New cCurrency
            Dim objMyCheckItems() As cMyCheckRequests.cPaymentResult.cMyCheckItem = Nothing
            ' The media's own currency type is used when it is flagged as other currency,
            ' otherwise the base currency.
            If objMediaRec.OtherCurrency = True Then
                objBaseCurrency = objCurrency.GetCurrencyObject(objMediaRec.OtherCurrencyType)
            Else
                objBaseCurrency = objCurrency.GetCurrencyObject(BaseCurrency)
            End If
            If Not objBaseCurrency Is Nothing Then
                szCurrency = objBaseCurrency.Code
            End If

            Dim dItemsTotal As Double = 0
            Dim arrTransItems As New ArrayList
            ' Lines that are Nothing or error corrected are skipped; a line is sent when it adds
            ' to the subtotal or is a refund reason line.
            For Each objTransItem As cTransItem In objTrans.Transaction.Items.Items
                If objTransItem Is Nothing = False Then
                    If objTransItem.ErrorCorrected = False Then

                        Dim bLineOK As Boolean = False

                        If objTransItem.AddToSubTotal = True Then
                            bLineOK = True
                        End If

                        If objTransItem.LineType = cTransItem.eLineTypes.RefundReason Then
                            bLineOK = True
                        End If


                        If bLineOK = True Then

                            Dim iPos As Integer
                            ' The array grows by one slot per accepted line via ReDim Preserve,
                            ' and iPos is the index of the new slot.
                            If objMyCheckItems Is Nothing Then
                                iPos = 0
                            Else
                                iPos = objMyCheckItems.Length
                            End If
                            ReDim Preserve objMyCheckItems(iPos)
                            objMyCheckItems(iPos) = New cMyCheckRequests.cPaymentResult.cMyCheckItem
                            objMyCheckItems(iPos).m_iQty = objTransItem.Quantity
                            objMyCheckItems(iPos).m_lPosLinkLineKey = objTransItem.LineKey
                            objMyCheckItems(iPos).m_lLineType = objTransItem.LineType
                            objMyCheckItems(iPos).m_lOffset = objTransItem.Offset
                            objMyCheckItems(iPos).m_szDescription = objTransItem.Description
                            objMyCheckItems(iPos).m_lModifierNo = objTransItem.ModifierNo
                            objMyCheckItems(iPos).m_lPriceLevel = objTransItem.PriceLevel
                            ' Refund reason lines are sent with their sign flipped and without
                            ' discount, tax, service charge or link data; a TotalValue of 5.00
                            ' goes out as -5.00.
                            If objTransItem.LineType = cTransItem.eLineTypes.RefundReason Then
                                objMyCheckItems(iPos).m_dTotalValue = objTransItem.TotalValue * -1
                            Else
                                objMyCheckItems(iPos).m_dTotalValue = objTransItem.TotalValue
                                objMyCheckItems(iPos).m_dDiscount = objTransItem.Discount(False)
                                objMyCheckItems(iPos).m_bSoldAsCondiment = objTransItem.SoldAsCondiment
                                objMyCheckItems(iPos).m_dServiceCharge = objTransItem.ServiceCharge
                                objMyCheckItems(iPos).m_dTax = objTransItem.TotalTax
                                ' A line with a main PLU also carries that line's key, tying it to
                                ' its parent line in the request.
                                If objTransItem.MainPlu Is Nothing = False Then
                                    objMyCheckItems(iPos).m_lLinkedPosLinkLineKey = objTransItem.MainPlu.LineKey
                                End If
                            End If

                            ' The running total uses the value as sent, so refund reason lines
                            ' reduce it.
                            dItemsTotal += objMyCheckItems(iPos).m_dTotalValue

                            ' Only item lines with a nonzero value are kept here; this list is
                            ' what the returned discounts are later applied against.
                            If objTransItem.LineType = cTransItem.eLineTypes.Item AndAlso objTransItem.TotalValue <> 0 Then
                                arrTransItems.Add(objTransItem)
                            End If

                        End If

                    End If
                End If
            Next


            ' With no qualifying lines the array stays Nothing and the handler fails with "No
            ' Items To Post" without contacting MyCheck.
            If Not objMyCheckItems Is Nothing Then
                If objMyCheckItems.Length > 0 Then

                    ' A balancing line makes the sent lines add up to the tendered amount;
                    ' tendering 20.00 against lines totalling 18.50 gives 1.50, and tendering
                    ' 10.00 gives -8.50. Rounding to two places stops floating point noise from
                    ' creating a line.
                    Dim dRoungingDiff As Double = Math.Round(dValue - dItemsTotal, 2)
                    If dRoungingDiff <> 0 Then
                        Dim iPos As Integer
                        If objMyCheckItems Is Nothing Then
                            iPos = 0
                        Else
                            iPos = objMyCheckItems.Length
                        End If
                        ReDim Preserve objMyCheckItems(iPos)
                        objMyCheckItems(iPos) = New cMyCheckRequests.cPaymentResult.cMyCheckItem
                        ' The balancing line has no transaction line behind it, so its key is
                        ' taken from the first eight bytes of a new GUID.
                        objMyCheckItems(iPos).m_lPosLinkLineKey = BitConverter.ToInt64(Guid.NewGuid().ToByteArray(), 0)
                        objMyCheckItems(iPos).m_iQty = 1
                        ' The balancing line is typed as a refund reason line.
                        objMyCheckItems(iPos).m_lLineType = CInt(cTransItem.eLineTypes.RefundReason)
                        objMyCheckItems(iPos).m_lOffset = 0
                        objMyCheckItems(iPos).m_szDescription = "TENDER BY OTHER MEANS"
                        objMyCheckItems(iPos).m_dTotalValue = dRoungingDiff
                    End If




                    Dim objWebComm As New frmWebServiceComms
                    ' The dialog gets the amount, currency code, lines, session ID, clerk, refund
                    ' flag and transaction, and returns Nothing or a reply with an error flag.
                    Dim objReply As cMyCheckRequests.cPaymentResult = objWebComm.ShowMyCheckPaymentDialog(dValue, szCurrency, objMyCheckItems, szMyCheckSessionID, objCurrentClerk, objTrans.RefundFlags.IsRefund, objTrans)
                    objWebComm.Dispose()
                    If Not objReply Is Nothing Then
                        ' A reply flagged as an error fails with empty text.
                        If objReply.m_bError = True Then
                            objRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                            objRes.m_szText = String.Empty
                        Else
                            ' The MyCheck transaction reference fills both reference fields, and
                            ' the returned user ID is kept as where the card was redeemed.
                            objRes.m_szTransRef = objReply.m_szTransRef
                            objRes.m_szReference = objReply.m_szTransRef
                            objRes.m_szCardRedeemedOn = objReply.m_szUserID
                            objRes.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
                            ' The result value becomes the amount MyCheck authorised, which can
                            ' differ from the dValue requested.
                            objRes.m_dValue = objReply.m_dAuthValue
                            ' A nonzero tip in the reply is posted to the transaction as a tip
                            ' line.
                            If objReply.m_dTips <> 0 Then
                                objTrans.AddTip(objJournal, CurrencySymbol, objReply.m_dTips, objCurrentClerk, objThisEcr, Nothing, Nothing, Nothing, Nothing, 0, 0, objThisEcr.EcrLocation, eSource)
                            End If

                            If objReply.m_arrDiscounts Is Nothing = False AndAlso objReply.m_arrDiscounts.Length > 0 Then

                                Dim bThrowSubTotalBack As Boolean = False

                                ' When a subtotal has already been done, its lines are removed
                                ' first and rebuilt after the discounts are added, so the subtotal
                                ' takes the discounts into account.
                                If objTrans.DoneSubTotal = True Then
                                    bThrowSubTotalBack = True
                                    objTrans.RemoveSubTotalLines(gblOptions.szAppPath, cLog.eLogType.ForBasket, objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, objThisEcr, objSalesBroadcast, True, objRearForm, objRearDisplay, objCCTVDevice)
                                End If


                                ' Adjustment 99999 is looked up in the cache; if it is absent, an
                                ' in-memory item with that number and a description is built, and
                                ' only its number is passed to AddDiscount.
                                Dim objAdjustment As cAdjustmentsItem = New cAdjustments().FindCache(99999)
                                If objAdjustment Is Nothing Then
                                    objAdjustment = New cAdjustmentsItem
                                    objAdjustment.m_lAdjustMentNo = 99999
                                    objAdjustment.SetDescription(cUsrTxt.Txt("Mycheck Adjustment"))
                                End If

                                For Each objDiscount As cMyCheckRequests.cPaymentResult.cMyCheckDiscount In objReply.m_arrDiscounts
                                    If objDiscount Is Nothing = True OrElse objDiscount.m_dValue = 0 Then 'mycheck sends an empty one for this fom what i can see. Sometimes it has a positive value. 
                                        Continue For
                                    End If
                                    ' Each nonzero discount is added against the item lines
                                    ' collected earlier, using the discount's own description.
                                    objTrans.AddDiscount(objJournal, objCurrentClerk, objAdjustment.m_lAdjustMentNo, objDiscount.Description, objDiscount.m_dValue, objThisEcr, objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast, arrTransItems, objThisEcr.EcrLocation, eSource, CurrencySymbolFormatted, String.Empty, FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.None, String.Empty, cTransItem.enumAdjustmentRewardType.None, False, szAppPath, "HandleMyCheckMedia")
                                Next


                                ' The subtotal is rebuilt only when it existed before the
                                ' discounts were added.
                                If bThrowSubTotalBack = True Then
                                    PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, objThisEcr, objKeyEventArgs, bUnattended, False, True, False, cLog.eLogType.ForBasket)
                                End If

                            End If

                        End If
                    Else
                        ' A Nothing reply is treated as a failure with empty text.
                        objRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                        objRes.m_szText = String.Empty
                    End If
                Else
                    objRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                    objRes.m_szText = cUsrTxt.Txt("No Items To Post")
                End If
            Else
                objRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                objRes.m_szText = cUsrTxt.Txt("No Items To Post")
            End If
        Else
            objRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
            objRes.m_szText = String.Empty
        End If


        Return objRes
    End Function

    ''' <summary>
    ''' Runs a loyalty redemption for dValue through the LoyTek external device and reports the
    ''' outcome in a cMediaCardResult.
    ''' </summary>
    Private Function HandleLoyTekMedia(ByVal objThisEcr As cECRRec, ByVal dValue As Double, ByVal objMediaRec As cMediaRec, ByRef objTrans As cTransaction, ByRef objCurrentClerk As cClerkRec, ByVal bUnattended As Boolean) As cMediaCardResult

        Dim objRes As New cMediaCardResult

        objRes.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
        objRes.m_szText = String.Empty
        objRes.m_dValue = dValue
        objRes.m_szJournalText = String.Empty


        ' Without a LoyTek device record the handler fails with "No External Device Setup" and
        ' writes that message to the journal as an error.
        Dim objExternalDevice As cExternalDevicesRec = New cExternalDevices().GetDeviceRec(cExternalDevicesRec.eDeviceType.LoyTek)
        If Not objExternalDevice Is Nothing Then
            Dim objCurrency As New cCurrency
            Dim objBaseCurrency As cCurrencylist
            ' This numeric code is used only when the currency lookup below returns Nothing.
            Dim iCurrencyCode As Integer = 826
            ' As in the MyCheck handler, the media's own currency type wins when flagged,
            ' otherwise the base currency.
            If objMediaRec.OtherCurrency = True Then
                objBaseCurrency = objCurrency.GetCurrencyObject(objMediaRec.OtherCurrencyType)
            Else
                objBaseCurrency = objCurrency.GetCurrencyObject(BaseCurrency)
            End If
            If Not objBaseCurrency Is Nothing Then
                iCurrencyCode = objBaseCurrency.NumericCode
            End If

            ' The form gets the value, the refund type, the numeric currency code, the till
            ' number, the device, the media and the transaction.
            Dim objLoyTek As New frmLoyaltyRedeemProcess(frmLoyaltyRedeemProcess.eNumLoyaltyRedeemSystem.eBelrilor, dValue, objTrans.RefundFlags.RefundType, iCurrencyCode, objThisEcr.EcrNo, objExternalDevice, objMediaRec, objTrans)
            ' bUnattended is passed on so the form can run without operator input.
            objLoyTek.ShowForm(m_ObjBaseForm, bUnattended)
            Dim objRet As frmLoyaltyRedeemProcess.cLoyaltyRedeemProcessResult = objLoyTek.GetResult
            objLoyTek.Dispose()
            ' On failure the form's error text is journalled with an "Err: " prefix, but the
            ' result text stays empty.
            If objRet.m_bError = True Then
                cJournalFile.AddJournalEntry(gblOptions.szAppPath, "Err: " & objRet.m_szError, cTransaction.eManualJournalTypes.ErrMsg, objThisEcr, objCurrentClerk, objTrans, True, 0, 0, m_objPosError, GetCurrentSession, 0)
                objRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
            Else
                ' The auth code fills both the guest name and the reference, and the value becomes
                ' the amount the form reports.
                objRes.m_szGuestName = objRet.m_szAuthCode
                objRes.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
                objRes.m_dValue = objRet.m_dValue
                objRes.m_szReference = objRet.m_szAuthCode
            End If
        Else
            objRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
            objRes.m_szText = cUsrTxt.Txt("No External Device Setup")
            cJournalFile.AddJournalEntry(gblOptions.szAppPath, "Err: " & objRes.m_szText, cTransaction.eManualJournalTypes.ErrMsg, objThisEcr, objCurrentClerk, objTrans, True, 0, 0, m_objPosError, GetCurrentSession, 0)
        End If

        Return objRes

    End Function


    ''' <summary>
    ''' Checks the transaction can take a deposit, then hands the whole job to the StockLink or
    ''' StockNet deposit handler and returns that handler's result.
    ''' </summary>
    Private Function HandleDepositMedia(ByVal objEcrRec As cECRRec, ByRef objTrans As cTransaction, ByVal dValue As Double, ByVal objMediaRec As cMediaRec, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByVal bUnattended As Boolean, ByVal szDescriptionRef As String, ByVal RefLookupType As EngineEnums.eRefLookupType) As cMediaCardResult

        Dim objRes As New cMediaCardResult

        objRes.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
        objRes.m_szText = String.Empty
        objRes.m_dValue = dValue
        objRes.m_szJournalText = String.Empty
        objRes.m_szEmailAddress = String.Empty
        ' The training check runs before the engineer check, so a transaction in both modes
        ' reports the engineer message; a Nothing transaction sets NoTransaction in both blocks.
        If objTrans Is Nothing = False Then
            If objTrans.TrainingTrack = True Then
                objRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                objRes.m_szText = cUsrTxt.NotAllowedInTrainingMode
            End If
        Else
            objRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
            objRes.m_szText = cUsrTxt.NoTransaction
        End If
        If objTrans Is Nothing = False Then
            If objTrans.EngineerTrack = True Then
                objRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                objRes.m_szText = cUsrTxt.Txt("Not Allowed In Engineer")
            End If
        Else
            objRes.m_iRetCode = EngineEnums.eNumRetCode.ResultError
            objRes.m_szText = cUsrTxt.NoTransaction
        End If

        ' Either failed check skips the deposit and the error result is returned as set.
        If objRes.m_iRetCode = EngineEnums.eNumRetCode.ResultOK Then

            ' A nonempty StockLink database path selects StockLink, which gets only the value;
            ' otherwise StockNet gets the media number, transaction and a currency code from the
            ' media.
            If cGlobalOptions.GetOption.StockLinkDataBasePath.Length > 0 Then
                ' The callee's result replaces objRes entirely, so fields preset above, such as
                ' the empty email address, are not carried over.
                objRes = HandleStockLinkDeposit(objRes.m_dValue)
            Else
                Dim szCurrencyCode As String = GetCurrencyCode(objMediaRec)
                objRes = HandleStockNetDeposit(objRes.m_dValue, objMediaRec.m_lMediaNo, objTrans, objCurrentClerk, bUnattended, objKeyEventArgs, objEcrRec, szDescriptionRef, RefLookupType, szCurrencyCode, False)
            End If

        End If

        Return objRes
    End Function


End Class
