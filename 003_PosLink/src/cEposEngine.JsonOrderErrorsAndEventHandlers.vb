' Holds the engine's JSON order helpers and its event handlers. DoJsonErrorCorrect applies
' deletions and updates from an incoming order to lines already in the transaction.
' FinalStockNetConnectionProc and FinalStockNetConnectionError either finish a StockNet job or
' unwind it; both put the sale back in tracking when it is not complete, and both build the
' reply's order JSON, using DoPrintBillCode for the receipt text. The handlers react to TCP
' packets, web sockets, notifications, keyboard and logon events, and file senders that forward
' queued data to external services. Most handlers read the shared gblOptions state (this terminal,
' the current sale and clerk) rather than taking it as arguments.
Imports EposDatabase
Imports EposDatabase.FunctionFlags
Imports PosLink.mainModule

Partial Public Class cEposEngine
    Inherits PosLink.cEngineBase


    ''' <summary>
    ''' Applies one incoming order line to a transaction line that already carries the same line
    ''' key. Changes and errors build up in objRet across calls. A deleted line is error-corrected,
    ''' and any other line is updated according to its line type. A key with no matching line gets
    ''' only the log entry.
    ''' </summary>
    Private Sub DoJsonErrorCorrect(ByRef objRet As cAddJSONItemsToTransactionResult, ByRef objTrans As cTransaction, _
                                   ByVal szAppPath As String, _
                                   ByVal eLogid As cLog.eLogType, _
                                   ByVal objPosLinkItem As cPepperRequests.cPosLinkOrder.cPosLinkOrderItem, _
                                   ByVal objUseClerk As cClerkRec, _
                                   ByVal objUseEcr As cECRRec, _
                                   ByVal objKeyEventArgs As PosLinkKeyEventArgs, _
                                   ByRef objRearDisplay As cRearDisplay, _
                                   ByRef objSalesBroadcast As cSalesBroadcast, _
                                   ByRef objCCTVDevice As cCCTVDevice, _
                                   ByVal bDeductStock As Boolean)

        cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction For " & objPosLinkItem.m_eLineType & " Existing Del: " & objPosLinkItem.m_bDeleted)

        Dim objExistItem As cTransItem = objTrans.GetItemFromPepperLineKey(objPosLinkItem.m_szLineKey)

        If objExistItem IsNot Nothing Then

            If objPosLinkItem.m_bDeleted Then
                ' A line that is already error-corrected is skipped, so a repeated delete neither
                ' corrects it a second time nor adds another change to m_iChanges.
                If objExistItem.ErrorCorrected = False Then
                    objRet.m_iChanges += 1
                    cLog.Log(szAppPath, eLogid, "Error Correct Item: " & objExistItem.Offset & " " & objExistItem.Description & " " & objExistItem.TotalValue)
                    ' Corrects the single item for the clerk and terminal used for this order. The
                    ' current mode and bDeductStock are passed through, so the caller decides
                    ' whether stock is returned. It also passes the same rear display, sales
                    ' broadcast and CCTV objects the caller holds ByRef.
                    Me.ErrorCorrectItem(Nothing, objExistItem, cTransItem.eCorrectionType.eSingleItem, True, False, False, objTrans, False, objUseClerk, objKeyEventArgs, Nothing, True, False, False, Nothing, objUseEcr, objSalesBroadcast, objRearDisplay, objCCTVDevice, True, Me.CurrentMode, bDeductStock)
                End If
            Else
                ' Only lines that are not deleted reach this point. Line types not listed here are
                ' left as they are.
                Select Case objPosLinkItem.m_eLineType

                    ' A spend-limit line takes its value and sales group from the order each time
                    ' it arrives. No change is counted in objRet.
                    Case cTransItem.eLineTypes.eTrackSpendLimit

                        objExistItem.TotalValue = objPosLinkItem.m_dTotalValue
                        ' CInt narrows the Long sales group and raises an OverflowException if the
                        ' value is outside the Integer range.
                        objExistItem.SalesGroup = CInt(objPosLinkItem.m_lSalesGroup)
                        cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction Updating Existing TrackSpendLimit exists: " & objExistItem.LineKey)

                    Case cTransItem.eLineTypes.eCardNumber
                        ' The description is both the display text and the checked-in name. It is
                        ' taken only while no name is set yet, so later descriptions for the same
                        ' card line are only logged.
                        If objPosLinkItem.m_szDescription.Length > 0 Then
                            If objExistItem.CheckedInName.Length = 0 Then
                                objExistItem.Description = objPosLinkItem.m_szDescription
                                objExistItem.CheckedInName = objPosLinkItem.m_szDescription
                                objExistItem.WantNotifications = True
                            Else
                                cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction Updating Existing Card no exists: " & objExistItem.CardNoUsed)
                            End If
                        Else
                            cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction Updating Existing Card but no card no")
                        End If

                    Case cTransItem.eLineTypes.e5LoyaltyCustomer

                        ' The profile lookup runs only when the order supplies a card number and
                        ' the existing line has none yet, so each loyalty line is looked up once.
                        If objPosLinkItem.CardNo.Length > 0 Then


                            If objExistItem.CardNoUsed.Length = 0 Then
                                Dim objInter As cInterfaces.c5LoyaltyInterface = CType((New cInterfaces).GetInterFace(cInterfaces.eInterfaceType.e5Loyalty, szAppPath), cInterfaces.c5LoyaltyInterface)
                                Dim obj5Loyalty As New c5LoyaltyRequests(gblOptions.cThisECR.EcrNo, szAppPath, objInter.URL, objInter.UserName, objInter.Password, objInter.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
                                ' A card number without a scheme is prefixed with a fixed base
                                ' address, so that a bare code takes the same form as a full
                                ' scanned value. This rewrites CardNo on the order item object
                                ' itself, so the caller's item sees the new value too.
                                If objPosLinkItem.CardNo.StartsWith("http") = False Then
                                    objPosLinkItem.CardNo = "http://5qr.io/" & objPosLinkItem.CardNo
                                End If
                                ' When there is no query string, "?t=" is added with the current
                                ' minute and second joined without padding. For example, 10:05:09
                                ' gives "?t=59" and 10:59:00 gives "?t=590".
                                If objPosLinkItem.CardNo.IndexOf("?") = -1 Then
                                    objPosLinkItem.CardNo = objPosLinkItem.CardNo & "?t=" & Date.Now.Minute & Date.Now.Second
                                End If
                                ' On success, the customer line takes the display name, token,
                                ' verification state, card hash and balance. CInt rounds the
                                ' minimum redemption to even, so 2.5 becomes 2 and 3.5 becomes 4.
                                Dim objResult As c5LoyaltyRequests.cUserProfileResult = obj5Loyalty.UserProfile(objPosLinkItem.CardNo)
                                If objResult.m_bError = False Then
                                    objTrans.Update5LoyaltyCustomer(objExistItem, CurrencySymbolFormatted, objPosLinkItem.CardNo, _
                                                                    objResult.DisplayName, objUseEcr, objUseClerk, objKeyEventArgs.SecurityClerkOverride, _
                                                                    objExistItem.OrderID, objResult.m_szUserToken, objResult.m_eStudentVerified, cTransItem.eVerifyMethod.e5LoyaltyClub, _
                                                                    objResult.m_szCardHash, objResult.m_iAvailableBalance, CInt(objResult.m_dMinRedemption), objResult.m_dPointValue)
                                    ' The raw profile JSON is kept on the line in StringData1.
                                    objExistItem.StringData1 = objResult.m_szJSON
                                    cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction UserProfile OK: " & objResult.m_szJSON)
                                Else
                                    ' On failure the existing line is not changed. The error is
                                    ' recorded against this line key under the "5LoyaltyCustomer"
                                    ' label and returns to the caller through objRet.
                                    objRet.AddError(szAppPath, eLogid, objPosLinkItem.m_szLineKey, "5LoyaltyCustomer", objResult.m_szError)
                                End If
                                obj5Loyalty.Dispose()
                            Else
                                cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction Updating Existing Card no exists: " & objExistItem.CardNoUsed)
                            End If
                        Else
                            cLog.Log(szAppPath, eLogid, "In AddJSONItemsToTransaction Updating Existing Card but no card no")
                        End If

                    ' Each field is overwritten only when the order carries a value, so an empty
                    ' PIN or pass phrase never clears one already stored.
                    Case cTransItem.eLineTypes.ePinCode
                        If objPosLinkItem.PinCode.Length > 0 Then
                            objExistItem.PassCode = objPosLinkItem.PinCode
                        End If
                        If objPosLinkItem.PassPhrase.Length > 0 Then
                            objExistItem.PassPhrase = objPosLinkItem.PassPhrase
                        End If

                    ' Sales lines are compared and updated by CheckItemChanges, which records its
                    ' results in the same objRet.
                    Case cTransItem.eLineTypes.eSales
                        Me.CheckItemChanges(objTrans, objPosLinkItem, objRet)


                End Select
            End If
        End If
    End Sub

    Private Sub HandleOtherItemLine(ByVal objPosLinkItem As cPepperRequests.cPosLinkOrder.cPosLinkOrderItem, _
                                    ByVal objTrans As cTransaction)
        If objPosLinkItem.m_bIsOtherItem Then
            Select Case objPosLinkItem.m_iOtherItemType
            End Select


        End If
    End Sub

    ''' <summary>
    ''' Returns the bill text for an order, or an empty string when the order or transaction is
    ''' Nothing, when the print option is none, or when printing produced no document. The receipt
    ''' text in both StockNet replies comes from here.
    ''' </summary>
    Private Function DoPrintBillCode(ByRef objOrder As cPepperRequests.cPosLinkOrder, ByVal objNewTrans As cTransaction, ByVal objAppClerk As cClerkRec, ByVal objAppTerminal As cECRRec) As String

        Dim szBill As String = ""
        If objOrder IsNot Nothing AndAlso objNewTrans IsNot Nothing Then
            Dim objPrintResult As cPrinting.cPrintResult = Nothing
            Select Case objOrder.PrintOption
                Case cPepperRequests.ePrintOption.eNone
                Case cPepperRequests.ePrintOption.ePrint
                    ' The order's printer wins, and the terminal's receipt printer is used when it
                    ' is below 1. For example, an order printer of 0 with receipt printer 3 gives
                    ' 3. If printer 3 is not in the printer cache, the number becomes 0 and
                    ' nothing is printed, so the result is an empty string.
                    Dim iPrinterNo As Integer = objOrder.PrinterNo
                    If iPrinterNo < 1 Then iPrinterNo = objAppTerminal.ReceiptPrinter
                    If (New cPrinters).FindCache(iPrinterNo) Is Nothing Then iPrinterNo = 0
                    If iPrinterNo > 0 Then
                        objPrintResult = cPrinting.PrintBill(Nothing, objNewTrans, 1, False, objAppClerk, False, cPrinting.eStubPrintOptions.eNoStub, True, iPrinterNo, 0, Nothing, False, False, objAppTerminal, cPrinting.eNumSendType.ePrinter, InterNetOK, Nothing, Nothing, Nothing, True, False)
                        ' PrintText is read only when the result carries a document.
                        If objPrintResult.PrintDocument IsNot Nothing Then
                            szBill = objPrintResult.PrintDocument.PrintText
                        End If
                    End If
                Case cPepperRequests.ePrintOption.ePrintTextOnly
                    ' The text-only option always calls PrintBill with printer number 0 and with
                    ' the sixth argument True, the one flag that differs from the print call. It
                    ' returns whatever text the result carries.
                    objPrintResult = cPrinting.PrintBill(Nothing, objNewTrans, 1, False, objAppClerk, True, cPrinting.eStubPrintOptions.eNoStub, True, 0, 0, Nothing, False, False, objAppTerminal, cPrinting.eNumSendType.ePrinter, InterNetOK, Nothing, Nothing, Nothing, True, False)
                    If objPrintResult.PrintDocument IsNot Nothing Then
                        szBill = objPrintResult.PrintDocument.PrintText
                    End If
            End Select
        End If
        Return szBill

    End Function


    ''' <summary>
    ''' Ends a StockNet job that went through, as ProcessInStoreOrderProc ends an in-store order: an
    ''' order that is not kept open is subtotalled where it has no tax lines and handed to
    ''' ProcessMediaFinal, and bResult tells whether that completed the sale. A sale that is not
    ''' complete is put back in tracking as FinalStockNetConnectionError keeps it. The reply's
    ''' order JSON is built last.
    ''' </summary>
    Private Function FinalStockNetConnectionProc(ByVal objMediaRec As cMediaRec, ByVal objPaymentItem As cTransItem, ByVal objTrans As cTransaction, ByVal objTracking As cTracking,
                                                 ByVal objAppTerminal As cECRRec, ByVal objAppClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                                 ByRef bError As Boolean, ByRef szError As String, ByVal bKeepOpen As Boolean, ByVal dTotalPayments As Decimal,
                                                 ByRef bResult As Boolean, ByVal objOrder As cPepperRequests.cPosLinkOrder, ByVal objTabInterface As cInterfaces.cTabPaymentsInterface,
                                                 ByVal eLog As cLog.eLogType, ByVal iChanges As Integer, ByVal iMediaChanges As Integer, ByVal iItemEdits As Integer) As cFinalStockNetConnectionProcResult
        Dim objResult As New cFinalStockNetConnectionProcResult
        ' The JSON starts empty and bResult starts False, so a Nothing transaction returns an
        ' empty reply and leaves tracking untouched.
        objResult.m_szJSON = String.Empty
        bResult = False
        If objTrans Is Nothing Then Return objResult

        ' The application path comes from the global options rather than from a parameter.
        Dim szAppPath As String = gblOptions.szAppPath
        cLog.Log(szAppPath, eLog, "FinalStockNetConnectionProc Open: " & CStr(bKeepOpen) & " Payments: " & CStr(dTotalPayments) & " Changes: " & CStr(iChanges) & " Media Changes: " & CStr(iMediaChanges) & " Item Edits: " & CStr(iItemEdits))

        ' Without an order, the job is handled as a POS transaction with no printing.
        Dim eOrderType As cStockNetConnection.enumOrderType = cStockNetConnection.enumOrderType.ePosTransaction
        Dim ePrintOption As cPepperRequests.ePrintOption = cPepperRequests.ePrintOption.eNone
        If objOrder IsNot Nothing Then
            eOrderType = objOrder.OrderType
            ePrintOption = objOrder.PrintOption
        End If
        Dim szReceiptText As String = String.Empty

        ' Finalising is tried only when no earlier step failed and the order is not kept open.
        ' Otherwise bResult stays False and the sale drops through to the tracking step.
        If bError = False AndAlso bKeepOpen = False Then
            Dim objTaxLines As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.eTaxSubLine)
            ' The subtotal is prepared only when the sale has no uncorrected tax sub-lines and has
            ' not been subtotalled yet. Existing tax lines are taken to mean it is already
            ' prepared.
            If (objTaxLines Is Nothing OrElse objTaxLines.Count = 0) AndAlso Not objTrans.DoneSubTotal Then
                PrepareSubTotal(Nothing, szAppPath, False, objTrans, objAppClerk, Nothing, Nothing, Nothing, Nothing, objAppTerminal, objKeyEventArgs, True, False, False, False)
            End If
            Dim objFinal As cProcessMediaFinalResult = ProcessMediaFinal(objAppTerminal, szAppPath, Nothing, objTrans, objMediaRec, False, -1, objPaymentItem, True, objAppClerk, 0D, 0, Nothing, False, False,
                                                                         objKeyEventArgs, Nothing, True, True, Nothing, CLng(objAppTerminal.EcrLocation), cTransItem.eAddSource.ePosLink, Nothing, Nothing, Nothing,
                                                                         False, False, False, m_objTabNotifications, True, eOrderType, cPrinters.eNumPrinterModels.eUnknownPrinter, ePrintOption)
            ' On an error result, bError and szError are set and no receipt text is kept. bResult
            ' is still read from m_bComplete in both cases.
            If objFinal.m_iRetCode = EngineEnums.eNumRetCode.ResultError Then
                bError = True
                szError = objFinal.m_szText
            Else
                szReceiptText = objFinal.m_szReceiptText
            End If
            bResult = objFinal.m_bComplete
            cLog.Log(szAppPath, eLog, "FinalStockNetConnectionProc Complete: " & CStr(bResult))
        End If

        ' Any sale that did not complete is stored back in tracking here, whether it was kept
        ' open, failed earlier or failed to finalise.
        If bResult = False Then
            ' The sale stays on its track, as FinalStockNetConnectionError keeps it.
            Dim lTrackOffset As Long = -1
            ' A track-only sale is stored at its own offset. Any other sale passes -1.
            If objTrans.TrackType = cTransaction.eTrackType.eTrackOnly Then
                lTrackOffset = objTrans.Offset
            End If
            ' A store failure sets bError and szError but does not stop the reply JSON from being
            ' built.
            If StoreTrack(objTracking, Nothing, objTrans, lTrackOffset, False, False, False, False, False, False, False, False, False, Nothing, Nothing, False, objAppClerk, Nothing, True, True, Nothing, objAppTerminal, Nothing, "", True, m_objTabNotifications, szAppPath, Nothing, Nothing, Nothing, GetCurrentSession).m_eStatus = cTracking.cStoreTrackResult.eStoreTrackStatus.eError Then
                bError = True
                szError = "Failed To Store Track"
            End If
        End If

        ' The receipt follows the same rule for both branches. With no print option it is blank.
        ' Otherwise, when finalising returned no receipt text, the bill text from DoPrintBillCode
        ' is used.
        If objOrder IsNot Nothing Then
            ' As for in-store orders: no print option blanks the receipt, otherwise the bill code
            ' stands in when finalising gave no receipt text.
            If ePrintOption <> cPepperRequests.ePrintOption.eNone Then
                If szReceiptText Is Nothing OrElse szReceiptText.Length = 0 Then
                    szReceiptText = DoPrintBillCode(objOrder, objTrans, objAppClerk, objAppTerminal)
                End If
            Else
                szReceiptText = String.Empty
            End If
            ' The order keeps its own status unless the sale completed, in which case the status
            ' is EPOS complete. Not bResult tells the JSON whether the sale is still open.
            Dim eStatusCode As cKioskOrders.cKioskOrdersRec.eStatusCode = objOrder.OrderStatus
            If bResult Then eStatusCode = cKioskOrders.cKioskOrdersRec.eStatusCode.eEposComplete
            objResult.m_szJSON = objTrans.CreateOrderJSON(objOrder.OrderID, objOrder.UserID, objTrans.TransactionPos, objOrder.ibsOrderID, objOrder.LocationID, String.Empty, Nothing, Not bResult, False, Nothing, objOrder.OrderType, objTrans.TrackType, objTrans.Offset, objOrder.DeviceID, eStatusCode, gblOptions.szVersionString, szReceiptText, Nothing)
        Else
            ' Without an order, the reply uses blank IDs, the new-order type and a new status,
            ' together with the transaction's own track type and offset.
            objResult.m_szJSON = objTrans.CreateOrderJSON("", "", objTrans.TransactionPos, "", "", String.Empty, Nothing, Not bResult, False, Nothing, cPepperRequests.eStockNetOrderType.eNewOrder, objTrans.TrackType, objTrans.Offset, "", cKioskOrders.cKioskOrdersRec.eStatusCode.eNew, gblOptions.szVersionString, szReceiptText, Nothing)
        End If

        Return objResult
    End Function
    ''' <summary>
    ''' Builds the error reply for a StockNet job and then unwinds the sale. Subtotal lines are
    ''' removed. The track is deleted for an add-order job and stored back for any other job. Errors
    ''' collected while adding items go into the JSON. A Nothing transaction returns an empty reply
    ''' and changes nothing.
    ''' </summary>
    Private Function FinalStockNetConnectionError(ByVal objTracking As cTracking, ByVal objTrans As cTransaction, ByVal objAppClerk As cClerkRec, ByVal objAppTerminal As cECRRec, _
                                                  ByRef bError As Boolean, ByRef szError As String, ByVal objOrder As cPepperRequests.cPosLinkOrder, _
                                                  ByVal iTransPos As Integer, ByVal jobCode As cStockNetConnection.eJobCode, ByVal objAddItemsResult As cAddJSONItemsToTransactionResult) As cFinalStockNetConnectionProcResult

        Dim objResult As New cFinalStockNetConnectionProcResult
        objResult.m_szJSON = String.Empty

        ' arrErrors stays Nothing when there is no add-items result, so the JSON is built without
        ' an error list.
        Dim arrErrors As List(Of JsonErrorsItem) = Nothing
        If objAddItemsResult IsNot Nothing Then
            arrErrors = objAddItemsResult.m_arrErrors
        End If

        If objTrans IsNot Nothing Then

            If objOrder IsNot Nothing Then

                ' The order case always asks DoPrintBillCode for text, whatever finalising
                ' produced. It then takes the track type and offset from the order rather than
                ' from the transaction, and the position from iTransPos.
                Dim szPrintBillCode As String = DoPrintBillCode(objOrder, objTrans, objAppClerk, objAppTerminal)
                objResult.m_szJSON = objTrans.CreateOrderJSON(objOrder.OrderID, objOrder.UserID, iTransPos, objOrder.ibsOrderID, objOrder.LocationID, "", Nothing, True, False, Nothing, objOrder.OrderType, objOrder.TrackType, objOrder.TrackOffset, objOrder.DeviceID, objOrder.OrderStatus, gblOptions.szVersionString, szPrintBillCode, arrErrors)
            Else
                objResult.m_szJSON = objTrans.CreateOrderJSON("", "", iTransPos, "", "", "", Nothing, True, False, Nothing, cPepperRequests.eStockNetOrderType.eNewOrder, objTrans.TrackType, objTrans.Offset, "", cKioskOrders.cKioskOrdersRec.eStatusCode.eNew, gblOptions.szVersionString, "", arrErrors)
            End If
            ' Subtotal lines are removed only after the JSON is built, so the reply still
            ' describes the sale as it stood with its subtotal.
            If objTrans.DoneSubTotal Then
                objTrans.RemoveSubTotalLines(gblOptions.szAppPath, cLog.eLogType.StockNetError, Nothing, CurrencySymbolFormatted, Nothing, objAppClerk, objAppTerminal, Nothing, False, Nothing, Nothing, Nothing)
            End If
            Dim lTrackOffset As Long = -1
            If objTrans.TrackType = cTransaction.eTrackType.eTrackOnly Then
                lTrackOffset = objTrans.Offset
            End If
            ' An add-order job removes the track entirely. Any other job code stores the sale
            ' back, at its own offset when it is track-only and at -1 otherwise. Either failure
            ' sets bError and szError.
            If jobCode = cStockNetConnection.eJobCode.eAddOrder Then
                If objTracking.DeleteTrack(objTrans, objAppTerminal, objAppClerk, "FinalStockNetConnectionError").m_bOK = False Then
                    bError = True
                    szError = "Failed To Delete Track"
                End If
            Else
                If StoreTrack(objTracking, Nothing, objTrans, lTrackOffset, False, False, False, False, False, False, False, False, False, Nothing, Nothing, False, objAppClerk, Nothing, True, True, Nothing, objAppTerminal, Nothing, "", True, m_objTabNotifications, gblOptions.szAppPath, Nothing, Nothing, Nothing, GetCurrentSession).m_eStatus = cTracking.cStoreTrackResult.eStoreTrackStatus.eError Then
                    bError = True
                    szError = "Failed To Store Track"
                End If
            End If
        End If

        Return objResult


    End Function


    ''' <summary>
    ''' Maps a card type to its gift card system and clears bError first. An unlisted card type sets
    ''' bError, and the function then returns the enum's default value, so the caller must check
    ''' bError before using the result.
    ''' </summary>
    Private Function GiftSystemFromCardType(ByVal eCardType As cMagCardConfig.eNumCardTypes, ByRef bError As Boolean) As cCheckGiftCardBalance.eGiftCardSystem
        bError = False
        Select Case eCardType
            Case cMagCardConfig.eNumCardTypes.eCamelotGiftCard
                Return cCheckGiftCardBalance.eGiftCardSystem.eCamelot
            Case cMagCardConfig.eNumCardTypes.ePlaytechNeonGiftCard
                Return cCheckGiftCardBalance.eGiftCardSystem.ePlaytechNeon
            Case cMagCardConfig.eNumCardTypes.eApollo5InterfaceGift
                Return cCheckGiftCardBalance.eGiftCardSystem.eApollo5Interface
            Case cMagCardConfig.eNumCardTypes.eQualitySolutionsGift
                Return cCheckGiftCardBalance.eGiftCardSystem.eQualitySolutions
            Case cMagCardConfig.eNumCardTypes.eGiftsAsLoyalty
                Return cCheckGiftCardBalance.eGiftCardSystem.eGiftsAsLoyalty
            Case cMagCardConfig.eNumCardTypes.eLunaGiftCard
                Return cCheckGiftCardBalance.eGiftCardSystem.eLunaGift
            Case cMagCardConfig.eNumCardTypes.eAsdaEMoneyCard
                Return cCheckGiftCardBalance.eGiftCardSystem.eAsdaEGiftCard
            Case cMagCardConfig.eNumCardTypes.ePurplePromo
                Return cCheckGiftCardBalance.eGiftCardSystem.ePurplePromo
            Case cMagCardConfig.eNumCardTypes.eGivexGiftCard
                Return cCheckGiftCardBalance.eGiftCardSystem.eGivex
            Case Else
                bError = True
        End Select
    End Function

    ''' <summary>
    ''' Each received packet is loaded into a fresh buffer and passed on with the current global
    ''' transaction only when its VLan matches this terminal's or is 0. For example, a terminal on
    ''' VLan 3 accepts packets for 3 and 0 and silently drops a packet for 2.
    ''' </summary>
    Private Sub m_TCPServer_OnPacketsRecieved(ByVal sender As Object, ByVal e As EposComms.cSimpleTCPServer.TCPServerEventArgs) Handles m_TCPServer.OnPacketsRecieved
        ' Sleep(0) gives up the rest of the thread's time slice before the packet is handled.
        System.Threading.Thread.Sleep(0)
        Dim objU As New EposComms.cUDPDataBuffer2
        objU.AddData(e.BytesRecieved)
        Dim bOK As Boolean = False
        If objU.VLan = mainModule.gblOptions.cThisECR.VLan Then bOK = True
        If objU.VLan = 0 Then bOK = True
        If bOK Then
            Me.HandleUDPPacket(mainModule.gblOptions.objCurrentTransaction, objU, Nothing)
        End If
    End Sub

    Private Sub m_objTabNotifications_onCompleteNotification(ByVal sender As Object, ByVal e As PosLink.cTabNotifications.TabNotificationArgs) Handles m_objTabNotifications.onCompleteNotification

        ' Only error notifications show a one-button message with the notification's title and
        ' error text. Successful notifications are silent here.
        If e.IsError Then
            Me.SafeShowMsgBox(e.Title, e.ErrorMsg, 30, "OK", String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
        End If
    End Sub

    Private Sub m_objXMLSender1_OnSendError(ByVal sender As Object, ByVal e As cSendXMLFile.SendXMLEventArgs) Handles m_objXMLSender_1.OnSendError
        ' Both XML senders report send errors the same way, as a one-button message with the
        ' sender's title and error text.
        Me.SafeShowMsgBox(e.m_szTitle, e.m_szError, 30, "OK", String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
    End Sub

    Private Sub m_objXMLSender2_OnSendError(ByVal sender As Object, ByVal e As cSendXMLFile.SendXMLEventArgs) Handles m_objXMLSender_2.OnSendError
        Me.SafeShowMsgBox(e.m_szTitle, e.m_szError, 30, "OK", String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
    End Sub

    Private Sub m_ObjJournal_OnJournalItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.CustomJournal.CustomJournalEventArgs) Handles m_ObjJournal.OnJournalItemDoubleClicked

    End Sub

    ''' <summary>
    ''' Moves the sale to another seating area only when there is a sale, the area number is
    ''' positive and differs from the current area, and the area exists in the seating area cache.
    ''' For example, a sale in area 2 asked to move to 2, or to an area missing from the cache, is
    ''' left unchanged.
    ''' </summary>
    Private Sub ChangeSeatingArea(ByVal objJournal As CustomControl.CustomJournal, ByVal iAreaNo As Integer, ByVal objTrans As cTransaction, ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec)
        If objTrans IsNot Nothing Then
            If iAreaNo > 0 Then
                If objTrans.SeatingArea <> iAreaNo Then
                    Dim objPrinterArea As cSeatingAreasRec = New EposDatabase.cSeatingAreas().FindCache(iAreaNo)
                    If Not objPrinterArea Is Nothing Then
                        ' The currency symbol comes from the global currency settings and is
                        ' passed to the transaction's own area change.
                        Dim objCurrencySettings As cGlobalSettings.cCurrencySettings = CType((New cGlobalSettings).GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrencySettings), cGlobalSettings.cCurrencySettings)
                        objTrans.ChangeSeatingArea(objJournal, objPrinterArea, objCurrencySettings.CurrencySymbol, objCurrentClerk, objThisEcr, Nothing, Nothing, False, Nothing, False)
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub m_objFunctionEngine_LogonLogoff(ByRef objJournal As CustomControl.CustomJournal, ByVal szText As String, ByVal eType As cClerkRec.eLogonType, ByVal bCheckCompulsions As Boolean, ByVal bFromSignOnCheck As Boolean, ByVal bShowCantConnectError As Boolean, ByVal bIgnoreRevertBacktoMenuCheck As Boolean, ByVal bIgnoreClerkRestrictions As Boolean, ByRef objRearForm As CustomControl.frmRearScreen, ByVal bUnattended As Boolean, ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, ByRef objCurrentClerk As cClerkRec, ByRef objTrans As cTransaction, ByVal szFromFunc As String, ByVal objThisEcr As cECRRec, ByVal bFromInactiveTimer As Boolean) Handles m_objFunctionEngine.LogonLogoff
        ' The ByRef arguments are passed on ByRef, so whatever LogonLogoff assigns to them, such
        ' as the clerk or the transaction, goes back to the code that raised the event.
        Me.LogonLogoff(objJournal, szText, eType, bCheckCompulsions, bFromSignOnCheck, _
                        bShowCantConnectError, bIgnoreRevertBacktoMenuCheck, bIgnoreClerkRestrictions, objRearForm, bUnattended, _
                        objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, szFromFunc, objThisEcr, bFromInactiveTimer)
    End Sub

    Private Sub m_objFunctionEngine_LoadKeyboard(ByVal eType As cKeyboardHeadRec.eKeyBoardType, ByVal lOffset As Long, ByVal objTrans As cTransaction) Handles m_objFunctionEngine.LoadKeyboard
        ' Only master keyboards are handled, and other keyboard types are ignored. Offset 0 loads
        ' the home keyboard, and any other offset initialises the main keyboard at that offset.
        Select Case eType
            Case cKeyboardHeadRec.eKeyBoardType.eMaster
                If lOffset = 0 Then
                    Me.LoadHomekeyboard(objTrans)
                Else
                    Me.SafeInitMainKeyboard(lOffset, True, True, False, objTrans, 1)
                End If
        End Select
    End Sub


#Region "Web Sockets"

    Private Sub m_objStockNetWebSocket_onClose(ByVal sender As Object, ByVal e As cWebSocket.WebSocketErrorArgs) Handles m_objStockNetWebSocket.onClose
        System.Threading.Thread.Sleep(0)
        ' A close is only logged. Nothing here reopens the socket.
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.cOthers_WebSockets, "On Close")
    End Sub


    Private Sub m_objStockNetWebSocket_onMsg(ByVal sender As Object, ByVal e As cWebSocket.WebStocketEventArgs) Handles m_objStockNetWebSocket.onMsg
        System.Threading.Thread.Sleep(0)
        ' Empty messages are ignored. The method name is lower-cased before the match, so
        ' "Heartbeat" and "heartbeat" both pull the next heartbeat due time to the present moment,
        ' and any other method is only logged.
        If Not String.IsNullOrEmpty(e.m_szData) Then
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.cOthers_WebSockets, "On Message: " & e.m_szData)
            If e.m_objReader IsNot Nothing Then
                Select Case e.m_objReader.GetString("method").ToLower
                    Case "heartbeat"
                        Me.m_dtNextHeartbeatDue = Date.Now
                End Select
            End If
        End If
    End Sub

    Private Sub m_objStockNetWebSocket_onOpen(ByVal sender As Object, ByVal e As cWebSocket.WebSocketErrorArgs) Handles m_objStockNetWebSocket.onOpen
        System.Threading.Thread.Sleep(0)
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.cOthers_WebSockets, "On Open")
    End Sub

    Private Sub m_objBioMetricInstance_OnStatusChanged(ByVal sender As Object, ByVal e As cBioMetric.cBioMetricInstance.BioMetricStatusEventArgs) Handles m_objBioMetricInstance.OnStatusChanged
        System.Threading.Thread.Sleep(0)

    End Sub

    Private Sub m_objWebOrdersSocket_onMsg(ByVal sender As Object, ByVal e As cWebSocket.WebStocketEventArgs) Handles m_objWebOrdersSocket.onMsg

        ' Each message with a parsed reader triggers a poll of the order number it carries,
        ' through PollWebOrdersProc2 with False.
        If e.m_objReader IsNot Nothing Then
            Dim szLocID As String = e.m_objReader.GetString("location")
            Dim lOrderNo As Long = e.m_objReader.GetLong("orderNo")
            Dim lDeliverooAPIVer As Long = e.m_objReader.GetLong("deliverooApiVer")
            Dim bSandBox As Boolean = e.m_objReader.GetBool("sandBox")
            PollWebOrdersProc2(lOrderNo, False)
        End If
    End Sub

#End Region

#Region "File Senders"

    ''' <summary>
    ''' Sends one queued file's data through this interface. This handler only ever sets bResult to
    ''' True, and only when the send has neither a connection error nor an error. It sets
    ''' bConnectionError when there is no terminal, when the URL, user name or password is empty, or
    ''' when the request reports a connection error. With the send flag off, neither output is
    ''' touched.
    ''' </summary>
    Private Sub m_objAtreemoFileSender_OnProcessFile(ByVal sender As Object, ByVal szData As String, ByVal szFileName As String, ByRef bResult As Boolean, ByRef bConnectionError As Boolean, ByVal szAppPath As String) Handles m_objAtreemoFileSender.OnProcessFile
        If gblOptions.cThisECR IsNot Nothing Then
            Dim objInter As cInterfaces.cAtreeMoInterface = CType((New cInterfaces).GetInterFace(cInterfaces.eInterfaceType.eAtreeMo, gblOptions.szAppPath), cInterfaces.cAtreeMoInterface)
            If objInter.URL.Length > 0 Then
                If objInter.UserName.Length > 0 Then
                    If objInter.Password.Length > 0 Then
                        If objInter.Flag1(cInterfaces.cAtreeMoInterface.eNumFlags.eSendEMenu) Then
                            Dim szFileExt As String = cUtilities.GetFileExtension(szFileName)
                            Dim bVersion2 As Boolean = False
                            ' A file extension of "v2", in any case, selects the version 2 send
                            ' format, and any other extension uses the default.
                            If szFileExt.ToLower = "v2" Then
                                bVersion2 = True
                            End If
                            Dim objAtreeMoRequest As New cAtreemoRequests(gblOptions.cThisECR, szAppPath, objInter.URL, objInter.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, objInter.UserName, objInter.Password, gblOptions.szVersionString, objInter.LocationID)
                            Dim objResult As cAtreemoRequests.cAddTransactionResult = objAtreeMoRequest.SendTransaction(szData, bVersion2)
                            If objResult.m_bConnectionError = False Then
                                If objResult.m_bError = False Then
                                    bResult = True
                                End If
                            Else
                                bConnectionError = True
                            End If
                            ' Each send uses a new request object, which is disposed after the
                            ' result is read.
                            objAtreeMoRequest.Dispose()
                        End If
                    Else
                        bConnectionError = True
                    End If
                Else
                    bConnectionError = True
                End If
            Else
                bConnectionError = True
            End If
        Else
            bConnectionError = True
        End If
    End Sub

    Private Sub m_objPlaytechNeonFileSender_OnProcessFile(ByVal sender As Object, ByVal szData As String, ByVal szFileName As String, ByRef bResult As Boolean, ByRef bConnectionError As Boolean, ByVal szAppPath As String) Handles m_objPlaytechNeonFileSender.OnProcessFile
        If gblOptions.cThisECR IsNot Nothing Then
            Dim objInter As cInterfaces.cPlaytechNeonInterface = CType((New cInterfaces).GetInterFace(cInterfaces.eInterfaceType.ePlaytechNeon, gblOptions.szAppPath), cInterfaces.cPlaytechNeonInterface)
            ' Only a URL is required here. Success is read from m_bSuccess rather than from an
            ' error flag, and two global flag options are passed into the request.
            If objInter.URL.Length > 0 Then
                Dim objPlaytechNeonRequests As New cPlaytechNeonRequests(gblOptions.cThisECR, gblOptions.szAppPath, objInter.URL, objInter.TimeOut, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.PlaytechNeonHosp_UseNonStaging),
                                                                         cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.Playtech_NeonHosp_SendNonZeroPrices), objInter.UserName, objInter.Password, cGlobalOptions.GetOption.LocationCode, objInter.CasinoID)
                Dim objResult As cPlaytechNeonRequests.cHospitalityTransactionResult = objPlaytechNeonRequests.PostHospitalityTransaction(szData)
                If objResult.m_bConnectionError = False Then
                    If objResult.m_bSuccess Then
                        bResult = True
                    End If
                Else
                    bConnectionError = True
                End If
                objPlaytechNeonRequests.Dispose()
            Else
                bConnectionError = True
            End If
        Else
            bConnectionError = True
        End If
    End Sub

    Private Sub m_objThankQFileSender_OnProcessFile(ByVal sender As Object, ByVal szData As String, ByVal szFileName As String, ByRef bResult As Boolean, ByRef bConnectionError As Boolean, ByVal szAppPath As String) Handles m_objThankQFileSender.OnProcessFile
        If gblOptions.cThisECR IsNot Nothing Then
            Dim objInter As cInterfaces.cThankQInterface = CType((New cInterfaces).GetInterFace(cInterfaces.eInterfaceType.eThankQ, gblOptions.szAppPath), cInterfaces.cThankQInterface)
            ' A missing credential counts as a connection error, in the same way as a missing
            ' terminal.
            If objInter.HasCredentials Then
                Dim objThankQRequest As New cThankQRequests(gblOptions.cThisECR, gblOptions.szAppPath, objInter.URL, objInter.TimeOut, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.PlaytechNeonHosp_UseNonStaging), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.Playtech_NeonHosp_SendNonZeroPrices), objInter.APIKey, objInter.UserName, objInter.Password, cGlobalOptions.GetOption.LocationCode)
                Dim objResult As cThankQRequests.cSendTransactionResult = objThankQRequest.SendTransaction(szData)
                ' On a product error, the products in the transaction are sent first and the
                ' transaction is then sent once more. Only the second result decides bResult and
                ' bConnectionError.
                If objResult.m_bProductError Then
                    objThankQRequest.SendProductsFromTransaction(szData)
                    objResult = objThankQRequest.SendTransaction(szData)
                End If
                If objResult.m_bConnectionError = False Then
                    If objResult.m_bError = False Then
                        bResult = True
                    End If
                Else
                    bConnectionError = True
                End If
                objThankQRequest.Dispose()
            Else
                bConnectionError = True
            End If
        Else
            bConnectionError = True
        End If
    End Sub

#End Region

    Private Sub m_objDrinksExchange_onPricesChanges(ByVal sender As Object, ByVal arrPrices As System.Collections.ArrayList) Handles m_objDrinksExchange.onPricesChanges
        System.Threading.Thread.Sleep(0)
        ' Changed prices only rebuild the keyboards when the live-scan flag is set. The keyboards
        ' are marked for re-initialisation and refreshed for the current global transaction.
        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.DrinksExchanges_LiveScan) Then
            Me.ReInitKeybaord = True
            Me.RefreshKeyboards(Nothing, gblOptions.objCurrentTransaction)
        End If
    End Sub

    Private Sub m_objEagleEyeSender_OnProcessFile(ByVal sender As Object, ByVal szData As String, ByVal szFileName As String, ByRef bResult As Boolean, ByRef bConnectionError As Boolean, ByVal szAppPath As String) Handles m_objEagleEyeSender.OnProcessFile
        If gblOptions.cThisECR IsNot Nothing Then
            Dim objInter As cInterfaces.cEagleEyeInterface = CType((New cInterfaces).GetInterFace(cInterfaces.eInterfaceType.EagleEye, gblOptions.szAppPath), cInterfaces.cEagleEyeInterface)
            ' The POS connect URL, client ID and secret must all be present. A missing one, or a
            ' missing terminal, sets bConnectionError.
            If objInter.POSConnect_URL.Length > 0 Then
                If objInter.POSConnect_ClientID.Length > 0 Then
                    If objInter.POSConnect_Secret.Length > 0 Then
                        ' The lower-cased extension chooses the call: "set" sends end-transaction
                        ' JSON and "stamp" sends issue-stamp JSON. Any other extension returns
                        ' with both outputs untouched.
                        Dim szExtension As String = cUtilities.GetFileExtension(szFileName).ToLower
                        Select Case szExtension
                            Case "set"
                                Dim objRequests As New cEagleEyeRequests(gblOptions.cThisECR, gblOptions.szAppPath, objInter.URL, objInter.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, objInter.UserName, objInter.Password, objInter.MerchantID,
                                                                         gblOptions.szVersionString, objInter.POSConnect_URL, objInter.POSConnect_ClientID, objInter.POSConnect_Secret)
                                Dim objResult As cEagleEyeRequests.cEndLoyaltyTransactionResult = objRequests.SendEndTransactionJson(szData, False)
                                ' Unlike the other senders, both outputs are assigned directly
                                ' from the result, so a value the caller set before can be
                                ' replaced with False.
                                bConnectionError = objResult.m_bConnectionError
                                bResult = Not objResult.m_bError
                                objRequests.Dispose()
                            Case "stamp"
                                Dim objRequests As New cEagleEyeRequests(gblOptions.cThisECR, gblOptions.szAppPath, objInter.URL, objInter.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, objInter.UserName, objInter.Password, objInter.MerchantID,
                                                                         gblOptions.szVersionString, objInter.POSConnect_URL, objInter.POSConnect_ClientID, objInter.POSConnect_Secret)
                                Dim objResult As cEagleEyeRequests.cIssueStampResult = objRequests.SendIssueStampJson(szData, False)
                                bConnectionError = objResult.m_bConnectionError
                                bResult = Not objResult.m_bError
                                objRequests.Dispose()
                            Case Else
                                Return
                        End Select
                    Else
                        bConnectionError = True
                    End If
                Else
                    bConnectionError = True
                End If
            Else
                bConnectionError = True
            End If
        Else
            bConnectionError = True
        End If
    End Sub


    ''' <summary>
    ''' Puts the current sale in this terminal's default seating area, on the form's thread.
    ''' Nothing changes without a sale or a default area.
    ''' </summary>
    Private Sub SelectDefaultSeatingArea()
        ' When called from another thread, the method re-runs itself on the form's thread through
        ' the stored delegate and exits. Without the Exit Sub, the change would run a second time
        ' on the calling thread. Exceptions from Invoke go to DoAssert.
        If m_ObjBaseForm IsNot Nothing AndAlso m_ObjBaseForm.InvokeRequired Then
            Try
                m_ObjBaseForm.Invoke(InvokeSelectDefaultSeatingArea)
            Catch ex As Exception
                DoAssert(ex)
            End Try
            Exit Sub
        End If
        ' A default area below 1 means the terminal has none, so nothing changes.
        If gblOptions.cThisECR Is Nothing OrElse gblOptions.cThisECR.DefaultSeatArea < 1 Then Exit Sub
        ' ChangeSeatingArea still skips the change when the sale is Nothing, when it is already in
        ' that area, or when the area is not in the cache.
        ChangeSeatingArea(m_ObjJournal, CInt(gblOptions.cThisECR.DefaultSeatArea), gblOptions.objCurrentTransaction, gblOptions.objCurrentClerk, gblOptions.cThisECR)
    End Sub
End Class
