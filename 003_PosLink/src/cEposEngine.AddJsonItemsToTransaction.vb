' Applies an incoming order object to a till transaction and reports what changed.
' AddJSONItemsToTransaction first copies header fields onto the transaction and settles the clerk
' and any customer. It then validates the order and adds lines in a fixed sequence: customer and
' table-code lines, products with condiments, adjustments, age checks, tips, vouchers, service
' charge, donations, subtotal adjustments, payments, change and printed text. Lines are matched by
' line key against those the transaction already holds, so a resent order adds only new keys and
' corrects existing ones. MakeTransactionFromJSON builds a fresh transaction and calls the first
' method in calc-only mode to price an order and return its JSON.
Imports EposDatabase
Imports EposDatabase.FunctionFlags

Partial Public Class cEposEngine
    Inherits cEngineBase


#Region "LoyaltyLibraryVariables"

    ''' <summary>
    ''' Returns a cAddJSONItemsToTransactionResult that the caller reads for the error state, change
    ''' counters, added lines and payment totals; objTrans is changed in place. When objTrans is
    ''' Nothing, nothing happens and an empty result with no error comes back. Failures do not
    ''' throw; they are collected through AddError, and the later stages guarded by HasError are
    ''' then skipped. bCalcOnly reaches voucher redemption and media processing and blocks stock
    ''' deduction. bDeductStock decides whether product lines are queued for deduction. bNewOrder
    ''' only matters on the error path at the end.
    ''' </summary>
    Private Function AddJSONItemsToTransaction(ByVal objOrder As cPepperRequests.cPosLinkOrder,
                                              ByVal szAppPath As String,
                                              ByRef objTrans As EposDatabase.cTransaction,
                                              ByRef objClerk As EposDatabase.cClerkRec,
                                              ByVal objUseEcr As EposDatabase.cECRRec,
                                              ByVal objKeyEventArgs As PosLink.PosLinkKeyEventArgs,
                                              ByVal objCheckInResResult As cListCheckedinGuestsResult,
                                              ByRef objRearDisplay As EposDatabase.cRearDisplay,
                                              ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast,
                                              ByRef objCCTVDevice As EposDatabase.cCCTVDevice,
                                              objTabInterface As EposDatabase.cInterfaces.cTabPaymentsInterface,
                                              ByVal eLogid As EposDatabase.cLog.eLogType,
                                              bCalcOnly As Boolean,
                                              bDeductStock As Boolean,
                                              bNewOrder As Boolean) As cAddJSONItemsToTransactionResult


        ' objResult gathers everything this call reports. arrDeductstockItems holds each added
        ' product or condiment line together with its PLU record, so stock is deducted in one
        ' place at the very end, once the outcome of the whole order is known, rather than line by
        ' line.
        Dim objResult As New cAddJSONItemsToTransactionResult
        Dim arrDeductstockItems As New ArrayList

        EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction EcrNo: " & objUseEcr.EcrNo)


        ' objCurrClerk is the clerk passed to the add and correction calls below, other than
        ' AddCovers. It starts as a clone of the caller's clerk in its own variable, so the
        ' tab-interface substitution further down replaces only this local reference and never the
        ' ByRef objClerk the caller passed. It stays Nothing when no clerk was given and no tab
        ' clerk is found.
        Dim objCurrClerk As EposDatabase.cClerkRec = Nothing

        If objClerk IsNot Nothing Then
            objCurrClerk = DirectCast(objClerk.Clone, EposDatabase.cClerkRec)
        End If

        ' All the work is inside this block, so a Nothing transaction returns an empty result with
        ' no error. m_objOriginalTrans holds whatever CreateCopy returns for the transaction as it
        ' stood before any header field or line below is changed.
        If objTrans IsNot Nothing Then
            objResult.m_objOriginalTrans = objTrans.CreateCopy
            ' Delivery location, minimum cooking time and the confirm-on-POS flag are always
            ' overwritten from the order. IntegratorId is copied only when the order supplies one,
            ' so a resend without it keeps the value already on the transaction.
            objTrans.DeliveryLocation = objOrder.DeliveryLocation
            objTrans.MinCookingTimeMins = objOrder.MinCookingTimeMins
            objTrans.ConfirmOnPos = objOrder.ConfirmOnPos
            If objOrder.IntegratorId.Length > 0 Then
                objTrans.IntegratorId = objOrder.IntegratorId
            End If

            ' Covers and seating area change only when the order gives a positive value that
            ' differs from the transaction's, so 0 means leave as is. For example, a transaction
            ' at 4 covers with an order saying 6 calls AddCovers with 6, while an order saying 4
            ' or 0 does nothing. Seating area is changed with objCurrClerk, which at this point is
            ' still the caller's clerk because the tab-clerk substitution comes later.
            If objOrder.Covers > 0 Then
                If objOrder.Covers <> objTrans.Covers(False) Then
                    objTrans.AddCovers(Nothing, objOrder.Covers, objClerk, objUseEcr, CurrencySymbolFormatted, Nothing, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride)
                End If
            End If
            If objOrder.SeatingArea > 0 Then
                If objOrder.SeatingArea <> objTrans.SeatingArea Then
                    ChangeSeatingArea(Nothing, objOrder.SeatingArea, objTrans, objCurrClerk, objUseEcr)
                End If
            End If
            ' Only the kiosk order type maps to a distinct transaction order type. Every other
            ' value, including the restaurant and booking types tested below, sets Normal, so a
            ' transaction marked Kiosk by an earlier send is reset when a later order says
            ' otherwise.
            Select Case objOrder.OrderType
                Case cStockNetConnection.enumOrderType.eKiosk
                    objTrans.OrderType = EposDatabase.cTransaction.eNumOrderType.Kiosk
                Case Else
                    objTrans.OrderType = EposDatabase.cTransaction.eNumOrderType.Normal
            End Select
            ' Web order fields are copied only when the order carries a web order type. Strings
            ' are copied only when non-empty. The collection window times are copied only when
            ' their year is after 2000, so an unset date such as Date.MinValue (year 1) never
            ' overwrites a time already on the transaction.
            If objOrder.HasWebOrderType Then
                objTrans.WebOrderType = objOrder.WebOrderType
                If objOrder.WebOrderDisplayNo.Length > 0 Then objTrans.WebOrderDisplayNo = objOrder.WebOrderDisplayNo
                If objOrder.WebOrderCollectionTimeFrom.Year > 2000 Then
                    objTrans.WebOrderCollectionTimeFrom = objOrder.WebOrderCollectionTimeFrom
                End If
                If objOrder.WebOrderCollectionTimeTo.Year > 2000 Then
                    objTrans.WebOrderCollectionTimeTo = objOrder.WebOrderCollectionTimeTo
                End If

                If objOrder.WebOrderName.Length > 0 Then objTrans.WebOrderName = objOrder.WebOrderName
                If objOrder.WebOrderPhone.Length > 0 Then objTrans.WebOrderPhone = objOrder.WebOrderPhone
            End If
            ' With a tab payments interface, its AppClerk setting decides which clerk the lines go
            ' under: the transaction's most used clerk, its last active clerk, or the clerk who
            ' created the sale, looked up from the clerk cache. The chosen clerk replaces
            ' objCurrClerk only when one is found and its ClerkID differs. For example, caller
            ' clerk 5 with most used clerk 7 switches to a clone of 7, while a lookup returning
            ' Nothing keeps clerk 5.
            If objTabInterface IsNot Nothing Then 'set the current clerk to the tab clerk as specified in the app
                Dim objInterfaceClerk As EposDatabase.cClerkRec = Nothing
                Select Case objTabInterface.AppClerk
                    Case EposDatabase.cInterfaces.cTabPaymentsInterface.eDefaultClerk.eMostActual
                        objInterfaceClerk = objTrans.MostUsedClerk
                    Case EposDatabase.cInterfaces.cTabPaymentsInterface.eDefaultClerk.eLatestPin
                        objInterfaceClerk = objTrans.LastActiveClerk
                    Case EposDatabase.cInterfaces.cTabPaymentsInterface.eDefaultClerk.eFirstClerk
                        objInterfaceClerk = New EposDatabase.cClerk().FindCache(objTrans.ClerkCreatedSale)
                End Select
                If objInterfaceClerk IsNot Nothing Then
                    If objCurrClerk IsNot Nothing Then
                        If objInterfaceClerk.ClerkID <> objCurrClerk.ClerkID Then
                            objCurrClerk = DirectCast(objInterfaceClerk.Clone, EposDatabase.cClerkRec)
                        End If
                    Else
                        objCurrClerk = DirectCast(objInterfaceClerk.Clone, EposDatabase.cClerkRec)
                    End If
                End If
            End If

            EposDatabase.cLog.Log(szAppPath, eLogid, "AddJSONItemsToTransaction TransPOS: " & objTrans.TransactionPos & " Type: " & objTrans.TrackType & " Offset: " & objTrans.Offset)

            Dim bGotCustomer As Boolean = False
            Dim objPepperCustomer As EposDatabase.cTransItem = Nothing

            ' bAssumePepper starts True and is cleared only for the restaurant, table
            ' availability, hotel room booking, hotel availability and table booking order types.
            ' The next block sets it back to True whenever the user, order and location IDs are
            ' all present, so those IDs win over the order type. The flag is passed to
            ' ValidateOrderProc and decides how adjustment lines are added in the second pass.
            Dim bAssumePepper As Boolean = True

            Select Case objOrder.OrderType
                Case cStockNetConnection.enumOrderType.eRestaurant
                    bAssumePepper = False
                Case cStockNetConnection.enumOrderType.eTableAvailability
                    bAssumePepper = False
                Case cStockNetConnection.enumOrderType.eHotelRoomBooking
                    bAssumePepper = False
                Case cStockNetConnection.enumOrderType.eHotelAvailability
                    bAssumePepper = False
                Case cStockNetConnection.enumOrderType.eTableBooking
                    bAssumePepper = False
            End Select

            ' An order carrying user, order and location IDs has its customer line settled before
            ' any item is added. GerPepperCustomer looks for a customer line matching this order
            ' and user. When one exists, only non-empty pin code and pass phrase values replace
            ' those stored on it, so an empty value in a resend leaves the stored one in place.
            If objOrder.UserID.Length > 0 AndAlso objOrder.OrderID.Length > 0 AndAlso objOrder.LocationID.Length > 0 Then
                EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction Assuming Pepper Order")
                bAssumePepper = True
                objPepperCustomer = objTrans.GerPepperCustomer(objOrder.OrderID, objOrder.UserID)
                If objPepperCustomer IsNot Nothing Then
                    If objOrder.PinCode.Length > 0 Then
                        objPepperCustomer.PassCode = objOrder.PinCode
                    End If
                    If objOrder.PassPhrase.Length > 0 Then
                        objPepperCustomer.PassPhrase = objOrder.PassPhrase
                    End If
                    bGotCustomer = True
                End If

                ' When there is no customer line yet, one is created here only if the order does
                ' not bring its own customer line (HasPepperCustomer False); otherwise the
                ' ePepperCustomer case in the item loop adds it. If the caller gave no check-in
                ' result, a fresh one is filled by GetPepperUserDetail for the user ID, and the
                ' name, balance, points, rewards and photo are taken from it. Reassigning
                ' objCheckInResResult affects only this call because the parameter is ByVal.
                If bGotCustomer = False Then
                    If objOrder.HasPepperCustomer = False Then
                        If objCheckInResResult Is Nothing Then
                            objCheckInResResult = New cListCheckedinGuestsResult
                            objCheckInResResult.m_objPepperTab = New cPepperRequests.cPepperCheckinRec
                            GetPepperUserDetail(objOrder.UserID, objCheckInResResult, 0, True, eLogid)
                        End If
                        objPepperCustomer = objTrans.AddPepperCustomer(Nothing, "", EposDatabase.cMediaRec.eNumMediaTypes.ePepper, objOrder.UserID, objCheckInResResult.m_objPepperTab.FullName, objCheckInResResult.m_dBalance, objCheckInResResult.m_lPoints, "", objUseEcr, objCurrClerk, Nothing, Nothing, Nothing, Nothing, 0, objCheckInResResult.m_objPepperTab.m_arrRewards, objOrder.OrderID, True, objOrder.PinCode, objOrder.LocationID, objOrder.PassPhrase, objCheckInResResult.m_objPepperTab.PhotoBase64, True)
                    End If
                End If
            End If


            ' m_objPepperCustomer records the customer found or added above. A customer added
            ' later by an ePepperCustomer line updates only the local variable, not this field.
            objResult.m_objPepperCustomer = objPepperCustomer

            ' hExistingKeys is read once, before any line is added, and is never refreshed. Every
            ' stage below uses it the same way: a line key absent from it is new and is added
            ' unless flagged deleted, while a key already present means the line came in an
            ' earlier send and goes to correction instead. Lines added during this call therefore
            ' never count as existing, even when the same key appears twice in one order.
            Dim hExistingKeys As Hashtable = objTrans.getExistingPepperKeys

            ' bGotSubTotal becomes True only where subtotal adjustment lines are removed because
            ' CalcSubTotalAdjustments is off. It is then passed to each PrepareSubTotal call.
            Dim bGotSubTotal As Boolean = False


            ' The cPlu and cMedia instances are reused for every FindCache lookup below. objRec
            ' and objMediaRec are overwritten on each lookup, so they only describe the line
            ' currently being handled.
            Dim objPlu As New EposDatabase.cPlu
            Dim objRec As EposDatabase.cPluRec
            Dim objMedia As New EposDatabase.cMedia
            Dim objMediaRec As EposDatabase.cMediaRec
            Dim objVoucherTransItem As EposDatabase.cTransItem
            Dim arrVoucherItems As New ArrayList

            ' ValidateOrderProc checks the whole order before anything is added and records
            ' problems on objResult. If it sets an error, both item passes, vouchers and booking
            ' work are skipped and no stock is queued. The result then returns with only the
            ' header changes made above.
            ValidateOrderProc(objTrans, objResult, objOrder, szAppPath, objCurrClerk, objUseEcr, hExistingKeys, eLogid, bAssumePepper)

            If objResult.HasError = False Then
                ' Voucher items are copied into arrVoucherItems here, skipping Nothing entries.
                ' They are redeemed only after products, adjustments and tips are on the
                ' transaction.
                If objOrder.m_arrVoucherItems IsNot Nothing Then
                    If objOrder.m_arrVoucherItems.Length > 0 Then
                        For Each objItem As cPepperRequests.cPosLinkOrder.cPosLinkVoucherItem In objOrder.m_arrVoucherItems
                            If objItem IsNot Nothing Then
                                arrVoucherItems.Add(objItem)
                            End If
                        Next
                    End If
                End If

                ' First pass: only customer, loyalty, spend-limit and table-code lines are acted
                ' on, so they are on the transaction before any product, discount or payment from
                ' the same order. Every other line type falls through the Select untouched and is
                ' handled in the second pass. InitClerk runs for every item in this pass, product
                ' lines included, with the current clerk and terminal.
                If objOrder.m_arrItems IsNot Nothing Then
                    If objOrder.m_arrItems.Length > 0 Then
                        For Each objItem As cPepperRequests.cPosLinkOrder.cPosLinkOrderItem In objOrder.m_arrItems
                            InitClerk(szAppPath, eLogid, objItem, objCurrClerk, objUseEcr)

                            ' Each case follows the same shape. A new key that is not deleted is
                            ' added, and any failure becomes an error against the line key. A new
                            ' key flagged deleted was never on the till, so it is only logged. A
                            ' known key goes to DoJsonErrorCorrect, which receives the item and
                            ' bDeductStock and deals with the line already on the transaction.
                            Select Case objItem.m_eLineType
                                Case EposDatabase.cTransItem.eLineTypes.eLoyaltyCustomer
                                    If hExistingKeys.ContainsKey(objItem.m_szLineKey) = False Then
                                        EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction For eLoyaltyCustomer Not Existing Del: " & objItem.m_bDeleted)
                                        If objItem.m_bDeleted = False Then
                                            ' EnterStockLinkLoyaltyDetails is called with the card
                                            ' number and eNeverShow as the confirm option. When
                                            ' the result has m_bError set, its text is recorded
                                            ' against the line key and the first pass stops after
                                            ' this item.
                                            Dim objResult4 As cEnterLoyaltyDetailsResult = EnterStockLinkLoyaltyDetails(Nothing, objTrans, objItem.CardNo, -1, False, False, objCurrClerk, True, objKeyEventArgs, Nothing, True, objRearDisplay, objCCTVDevice, objSalesBroadcast, EngineEnums.eLoyaltyConfimOption.eNeverShow)
                                            If objResult4.m_bError = True Then
                                                objResult.AddError(szAppPath, eLogid, objItem.m_szLineKey, "LoyaltyCustomer", objResult4.m_szText)
                                            Else
                                                EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction CardNo: " & objItem.CardNo & " OK")
                                            End If
                                        Else
                                            EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction OrderID: " & objOrder.OrderID & " Not Got Item but deleted")
                                        End If
                                    Else
                                        DoJsonErrorCorrect(objResult, objTrans, szAppPath, eLogid, objItem, objCurrClerk, objUseEcr, objKeyEventArgs, objRearDisplay, objSalesBroadcast, objCCTVDevice, bDeductStock)
                                    End If
                                Case EposDatabase.cTransItem.eLineTypes.eTrackSpendLimit
                                    If hExistingKeys.ContainsKey(objItem.m_szLineKey) = False Then
                                        EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction For eTrackSpendLimit Not Existing Del: " & objItem.m_bDeleted)
                                        If objItem.m_bDeleted = False Then
                                            ' The spend limit value and sales group come straight
                                            ' from the item. CInt throws an OverflowException if
                                            ' m_lSalesGroup is outside the Integer range, and that
                                            ' exception leaves this method directly rather than
                                            ' being recorded through objResult.
                                            objTrans.AddTrackSpendLimit(Nothing, "", objItem.m_dTotalValue, objCurrClerk, objUseEcr, Nothing, Nothing, Nothing, Nothing, CInt(objItem.m_lSalesGroup), 0)
                                        Else
                                            EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction OrderID: " & objOrder.OrderID & " Not Got Item but deleted")
                                        End If

                                    Else
                                        DoJsonErrorCorrect(objResult, objTrans, szAppPath, eLogid, objItem, objCurrClerk, objUseEcr, objKeyEventArgs, objRearDisplay, objSalesBroadcast, objCCTVDevice, bDeductStock)
                                    End If
                                Case EposDatabase.cTransItem.eLineTypes.eTableCode
                                    If hExistingKeys.ContainsKey(objItem.m_szLineKey) = False Then
                                        EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction For eTableCode Not Existing Del: " & objItem.m_bDeleted)
                                        If objItem.m_bDeleted = False Then
                                            ' The order ID stored on the table-code line is chosen
                                            ' in this order: the OrderID of a table-code line
                                            ' already on the transaction, else the item's own
                                            ' OrderID, else a fresh code. For example, with no
                                            ' existing line and an empty item OrderID, a code
                                            ' comes from m_objTableRandomCodes. With an existing
                                            ' line carrying an order ID, that ID is reused and the
                                            ' item's ID is ignored.
                                            Dim szOrderID As String = ""
                                            Dim objTransItem As EposDatabase.cTransItem = objTrans.GetLineItem(EposDatabase.cTransItem.eLineTypes.eTableCode)
                                            If objTransItem Is Nothing Then
                                                If objItem.OrderID.Length > 0 Then
                                                    szOrderID = objItem.OrderID
                                                End If
                                            Else
                                                szOrderID = objTransItem.OrderID
                                            End If
                                            If szOrderID.Length = 0 Then
                                                ' m_objTableRandomCodes is a field created on first
                                                ' need with the fixed arguments shown and then
                                                ' reused by later calls. GetCode is asked for a code
                                                ' for this terminal.
                                                If m_objTableRandomCodes Is Nothing Then
                                                    m_objTableRandomCodes = New cRandomCodes("TableCodes", gblOptions.szAppPath, 10000, 99990, 4)
                                                End If
                                                szOrderID = m_objTableRandomCodes.GetCode(gblOptions.cThisECR, True)
                                            End If
                                            objTrans.AddTableCode(Nothing, "", objItem.CardNo, objItem.m_szDescription, objUseEcr, objCurrClerk, Nothing, Nothing, Nothing, Nothing, 0, szOrderID, "", EposDatabase.cTransItem.eVerifyResult.eNotChecked, EposDatabase.cTransItem.eVerifyMethod.eByMagStripe, "", True)
                                        Else
                                            EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction OrderID: " & objOrder.OrderID & " Not Got Item but deleted")
                                        End If
                                    Else
                                        DoJsonErrorCorrect(objResult, objTrans, szAppPath, eLogid, objItem, objCurrClerk, objUseEcr, objKeyEventArgs, objRearDisplay, objSalesBroadcast, objCCTVDevice, bDeductStock)
                                    End If
                                Case EposDatabase.cTransItem.eLineTypes.ePepperCustomer
                                    If hExistingKeys.ContainsKey(objItem.m_szLineKey) = False Then
                                        EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction For ePepperCustomer Not Existing Del: " & objItem.m_bDeleted)
                                        If objItem.m_bDeleted = False Then
                                            ' A customer line needs a user ID. GerPepperCustomer
                                            ' is searched by user only (empty order ID), so a
                                            ' second line for a user already on the transaction is
                                            ' recorded as an error rather than adding a duplicate
                                            ' customer. Details, balance, points, rewards, pin and
                                            ' photo all come from the item itself, unlike the
                                            ' header path above, which takes them from the
                                            ' check-in result.
                                            If objItem.UserID.Length > 0 Then
                                                objPepperCustomer = objTrans.GerPepperCustomer("", objItem.UserID)
                                                If objPepperCustomer Is Nothing Then
                                                    objPepperCustomer = objTrans.AddPepperCustomer(Nothing, "", EposDatabase.cMediaRec.eNumMediaTypes.ePepper, objItem.UserID, objItem.m_szDescription, objItem.m_dTotalValue, objItem.m_lPoints, "", objUseEcr, objCurrClerk, Nothing, Nothing, Nothing, Nothing, 0, objItem.m_arrRewards, objItem.OrderID, True, objItem.m_szPinCode, objItem.LocationId, objItem.m_szPassPhrase, objItem.PhotoBase64, True)
                                                    If objPepperCustomer IsNot Nothing Then
                                                        EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction ePepperCustomer CardNo: " & objItem.CardNo & " OK")
                                                    Else
                                                        objResult.AddError(szAppPath, eLogid, objItem.m_szLineKey, "PepperCustomer", "Failed To Add Customer")
                                                    End If
                                                Else
                                                    objResult.AddError(szAppPath, eLogid, objItem.m_szLineKey, "PepperCustomer", "User Already Added")
                                                    EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction PepperCustomer For Userid: " & objOrder.UserID & " already exists in trans")
                                                End If
                                            Else
                                                objResult.AddError(szAppPath, eLogid, objItem.m_szLineKey, "PepperCustomer", "No UserId Supplied")
                                                EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction PepperCustomer no userid supplied")
                                            End If
                                        Else
                                            EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction OrderID: " & objOrder.OrderID & " Not Got Item but deleted")
                                        End If
                                    Else
                                        DoJsonErrorCorrect(objResult, objTrans, szAppPath, eLogid, objItem, objCurrClerk, objUseEcr, objKeyEventArgs, objRearDisplay, objSalesBroadcast, objCCTVDevice, bDeductStock)
                                    End If
                                Case EposDatabase.cTransItem.eLineTypes.eAtreemoCustomer
                                    If hExistingKeys.ContainsKey(objItem.m_szLineKey) = False Then
                                        EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction For eAtreemoCustomer Not Existing Del: " & objItem.m_bDeleted)
                                        If objItem.m_bDeleted = False Then
                                            ' This case and the two stamp and reward card cases
                                            ' below all go through LoyaltyFunctionProc. They
                                            ' differ only in the cLoyalty.eLoyaltyType value
                                            ' passed with the card number, and each records the
                                            ' result text as a line error when m_bError is set.
                                            Dim objLoyaltyResult As cEnterLoyaltyDetailsResult = LoyaltyFunctionProc(Nothing, Nothing, Nothing, Nothing, Nothing, objTrans, objCurrClerk, objKeyEventArgs, True, objUseEcr, False, False, cLoyalty.eLoyaltyType.eAtreemoCustomer, objItem.CardNo)
                                            If objLoyaltyResult.m_bError = False Then
                                                EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction AtreemoCustomer CardNo: " & objItem.CardNo & " OK")
                                            Else
                                                objResult.AddError(szAppPath, eLogid, objItem.m_szLineKey, "AtreemoCustomer", objLoyaltyResult.m_szText)
                                            End If
                                        Else
                                            EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction OrderID: " & objOrder.OrderID & " Not Got Item but deleted")
                                        End If
                                    Else
                                        DoJsonErrorCorrect(objResult, objTrans, szAppPath, eLogid, objItem, objCurrClerk, objUseEcr, objKeyEventArgs, objRearDisplay, objSalesBroadcast, objCCTVDevice, bDeductStock)
                                    End If
                                Case EposDatabase.cTransItem.eLineTypes.e5LoyaltyCustomer
                                    If hExistingKeys.ContainsKey(objItem.m_szLineKey) = False Then
                                        EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction For e5LoyaltyCustomer Not Existing Del: " & objItem.m_bDeleted)
                                        If objItem.m_bDeleted = False Then
                                            ' The card number is normalised before lookup, and the
                                            ' change is written back to the order item. A number
                                            ' without an http start gets a fixed URL prefix. A
                                            ' number without a '?' gets a t parameter of the
                                            ' current minute and second appended with no padding,
                                            ' so card ABC at 10:07:05 becomes the prefix plus
                                            ' ABC?t=75. A card already containing '?' keeps its
                                            ' query as given.
                                            If objItem.CardNo.StartsWith("http") = False Then
                                                objItem.CardNo = "http://5qr.io/" & objItem.CardNo
                                            End If
                                            If objItem.CardNo.IndexOf("?") = -1 Then  'number scheme needed to instantly give user points at checkout as they wait
                                                objItem.CardNo &= "?t=" & Date.Now.Minute & Date.Now.Second
                                            End If
                                            Dim objResult5 As cEnterLoyaltyDetailsResult = Get5LoyaltyDetails(objItem.CardNo, Nothing, objCurrClerk, objTrans,
                                                                                                              Nothing, objKeyEventArgs, True, False, Nothing, Nothing, Nothing, objUseEcr)
                                            If objResult5.m_bError = False Then
                                                EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction CardNo: " & objItem.CardNo & " OK")
                                            Else
                                                objResult.AddError(szAppPath, eLogid, objItem.m_szLineKey, "5LoyaltyCustomer", objResult5.m_szText)
                                            End If
                                        Else
                                            EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction OrderID: " & objOrder.OrderID & " Not Got Item but deleted")
                                        End If
                                    Else
                                        DoJsonErrorCorrect(objResult, objTrans, szAppPath, eLogid, objItem, objCurrClerk, objUseEcr, objKeyEventArgs, objRearDisplay, objSalesBroadcast, objCCTVDevice, bDeductStock)
                                    End If
                                Case EposDatabase.cTransItem.eLineTypes.eEagleEyeStampCard
                                    If hExistingKeys.ContainsKey(objItem.m_szLineKey) = False Then
                                        EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction For eEagleEyeStampCard Not Existing Del: " & objItem.m_bDeleted)
                                        If objItem.m_bDeleted = False Then
                                            Dim objLoyaltyResult As cEnterLoyaltyDetailsResult = LoyaltyFunctionProc(Nothing, Nothing, Nothing, Nothing, Nothing, objTrans, objCurrClerk, objKeyEventArgs, True, objUseEcr, False, False, cLoyalty.eLoyaltyType.eEagleEyeStampCard, objItem.CardNo)
                                            If objLoyaltyResult.m_bError = False Then
                                                EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction EagleEyeStampCard CardNo: " & objItem.CardNo & " OK")
                                            Else
                                                objResult.AddError(szAppPath, eLogid, objItem.m_szLineKey, "EagleEyeStampCard", objLoyaltyResult.m_szText)
                                            End If
                                        Else
                                            EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction OrderID: " & objOrder.OrderID & " Not Got Item but deleted")
                                        End If
                                    Else
                                        DoJsonErrorCorrect(objResult, objTrans, szAppPath, eLogid, objItem, objCurrClerk, objUseEcr, objKeyEventArgs, objRearDisplay, objSalesBroadcast, objCCTVDevice, bDeductStock)
                                    End If

                                Case EposDatabase.cTransItem.eLineTypes.eEagleEyeRewardCard
                                    If hExistingKeys.ContainsKey(objItem.m_szLineKey) = False Then
                                        EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction For eEagleEyeRewardCard Not Existing Del: " & objItem.m_bDeleted)
                                        If objItem.m_bDeleted = False Then
                                            Dim objLoyaltyResult As cEnterLoyaltyDetailsResult = LoyaltyFunctionProc(Nothing, Nothing, Nothing, Nothing, Nothing, objTrans, objCurrClerk, objKeyEventArgs, True, objUseEcr, False, False, cLoyalty.eLoyaltyType.eEagleEyeRewardCard, objItem.CardNo)
                                            If objLoyaltyResult.m_bError = False Then
                                                EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction EagleEyeRewardCard CardNo: " & objItem.CardNo & " OK")
                                            Else
                                                objResult.AddError(szAppPath, eLogid, objItem.m_szLineKey, "EagleEyeRewardCard", objLoyaltyResult.m_szText)
                                            End If
                                        Else
                                            EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction OrderID: " & objOrder.OrderID & " Not Got Item but deleted")
                                        End If
                                    Else
                                        DoJsonErrorCorrect(objResult, objTrans, szAppPath, eLogid, objItem, objCurrClerk, objUseEcr, objKeyEventArgs, objRearDisplay, objSalesBroadcast, objCCTVDevice, bDeductStock)
                                    End If
                            End Select
                            ' The first pass stops at the first error. Because the second pass and
                            ' every later stage sit behind HasError checks, a failing customer
                            ' line means no products, discounts or payments from this order are
                            ' added.
                            If objResult.HasError Then
                                EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction Error So Exit For Error: " & objResult.m_szError)
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If


            ' Second pass: products are added as they are met, while every other line type is only
            ' sorted into its own list so the lists can be applied in a set order afterwards.
            ' Unlike the first pass, this loop does not stop on an error, so later products are
            ' still tried and each failure is recorded.
            If objResult.HasError = False Then
                ' The lists are applied below in this order: adjustments, age verify pass and
                ' fail, tips, vouchers, donations, payments and change. The adjustment, age check,
                ' tip and donation loops do not check HasError, so they still run after a product
                ' error.
                Dim arrChangeItems As New ArrayList
                Dim arrAdjustmentItems As New ArrayList
                Dim arrItems As New ArrayList
                Dim arrTip As New ArrayList
                Dim arrDonation As New ArrayList
                Dim arrAgeVerifyPass As New ArrayList
                Dim arrAgeVerifyFail As New ArrayList


                If objOrder.m_arrItems IsNot Nothing Then
                    If objOrder.m_arrItems.Length > 0 Then
                        EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction OrderID: " & objOrder.OrderID)
                        For Each objItem As cPepperRequests.cPosLinkOrder.cPosLinkOrderItem In objOrder.m_arrItems
                            Select Case objItem.m_eLineType
                                ' Line types already handled in the first pass are skipped here.
                                ' The two stamp and reward card types are not in this list, so in
                                ' this pass they reach Case Else and are logged as not handled,
                                ' after the first pass has already added them.
                                Case EposDatabase.cTransItem.eLineTypes.eLoyaltyCustomer, EposDatabase.cTransItem.eLineTypes.eTrackSpendLimit, EposDatabase.cTransItem.eLineTypes.e5LoyaltyCustomer, EposDatabase.cTransItem.eLineTypes.ePepperCustomer, EposDatabase.cTransItem.eLineTypes.eTableCode, EposDatabase.cTransItem.eLineTypes.eAtreemoCustomer
                                Case EposDatabase.cTransItem.eLineTypes.ePLU
                                    ' A product is added only for a new, non-deleted key. Lines
                                    ' flagged as other items never touch the PLU file: they go to
                                    ' HandleOtherItemLine when m_iOtherItemType is set and are
                                    ' recorded as an error when it is 0.
                                    If hExistingKeys.ContainsKey(objItem.m_szLineKey) = False Then
                                        If objItem.m_bDeleted = False Then
                                            If objItem.m_bIsOtherItem = False Then

                                                ' The PLU is found in the cache by m_lOffset, and a
                                                ' missing PLU is an error for that line only.
                                                ' m_iChanges is counted before the add, and
                                                ' SetPepperItemDefaults runs on the item before its
                                                ' fields are passed on.
                                                objRec = objPlu.FindCache(objItem.m_lOffset)
                                                If objRec IsNot Nothing Then
                                                    objResult.m_iChanges += 1
                                                    EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction Adding PLU : " & objItem.m_lOffset & " Val: " & objItem.m_dTotalValue)

                                                    SetPepperItemDefaults(objItem, objUseEcr)
                                                    ' bCalcFlag is passed to AddPLUToTransaction and is
                                                    ' False whenever condiments follow. In that case
                                                    ' each condiment is also added with False, and
                                                    ' CheckAutoApplyAdjustents is then called once for
                                                    ' the main item and its condiments together,
                                                    ' provided no error has been recorded. A product
                                                    ' with no condiments is added with True and gets no
                                                    ' extra call.
                                                    Dim bCalcFlag As Boolean = True
                                                    If objItem.m_arrCondiments IsNot Nothing Then
                                                        If objItem.m_arrCondiments.Length > 0 Then
                                                            bCalcFlag = False
                                                        End If
                                                    End If
                                                    Dim objPLUItem As EposDatabase.cTransItem = AddPLUToTransaction(objTrans, Nothing, CurrencySymbol, objItem.m_iQuantity, 0, objRec, objItem.m_dTotalValue, objCurrClerk, objUseEcr, "", Nothing, "", objItem.HasCondiements, True, Nothing,
                                                                                    objItem.m_iPriceLevel, Nothing, Nothing, 0, False, objItem.m_iPrintGroupNo, 0, False, False, "", 0, objItem.m_dWeight, objItem.m_iModiferNo, Nothing, "", False, Nothing, "", False, 0, 0, False, Date.MinValue, "", "", 0, False, objItem.m_szDescription, False, objUseEcr.EcrLocation,
                                                                                        cTransItem.eAddSource.ePepper,
                                                                                    0, bCalcFlag, "", 0R, System.DateTime.MinValue, False, True, "", 0, 0, False)
                                                    ' The added line is tagged with the order's line key
                                                    ' and reference, so it can be matched to its order
                                                    ' line later, as GetItemFromPepperLineKey does
                                                    ' below. The held flag also comes from the order.
                                                    objPLUItem.PepperLineKey = objItem.m_szLineKey
                                                    objPLUItem.PepperReference = objItem.m_szPepperReference
                                                    objPLUItem.ItemHeld = objItem.m_bItemHeld
                                                    objResult.m_arrItems.Add(objPLUItem)
                                                    ' The line is queued with its PLU record only when
                                                    ' bDeductStock is set. The deduction itself waits
                                                    ' until the end of the method.
                                                    If bDeductStock Then
                                                        arrDeductstockItems.Add(New cDeductStockItem(objPLUItem, objRec))
                                                    End If
                                                    If objItem.m_arrCondiments IsNot Nothing Then
                                                        If objItem.m_arrCondiments.Length > 0 Then
                                                            ' Condiments are added under the parent line, with
                                                            ' objPLUItem passed as the parent argument, and only
                                                            ' when not deleted. A deleted condiment of a new
                                                            ' product is skipped without a log entry. Condiment
                                                            ' keys are not checked against hExistingKeys in this
                                                            ' branch, and each condiment takes its parent's held
                                                            ' flag rather than its own. A missing condiment PLU
                                                            ' records an error, but the remaining condiments are
                                                            ' still added.
                                                            For Each objCondiment As cPepperRequests.cPosLinkOrder.cPosLinkOrderItem In objItem.m_arrCondiments
                                                                If objCondiment.m_bDeleted = False Then
                                                                    If objCondiment.m_bIsOtherItem = False Then

                                                                        objRec = objPlu.FindCache(objCondiment.m_lOffset)
                                                                        If objRec IsNot Nothing Then
                                                                            EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction Adding Condiment : " & objCondiment.m_lOffset & " Val: " & objCondiment.m_dTotalValue)
                                                                            SetPepperItemDefaults(objCondiment, objUseEcr)
                                                                            Dim objPLUItem2 As EposDatabase.cTransItem = AddPLUToTransaction(objTrans, Nothing, CurrencySymbol, objCondiment.m_iQuantity, 0, objRec, objCondiment.m_dTotalValue, objCurrClerk, objUseEcr, "", objPLUItem, "", False, True, Nothing,
                                                                                    objCondiment.m_iPriceLevel, Nothing, Nothing, 0, False, objCondiment.m_iPrintGroupNo, 0, False, False, "", 0, objCondiment.m_dWeight, objCondiment.m_iModiferNo, Nothing, "", False, Nothing, "", False, 0, 0, False, Date.MinValue, "", "", 0, False, objCondiment.m_szDescription, False, objUseEcr.EcrLocation, cTransItem.eAddSource.ePepper,
                                                                                    0, False, "", 0R, System.DateTime.MinValue, False, False, "", 0, 0, False)
                                                                            objPLUItem2.PepperLineKey = objCondiment.m_szLineKey
                                                                            objPLUItem2.PepperReference = objCondiment.m_szPepperReference
                                                                            objPLUItem2.ItemHeld = objPLUItem.ItemHeld
                                                                            objResult.m_arrItems.Add(objPLUItem2)
                                                                            If bDeductStock Then
                                                                                arrDeductstockItems.Add(New cDeductStockItem(objPLUItem2, objRec))
                                                                            End If
                                                                        Else
                                                                            objResult.AddError(szAppPath, eLogid, objCondiment.m_szLineKey, "Plu", "Plu " & objCondiment.m_lOffset & " Not Found")
                                                                        End If

                                                                    Else
                                                                        If objCondiment.m_iOtherItemType <> 0 Then
                                                                            HandleOtherItemLine(objCondiment, objTrans)
                                                                        Else
                                                                            objResult.AddError(szAppPath, eLogid, objCondiment.m_szLineKey, "otheritem", "No OtherItemType Specified")
                                                                        End If
                                                                    End If
                                                                End If
                                                            Next
                                                        End If
                                                    End If
                                                    If objResult.HasError = False Then
                                                        If bCalcFlag = False Then
                                                            objTrans.CheckAutoApplyAdjustents(szAppPath, Nothing, CurrencySymbolFormatted, objCurrClerk, objUseEcr, Nothing, Nothing, Nothing, Nothing, objKeyEventArgs.SecurityClerkOverride, True, objUseEcr.EcrLocation)
                                                        End If
                                                    End If
                                                Else
                                                    objResult.AddError(szAppPath, eLogid, objItem.m_szLineKey, "Plu", "Plu " & objItem.m_lOffset & " Not Found")
                                                End If
                                            Else
                                                If objItem.m_iOtherItemType <> 0 Then
                                                    HandleOtherItemLine(objItem, objTrans)
                                                Else
                                                    objResult.AddError(szAppPath, eLogid, objItem.m_szLineKey, "otheritem", "No OtherItemType Specified")
                                                End If
                                            End If
                                        End If
                                    Else
                                        DoJsonErrorCorrect(objResult, objTrans, szAppPath, eLogid, objItem, objCurrClerk, objUseEcr, objKeyEventArgs, objRearDisplay, objSalesBroadcast, objCCTVDevice, bDeductStock)
                                    End If
                                    ' This runs for every product line, new or existing. Any
                                    ' condiment whose key is already on the transaction goes to
                                    ' DoJsonErrorCorrect, so a change to a condiment under a
                                    ' product sent earlier is still picked up. For a new product,
                                    ' its condiments are not in the key snapshot, so nothing
                                    ' happens here.
                                    If objItem.m_arrCondiments IsNot Nothing Then
                                        If objItem.m_arrCondiments.Length > 0 Then
                                            For Each objCondiment As cPepperRequests.cPosLinkOrder.cPosLinkOrderItem In objItem.m_arrCondiments
                                                If hExistingKeys.ContainsKey(objCondiment.m_szLineKey) Then
                                                    DoJsonErrorCorrect(objResult, objTrans, szAppPath, eLogid, objCondiment, objCurrClerk, objUseEcr, objKeyEventArgs, objRearDisplay, objSalesBroadcast, objCCTVDevice, bDeductStock)
                                                End If
                                            Next
                                        End If
                                    End If
                                ' These types are only queued here. Their lists are applied after
                                ' the loop, so every adjustment, age check, tip, donation, payment
                                ' and change line goes onto a transaction that already holds all
                                ' of this order's products.
                                Case EposDatabase.cTransItem.eLineTypes.eMedia
                                    arrItems.Add(objItem)
                                Case EposDatabase.cTransItem.eLineTypes.eAdjustment
                                    arrAdjustmentItems.Add(objItem)
                                Case EposDatabase.cTransItem.eLineTypes.eChange
                                    arrChangeItems.Add(objItem)
                                Case EposDatabase.cTransItem.eLineTypes.eAgeVerifyPass
                                    arrAgeVerifyPass.Add(objItem)
                                Case EposDatabase.cTransItem.eLineTypes.eAgeVerifyFail
                                    arrAgeVerifyFail.Add(objItem)
                                Case EposDatabase.cTransItem.eLineTypes.eTip
                                    arrTip.Add(objItem)

                                Case EposDatabase.cTransItem.eLineTypes.eEFTCharityDonation
                                    arrDonation.Add(objItem)
                                ' Any other line type is logged with its numeric value and
                                ' ignored.
                                Case Else
                                    EposDatabase.cLog.Log(szAppPath, eLogid, "AddJSONItemsToTransaction Type: " & objItem.m_eLineType & " Not Handled")
                            End Select
                        Next
                    End If
                End If

                If arrAdjustmentItems.Count > 0 Then
                    For Each objItem As cPepperRequests.cPosLinkOrder.cPosLinkOrderItem In arrAdjustmentItems
                        ' Adjustments flagged as subtotal adjustments are never added from the
                        ' order; they are logged and skipped. The CalcSubTotalAdjustments stage
                        ' further down deals with subtotal adjustments on the transaction.
                        If hExistingKeys.ContainsKey(objItem.m_szLineKey) = False Then
                            If objItem.m_bDeleted = False Then
                                If objItem.m_bSubTotalAdjustment = False Then
                                    EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction Adding Adjustment : " & objItem.m_lOffset & " Val: " & objItem.m_dTotalValue)
                                    SetPepperItemDefaults(objItem, objUseEcr)
                                    ' bCalcFlag chooses between the till working the adjustment
                                    ' out (TriggerAdjustment by offset) and taking the order's
                                    ' value as given (AddDiscount). It is True by default, False
                                    ' when bAssumePepper is set, and overridden by Not
                                    ' m_bDirectDiscount whenever m_bDirectSpecified is set. For
                                    ' example, a bAssumePepper order with DirectSpecified True and
                                    ' DirectDiscount False still goes to TriggerAdjustment. An
                                    ' order with bAssumePepper False but DirectSpecified and
                                    ' DirectDiscount both True goes to AddDiscount.
                                    Dim bCalcFlag As Boolean = True
                                    If bAssumePepper Then
                                        bCalcFlag = False
                                    End If
                                    If objItem.m_bDirectSpecified Then
                                        bCalcFlag = Not objItem.m_bDirectDiscount
                                    End If

                                    ' TriggerAdjustment can return several lines. On success the
                                    ' whole call counts as one change, and each returned line gets
                                    ' the same line key, reference, reward ID, user, card points
                                    ' and voucher details, so all of them point back to this order
                                    ' line. An eError return code records ErrorText against the
                                    ' line.
                                    If bCalcFlag Then
                                        Dim objResult8 As EposDatabase.cTransaction.cAdjustmentResult = objTrans.TriggerAdjustment(szAppPath, 0, Nothing, CurrencySymbolFormatted, objCurrClerk, objUseEcr, objItem.m_lOffset, Nothing, Nothing, Nothing, False, False, False, Nothing, "", 0, CType(objItem.m_iVoucherSystem, FunctionFlags.cRedeemWebVoucher.enumVoucherSystem), "", 0, 0, True, False, 0, objUseEcr.EcrLocation, 0, 0, 0, False)
                                        If objResult8.ReturnCode = EposDatabase.cTransaction.enumErrorStatus.eError Then
                                            objResult.AddError(szAppPath, eLogid, objItem.m_szLineKey, "Adjustments", objResult8.ErrorText)
                                        Else
                                            objResult.m_iChanges += 1
                                            If objResult8.AdjustmentLines IsNot Nothing Then
                                                If objResult8.AdjustmentLines.Count > 0 Then
                                                    For Each objAdjustResult As EposDatabase.cTransItem In objResult8.AdjustmentLines
                                                        objAdjustResult.PepperLineKey = objItem.m_szLineKey
                                                        objAdjustResult.PepperReference = objItem.m_szPepperReference
                                                        objAdjustResult.PepperRewardID = objItem.m_szPepperRewardID
                                                        objAdjustResult.UserID = objItem.UserId
                                                        objAdjustResult.CardPointsUsed = objItem.m_iCardPointsUsed
                                                        objAdjustResult.VoucherCodeUsed = objItem.m_szvouchercode
                                                        objAdjustResult.VoucherSystem = objItem.m_iVoucherSystem
                                                        objResult.m_arrItems.Add(objAdjustResult)
                                                    Next
                                                End If
                                            End If
                                        End If
                                    Else
                                        ' For the AddDiscount route, the order names the lines the
                                        ' discount applies to. GetAdjustmentKeys gives their line
                                        ' keys, and each is resolved to a transaction line; keys
                                        ' with no matching line are skipped. arrExistingItems
                                        ' stays Nothing when none match, and that is what
                                        ' AddDiscount then receives. For example, keys A and B
                                        ' where only A is on the transaction pass a one-item list.
                                        Dim objExistingItemKeys As ArrayList = objOrder.GetAdjustmentKeys(objItem.m_szLineKey)
                                        Dim arrExistingItems As ArrayList = Nothing
                                        If objExistingItemKeys.Count > 0 Then
                                            For Each szLineKey As String In objExistingItemKeys
                                                Dim objExisitingTransItem As EposDatabase.cTransItem = objTrans.GetItemFromPepperLineKey(szLineKey)
                                                If objExisitingTransItem IsNot Nothing Then
                                                    If arrExistingItems Is Nothing Then arrExistingItems = New ArrayList
                                                    arrExistingItems.Add(objExisitingTransItem)
                                                End If
                                            Next
                                        End If


                                        Dim objDiscResult As EposDatabase.cTransaction.AddDiscountResult = objTrans.AddDiscount(Nothing, objCurrClerk, objItem.m_lOffset, objItem.m_szDescription, objItem.m_dTotalValue, objUseEcr,
                                                                        Nothing, Nothing, Nothing, Nothing, arrExistingItems, objUseEcr.EcrLocation, cTransItem.eAddSource.ePepper, CurrencySymbolFormatted, objItem.m_szPepperRewardID,
                                                                        CType(objItem.m_iVoucherSystem, FunctionFlags.cRedeemWebVoucher.enumVoucherSystem), objItem.m_szvouchercode, 0, False,
                                                                        szAppPath, "AddJSONItemsToTransaction")
                                        ' A change is counted only when AddDiscount returns a
                                        ' line. A result with no error and no line adds nothing to
                                        ' the result.
                                        If objDiscResult.m_bError Then
                                            objResult.AddError(szAppPath, eLogid, objItem.m_szLineKey, "Adjustments", objDiscResult.m_szError)
                                        Else
                                            If objDiscResult.m_objDiscitem IsNot Nothing Then
                                                objResult.m_iChanges += 1
                                                objDiscResult.m_objDiscitem.PepperLineKey = objItem.m_szLineKey
                                                objDiscResult.m_objDiscitem.PepperReference = objItem.m_szPepperReference
                                                objDiscResult.m_objDiscitem.PepperRewardID = objItem.m_szPepperRewardID
                                                objDiscResult.m_objDiscitem.UserID = objItem.UserId
                                                objDiscResult.m_objDiscitem.CardPointsUsed = objItem.m_iCardPointsUsed
                                                objDiscResult.m_objDiscitem.VoucherCodeUsed = objItem.m_szvouchercode
                                                objDiscResult.m_objDiscitem.VoucherSystem = objItem.m_iVoucherSystem
                                                objResult.m_arrItems.Add(objDiscResult.m_objDiscitem)
                                            End If
                                        End If

                                    End If
                                Else
                                    EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction Ignore Subtotal Adjustment : " & objItem.m_lOffset & " Val: " & objItem.m_dTotalValue)

                                End If
                            End If
                        Else
                            ' An adjustment whose key is already on the transaction is passed to
                            ' DoJsonErrorCorrect whatever its deleted flag, the same as the
                            ' first-pass line types.
                            DoJsonErrorCorrect(objResult, objTrans, szAppPath, eLogid, objItem, objCurrClerk, objUseEcr, objKeyEventArgs, objRearDisplay, objSalesBroadcast, objCCTVDevice, bDeductStock)
                        End If
                    Next
                End If

                ' Age verify lines pass the order's offset through CInt, which throws for an
                ' offset beyond Integer range. The add call gets True here for a pass and False in
                ' the fail loop below. m_iChanges is counted before the add, so it rises even when
                ' AddAgeVerifyLine returns Nothing; only a returned line goes into the result
                ' list.
                If arrAgeVerifyPass.Count > 0 Then

                    For Each objItem As cPepperRequests.cPosLinkOrder.cPosLinkOrderItem In arrAgeVerifyPass
                        If hExistingKeys.ContainsKey(objItem.m_szLineKey) = False Then
                            If objItem.m_bDeleted = False Then
                                SetPepperItemDefaults(objItem, objUseEcr)
                                EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction Adding Age Verify : " & objItem.m_lOffset & " Val: " & objItem.m_dTotalValue)
                                objResult.m_iChanges += 1
                                Dim objCharTransItem = objTrans.AddAgeVerifyLine(Nothing, "", CInt(objItem.m_lOffset), True, objCurrClerk, objUseEcr, Nothing, Nothing, Nothing, Nothing, 0)
                                If objCharTransItem IsNot Nothing Then
                                    objResult.m_arrItems.Add(objCharTransItem)
                                End If
                            End If
                        Else
                            DoJsonErrorCorrect(objResult, objTrans, szAppPath, eLogid, objItem, objCurrClerk, objUseEcr, objKeyEventArgs, objRearDisplay, objSalesBroadcast, objCCTVDevice, bDeductStock)
                        End If
                    Next
                End If

                If arrAgeVerifyFail.Count > 0 Then

                    For Each objItem As cPepperRequests.cPosLinkOrder.cPosLinkOrderItem In arrAgeVerifyFail
                        If hExistingKeys.ContainsKey(objItem.m_szLineKey) = False Then
                            If objItem.m_bDeleted = False Then
                                SetPepperItemDefaults(objItem, objUseEcr)
                                EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction Adding Age Verify Fail : " & objItem.m_lOffset & " Val: " & objItem.m_dTotalValue)
                                objResult.m_iChanges += 1
                                Dim objCharTransItem = objTrans.AddAgeVerifyLine(Nothing, "", CInt(objItem.m_lOffset), False, objCurrClerk, objUseEcr, Nothing, Nothing, Nothing, Nothing, 0)
                                If objCharTransItem IsNot Nothing Then
                                    objResult.m_arrItems.Add(objCharTransItem)
                                End If
                            End If
                        Else
                            DoJsonErrorCorrect(objResult, objTrans, szAppPath, eLogid, objItem, objCurrClerk, objUseEcr, objKeyEventArgs, objRearDisplay, objSalesBroadcast, objCCTVDevice, bDeductStock)
                        End If
                    Next
                End If

                ' Tips follow the age-verify pattern, with the tip value taken as given. A
                ' returned tip line is tagged with the order line key and reference, as product
                ' lines are.
                If arrTip.Count > 0 Then

                    For Each objItem As cPepperRequests.cPosLinkOrder.cPosLinkOrderItem In arrTip
                        If hExistingKeys.ContainsKey(objItem.m_szLineKey) = False Then
                            If objItem.m_bDeleted = False Then
                                SetPepperItemDefaults(objItem, objUseEcr)
                                EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction Adding Tip : " & objItem.m_lOffset & " Val: " & objItem.m_dTotalValue)
                                objResult.m_iChanges += 1
                                Dim objTipTransItem = objTrans.AddTip(Nothing, CurrencySymbolFormatted, objItem.m_dTotalValue, objCurrClerk, objUseEcr, Nothing, Nothing, Nothing, Nothing, 0, 0, objUseEcr.EcrLocation, cTransItem.eAddSource.ePepper)
                                If objTipTransItem IsNot Nothing Then
                                    objTipTransItem.PepperLineKey = objItem.m_szLineKey
                                    objTipTransItem.PepperReference = objItem.m_szPepperReference
                                    objResult.m_arrItems.Add(objTipTransItem)
                                End If

                            End If
                        Else
                            DoJsonErrorCorrect(objResult, objTrans, szAppPath, eLogid, objItem, objCurrClerk, objUseEcr, objKeyEventArgs, objRearDisplay, objSalesBroadcast, objCCTVDevice, bDeductStock)
                        End If
                    Next
                End If


                ' Vouchers are handled only if nothing so far has failed, and gift card vouchers
                ' are passed over here entirely. A voucher with a code and no deleted flag is
                ' redeemed only when GetVoucherItems finds no line for that system and code, so
                ' resending an order does not redeem it twice. Each discount line the redemption
                ' returns counts as a change. bCalcOnly is passed on to RedeemWebVoucherProc.
                If objResult.HasError = False Then
                    If arrVoucherItems.Count > 0 Then
                        For Each objVoucherItem As cPepperRequests.cPosLinkOrder.cPosLinkVoucherItem In arrVoucherItems
                            If objVoucherItem.m_szVoucherCode IsNot Nothing Then
                                If objVoucherItem.m_szVoucherCode.Length > 0 Then
                                    Dim eSystem As FunctionFlags.cRedeemWebVoucher.enumVoucherSystem = CType(objVoucherItem.m_iVoucherSystem, FunctionFlags.cRedeemWebVoucher.enumVoucherSystem)
                                    If eSystem <> EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eGiftCard Then
                                        If objVoucherItem.m_bDeleted = False Then
                                            Dim arrVouch2 As ArrayList = objTrans.GetVoucherItems(eSystem, objVoucherItem.m_szVoucherCode)
                                            If arrVouch2.Count = 0 Then
                                                'cancellation of a voucher is not retrospective  - so as it is cancelled on web - it is NOT 
                                                ' cancelled if we have it on till. (Prob only affects demo data)
                                                Dim objRedeemResult As cRedeemVoucherResult = RedeemWebVoucherProc(eSystem, Nothing, Nothing, objTrans, False, objVoucherItem.m_szVoucherCode, True, objCurrClerk, objKeyEventArgs, Nothing, True, Nothing, Nothing, Nothing, objUseEcr, bCalcOnly)
                                                If objRedeemResult.iRetCode = EngineEnums.eNumRetCode.ResultError Then
                                                    objResult.AddError(szAppPath, eLogid, objVoucherItem.m_szLineKey, "VOUCHERS", objRedeemResult.szText)
                                                Else
                                                    If objRedeemResult.m_arrDiscLines IsNot Nothing Then
                                                        objResult.m_iChanges += objRedeemResult.m_arrDiscLines.Count
                                                    End If
                                                End If

                                            End If
                                        Else
                                            ' A deleted voucher error-corrects every line the
                                            ' transaction holds for that system and code, counting
                                            ' each as a change. If none are held, nothing happens.
                                            Dim arrVouch2 As ArrayList = objTrans.GetVoucherItems(eSystem, objVoucherItem.m_szVoucherCode)
                                            If arrVouch2.Count > 0 Then
                                                For Each objExistingVoucher As cTransItem In arrVouch2
                                                    objResult.m_iChanges += 1
                                                    cLog.Log(szAppPath, eLogid, "Error Correct Item: " & objExistingVoucher.Offset & " " & objExistingVoucher.Description & " " & objExistingVoucher.TotalValue)
                                                    ErrorCorrectItem(Nothing, objExistingVoucher, cTransItem.eCorrectionType.eError, True, False, False, objTrans, False, objCurrClerk, objKeyEventArgs, Nothing, True, False, False, Nothing, objUseEcr, objSalesBroadcast, objRearDisplay, objCCTVDevice, True, CurrentMode, bDeductStock)
                                                Next
                                            End If

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                ' When this call has made any change and the transaction is already subtotalled,
                ' its subtotal lines are removed. The ForceSubTotal and payment stages below call
                ' PrepareSubTotal whenever DoneSubTotal is False. A resend that changed nothing
                ' leaves the subtotal in place.
                If objResult.m_iChanges > 0 Then
                    If objTrans.DoneSubTotal Then
                        objTrans.RemoveSubTotalLines(szAppPath, eLogid, Nothing, CurrencySymbolFormatted, Nothing, objCurrClerk, objUseEcr, objSalesBroadcast, False, Nothing, objRearDisplay, objCCTVDevice)
                    End If
                End If

                ' Service charge status from the order works as follows. eRemove removes the
                ' charge once and counts a change only when RemoveServiceCharge reports success.
                ' eDontRemove only clears the ServiceChargeRemoved flag and counts a change. Any
                ' other status leaves the transaction alone. This runs after products and before
                ' subtotal adjustments, which also read the eRemove status.
                Select Case objOrder.ServiceChargeRemovedStatus
                    Case cPepperRequests.cPosLinkOrder.eRemoveServiceChargeStatus.eRemove
                        If objTrans.ServiceChargeRemoved = False Then
                            If objTrans.RemoveServiceCharge(szAppPath, EposDatabase.cLog.eLogType.ePepper, Nothing, CurrencySymbolFormatted, objCurrClerk, objUseEcr, Nothing, Nothing, Nothing, Nothing, True, 0) Then
                                objResult.m_iChanges += 1
                            End If
                        End If

                    Case cPepperRequests.cPosLinkOrder.eRemoveServiceChargeStatus.eDontRemove
                        If objTrans.ServiceChargeRemoved Then
                            objTrans.ServiceChargeRemoved = False
                            objResult.m_iChanges += 1
                        End If

                End Select


                ' Donations are added after the service charge decision and before subtotal
                ' adjustments. As with tips, the change count rises before the add. The terminal
                ' location is passed as a Boolean that is True for any non-zero EcrLocation.
                If arrDonation.Count > 0 Then

                    For Each objItem As cPepperRequests.cPosLinkOrder.cPosLinkOrderItem In arrDonation
                        If hExistingKeys.ContainsKey(objItem.m_szLineKey) = False Then
                            If objItem.m_bDeleted = False Then
                                SetPepperItemDefaults(objItem, objUseEcr)
                                EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction Adding Charity Donation : " & objItem.m_lOffset & " Val: " & objItem.m_dTotalValue)
                                objResult.m_iChanges += 1
                                Dim objDonationTransItem = objTrans.AddEFTCharityDonation(Nothing, CurrencySymbolFormatted, objItem.m_dTotalValue, objCurrClerk, objUseEcr, Nothing, Nothing, Nothing, Nothing, 0, 0, objUseEcr.EcrLocation <> 0, 0)
                                If objDonationTransItem IsNot Nothing Then
                                    objDonationTransItem.PepperLineKey = objItem.m_szLineKey
                                    objDonationTransItem.PepperReference = objItem.m_szPepperReference
                                    objResult.m_arrItems.Add(objDonationTransItem)
                                End If

                            End If

                        Else
                            DoJsonErrorCorrect(objResult, objTrans, szAppPath, eLogid, objItem, objCurrClerk, objUseEcr, objKeyEventArgs, objRearDisplay, objSalesBroadcast, objCCTVDevice, bDeductStock)
                        End If
                    Next
                End If

                ' With CalcSubTotalAdjustments on, bPurge is True only when the order asks for the
                ' service charge to be removed. If this call changed nothing, adjustments are
                ' calculated only when the transaction has none, and they count as a change if any
                ' appear, so an unchanged resend does not redo them. If anything changed, existing
                ' subtotal adjustment lines are removed and recalculated from scratch.
                If objResult.HasError = False Then
                    If (objOrder.CalcSubTotalAdjustments) Then
                        Dim bPurge As Boolean = False
                        If objOrder.ServiceChargeRemovedStatus = cPepperRequests.cPosLinkOrder.eRemoveServiceChargeStatus.eRemove Then
                            bPurge = True
                        End If
                        If objResult.m_iChanges = 0 Then
                            If objTrans.HasSubTotalAdjustments = False Then
                                CalcSubTotalAdjustmentsProc(Nothing, szAppPath, objTrans, objCurrClerk, objSalesBroadcast, Nothing, objRearDisplay, objCCTVDevice, objUseEcr, objKeyEventArgs,
                                                             True, CurrentMode, False, , bPurge)
                                If objTrans.HasSubTotalAdjustments Then
                                    objResult.m_iChanges += 1
                                End If
                            End If
                        Else
                            If objTrans.HasSubTotalAdjustments Then
                                objTrans.RemoveSubTotalAdjustmentLines(szAppPath, eLogid, Nothing, CurrencySymbolFormatted, objCurrClerk, objUseEcr, objSalesBroadcast, Nothing, objRearDisplay, objCCTVDevice, False, objKeyEventArgs.SecurityClerkOverride)
                            End If
                            CalcSubTotalAdjustmentsProc(Nothing, szAppPath, objTrans, objCurrClerk, objSalesBroadcast, Nothing, objRearDisplay, objCCTVDevice, objUseEcr, objKeyEventArgs,
                                                            True, CurrentMode, False, eLogid, bPurge)
                        End If
                    Else
                        'if we have added anything into the trans and we are not calculating sub total ajustments then remove any lines
                        If objResult.m_iChanges > 0 Then
                            If objTrans.HasSubTotalAdjustments Then
                                objTrans.RemoveSubTotalAdjustmentLines(szAppPath, eLogid, Nothing, CurrencySymbolFormatted, objCurrClerk, objUseEcr, objSalesBroadcast, Nothing, objRearDisplay, objCCTVDevice, False, objKeyEventArgs.SecurityClerkOverride)
                                bGotSubTotal = True
                            End If
                        End If
                    End If
                End If

                ' ForceSubTotal subtotals the sale even when the order carries no payment.
                ' PrepareSubTotal is skipped if the transaction is already subtotalled.
                If objResult.HasError = False Then
                    If objOrder.ForceSubTotal Then
                        If objTrans.DoneSubTotal = False Then
                            PrepareSubTotal(, szAppPath, False, objTrans, objCurrClerk, , , , , objUseEcr, objKeyEventArgs,
                                                    True, False, bGotSubTotal)
                        End If
                    End If

                    ' For payments, the transaction is subtotalled at most once, just before the
                    ' first payment whose media record is found, and only if it is not already
                    ' subtotalled. hMediaCardMapper is created once for the loop and consulted for
                    ' each payment that names a card type.
                    If arrItems.Count > 0 Then

                        Dim bDoneSubTotalprep As Boolean = False
                        Dim hMediaCardMapper As New EposDatabase.cEFTCardMappings
                        For Each objItem As cPepperRequests.cPosLinkOrder.cPosLinkOrderItem In arrItems
                            If hExistingKeys.ContainsKey(objItem.m_szLineKey) = False Then
                                If objItem.m_bDeleted = False Then
                                    EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction Adding Media : " & objItem.m_lOffset & " Val: " & objItem.m_dTotalValue)
                                    ' A payment card type can swap the media. When CheckSwapMedia
                                    ' returns a swap media number above 0, the item's offset is
                                    ' overwritten and that media is read instead. For example,
                                    ' offset 3 with a card type mapped to 8 is applied as media 8,
                                    ' and if 8 is not in the cache the error reports "Media 8 Not
                                    ' Found". A swap of 0 or a Nothing result keeps the original
                                    ' media.
                                    objMediaRec = objMedia.FindCache(objItem.m_lOffset)
                                    If objMediaRec IsNot Nothing Then
                                        If objItem.m_szPaymentCardType IsNot Nothing Then
                                            If objItem.m_szPaymentCardType.Length > 0 Then
                                                Dim objSwap As EposDatabase.cEFTCardMappings.CheckSwapMediaResult = hMediaCardMapper.CheckSwapMedia(szAppPath, objItem.m_szPaymentCardType)
                                                If objSwap IsNot Nothing Then
                                                    If objSwap.m_lSwapMedia > 0 Then
                                                        objItem.m_lOffset = objSwap.m_lSwapMedia
                                                        objMediaRec = objMedia.FindCache(objItem.m_lOffset)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If

                                    If objMediaRec IsNot Nothing Then
                                        SetPepperItemDefaults(objItem, objUseEcr)
                                        If bDoneSubTotalprep = False Then
                                            If objTrans.DoneSubTotal = False Then
                                                PrepareSubTotal(, szAppPath, False, objTrans, objCurrClerk, , , , , objUseEcr, objKeyEventArgs, True, False, bGotSubTotal)
                                            End If
                                            bDoneSubTotalprep = True
                                        End If


                                        ' dMediaValue is the order's payment amount as given.
                                        ' objProcResult starts as OK, and objCardReturn is filled
                                        ' with neutral values (no card reader, empty texts)
                                        ' carrying that amount. This way, media types that skip
                                        ' ProcessMediaType still have both objects ready for
                                        ' ApplyMediaToTrans.
                                        Dim dMediaValue As Double = objItem.m_dTotalValue
                                        Dim objMediaRecGuestDetail As EposDatabase.cMediaRec = Nothing
                                        Dim objProcResult As New cProcessMediaResult
                                        objProcResult.iRetCode = EngineEnums.eNumRetCode.ResultOK

                                        Dim objCardReturn As New cMediaCardResult
                                        objCardReturn.m_eReaderType = EposDatabase.cKeyboardWedge.ReaderTypes.eNoCardType
                                        objCardReturn.m_dValue = dMediaValue
                                        objCardReturn.m_szGuestName = String.Empty
                                        objCardReturn.m_szCardRedeemedOn = String.Empty
                                        objCardReturn.m_szJournalText = String.Empty
                                        objCardReturn.m_szAuthCode = String.Empty

                                        If objProcResult.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                                            Select Case objMediaRec.MediaType
                                                ' The media types listed here go straight to
                                                ' ApplyMediaToTrans with the OK result set above.
                                                ' Every other type first passes
                                                ' CheckMediaTrainingFlags and, if still OK,
                                                ' ProcessMediaType, which can replace objProcResult;
                                                ' the payment fails when the result is not ResultOK.
                                                ' bCalcOnly and the order's voucher, reference and
                                                ' lookup type are passed to ProcessMediaType.
                                                Case cMediaRec.eNumMediaTypes.eCashlessAuthCode, cMediaRec.eNumMediaTypes.eCheque, cMediaRec.eNumMediaTypes.eGuestLinkHotel, cMediaRec.eNumMediaTypes.eTabCard, cMediaRec.eNumMediaTypes.eGroupOnAccount, cMediaRec.eNumMediaTypes.ePepper

                                                Case Else
                                                    CheckMediaTrainingFlags(objProcResult, objMediaRec, objCurrClerk)
                                                    If objProcResult.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                                                        objProcResult = ProcessMediaType(Nothing, szAppPath, objUseEcr, objMediaRec, dMediaValue, True, objItem.CardNo,
                                                        EposDatabase.cKeyboardWedge.ReaderTypes.eNoCardType, -1, False, objTrans, Nothing, True, objCurrClerk, objKeyEventArgs, Nothing, True, 1, m_eLastMediaMethod, Nothing, False, objUseEcr.EcrLocation, Nothing, False,
                                                        objRearDisplay, objSalesBroadcast, objCCTVDevice, False, False, cTransItem.eAddSource.ePepper, objItem.m_iVoucherSystem, objItem.m_szvouchercode, objCardReturn, False, objMediaRecGuestDetail, objItem.m_szPepperReference, objItem.m_iLookupType, bCalcOnly)
                                                    End If

                                            End Select

                                            ' Only an OK process result adds the payment.
                                            ' Otherwise, whatever text is left in objCardReturn
                                            ' becomes the line error.
                                            If objProcResult.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                                                cLog.Log(szAppPath, eLogid, "Start AddMedia")


                                                Dim paydec As New System.Decimal(dMediaValue)

                                                ' The amount is converted to Decimal for
                                                ' ApplyMediaToTrans. New Decimal(Double) keeps at
                                                ' most 15 significant digits of the Double.
                                                Dim arrRet As ArrayList = ApplyMediaToTrans(objProcResult, paydec, Nothing, objMediaRec, objMediaRecGuestDetail, objCurrClerk, objUseEcr, Nothing,
                                                                                         objRearDisplay, objSalesBroadcast, objCCTVDevice, objTrans,
                                                                                         objCardReturn, objKeyEventArgs, 0, 1, False, objUseEcr.EcrLocation, EposDatabase.cTransItem.eAddSource.ePepper, CType(objItem.m_iVoucherSystem, FunctionFlags.cRedeemWebVoucher.enumVoucherSystem), objItem.m_szvouchercode, bCalcOnly)

                                                dMediaValue = CDbl(paydec)

                                                ' ApplyMediaToTrans can return several lines for one
                                                ' payment, and only the first gets the order line
                                                ' key and reference. Every line goes into the
                                                ' result, adds its TotalValue to m_dTotalPayments
                                                ' and counts as a media change, and m_objPaymentItem
                                                ' ends up as the last line. Payments are counted in
                                                ' m_iMediaChanges, not m_iChanges, so they do not
                                                ' feed the subtotal decisions above.
                                                Dim bFirst As Boolean = True
                                                For Each objTransItem As EposDatabase.cTransItem In arrRet
                                                    If bFirst = True Then
                                                        objTransItem.PepperLineKey = objItem.m_szLineKey
                                                        objTransItem.PepperReference = objItem.m_szPepperReference
                                                    End If
                                                    objResult.m_arrItems.Add(objTransItem)

                                                    objResult.m_objPaymentItem = objTransItem
                                                    objResult.m_objMediaRec = objMediaRec
                                                    objResult.m_dTotalPayments += objTransItem.TotalValue
                                                    objResult.m_iMediaChanges += 1
                                                    bFirst = False
                                                Next

                                                EposDatabase.cLog.Log(szAppPath, eLogid, "End AddMedia")
                                            Else
                                                objResult.AddError(szAppPath, eLogid, objItem.m_szLineKey, "Medias", objCardReturn.m_szText)
                                            End If

                                        Else
                                            objResult.AddError(szAppPath, eLogid, objItem.m_szLineKey, "Medias", objCardReturn.m_szText)
                                        End If
                                        EposDatabase.cLog.Log(szAppPath, eLogid, "Out AddJSONItemsToTransaction Media Added")
                                    Else
                                        objResult.AddError(szAppPath, eLogid, objItem.m_szLineKey, "Medias", "Media " & objItem.m_lOffset & " Not Found")
                                    End If

                                End If

                            Else
                                ' A payment already on the transaction is touched only when the
                                ' order now marks it deleted. The matching line is then
                                ' error-corrected once, skipped if already corrected, and counted
                                ' as a media change. Unlike earlier stages, an existing payment
                                ' that is not deleted is not passed to DoJsonErrorCorrect.
                                If objItem.m_bDeleted Then
                                    Dim objExistingItem As EposDatabase.cTransItem = objTrans.GetItemFromPepperLineKey(objItem.m_szLineKey)
                                    If objExistingItem IsNot Nothing Then
                                        If objExistingItem.ErrorCorrected = False Then
                                            cLog.Log(szAppPath, eLogid, "Error Correct Item: " & objExistingItem.Offset & " " & objExistingItem.Description & " " & objExistingItem.TotalValue)
                                            ErrorCorrectItem(Nothing, objExistingItem, cTransItem.eCorrectionType.eError, True, False, False, objTrans, False, objCurrClerk, objKeyEventArgs, Nothing, True, False, False, Nothing, objUseEcr, objSalesBroadcast, objRearDisplay, objCCTVDevice, True, CurrentMode, bDeductStock)
                                            objResult.m_iMediaChanges += 1
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                If objResult.HasError = False Then
                    If arrChangeItems.Count > 0 Then
                        ' Totals are read once, before any change line is added, and reused for
                        ' every change line. On a negative type sale both totals are made
                        ' positive, so takings of -12.50 become 12.50, before they are passed to
                        ' AddChangeLine with the change value.
                        Dim objTotalResult As EposDatabase.cGetTotalsResult = objTrans.GetTotals(False)
                        Dim dTransTots As Double = objTotalResult.m_dTotalTakings
                        Dim dSaleTots As Double = objTotalResult.m_dSaleTotal

                        If objTrans.NegativeTypeSale Then
                            If dTransTots < 0.0# Then
                                dTransTots = dTransTots * -1
                            End If
                            If dSaleTots < 0.0# Then
                                dSaleTots = dSaleTots * -1
                            End If
                        End If

                        For Each objItem As cPepperRequests.cPosLinkOrder.cPosLinkOrderItem In arrChangeItems
                            If hExistingKeys.ContainsKey(objItem.m_szLineKey) = False Then
                                If objItem.m_bDeleted = False Then
                                    ' Change lines need a media record found by offset and, unlike
                                    ' payments, get no card-type swap.
                                    objMediaRec = objMedia.FindCache(objItem.m_lOffset)
                                    If objMediaRec IsNot Nothing Then
                                        SetPepperItemDefaults(objItem, objUseEcr)
                                        EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction Adding Change : " & objItem.m_lOffset & " Val: " & objItem.m_dTotalValue)
                                        ' Each change line reduces m_dTotalPayments by its
                                        ' TotalValue and counts as a media change. A deleted
                                        ' change line already on the transaction is
                                        ' error-corrected in the same way as a payment.
                                        objVoucherTransItem = objTrans.AddChangeLine(Nothing, CurrencySymbolFormatted, objMediaRec, objCurrClerk, objUseEcr, objItem.m_dTotalValue, Nothing, Nothing, Nothing, Nothing, dTransTots, dSaleTots, BaseCurrency)
                                        objVoucherTransItem.PepperLineKey = objItem.m_szLineKey
                                        objVoucherTransItem.PepperReference = objItem.m_szPepperReference
                                        objResult.m_arrItems.Add(objVoucherTransItem)
                                        objResult.m_dTotalPayments -= objVoucherTransItem.TotalValue
                                        objResult.m_iMediaChanges += 1
                                    Else
                                        objResult.AddError(szAppPath, eLogid, objItem.m_szLineKey, "Medias", "Media " & objItem.m_lOffset & " Not Found")
                                    End If
                                End If
                            Else
                                If objItem.m_bDeleted Then
                                    Dim objExistingItem As EposDatabase.cTransItem = objTrans.GetItemFromPepperLineKey(objItem.m_szLineKey)
                                    If objExistingItem IsNot Nothing Then
                                        If objExistingItem.ErrorCorrected = False Then
                                            cLog.Log(szAppPath, eLogid, "Error Correct Item: " & objExistingItem.Offset & " " & objExistingItem.Description & " " & objExistingItem.TotalValue)
                                            ErrorCorrectItem(Nothing, objExistingItem, cTransItem.eCorrectionType.eError, True, False, False, objTrans, False, objCurrClerk, objKeyEventArgs, Nothing, True, False, False, Nothing, objUseEcr, objSalesBroadcast, objRearDisplay, objCCTVDevice, True, CurrentMode, bDeductStock)
                                            objResult.m_iMediaChanges += 1
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                ' Receipt text lines follow the add-or-correct pattern but are tagged with the
                ' line key only. They are not put in the result list and do not count as changes,
                ' and they come after every stage that reads the change counts.
                If objResult.HasError = False Then
                    If objOrder.m_arrReceiptTextItems IsNot Nothing Then
                        If objOrder.m_arrReceiptTextItems.Length > 0 Then
                            For Each objItem As cPepperRequests.cPosLinkOrder.cPosLinkReceiptTextItem In objOrder.m_arrReceiptTextItems
                                If objItem IsNot Nothing Then
                                    If hExistingKeys.ContainsKey(objItem.m_szLineKey) = False Then
                                        If objItem.m_bDeleted = False Then
                                            EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction Adding ReceiptText")
                                            Dim objPTransitem As EposDatabase.cTransItem = objTrans.AddReceiptFooterText(objUseEcr, objCurrClerk, objItem.m_arrLines)
                                            If objPTransitem IsNot Nothing Then
                                                objPTransitem.PepperLineKey = objItem.m_szLineKey
                                            End If
                                        End If
                                    Else
                                        If objItem.m_bDeleted Then
                                            Dim objExistingItem As EposDatabase.cTransItem = objTrans.GetItemFromPepperLineKey(objItem.m_szLineKey)
                                            If objExistingItem IsNot Nothing Then
                                                If objExistingItem.ErrorCorrected = False Then
                                                    cLog.Log(szAppPath, eLogid, "Error Correct Item: " & objExistingItem.Offset & " " & objExistingItem.Description & " " & objExistingItem.TotalValue)
                                                    ErrorCorrectItem(Nothing, objExistingItem, cTransItem.eCorrectionType.eError, True, False, False, objTrans, False, objCurrClerk, objKeyEventArgs, Nothing, True, False, False, Nothing, objUseEcr, objSalesBroadcast, objRearDisplay, objCCTVDevice, True, CurrentMode, bDeductStock)
                                                End If
                                            End If
                                        End If
                                    End If

                                End If
                            Next

                        End If
                    End If
                End If

                ' Kitchen text is handled exactly as receipt text, but through AddKPFooterText.
                If objResult.HasError = False Then
                    If objOrder.m_arrKPTextItems IsNot Nothing Then
                        If objOrder.m_arrKPTextItems.Length > 0 Then
                            For Each objItem As cPepperRequests.cPosLinkOrder.cPosLinkReceiptTextItem In objOrder.m_arrKPTextItems
                                If objItem IsNot Nothing Then
                                    If hExistingKeys.ContainsKey(objItem.m_szLineKey) = False Then
                                        If objItem.m_bDeleted = False Then
                                            EposDatabase.cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction Adding KPText : " & objItem.m_szText)
                                            Dim objKPTransitem As EposDatabase.cTransItem = objTrans.AddKPFooterText(objUseEcr, objCurrClerk, objItem.m_arrLines)
                                            If objKPTransitem IsNot Nothing Then
                                                objKPTransitem.PepperLineKey = objItem.m_szLineKey
                                            End If
                                        End If
                                    Else
                                        If objItem.m_bDeleted Then
                                            Dim objExistingItem As EposDatabase.cTransItem = objTrans.GetItemFromPepperLineKey(objItem.m_szLineKey)
                                            If objExistingItem IsNot Nothing Then
                                                If objExistingItem.ErrorCorrected = False Then
                                                    cLog.Log(szAppPath, eLogid, "Error Correct Item: " & objExistingItem.Offset & " " & objExistingItem.Description & " " & objExistingItem.TotalValue)
                                                    ErrorCorrectItem(Nothing, objExistingItem, cTransItem.eCorrectionType.eError, True, False, False, objTrans, False, objCurrClerk, objKeyEventArgs, Nothing, True, False, False, Nothing, objUseEcr, objSalesBroadcast, objRearDisplay, objCCTVDevice, True, CurrentMode, bDeductStock)
                                                End If
                                            End If
                                        End If

                                    End If

                                End If
                            Next
                        End If
                    End If
                End If

            End If

            ' A walk-in booking is made only when a reservation interface exists and the order has
            ' no booking ID, asks for a walk-in booking and is tracked to a table. The table's
            ' reservation reference is read from TablePlanDet using the track offset as TableNo.
            ' Without that reference, no booking is made.
            If (objResult.HasError = False) Then
                If m_objResInterface IsNot Nothing AndAlso objOrder.TableBookingId.Length = 0 AndAlso objOrder.AddWalkInBooking AndAlso objOrder.TrackType = EposDatabase.cTransaction.eTrackType.eTable Then
                    Dim szResTableRef As String = ""
                    Dim objTablePlan As New EposDatabase.cTablePlanDet
                    If objTablePlan.Open("Select * From TablePlanDet Where TableNo='" & objOrder.TrackOffset & "'", False) AndAlso objTablePlan.EOF = False Then
                        szResTableRef = objTablePlan.StringValue("ResTableRef")
                    End If
                    objTablePlan.Close()

                    'check if booking in a res that has a resid on trans
                    Dim arrTables As New ArrayList
                    If String.IsNullOrEmpty(szResTableRef) = False Then
                        ' The booking is for the current time, for the order's covers and with the
                        ' fixed duration of 120, on the one table FindTable returned. Allocation
                        ' and UpdateResInfo run only when the steps before them succeed. Failures
                        ' anywhere in this block add nothing to objResult, so the order still
                        ' succeeds.
                        Dim dtAvail As Date = Date.Now
                        Dim objTable As cResTableInterface.cTableInfo = m_objResInterface.FindTable(-1, CStr(objOrder.TrackOffset), szResTableRef)
                        If objTable IsNot Nothing Then
                            Dim objtableAvail As New cResTableInterface.cTableAvailInfo(objTable.TableNo, objTable.AreaId)
                            objtableAvail.m_szTableID = objTable.TableNo
                            objtableAvail.m_lAreaID = objTable.AreaId
                            objtableAvail.m_iCovers = objOrder.Covers
                            objtableAvail.m_dtTime = dtAvail
                            objtableAvail.m_iDuration = 120
                            objtableAvail.m_szTableName = objTable.TableName
                            objtableAvail.m_szDate = cUtilities.FormatDate(dtAvail)
                            objtableAvail.m_szTime = cUtilities.FormatTime(dtAvail, False)
                            arrTables.Add(objtableAvail)

                            Dim objTableBooking As cResTableInterface.cCreateBookingResult = m_objResInterface.CreateJoinedBooking(dtAvail, objOrder.Covers, arrTables, "", objOrder.TrackOffset)
                            ' The fields needed for allocation are copied from the created booking
                            ' into a cResult, the same type OpenTable returns in the next block,
                            ' so both routes share AllocateTableBooking and UpdateResInfo.
                            Dim objResult2 As New cResTableInterface.cResult With {.AreaID = objTableBooking.m_objBooking.AreaID,
                                                                           .BookingRef = objTableBooking.m_objBooking.BookingRef,
                                                                           .Covers = objTableBooking.m_objBooking.m_iCovers,
                                                                           .GuestName = objTableBooking.m_objBooking.GuestName,
                                                                           .ResCheckID = objTableBooking.m_objBooking.ResCheckID,
                                                                           .LoyaltyCardNo = objTableBooking.m_objBooking.LoyaltyCardNo,
                                                                           .PosTableNo = objTableBooking.m_objBooking.m_lPosTable,
                                                                           .ResTableRef = objTableBooking.m_objBooking.ResTableRef,
                                                                           .ResType = objTableBooking.m_objBooking.m_eResType}
                            Dim objResult3 As cResTableInterface.cResult = AllocateTableBooking(objTrans, objResult2, objTrans.Offset, "")
                            If objResult3 IsNot Nothing AndAlso objResult3.ErrorState = cResTableInterface.eNumErrorState.eNoError Then
                                UpdateResInfo(objUseEcr, objResult3, objTrans, Nothing, objCurrClerk, objKeyEventArgs, Nothing, objRearDisplay, objSalesBroadcast, objCCTVDevice, False, True)
                            End If
                        End If
                    End If
                End If

            End If
            ' An existing booking is opened only when the order gives a booking ID and the
            ' transaction has no ResCheckID yet. An eError from OpenTable becomes an order error
            ' with no line key, which sends the end of the method down the error path. Allocation
            ' problems after a successful open are not reported.
            If (objResult.HasError = False) Then
                If m_objResInterface IsNot Nothing AndAlso objTrans.ResCheckID.Length = 0 AndAlso objOrder.TableBookingId.Length > 0 Then


                    Dim objResult1 As cResTableInterface.cResult = m_objResInterface.OpenTable(m_ObjBaseForm, objTrans.Offset, objCurrClerk, objOrder.TableBookingId, objOrder.TableRef, False, gblOptions.cThisECR.BusinessDate, objTrans, True)
                    If objResult1 IsNot Nothing Then
                        If objResult1.ErrorState = cResTableInterface.eNumErrorState.eError Then
                            objResult.AddError(szAppPath, eLogid, "", "Tablebookingid", objResult1.ErrorMessage)
                        Else
                            Dim objResult2 As cResTableInterface.cResult = AllocateTableBooking(objTrans, objResult1, objTrans.Offset, "")
                            If objResult2 IsNot Nothing AndAlso objResult2.ErrorState = cResTableInterface.eNumErrorState.eNoError Then
                                UpdateResInfo(objUseEcr, objResult2, objTrans, Nothing, objCurrClerk, objKeyEventArgs, Nothing, objRearDisplay, objSalesBroadcast, objCCTVDevice, False, True)
                            End If
                        End If
                    End If
                End If
            End If
            ' Stock is deducted only here, for the lines queued while adding products. On success,
            ' deduction happens unless bCalcOnly is set. On error, it happens only when bNewOrder
            ' and bCalcOnly are both False, so an existing order still deducts for the product
            ' lines that did go onto it, while a failed new order deducts nothing. In every case
            ' nothing is queued unless bDeductStock was set.
            If objResult.HasError Then
                EposDatabase.cLog.Log(szAppPath, eLogid, "Out AddJSONItemsToTransaction Error: " & objResult.m_szError)
                If bNewOrder = False AndAlso bCalcOnly = False AndAlso arrDeductstockItems.Count > 0 Then
                    If bDeductStock Then
                        For Each objdeduct As cDeductStockItem In arrDeductstockItems
                            DoDeductProc(objTrans, objUseEcr, objdeduct.m_objItem, objdeduct.m_objPLURec, Nothing, "AddJsonItemsToTransaction", False, Nothing)
                        Next
                    End If
                End If

            Else
                EposDatabase.cLog.Log(szAppPath, eLogid, "Out AddJSONItemsToTransaction Changes: " & objResult.m_iChanges)
                If bCalcOnly = False AndAlso arrDeductstockItems.Count > 0 Then
                    If bDeductStock Then
                        For Each objdeduct As cDeductStockItem In arrDeductstockItems
                            DoDeductProc(objTrans, objUseEcr, objdeduct.m_objItem, objdeduct.m_objPLURec, Nothing, "AddJsonItemsToTransaction", False, Nothing)
                        Next
                    End If
                End If
            End If

        End If

        ' objResult is returned in every case, including when objTrans was Nothing.
        Return objResult
    End Function


#End Region


    ''' <summary>
    ''' Works out an order sent for calculation only: a new transaction is made as
    ''' ProcessKioskOrderProc makes one for calc-only, the order's items are added through
    ''' AddJSONItemsToTransaction (no stock is taken), the sale is subtotalled and the order JSON
    ''' returned. Nothing is stored.
    ''' </summary>
    Private Function MakeTransactionFromJSON(ByVal objOrder As cPepperRequests.cPosLinkOrder, ByVal objEcr As EposDatabase.cECRRec, ByVal objClerk As EposDatabase.cClerkRec,
                                             ByVal eLogID As EposDatabase.cLog.eLogType, ByVal szAppPath As String) As ProcessKioskOrderProcResult
        Dim objResult As New ProcessKioskOrderProcResult
        ' A missing order is reported in the result instead of throwing, and no transaction is
        ' created.
        If objOrder Is Nothing Then
            objResult.m_bError = True
            objResult.m_szError = "No Order"
            Return objResult
        End If

        ' An order without a track type is tracked to the calling clerk. For a clerk-tracked
        ' order, an offset below 1 becomes the calling clerk's ID, and a positive offset naming a
        ' clerk in the cache makes that clerk both the working clerk and the transaction's clerk.
        ' For example, offset 0 with caller clerk 5 gives clerk 5 for both, and offset 12 for a
        ' known clerk 12 uses 12. Offset 12 with no such clerk keeps 12 as the track offset but
        ' clerk 5 on the sale.
        Dim objUseClerk As EposDatabase.cClerkRec = objClerk
        If objOrder.TrackType = EposDatabase.cTransaction.eTrackType.not_set Then
            objOrder.TrackType = EposDatabase.cTransaction.eTrackType.Clerk
            objOrder.TrackOffset = objUseClerk.ClerkID
        End If
        Dim lTrackOffset As Long = objOrder.TrackOffset
        Dim lTransClerk As Long = objUseClerk.ClerkID
        If objOrder.TrackType = EposDatabase.cTransaction.eTrackType.Clerk Then
            If lTrackOffset < 1 Then
                lTrackOffset = objUseClerk.ClerkID
            Else
                Dim objTrackClerk As EposDatabase.cClerkRec = New EposDatabase.cClerk().FindCache(lTrackOffset)
                If objTrackClerk IsNot Nothing Then
                    objUseClerk = objTrackClerk.Clone()
                    lTransClerk = lTrackOffset
                End If
            End If
        End If

        ' The new transaction gets the price level for the clerk and terminal. It also gets the
        ' terminal's default seating area when the order named none, that is, when SeatingArea is
        ' below 1 and a default exists.
        Dim objTrans As New EposDatabase.cTransaction(objOrder.TrackType, lTrackOffset, lTransClerk, objEcr.EcrNo, False, objEcr.EcrLocation, False, objOrder.SeatingArea)
        cTracking.InitPriceLevel(Nothing, Nothing, objTrans, Nothing, objUseClerk, objEcr, Nothing, Nothing, Nothing)
        If objTrans.SeatingArea < 1 AndAlso objEcr.DefaultSeatArea > 0 Then
            ChangeSeatingArea(Nothing, objEcr.DefaultSeatArea, objTrans, objUseClerk, objEcr)
        End If
        ' Track type and offset are read back from the transaction, so the caller sees the values
        ' actually used after the defaults above.
        objResult.m_eTrackType = objTrans.TrackType
        objResult.m_lTrackOffset = objTrans.Offset

        Dim objAdded As cAddJSONItemsToTransactionResult
        Try
            ' The flags are calc only True, deduct stock False and new order True, so no stock is
            ' queued and bCalcOnly reaches voucher and media processing. With no tab interface the
            ' clerk substitution is skipped. With no check-in result, an order carrying user,
            ' order and location IDs but no customer line has its customer details fetched by
            ' GetPepperUserDetail.
            objAdded = AddJSONItemsToTransaction(objOrder, szAppPath, objTrans, objUseClerk, objEcr, New PosLinkKeyEventArgs, Nothing, Nothing, Nothing, Nothing, Nothing, eLogID, True, False, True)
        Catch ex As Exception
            EposDatabase.cUtilities.DoAssert(ex, eLogID, szAppPath, "Crash In AddJSONItemsToTransaction")
            objAdded = New cAddJSONItemsToTransactionResult
            objAdded.AddError(szAppPath, eLogID, "", "Exception", "AddJSONItemsToTransaction Ex: " & ex.Message)
        End Try

        ' On error, the JSON is built from whatever reached the transaction, with the error list
        ' attached. On success, the sale is subtotalled first if it is not already, and the JSON
        ' carries no error list.
        If objAdded.HasError Then
            objResult.m_bError = True
            objResult.m_szError = objAdded.m_szError
            objResult.m_szJSON = objTrans.CreateOrderJSON(objOrder.OrderID, objOrder.UserID, objTrans.TransactionPos, objTrans.TransactionGUID, objOrder.LocationID, String.Empty, Nothing, True, False, Nothing, objOrder.OrderType, objTrans.TrackType, objTrans.Offset, objOrder.DeviceID, objOrder.OrderStatus, gblOptions.szVersionString, String.Empty, objAdded.m_arrErrors)
        Else
            If Not objTrans.DoneSubTotal Then
                PrepareSubTotal(Nothing, szAppPath, False, objTrans, objUseClerk, Nothing, Nothing, Nothing, Nothing, objEcr, New PosLinkKeyEventArgs, True, False, False, False)
            End If
            objResult.m_szJSON = objTrans.CreateOrderJSON(objOrder.OrderID, objOrder.UserID, objTrans.TransactionPos, objTrans.TransactionGUID, objOrder.LocationID, String.Empty, Nothing, True, False, Nothing, objOrder.OrderType, objTrans.TrackType, objTrans.Offset, objOrder.DeviceID, objOrder.OrderStatus, gblOptions.szVersionString, String.Empty, Nothing)
        End If
        Return objResult
    End Function
End Class
