' Part of the cEposEngine partial class that attaches codes and reservation data to the current
' transaction. HandleTransactionCodeCreation gives add transactions a 5Loyalty code and a table
' code. It reuses a code left on an error-corrected line before drawing a new random code, and
' prints every code it adds. UpdateResInfo copies a reservation lookup result onto the
' transaction: state, check and booking references, covers, guest name, pre-ordered PLUs with
' their reason-code discounts, deposit media and a loyalty card. HandlePreSalesBarcodeScan fetches
' a pre-sales booking header by barcode from the data import service and passes it to
' PreBookedTransaction_Function. The two random code generators live in engine fields, are created
' on first use and are kept for later calls.
Option Explicit On
Imports EposDatabase
Imports EposComms
Imports CustomControl

Imports SoapApis.EposDataImport

Partial Public Class cEposEngine
    Inherits cEngineBase


#Region "Bepoke Functionality"

    ''' <summary>
    ''' Runs two independent passes over the transaction, one for 5Loyalty codes and one for table
    ''' codes, which share the same steps. First it looks for a code to reuse from corrected lines.
    ''' If the transaction has no code line yet, it adds one with the reused or a new random code.
    ''' Otherwise it hands fresh codes to any matching lines still without an OrderID. Each code
    ''' placed on the transaction is printed through PrintTransactionCodeProc.
    ''' </summary>
    Private Sub HandleTransactionCodeCreation(ByVal objTrans As cTransaction, ByVal objJournal As CustomJournal, ByRef objCurrentClerk As cClerkRec, _
                                             ByRef objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay, _
                                             ByVal objSalesBroadcast As cSalesBroadcast, ByVal objCCTVDevice As cCCTVDevice, ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                             ByVal bUnattended As Boolean)

        ' Any other track type leaves the transaction untouched, so neither the loyalty pass nor
        ' the table pass runs.
        If Not objTrans.TrackType = cTransaction.eTrackType.AddTransaction Then Return

        ' Add 5Loyalty code
        Dim objInt As New cInterfaces()
        ' The interface settings are read from the application path on each call rather than
        ' cached.
        Dim obj5Loyalty As cInterfaces.c5LoyaltyInterface = CType(objInt.GetInterFace(cInterfaces.eInterfaceType.c5LoyaltyInterface, gblOptions.szAppPath), cInterfaces.c5LoyaltyInterface)

        Dim sTransCode As String = String.Empty

        ' All three connection settings must be non-empty; if any is blank, the loyalty pass is
        ' skipped entirely but the table pass below still runs.
        If obj5Loyalty.URL.Length > 0 AndAlso obj5Loyalty.UserName.Length > 0 AndAlso obj5Loyalty.Password.Length > 0 Then
            ' Do not allow unless user has flagged to say that 5Loyalty codes can be the same as receipt number
            If obj5Loyalty.Flag1(cInterfaces.c5LoyaltyInterface.eNumFlags1.enumTransactionCodeSameAsReceiptNumber) Then
                ' Lines are scanned in order and the scan stops at the first line still in force.
                ' For example, [corrected "1234", live] reuses "1234"; [corrected "", corrected
                ' "5678"] reuses "5678"; [live, corrected "1234"] reuses nothing.
                Dim arrTrans As ArrayList = objTrans.GetLineItems(cTransItem.eLineTypes.AddLoyaltyCustomer)
                Dim sTransactionCode As String = String.Empty
                If arrTrans IsNot Nothing Then
                    For Each objItemTrans As cTransItem In arrTrans
                        If objItemTrans.ErrorCorrected Then
                            ' If we have already entered a code in this function call then do not enter again otherwise 
                            ' they will end up getting there codes incremented too much (i.e. each plu adding another one)
                            If objItemTrans.OrderID.Length > 0 AndAlso sTransactionCode.Length = 0 Then
                                sTransactionCode = objItemTrans.OrderID
                                Exit For
                            End If
                        Else
                            sTransactionCode = String.Empty
                            Exit For
                        End If
                    Next
                End If

                ' Created once and held in the field, so every later call on this engine draws
                ' from the same generator; the table pass uses its own generator under a different
                ' name.
                If m_obj5LoyaltyRandomCodes Is Nothing Then m_obj5LoyaltyRandomCodes = New cRandomCodes("5Loyalty", gblOptions.szAppPath, 1000, 9999, 4)

                ' When no code line is found, a new line is added below; otherwise only existing
                ' uncorrected lines lacking an OrderID receive codes.
                Dim objFoundTrans As cTransItem = objTrans.GetLineItem(cTransItem.eLineTypes.AddLoyaltyCustomer)

                If objFoundTrans Is Nothing Then
                    ' Get a 5Loyalty random code
                    If sTransactionCode.Length > 0 Then
                        sTransCode = sTransactionCode
                    Else
                        ' GetCode can return an empty string, in which case no line is added and
                        ' nothing is printed.
                        sTransCode = m_obj5LoyaltyRandomCodes.GetCode(gblOptions.cThisECR, bUnattended)
                    End If
                    If sTransCode.Length > 0 Then
                        ' The line is added before printing so the printed code matches a code
                        ' recorded on the transaction.
                        objTrans.Add5LoyaltyCustomer(objJournal, CurrencySymbolFormatted, String.Empty, String.Empty, gblOptions.cThisECR, objCurrentClerk, objRearForm, objRearDisplay, _
                                                  objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, sTransCode, String.Empty, cTransItem.eVerifyResult.VerifyResultNoError, _
                                                  cTransItem.eVerifyMethod.VerifyMethodNotVerified, String.Empty, _
                                                  cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.enumShowStartOrderTableMessage))
                        PrintTransactionCodeProc(0, objTrans, objCurrentClerk, gblOptions.cThisECR, sTransCode, cTransItem.eLineTypes.AddLoyaltyCustomer)
                    End If
                Else
                    ' Already a loyalty code entered - print a code on any PLUs that have none yet
                    Dim arrPrintedPlus As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.AddLoyaltyCustomer)

                    ' Each line without an OrderID gets its own new code rather than sharing one,
                    ' so two such lines produce two codes and two prints.
                    If arrPrintedPlus.Count > 0 Then
                        For Each objPrintedPLUItem As cTransItem In arrPrintedPlus
                            If objPrintedPLUItem.OrderID.Length = 0 Then
                                sTransCode = m_obj5LoyaltyRandomCodes.GetCode(gblOptions.cThisECR, bUnattended)
                                If sTransCode.Length > 0 Then
                                    ' Storing the code on the line makes the next call skip it, so
                                    ' repeated calls do not keep issuing codes for the same line.
                                    objPrintedPLUItem.OrderID = sTransCode

                                    PrintTransactionCodeProc(0, objTrans, objCurrentClerk, gblOptions.cThisECR, sTransCode, objPrintedPLUItem.LineType)

                                End If
                            End If

                        Next
                    End If

                End If

            End If
        End If

        ' Add new table code
        Dim objTableCodeInterFace As cInterfaces.cTableCodeInterface = CType(objInt.GetInterFace(cInterfaces.eInterfaceType.TableCodeInterface, gblOptions.szAppPath), cInterfaces.cTableCodeInterface)

        ' Runs whether or not the loyalty pass ran; a missing interface or a QR print setting of
        ' NotPrinted skips table codes.
        If objTableCodeInterFace IsNot Nothing AndAlso objTableCodeInterFace.QRCodePrint <> cInterfaces.cTableCodeInterface.enumQRCode.NotPrinted Then
            Dim arrTrans As ArrayList = objTrans.GetLineItems(cTransItem.eLineTypes.AddTableCode)
            Dim sTransactionCode As String = String.Empty
            If arrTrans IsNot Nothing Then
                For Each objItemTrans As cTransItem In arrTrans
                    If objItemTrans.ErrorCorrected Then

                        ' If we have already entered a code in this function call then do not enter again otherwise 
                        ' they will end up getting there codes incremented too much (i.e. each plu adding another one)
                        If objItemTrans.OrderID.Length > 0 AndAlso sTransactionCode.Length = 0 Then
                            sTransactionCode = objItemTrans.OrderID
                            Exit For
                        End If
                    Else
                        sTransactionCode = String.Empty
                        Exit For
                    End If
                Next
            End If

            ' Separate generator from the 5Loyalty one, created on first use and kept in its own
            ' field.
            If m_objTableRandomCodes Is Nothing Then m_objTableRandomCodes = New cRandomCodes("TableCodes", gblOptions.szAppPath, 10000, 99999, 4)

            ' Same pattern as the loyalty pass: no table code line means one is added, otherwise
            ' uncorrected lines without an OrderID are filled in.
            Dim objFoundTrans As cTransItem = objTrans.GetLineItem(cTransItem.eLineTypes.AddTableCode)

            If objFoundTrans Is Nothing Then
                ' Get a random code
                If sTransactionCode.Length > 0 Then
                    sTransCode = sTransactionCode
                Else
                    sTransCode = m_objTableRandomCodes.GetCode(gblOptions.cThisECR, bUnattended)
                End If

                If sTransCode.Length > 0 Then
                    objTrans.AddTableCode(objJournal, CurrencySymbolFormatted, String.Empty, String.Empty, gblOptions.cThisECR, objCurrentClerk, objRearForm, objRearDisplay, _
                                              objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, sTransCode, String.Empty, cTransItem.eVerifyResult.VerifyResultNoError, _
                                              cTransItem.eVerifyMethod.VerifyMethodNotVerified, String.Empty, _
                                              cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.enumShowStartOrderTableMessage))

                    PrintTransactionCodeProc(0, objTrans, objCurrentClerk, gblOptions.cThisECR, sTransCode, cTransItem.eLineTypes.AddTableCode)
                End If
            Else
                ' Already a table code entered - print a code on any PLUs that have none yet
                Dim arrPrintedPlus As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.AddTableCode)

                If arrPrintedPlus.Count > 0 Then
                    For Each objPrintedPLUItem As cTransItem In arrPrintedPlus
                        If objPrintedPLUItem.OrderID.Length = 0 Then
                            ' A fresh table code per line; an empty result leaves that line
                            ' unchanged for the next call to retry.
                            sTransCode = m_objTableRandomCodes.GetCode(gblOptions.cThisECR, bUnattended)
                            If sTransCode.Length > 0 Then
                                objPrintedPLUItem.OrderID = sTransCode
                                PrintTransactionCodeProc(0, objTrans, objCurrentClerk, gblOptions.cThisECR, sTransCode, objPrintedPLUItem.LineType)

                            End If
                        End If

                    Next
                End If


            End If

        End If

    End Sub
#End Region


    ''' <summary>
    ''' Applies a reservation result to the transaction. Deposit-type results only set state and
    ''' type. Other types also bring check and booking references, covers, guest name, pre-ordered
    ''' items, prepaid deposits and loyalty details, applied in that order.
    ''' </summary>
    Private Sub UpdateResInfo(ByVal objThisEcr As cECRRec, ByVal objResResult As cResTableInterface.cResult, ByRef objTrans As cTransaction, ByRef objJournal As CustomJournal, _
                              ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As frmRearScreen, ByVal objRearDisplay As cRearDisplay, _
                              ByVal objSalesBroadcast As cSalesBroadcast, _
                              ByVal objCCTVDevice As cCCTVDevice, ByVal bUpdateCovers As Boolean, _
                              ByVal bUnattended As Boolean)

        If objResResult IsNot Nothing Then

            ' Nothing is changed when the result carries no reservation type or there is no
            ' transaction to update.
            If objResResult.ResType = EposDatabase.cTransaction.eNumResType.None Then Exit Sub
            If objTrans Is Nothing Then Exit Sub

            ' State and type are written for every reservation type, including Deposit, before the
            ' type check below.
            objTrans.ResStatus = objResResult.ResState
            objTrans.ResType = objResResult.ResType

            ' Everything else in this method, including deposit media and loyalty, sits inside
            ' this branch, so a Deposit result gets none of it.
            If objResResult.ResType <> cTransaction.eNumResType.Deposit Then
                objTrans.ResCheckID = objResResult.ResCheckID
                objTrans.ResBookingRef = objResResult.BookingRef

                ' Update the number of covers if required
                If bUpdateCovers AndAlso objResResult.Covers > 0 Then objTrans.AddCovers(objJournal, objResResult.Covers, objCurrentClerk, objThisEcr, CurrencySymbolFormatted, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, objRearForm, False)

                'if guest name is returned, then set the track1 data on the transaction
                If objResResult.GuestName.Length > 0 Then Me.EnterTrackName(objJournal, objResResult.GuestName, objTrans, objCurrentClerk, objKeyEventArgs, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice)


                ' update the transaction with the prepaid PLU lines, that have been pre-ordered
                ' ie. when taking to orders from FOH/Kitchen system
                If objResResult.m_arrPreOrders IsNot Nothing Then
                    ' The result holds the full pre-ordered set for the booking, so each entry is
                    ' added to the transaction as it is read.
                    If objResResult.m_arrPreOrders.Count > 0 Then
                        ' Get PLU data once and cache it
                        Dim objPluHelper As New cPlu()
                        ' Store existing transaction items for this Ref No - 
                        'REMEMBER - result object has the full pre-oredred set of items for 
                        '           this order, including items already added to the transaction
                        Dim arrTransItems As New Hashtable()
                        ' Passed to AddPLUToTransaction as False for every pre-ordered line.
                        Dim bAddBatch As Boolean = False

                        ' Order matters. A condiment finds its parent only if the parent appears
                        ' earlier in the list. A reason code can link only to PLUs whose
                        ' transaction items were already stored.
                        For iPreOrder As Integer = 0 To objResResult.m_arrPreOrders.Count - 1

                            Dim objPreOrder As cResTableInterface.cPosTransaction = CType(objResResult.m_arrPreOrders(iPreOrder), cResTableInterface.cPosTransaction)
                            Select Case objPreOrder.m_eType
                                Case EposDatabase.cTransItem.eLineTypes.AddPLU
                                    Dim objTransItem As cTransItem = Nothing
                                    ' A linked entry whose parent was recorded is added as a
                                    ' condiment of that parent, and the parent is flagged as
                                    ' having condiments; an unknown parent id adds the item with
                                    ' no parent.
                                    If objPreOrder.LinkedId.Length > 0 AndAlso arrTransItems.ContainsKey(objPreOrder.LinkedId) Then
                                        objTransItem = CType(arrTransItems(objPreOrder.LinkedId), cTransItem)
                                        objTransItem.HasCondiments = True
                                    End If
                                    ' Retrieve PLU details
                                    Dim objPluRec As cPluRec = objPluHelper.FindCache(objPreOrder.m_lOffset)
                                    ' A PLU missing from the cache is skipped, so its pre-order
                                    ' entry keeps no transaction item.
                                    If objPluRec IsNot Nothing Then

                                        ' The added transaction item is saved back on the
                                        ' pre-order entry so later condiments and reason codes can
                                        ' refer to it.
                                        objPreOrder.m_objTransItem = Me.AddPLUToTransaction(objTrans, objJournal, CurrencySymbol, objPreOrder.m_iQty, CDbl(objPreOrder.m_dPrice), objPluRec, CDbl(objPreOrder.m_dTotalValue), objCurrentClerk, objThisEcr, "", objTransItem, "", bAddBatch, True, objRearForm, objPreOrder.m_iPriceLevel, objRearDisplay, objSalesBroadcast, 0, False, -1, 0, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.enumAllowManualSeatNumberAssign), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.enumMultiplePLUsByRefundAmount), "", 0, 0, objPreOrder.Modifier, objCCTVDevice, String.Empty, False, m_objStatusBarBottom, "", False, 0, 0, False, Date.MinValue, String.Empty, String.Empty, 0, True, objPreOrder.m_szDescription, False, objThisEcr.EcrLocation, cTransItem.eAddSource.Manual, 0, False, "", CDbl(objPreOrder.m_dTotalValue), Date.MinValue, False, False, "", 0, 0, True)

                                        ' Only top-level entries are recorded, keyed by their own
                                        ' id; if an id repeats, the first item added keeps the
                                        ' key.
                                        If Not objPreOrder.LinkedId.Length > 0 AndAlso
                                            Not arrTransItems.ContainsKey(objPreOrder.m_szId) Then
                                            arrTransItems.Add(objPreOrder.m_szId, objPreOrder.m_objTransItem)
                                        End If
                                    End If


                                Case cTransItem.eLineTypes.AddReasonCode

                                    'Get Reason Code Discounts 
                                    Dim arrListofLinkedItems As New ArrayList
                                    ' Collects the transaction items of every PLU entry sharing
                                    ' this reason code's adjustment GUID; these are the lines the
                                    ' discount is linked to.
                                    For Each objReservationReasonCodeGroup As cResTableInterface.cPosTransaction In objResResult.m_arrPreOrders
                                        If objReservationReasonCodeGroup.m_eType = cTransItem.eLineTypes.AddPLU AndAlso
                                            objPreOrder.m_szAdjustmentGUID = objReservationReasonCodeGroup.m_szAdjustmentGUID Then
                                            arrListofLinkedItems.Add(objReservationReasonCodeGroup.m_objTransItem)

                                        End If
                                    Next

                                    ' The entry's offset is passed as the discount identifier and
                                    ' its total value as the amount, tagged with "UpdateResInfo"
                                    ' as the source.
                                    objTrans.AddDiscount(objJournal, objCurrentClerk, objPreOrder.m_lOffset, objPreOrder.m_szDescription, CDbl(objPreOrder.m_dTotalValue), objThisEcr, objRearForm, objRearDisplay, objCCTVDevice, _
                                                         objSalesBroadcast, arrListofLinkedItems, objThisEcr.EcrLocation, cTransItem.eAddSource.Manual, CurrencySymbolFormatted, "", EposDatabase.FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.None, "", cTransItem.enumAdjustmentRewardType.none, False, gblOptions.szAppPath, "UpdateResInfo")

                            End Select

                        Next
                    End If
                End If
                ' update the transaction with the prepayment deposit received (ie.online bookings)
                If objResResult.DepositMedia > 0L Then
                    ' DepositMedia holds a media number; zero means no prepayment, so this block
                    ' is skipped.
                    Dim objMedia As New cMedia
                    Dim objPreMediaFound As cMediaRec = objMedia.FindCache(objResResult.DepositMedia)
                    ' If the media number is not in the cache, no deposit lines are added and the
                    ' StockNet step is skipped too.
                    If objPreMediaFound IsNot Nothing Then
                        'Found the pre-pay media.
                        Dim objPreMedia As cMediaRec = CType(objPreMediaFound.Clone, cMediaRec)
                        'change the media type to prepayment
                        objPreMedia.PrePayMedia = True
                        ' The changes are made on a clone, so the cached media record keeps its
                        ' own type while the transaction gets a prepay-reservation copy.
                        objPreMedia.MediaType = cMediaRec.eNumMediaTypes.PrepayReservation
                        If objResResult.m_arrDeposits IsNot Nothing Then
                            ' One media line is added per deposit record, each with its own amount
                            ' and reference; null records are skipped.
                            For Each _
                                objRoomDepositRec As cResTableInterface.cRoomDepositRec In _
                                objResResult.m_arrDeposits
                                If objRoomDepositRec IsNot Nothing Then
                                    ' The current media sequence number is read just before each
                                    ' AddMedia call and passed to it.
                                    Dim lMediaSeqNo As Long = objTrans.MediaSeqNo
                                    objTrans.AddMedia(objJournal, _
                                                      CurrencySymbolFormatted, _
                                                      objPreMedia, _
                                                      objRoomDepositRec.m_dAmount, _
                                                      objCurrentClerk, _
                                                      objThisEcr, _
                                                      objRearForm, _
                                                      objRearDisplay, _
                                                      objSalesBroadcast, _
                                                      0L, , , objCCTVDevice, , , lMediaSeqNo, , , , , , , _
                                                      objKeyEventArgs.SecurityClerkOverride, objRoomDepositRec.Ref, _
                                                      1, False, objThisEcr.EcrLocation, 0, _
                                                      cTransItem.eAddSource.Manual, , _
                                                      objResResult.EMailAddress, 0L, , , , , , BaseCurrency)

                                End If

                            Next
                        End If
                        ' StockNet record the deposit
                        If objResResult.m_eReservationSystem = cInterfaces.cTableResInterface.enumReservationInterface.StockNetReservation Then
                            ' StockNet is called with a zero amount and a reference built from the
                            ' booking, looked up by description; for a booking reference "A12" the
                            ' reference sent is "DMN-A12".
                            Dim objCardResp As cMediaCardResult = HandleStockNetDeposit(0.0R, CInt(objPreMedia.m_lMediaNo), _
                                                                                        objTrans, objCurrentClerk, True, _
                                                                                        objKeyEventArgs, objThisEcr, _
                                                                                        "DMN-" & objResResult.BookingRef, _
                                                                                        EngineEnums.eRefLookupType.Description)
                            ' Only a successful StockNet response is applied, using the value it
                            ' returns; any other return code adds nothing.
                            If objCardResp.m_iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                                Dim objStockNetResult As New cProcessMediaResult
                                ApplyMediaToTrans(objStockNetResult, objCardResp.m_dValue, objJournal, objPreMedia, , _
                                                  objCurrentClerk, objThisEcr, objRearForm, objRearDisplay, _
                                                  objSalesBroadcast, objCCTVDevice, objTrans, objCardResp, objKeyEventArgs)

                            End If
                        End If

                    End If

                End If

                ' Requires both a card number and a named loyalty system.
                If objResResult.LoyaltyCardNo.Length > 0 AndAlso objResResult.LoyaltySystem <> cInterfaces.cTableResInterface.enumLoyaltySystem.None Then

                    Select Case objResResult.LoyaltySystem
                        ' Only Atreemo is handled; any other loyalty system value falls through
                        ' and leaves the transaction as is.
                        Case cInterfaces.cTableResInterface.enumLoyaltySystem.enumAtreemo
                            Dim objEnterLoyaltyDetailsResult As cEnterLoyaltyDetailsResult = EnterAtreemoLoyaltyDetails(objJournal, objTrans, objResResult.LoyaltyCardNo, _
                                                             -1, False, objCurrentClerk, objKeyEventArgs, objRearForm, True, _
                                                             bUnattended, objRearDisplay, objCCTVDevice, objSalesBroadcast, _
                                                             True, objThisEcr)

                            ' Errors are shown to the operator only in attended mode; in
                            ' unattended mode they are dropped without a message.
                            If objEnterLoyaltyDetailsResult IsNot Nothing AndAlso objEnterLoyaltyDetailsResult.m_bError AndAlso Not bUnattended Then
                                SafeShowMsgBox(objEnterLoyaltyDetailsResult.m_szMsgBoxTitleText, objEnterLoyaltyDetailsResult.m_szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)

                            End If

                    End Select

                End If


            End If
        End If
    End Sub

    ''' <summary>
    ''' Resolves a scanned barcode to a pre-sales booking header through the data import web service
    ''' and starts the pre-booked transaction from it. It returns the result of that call, or an
    ''' error result carrying the service's message.
    ''' </summary>
    Private Function HandlePreSalesBarcodeScan(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, ByVal sBarCode As String, ByRef objRearForm As frmRearScreen, ByVal bUnattended As Boolean, ByRef objCurrentClerk As cClerkRec, ByRef objFromKeyboard As KeyboardControl, ByVal bFromMacro As Boolean, ByVal objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice) As KEYRETURN_STRUCT

        Dim objRetval As New KEYRETURN_STRUCT
        ' Built from the global company, location and web service credentials plus this terminal's
        ' licence, version and proxy details.
        Dim objDataImport As New cEPOSDataImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, _
                                                         gblOptions.cThisECR, gblOptions.szAppPath, _
                                                         cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

        ' The defaults are an OK code and empty text, and they remain only if a header is found
        ' and the pre-booked call replaces them.
        objRetval.szText = String.Empty
        objRetval.iRetCode = EngineEnums.eNumRetCode.ResultOK

        Dim objSaleHeaderResult As SoapApis.EposDataImport.cGetPreSalesHeaderResult = objDataImport.GetPreSalesBookingHeader(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, sBarCode, gblOptions.cThisECR.EcrNo)

        ' Disposed straight after the single request, before the result is examined.
        objDataImport.Dispose()

        ' A null result means the service gave no answer and is reported as a generic service
        ' error; a result with an error code reports the service's own message.
        If objSaleHeaderResult IsNot Nothing Then
            If objSaleHeaderResult.m_eErrorCode = SoapApis.EposDataImport.eNumErrorStatus.ErrorNone Then
                'Found the transaction header
                Dim objPosLinkKeyEventArgs As New PosLinkKeyEventArgs
                ' A new, empty PosLinkKeyEventArgs is passed, and the whole return value is
                ' replaced by what the pre-booked function returns.
                objRetval = PreBookedTransaction_Function(objJournal, objTrans, Nothing, objSaleHeaderResult.m_objHeader, objPosLinkKeyEventArgs, objRearForm,
                                              bUnattended, objCurrentClerk, objFromKeyboard, bFromMacro, objRearDisplay, objSalesBroadcast, objCCTVDevice)
            Else
                objRetval.iRetCode = EngineEnums.eNumRetCode.ResultError
                objRetval.szText = objSaleHeaderResult.m_szError
            End If
        Else
            objRetval.iRetCode = EngineEnums.eNumRetCode.ResultError
            objRetval.szText = cUsrTxt.Txt("Service Error")
        End If
        ' Callers read iRetCode to tell success from failure and szText for the message to show.
        Return objRetval

    End Function


End Class
