' Handles tenders paid through the Pepper and Loke web services, as part of the EPOS engine class.
' HandlePepperMedia and HandleLokeMedia each start a cMediaCardResult as success with the
' requested value. They then identify the customer, either from a line already stored on the
' transaction or through an Enter*Details prompt, choose a sale or refund path, and run the
' matching frmWebServiceComms dialog. Any failure switches the result to an error, and later steps
' check that return code before going on. PepperRefundProc is the Pepper refund branch: it refunds
' flagged basket lines as items, or lets the operator pick an earlier Pepper transaction to refund
' against.
Imports System.Linq
Imports System.Security.Cryptography
Imports System.Threading
Imports CustomControl
Imports PosLink.frmPopupBase
Imports CustomControl.RoundedListview
Imports EposDatabase
Imports EposDatabase.cMediaRec
Imports EposDatabase.cTransaction
Imports EposDatabase.cTransItem
Imports EposDatabase.FunctionFlags
Imports EposWebComms
Imports PosLink.EngineEnums


Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Builds and runs a Pepper refund and returns the service's result. It returns Nothing when a
    ''' check fails before any dialog, when no transaction is chosen, or when the list is cancelled.
    ''' Errors found before a dialog are written into objRetValue. There are two modes. If any
    ''' item-total, subtotal or total line from GetLineItemsNotCorrected has a positive
    ''' PepperRefundLineID, those lines form an item basket and are refunded for their summed value.
    ''' Otherwise the customer's earlier Pepper transactions are fetched, and dValue is refunded
    ''' against the one the operator picks.
    ''' </summary>
    Private Function PepperRefundProc(
                   objThisEcr As cECRRec,
                   ByRef objRetValue As cMediaCardResult,
                   dValue As Double,
                   ByVal szCurrencyCode As String,
                   ByVal objPepperInterface As cInterfaces.cPepperInterface,
                   ByVal objGetCheckedInCustomer As cListCheckedinGuestsResult,
                   ByVal objTrans As cTransaction,
                   ByVal objPepperCustomer As cTransItem) As cPepperRequests.cMakePepperPaymentResult
        Dim objPaymentResult As cPepperRequests.cMakePepperPaymentResult = Nothing
        Dim fPepper As cPepperRequests = Nothing
        ' The request object is built from the terminal's ECR number, description and Pepper
        ' terminal code, plus the interface's URL, application ID, token, location and timeout. It
        ' is disposed at the end on every path, but only the transaction-list branch below calls
        ' it.
        fPepper = New cPepperRequests(objThisEcr.EcrNo, objThisEcr.Description, objThisEcr.PepperTerminalCode, gblOptions.szAppPath, objPepperInterface.URL, objPepperInterface.ApplicationID, objPepperInterface.APIToken, objPepperInterface.LocationID, objPepperInterface.TimeOut, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
        ' The list returned for item-total lines is extended in place with the subtotal lines and
        ' then the total lines. The basket therefore keeps the order item totals, then subtotals,
        ' then totals.
        Dim colLineItems As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.PepperItemTotal)
        Dim colSubTotals As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.SubTotal)
        Dim colTotals As ArrayList = objTrans.GetLineItemsNotCorrected(cTransItem.eLineTypes.Total)
        Dim objItem As cTransItem
        For Each objItem In colSubTotals
            colLineItems.Add(objItem)
        Next
        For Each objItem In colTotals
            colLineItems.Add(objItem)
        Next
        ' The basket array starts as Nothing and grows by one slot for each qualifying line. If no
        ' line qualifies it stays Nothing, and that selects the transaction-list mode below.
        Dim arrPepperItems() As cPepperRequests.cPepperBasket = Nothing
        Dim dTotal As Decimal = 0
        ' Only lines with a PepperRefundLineID above zero count. dTotal sums their TotalValue; for
        ' example, lines worth -3.50 and -1.50 give a dTotal of -5.00.
        For Each objItem In colLineItems
            If objItem.PepperRefundLineID > 0 Then
                dTotal += objItem.TotalValue
                ' iIndex is the current length, so ReDim Preserve with that upper bound adds
                ' exactly one slot. For example, a two-element array becomes three elements and
                ' the new item goes at index 2.
                Dim iIndex As Integer = If(arrPepperItems Is Nothing, 0, arrPepperItems.Length)
                ReDim Preserve arrPepperItems(iIndex)
                arrPepperItems(iIndex) = New cPepperRequests.cPepperBasket
                arrPepperItems(iIndex).m_szID = CStr(objItem.PepperRefundLineID)
                arrPepperItems(iIndex).m_szTitle = objItem.Description
                ' The quantity is sent with its sign flipped, so a line quantity of -2 goes to the
                ' service as 2.
                arrPepperItems(iIndex).m_iQty = objItem.Quantity * -1
                arrPepperItems(iIndex).m_eItemType = objItem.LineType
            End If
        Next
        If arrPepperItems IsNot Nothing Then
            ' A basket whose values cancel out, for example +5.00 and -5.00, is refused with an
            ' error and nothing is sent.
            If dTotal <> 0 Then
                Dim objWebService As New frmWebServiceComms
                ' The item refund uses the basket total dTotal rather than dValue. The customer's
                ' user ID, name and order ID come from the objPepperCustomer line, which the
                ' caller has already checked is not Nothing.
                objPaymentResult = objWebService.ShowPepperRefundItemsDialog(dTotal, szCurrencyCode, arrPepperItems, objPepperCustomer.UserID, objPepperCustomer.Description, objPepperCustomer.OrderID, objPepperInterface.LocationID)
                objWebService.Dispose()
            Else
                objRetValue.m_iRetCode = eNumRetCode.ResultError
                objRetValue.m_szText = cUsrTxt.Txt("Total Cannot Be Zero")
            End If
        Else

            ' With no flagged lines, the refund has to be tied to an earlier transaction. The list
            ' is fetched by the checked-in record's UserId.
            Dim objTransactionResult As cPepperRequests. _
                               cGetPepperTransactionsResult = fPepper.GetPepperTransactions(objGetCheckedInCustomer.m_objPepperTab. _
                                                                                              UserId)
            If objTransactionResult.m_bError = False Then
                ' A successful lookup that returns no array means there is nothing to refund
                ' against, and this is reported as an error.
                If objTransactionResult.m_arrPepperTransactions Is Nothing Then
                    objRetValue.m_iRetCode = eNumRetCode.ResultError
                    objRetValue.m_szText = cUsrTxt.Txt("No Transactions For Customer")
                Else
                    Dim frmSelection As New frmListSelection
                    frmSelection.Title = cUsrTxt.Txt("Select Pepper Transaction")
                    frmSelection.ShowHeaders = True
                    frmSelection.ItemPadding(20)
                    frmSelection.AddCol(1, "INV2-XXXX-XXXX-XXXX-XXXXX", "Invoice")
                    frmSelection.AddCol(2, "XX/XX/XX1", "Date")
                    frmSelection.AddCol(3, "23:591", "Time")
                    frmSelection.AddCol(4, "XXXXXXXXXXXXXXXX", "Customer")
                    frmSelection.AddCol(5, "XXX.XXX", "Value")
                    For Each objPepperTransaction As cPepperRequests. _
                           cPepperTransaction In objTransactionResult.m_arrPepperTransactions
                        ' Nothing entries in the returned array are skipped. Each row keeps its
                        ' transaction object in ItemData, and that object is read back after
                        ' selection.
                        If objPepperTransaction IsNot Nothing Then

                            Dim objListItem As New RoundedListview.RoundedListViewItem
                            objListItem.ItemData = objPepperTransaction
                            objListItem.SetItem(1, 1, objPepperTransaction.m_szTransactionID)
                            objListItem.SetItem(2, 1, cUtilities.MakeDate(objPepperTransaction.m_dtDate))
                            objListItem.SetItem(3, 1, cUtilities.MakeTime(objPepperTransaction.m_dtDate, False))
                            objListItem.SetItem(4, 1, objPepperTransaction.m_szName)
                            objListItem.SetItem(5, 1, FormatVal(objPepperTransaction.m_dSalValue))
                            frmSelection.AddItem(objListItem)
                        End If
                    Next
                    frmSelection.ShowDialog(m_ObjBaseForm)
                    ' Cancelling the list, or a selection that yields Nothing, leaves
                    ' objPaymentResult as Nothing. The caller then marks the tender as failed.
                    If frmSelection.DialogResult = DialogResult.OK Then
                        Dim objPepperTransaction As cPepperRequests.cPepperTransaction = frmSelection.SelectedItem
                        If objPepperTransaction IsNot Nothing Then
                            Dim objWebService = New frmWebServiceComms
                            ' Refunds dValue against the chosen transaction ID with no basket,
                            ' using the checked-in record's user ID, full name and location.
                            objPaymentResult = objWebService.ShowPepperRefundDialog(dValue, szCurrencyCode, Nothing, objGetCheckedInCustomer.m_objPepperTab.UserId, objGetCheckedInCustomer.m_objPepperTab.FullName, objPepperTransaction.m_szTransactionID, objGetCheckedInCustomer.m_szLocationID)
                            objWebService.Dispose()
                        End If
                    End If
                    frmSelection.Dispose()
                    frmSelection = Nothing
                End If
            Else
                objRetValue.m_iRetCode = eNumRetCode.ResultError
                objRetValue.m_szText = objTransactionResult.m_szError
            End If
        End If
        ' Reached from every branch, so the request object is always released. On any error or
        ' cancel, objPaymentResult is still Nothing here.
        fPepper.Dispose()
        fPepper = Nothing
        Return objPaymentResult
    End Function
    ''' <summary>
    ''' Tenders dValue with a Pepper media and returns the outcome as a cMediaCardResult. If the
    ''' transaction already has a Column23 line, that line supplies the customer. Otherwise the
    ''' entry routine that matches the media type is run, unless the interface's ForceCheckin flag
    ''' is set, in which case the tender is refused. The customer line's WantNotifications flag then
    ''' chooses the flow. When set, an order JSON is posted (sales only). When clear, the direct
    ''' payment dialog or PepperRefundProc is used.
    ''' </summary>
    Private Function HandlePepperMedia(ByRef objJournal As CustomJournal,
                                      objThisEcr As cECRRec,
                                      dValue As Double,
                                      objMediaRec As cMediaRec,
                                      ByRef objTrans As cTransaction,
                                      ByRef objCurrentClerk As cClerkRec,
                                      ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                      ByRef objRearForm As frmRearScreen,
                                      bUnattended As Boolean,
                                      ByRef objRearDisplay As cRearDisplay,
                                      ByRef objCCTVDevice As cCCTVDevice,
                                      ByRef objSalesBroadcast As cSalesBroadcast,
                                      eVoucherSystem As FunctionFlags.cRedeemWebVoucher.enumVoucherSystem,
                                      szVoucherCode As String) As cMediaCardResult
        ' The result starts as OK with the requested value. Later steps overwrite it only with an
        ' error or with the values the service replies with.
        Dim objRetValue As New cMediaCardResult
        objRetValue.m_iRetCode = eNumRetCode.ResultOK
        objRetValue.m_szText = String.Empty
        objRetValue.m_dValue = dValue
        objRetValue.m_szGuestName = String.Empty
        objRetValue.m_szJournalText = String.Empty

        Dim szTransactionPassword As String = String.Empty
        Dim szAccountName As String = String.Empty

        ' bBalanceDue becomes True when the tendered value covers the amount still to pay. For
        ' example, 20.00 against 18.50 sets it, and 18.00 against 18.50 leaves it False.
        Dim objTotals As cGetTotalsResult = objTrans.GetTotals(True)
        Dim bBalanceDue As Boolean = False
        ' The Pepper interface settings are loaded from the application path. They are used here
        ' for the ForceCheckin flag and are passed on to PepperRefundProc.
        Dim objPepperInterface As cInterfaces.cPepperInterface = CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.PepperInterface, gblOptions.szAppPath), cInterfaces.cPepperInterface)

        If (dValue) >= objTotals.m_dTotalToPay Then
            bBalanceDue = True
        End If


        Dim objGetCheckedInCustomer As cListCheckedinGuestsResult = Nothing
        ' An existing Column23 line holds a Pepper customer checked in earlier on this
        ' transaction. Its name, user, tab, location and order fields are copied into a checked-in
        ' guest record, so the rest of the method treats a stored customer and a newly entered one
        ' the same way.
        Dim objPepperCustomer As cTransItem = objTrans.GetLineItem(cTransItem.eLineTypes.Column23)
        If objPepperCustomer IsNot Nothing Then
            objGetCheckedInCustomer = New cListCheckedinGuestsResult
            objGetCheckedInCustomer.m_objPepperTab = New cPepperRequests.cPepperCheckinRec
            objGetCheckedInCustomer.m_objPepperTab.FullName = objPepperCustomer.Description
            objGetCheckedInCustomer.m_objPepperTab.UserId = objPepperCustomer.UserID
            objGetCheckedInCustomer.m_objPepperTab.m_szid = objPepperCustomer.TabID
            objGetCheckedInCustomer.m_objPepperTab.LocationID = objPepperCustomer.PepperLocationID
            objGetCheckedInCustomer.m_szLocationID = objPepperCustomer.PepperLocationID
            objGetCheckedInCustomer.m_szOrderID = objPepperCustomer.OrderID
        ElseIf objPepperInterface.PepperFlag(cInterfaces.cPepperInterface.eNumPepperFlags.ForceCheckin) Then
            ' If the interface is set to be apretty restrictive... 
            objRetValue.m_iRetCode = eNumRetCode.ResultError
            objRetValue.m_szText = cUsrTxt.Txt("No Checked In User")

            ' Returns before any details prompt, so with ForceCheckin set a tender can only go
            ' ahead once the customer line is already on the transaction.
            Return objRetValue
        End If

        ' A guest record is still Nothing only when no Column23 line exists. The media type then
        ' picks which entry routine prompts for details. Each routine receives
        ' objGetCheckedInCustomer, and the code below needs it to be set. Media types not listed
        ' leave it Nothing, and that ends in an error further down.
        If objGetCheckedInCustomer Is Nothing Then

            Select Case objMediaRec.MediaType

                Case eNumMediaTypes.Pepper

                    Dim objDetailsResult As cEnterLoyaltyDetailsResult
                    objDetailsResult = EnterPepperLoyaltyDetails(objJournal, objTrans, String.Empty, -1, False, objCurrentClerk, objKeyEventArgs, objRearForm, True, bUnattended, objGetCheckedInCustomer, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                    ' An entry failure passes on the routine's message and box title. Because the
                    ' return code is now an error, the rest of the method is skipped.
                    If objDetailsResult.m_bError Then
                        objRetValue.m_iRetCode = eNumRetCode.ResultError
                        objRetValue.m_szText = objDetailsResult.m_szText
                        objRetValue.m_szMsgBoxTitleText = objDetailsResult.m_szMsgBoxTitleText
                    End If

                Case eNumMediaTypes.PepperManualCheckinID

                    Dim objDetailsResult As cEnterLoyaltyDetailsResult
                    objDetailsResult = EnterPepperManualCheckinLoyaltyDetails(objJournal, objTrans, String.Empty, -1, False, objCurrentClerk, objKeyEventArgs, objRearForm, True, bUnattended, objGetCheckedInCustomer, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                    If objDetailsResult.m_bError Then
                        objRetValue.m_iRetCode = eNumRetCode.ResultError
                        objRetValue.m_szText = objDetailsResult.m_szText
                        objRetValue.m_szMsgBoxTitleText = objDetailsResult.m_szMsgBoxTitleText
                    End If

                Case eNumMediaTypes.PepperQRCode

                    Dim objDetailsResult As cEnterLoyaltyDetailsResult
                    objDetailsResult = EnterPepperQRLoyaltyDetails(objJournal, objTrans, String.Empty, -1, False, objCurrentClerk, objKeyEventArgs, objRearForm, True, bUnattended, objGetCheckedInCustomer, objRearDisplay, objCCTVDevice, objSalesBroadcast)
                    If objDetailsResult.m_bError Then
                        objRetValue.m_iRetCode = eNumRetCode.ResultError
                        objRetValue.m_szText = objDetailsResult.m_szText
                        objRetValue.m_szMsgBoxTitleText = objDetailsResult.m_szMsgBoxTitleText
                    End If

            End Select

        End If

        ' Every step below runs only if neither the customer lookup nor the details entry failed.
        If objRetValue.m_iRetCode = eNumRetCode.ResultOK Then

            If objGetCheckedInCustomer IsNot Nothing Then


                ' m_bError on the guest record reports a failed check-in. Its m_szError text
                ' becomes the tender's message at the end of this block.
                If objGetCheckedInCustomer.m_bError = False Then
                    ' The Column23 line is read again, because on the prompt path it was absent at
                    ' the start. If it is still absent, the tender fails with No Checked In
                    ' Customer.
                    objPepperCustomer = objTrans.GetLineItem(cTransItem.eLineTypes.Column23)
                    If objPepperCustomer IsNot Nothing Then
                        If objPepperCustomer.WantNotifications Then
                            ' The currency code defaults to "GBP". It is replaced by the code of
                            ' the media's other currency when that option is set, or of the base
                            ' currency otherwise, whenever a currency record is found.
                            Dim szCurrencyCode As String = "GBP"
                            Dim objCurrency As New cCurrency
                            Dim objCurrencyRec As cCurrencylist
                            Dim szReference As String = objPepperCustomer.OrderID
                            If objMediaRec.OtherCurrency Then
                                objCurrencyRec = objCurrency.GetCurrencyObject(objMediaRec.OtherCurrencyType)
                            Else
                                objCurrencyRec = objCurrency.GetCurrencyObject(BaseCurrency)
                            End If
                            If objCurrencyRec IsNot Nothing Then
                                szCurrencyCode = objCurrencyRec.Code
                            End If
                            Dim objUpdatePepperOrderResult As cPepperRequests.cUpdatePepperOrderResult = Nothing
                            ' Refunds are not handled on the notification path. They fail with a
                            ' fixed message and title, and no service call is made.
                            If objTrans.RefundFlags.IsRefund Then
                                objRetValue.m_iRetCode = eNumRetCode.ResultError
                                objRetValue.m_szText = "Not Supported"
                                objRetValue.m_szMsgBoxTitleText = "Pepper Refund Error"
                            Else

                                Dim szOrderJSON As String = String.Empty
                                '$1# makeCardPayment if CardID empty or any of the linekeys dont exist in the json/openorder
                                ' then you need to do a full order payment inc thte products ordered to get a new lineKEy
                                ' - watch for different loctaionids which means you have to do a full order

                                ' Prepare order
                                Dim objMediaList As New ArrayList

                                ' AddMedia is called on a new cTransaction rather than on
                                ' objTrans. The payment line it returns is used only to build the
                                ' order JSON and to read back its Pepper line key and reference. A
                                ' Nothing return fails the tender with No Media.
                                Dim objTransaction As New cTransaction
                                Dim pepperPayment = objTransaction.AddMedia(Nothing,
                                                                            szCurrencyCode,
                                                                            objMediaRec, dValue,
                                                                            Nothing, objThisEcr, Nothing, Nothing, Nothing, 0,
                                                                            String.Empty, 0,
                                                                            Nothing, Nothing, String.Empty, 0,
                                                                            String.Empty, String.Empty, String.Empty, 0, 0, 0, 0, String.Empty, 1, False, 0, 0, cTransItem.eAddSource.PayAtTable, String.Empty, String.Empty, 0,
                                                                            String.Empty, 0, 0, cKeyboardWedge.ReaderTypes.UnknownType,
                                                                            String.Empty, BaseCurrency, eVoucherSystem, szVoucherCode,
                                                                            String.Empty, String.Empty, Nothing, String.Empty, String.Empty, String.Empty, 0, String.Empty)

                                If pepperPayment IsNot Nothing Then
                                    objMediaList.Add(pepperPayment)

                                    ' The order JSON is built from the real transaction, using the
                                    ' customer's order ID, user ID, line key and location, with
                                    ' the single new payment line as its only media.
                                    szOrderJSON = objTrans.CreateOrderJSON(objPepperCustomer.OrderID, objPepperCustomer.UserID, objTrans.TransactionPos, objPepperCustomer.PepperLineKey, objPepperCustomer.PepperLocationID, String.Empty, objMediaList, True, False, Nothing, 1, 0, 0, String.Empty, 0, gblOptions.szVersionString, "", Nothing)

                                    Dim objWebService As New frmWebServiceComms
                                    ' The app payment dialog sends the JSON for this order and
                                    ' location. A Nothing reply, or a reply with m_bError set,
                                    ' ends as an error with empty text.
                                    objUpdatePepperOrderResult = objWebService.ShowPepperAppPaymentDialog(objPepperCustomer.OrderID, objPepperCustomer.PepperLocationID, dValue, szCurrencyCode, szOrderJSON)
                                    objWebService.Dispose()
                                    If objUpdatePepperOrderResult IsNot Nothing Then
                                        If objUpdatePepperOrderResult.m_bError Then
                                            objRetValue.m_iRetCode = eNumRetCode.ResultError
                                            objRetValue.m_szText = String.Empty
                                        Else
                                            objRetValue.m_szGuestName = objPepperCustomer.Description
                                            objRetValue.m_szTransRef = "#" & objPepperCustomer.OrderID
                                            objRetValue.m_szPepperLineKey = pepperPayment.PepperLineKey
                                            objRetValue.m_szPepperReference = pepperPayment.PepperReference
                                            objRetValue.m_szStringData1 = objPepperCustomer.UserID

                                            objRetValue.m_iRetCode = eNumRetCode.ResultOK
                                            ' The recorded value is the total payment the service
                                            ' reports, so it can differ from the dValue that was
                                            ' requested.
                                            objRetValue.m_dValue = objUpdatePepperOrderResult.m_dTotalPayment

                                            ' A customer line with no order ID takes the ID the
                                            ' service returned, so it is stored on the line for
                                            ' later use. If the line already has an ID that
                                            ' differs from the reply, the stored ID is kept.
                                            If objPepperCustomer.OrderID.Length = 0 Then
                                                objPepperCustomer.OrderID = objUpdatePepperOrderResult.OrderID
                                            ElseIf objUpdatePepperOrderResult.OrderID <> objPepperCustomer.OrderID Then
                                            End If
                                        End If
                                    Else
                                        objRetValue.m_iRetCode = eNumRetCode.ResultError
                                        objRetValue.m_szText = String.Empty
                                    End If
                                Else
                                    objRetValue.m_iRetCode = eNumRetCode.ResultError
                                    objRetValue.m_szText = cUsrTxt.Txt("No Media")
                                End If
                            End If
                        Else


                            ' The direct flow needs a tab record. On the stored-customer path one
                            ' is always created above.
                            If objGetCheckedInCustomer.m_objPepperTab IsNot Nothing Then
                                ' Both basket arrays stay Nothing, so the payment dialog is sent
                                ' no item list, only the amount and customer details.
                                Dim objPepperItems As cPepperRequests.cPepperBasket() = Nothing

                                Dim arrPepperItems As cPepperRequests.cPepperRedeemBasket() = Nothing
                                Dim szCurrencyCode As String = "GBP"
                                Dim objCurrency As New cCurrency
                                Dim objCurrencyRec As cCurrencylist
                                Dim szReference As String = objPepperCustomer.OrderID
                                If objMediaRec.OtherCurrency Then
                                    objCurrencyRec = objCurrency.GetCurrencyObject(objMediaRec.OtherCurrencyType)
                                Else
                                    objCurrencyRec = objCurrency.GetCurrencyObject(BaseCurrency)
                                End If
                                If objCurrencyRec IsNot Nothing Then
                                    szCurrencyCode = objCurrencyRec.Code
                                End If
                                Dim objPaymentResult As cPepperRequests.cMakePepperPaymentResult = Nothing
                                ' Refunds are passed to PepperRefundProc, which picks between an
                                ' item basket and an earlier transaction. Its reply is handled the
                                ' same way as a sale reply, except that the order ID is not
                                ' updated.
                                If objTrans.RefundFlags.IsRefund Then

                                    ' PepperRefundProc writes its own errors into objRetValue,
                                    ' which it takes ByRef. When it returns Nothing, the return
                                    ' code is set to an error and any text it left there stays.
                                    objPaymentResult = PepperRefundProc(objThisEcr, objRetValue, dValue,
                                                                szCurrencyCode,
                                                                 objPepperInterface, objGetCheckedInCustomer,
                                                                 objTrans, objPepperCustomer)
                                    If objPaymentResult IsNot Nothing Then
                                        If objPaymentResult.m_bError Then
                                            objRetValue.m_iRetCode = eNumRetCode.ResultError
                                            objRetValue.m_szText = String.Empty
                                        Else
                                            ' On success the guest name, short code, payment ID
                                            ' and user ID are copied from the reply, and the value
                                            ' becomes the reply's total payment.
                                            objRetValue.m_szGuestName = objPaymentResult.m_szFullName
                                            objRetValue.m_szTransRef = objPaymentResult.m_szShortCode
                                            objRetValue.m_szReference = objPaymentResult.m_szID
                                            objRetValue.m_szStringData1 = objPaymentResult.m_szUserId
                                            objRetValue.m_iRetCode = eNumRetCode.ResultOK
                                            objRetValue.m_dValue = objPaymentResult.m_dTotalPayment

                                        End If
                                    Else
                                        objRetValue.m_iRetCode = eNumRetCode.ResultError
                                    End If
                                Else

                                    Dim objWebService As New frmWebServiceComms
                                    ' A sale sends dValue under the customer line's order ID as
                                    ' the reference, using the tab's user and name and the guest
                                    ' record's location.
                                    objPaymentResult = objWebService.ShowPepperPaymentDialog(szReference, dValue, szCurrencyCode, objPepperItems,
                                                                                         objGetCheckedInCustomer.m_objPepperTab.UserId,
                                                                                         objGetCheckedInCustomer.m_objPepperTab.FullName,
                                                                                         arrPepperItems, objGetCheckedInCustomer.m_szLocationID)
                                    objWebService.Dispose()
                                    If objPaymentResult IsNot Nothing Then
                                        If objPaymentResult.m_bError Then
                                            objRetValue.m_iRetCode = eNumRetCode.ResultError
                                            objRetValue.m_szText = String.Empty
                                        Else
                                            objRetValue.m_szGuestName = objPaymentResult.m_szFullName
                                            objRetValue.m_szTransRef = objPaymentResult.m_szShortCode
                                            objRetValue.m_szReference = objPaymentResult.m_szID
                                            objRetValue.m_szStringData1 = objPaymentResult.m_szUserId
                                            objRetValue.m_iRetCode = eNumRetCode.ResultOK
                                            objRetValue.m_dValue = objPaymentResult.m_dTotalPayment

                                            ' As on the notification path, an empty order ID on
                                            ' the customer line is filled from the reply, and an
                                            ' existing ID is never replaced.
                                            If objPepperCustomer.OrderID.Length = 0 Then
                                                objPepperCustomer.OrderID = objPaymentResult.OrderID
                                            ElseIf objPaymentResult.OrderID <> objPepperCustomer.OrderID Then
                                            End If
                                        End If
                                    Else
                                        objRetValue.m_iRetCode = eNumRetCode.ResultError
                                        objRetValue.m_szText = String.Empty
                                    End If
                                End If
                            Else
                                objRetValue.m_iRetCode = eNumRetCode.ResultError
                                objRetValue.m_szText = cUsrTxt.Txt("No Tab Selected")
                            End If
                        End If
                    Else
                        objRetValue.m_iRetCode = eNumRetCode.ResultError
                        objRetValue.m_szText = cUsrTxt.Txt("No Checked In Customer")
                    End If
                Else
                    objRetValue.m_iRetCode = eNumRetCode.ResultError
                    objRetValue.m_szText = objGetCheckedInCustomer.m_szError
                End If
            Else

                ' No guest record exists here when no entry routine matched the media type or none
                ' set it. The tender fails with empty text.
                objRetValue.m_iRetCode = eNumRetCode.ResultError

            End If
        End If
        Return objRetValue
    End Function
    ''' <summary>
    ''' Tenders dValue with a Loke media and returns the outcome as a cMediaCardResult. A refund
    ''' needs a Loke reference taken from the transaction's allowed refund medias and is sent to the
    ''' Loke refund dialog. A sale prompts for the Loke customer through EnterLokeDetails and asks
    ''' the operator to confirm unless unattended. It then charges through the payment dialog and
    ''' applies any modifiers the service returns as discounts on the transaction.
    ''' </summary>
    Private Function HandleLokeMedia(ByRef objJournal As CustomJournal,
                                     objThisEcr As cECRRec,
                                     dValue As Double,
                                     objMediaRec As cMediaRec,
                                     ByRef objTrans As cTransaction,
                                     ByRef objCurrentClerk As cClerkRec,
                                     ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                     ByRef objRearForm As frmRearScreen,
                                     bUnattended As Boolean,
                                     ByRef objRearDisplay As cRearDisplay,
                                     ByRef objCCTVDevice As cCCTVDevice,
                                     ByRef objSalesBroadcast As cSalesBroadcast, szAppPath As String) As cMediaCardResult

        ' The result starts as OK with the requested value, the same way as in the Pepper handler.
        Dim objRetValue As New cMediaCardResult
        objRetValue.m_iRetCode = eNumRetCode.ResultOK
        objRetValue.m_szText = String.Empty
        objRetValue.m_dValue = dValue
        objRetValue.m_szGuestName = String.Empty
        objRetValue.m_szJournalText = String.Empty

        Dim objDetailsList As cListCheckedinGuestsResult = Nothing
        Dim objMedia As New cMedia
        Dim szHoldingRef As String = String.Empty
        Dim objTransactionResult As cLokeRequests.cTransactionResponse = Nothing

        Dim objCurrencylist As cCurrencylist
        ' The currency code defaults to "GBP". It takes the other currency's code or the base
        ' currency's code when a record is found.
        Dim szCurrencyCode As String = "GBP"
        Dim objCurrency As New EposDatabase.cCurrency

        If objMediaRec.OtherCurrency Then
            objCurrencylist = objCurrency.GetCurrencyObject(objMediaRec.OtherCurrencyType)
        Else
            objCurrencylist = objCurrency.GetCurrencyObject(BaseCurrency)
        End If
        If objCurrencylist IsNot Nothing Then
            szCurrencyCode = objCurrencylist.Code
        End If
        ' For a refund, the allowed refund medias are scanned in order. The reference of the first
        ' one whose cached media record is of Loke type becomes the holding reference.
        If objTrans.RefundFlags.IsRefund Then
            If objTrans.RefundFlags.AllowedMedias IsNot Nothing Then
                For Each Item As cTransaction.cRefundMediaRec In objTrans.RefundFlags.AllowedMedias
                    ' Find the loke media
                    Dim objMediaRec2 As cMediaRec = objMedia.FindCache(Item.m_lMediaNo)
                    If objMediaRec2 IsNot Nothing Then
                        If objMediaRec2.MediaType = eNumMediaTypes.Loke Then
                            szHoldingRef = Item.m_szReference
                        End If
                    End If
                    ' The scan stops at the first non-empty reference. A Loke media with an empty
                    ' reference does not stop it, and a later entry can still supply one.
                    If szHoldingRef.Length > 0 Then Exit For
                Next
            End If
            ' An empty holding reference covers both a list with no Loke media and an absent list.
            ' Either way the refund is refused, because it can only follow the refund-transaction
            ' function.
            If szHoldingRef.Length = 0 Then
                objRetValue.m_iRetCode = eNumRetCode.ResultError
                objRetValue.m_szText = "Only Allowed With Refund Transaction Function"
                objRetValue.m_szMsgBoxTitleText = "Error"
            Else

                Dim objWebService As New frmWebServiceComms
                ' The refund dialog is given the whole transaction and the holding reference,
                ' along with the requested value and currency.
                objTransactionResult = objWebService.ShowLokeRefundDialog(dValue, szCurrencyCode, objTrans, szHoldingRef)

                objWebService.Dispose()
                If objTransactionResult IsNot Nothing Then
                    If objTransactionResult.m_bError Then
                        objRetValue.m_iRetCode = eNumRetCode.ResultError
                        objRetValue.m_szText = String.Empty
                    Else

                        objRetValue.m_szTransRef = objTransactionResult.m_sztransactionId
                        objRetValue.m_szReference = objTransactionResult.m_sztransactionId
                        objRetValue.m_iRetCode = eNumRetCode.ResultOK
                        ' The charged amount is negated for the refund result. For example, a
                        ' reported 12.50 becomes -12.50.
                        objRetValue.m_dValue = objTransactionResult.m_dChargedAmount * -1
                    End If
                Else
                    objRetValue.m_iRetCode = eNumRetCode.ResultError
                    objRetValue.m_szText = String.Empty
                End If
            End If
        Else
            ' Request Loke details from internal customer
            Dim objDetailsResult As cEnterLoyaltyDetailsResult
            ' objDetailsList starts as Nothing and is passed to the entry routine. The checks
            ' below need it to be filled with a Loke customer for the sale to go ahead.
            objDetailsResult = EnterLokeDetails(objJournal, objTrans, String.Empty, -1, False, objCurrentClerk, objKeyEventArgs, objRearForm, True, bUnattended, objDetailsList, objRearDisplay, objCCTVDevice, objSalesBroadcast)
            If objDetailsResult.m_bError Then
                objRetValue.m_iRetCode = eNumRetCode.ResultError
                objRetValue.m_szText = objDetailsResult.m_szText
                objRetValue.m_szMsgBoxTitleText = objDetailsResult.m_szMsgBoxTitleText
            End If

            If objRetValue.m_iRetCode = eNumRetCode.ResultOK Then
                If objDetailsList IsNot Nothing Then

                    If objDetailsList.m_bError = False Then

                        If objDetailsList.m_objLokeCustomer IsNot Nothing Then
                            Dim eResult As eButtonSelected
                            ' Unattended use skips the prompt and behaves as if OK were chosen.
                            ' Attended use shows the amount, the customer name, the media
                            ' description and the check-in number. Only eButton1 goes ahead; any
                            ' other answer fails with empty text.
                            If bUnattended = False Then
                                eResult = SafeShowMsgBox("Loke", "Charge " & FormatVal(dValue) & " to " & objDetailsList.m_objLokeCustomer.FullName & " using " & objMediaRec.Description & " ? " & vbNewLine & "Account ID: " & objDetailsList.m_objLokeCustomer.m_szcheckInNumber, 30, "OK", "Cancel", "", "", eButtonSelected.eButton2)
                            Else
                                eResult = eButtonSelected.eButton1
                            End If
                            If eResult = eButtonSelected.eButton1 Then
                                Dim objAdjustments As New cAdjustments

                                Dim objWebService As New frmWebServiceComms
                                ' The payment dialog charges dValue for the transaction, using the
                                ' customer ID and check-in ID from the chosen Loke customer.
                                objTransactionResult = objWebService.ShowLokePaymentDialog(dValue, szCurrencyCode, objTrans, "", objDetailsList.m_objLokeCustomer.m_szCustomerId, objDetailsList.m_objLokeCustomer.m_szcheckInId)

                                objWebService.Dispose()
                                If objTransactionResult IsNot Nothing Then
                                    If objTransactionResult.m_bError Then
                                        objRetValue.m_iRetCode = eNumRetCode.ResultError
                                        objRetValue.m_szText = String.Empty
                                    Else
                                        ' The Loke customer ID is stored both as the card redeemed
                                        ' on and as m_szStringData1. The transaction ID serves as
                                        ' both transaction reference and reference.
                                        objRetValue.m_szCardRedeemedOn = objDetailsList.m_objLokeCustomer.m_szCustomerId
                                        objRetValue.m_szGuestName = objDetailsList.m_objLokeCustomer.FullName
                                        objRetValue.m_szTransRef = objTransactionResult.m_sztransactionId
                                        objRetValue.m_szReference = objTransactionResult.m_sztransactionId
                                        objRetValue.m_szStringData1 = objDetailsList.m_objLokeCustomer.m_szCustomerId
                                        objRetValue.m_iRetCode = eNumRetCode.ResultOK
                                        objRetValue.m_dValue = objTransactionResult.m_dChargedAmount

                                        ' Returned modifiers become discounts only when the Loke
                                        ' interface has an AdjustmentNo above zero and that
                                        ' adjustment is in the cache. Otherwise they are ignored,
                                        ' and the payment still counts as successful.
                                        If objTransactionResult.m_arrModifiers IsNot Nothing Then
                                            If objTransactionResult.m_arrModifiers.Length > 0 Then
                                                Dim bDoneSubTot As Boolean = False
                                                Dim objLokeInterface As cInterfaces.cLokeInterface = CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.LokeInterface), cInterfaces.cLokeInterface)

                                                If objLokeInterface.AdjustmentNo > 0 Then
                                                    Dim objAdjustment As cAdjustment = objAdjustments.FindCache(objLokeInterface.AdjustmentNo)
                                                    If objAdjustment IsNot Nothing Then


                                                        ' If the transaction was already subtotalled, the
                                                        ' subtotal lines are removed before the discounts
                                                        ' are added. PrepareSubTotal is then run again
                                                        ' afterwards, so the new subtotal includes the
                                                        ' discounts.
                                                        If objTrans.DoneSubTotal Then
                                                            bDoneSubTot = True
                                                            objTrans.RemoveSubTotalLines(gblOptions.szAppPath, cLog.eLogType.Critical, objJournal, CurrencySymbolFormatted, Nothing, objCurrentClerk, objThisEcr, objSalesBroadcast, True, objRearForm, objRearDisplay, objCCTVDevice)
                                                        End If
                                                        For Each objModifier As cLokeRequests.cLokeModifiers In objTransactionResult.m_arrModifiers
                                                            ' The modifier amount is divided by 100 before use,
                                                            ' so an m_iAmount of 250 becomes a discount of 2.50
                                                            ' under the modifier's name.
                                                            Dim dValue2 As Decimal = objModifier.m_iAmount / 100
                                                            objTrans.AddDiscount2(objJournal, objCurrentClerk, objLokeInterface.AdjustmentNo, objModifier.m_szName, dValue2, objThisEcr,
                                                                              objRearForm, objRearDisplay, objCCTVDevice, objSalesBroadcast, Nothing, 0, Nothing, CurrencySymbol, "", Nothing, "", Nothing, False,
                                                                                  szAppPath, "HandleLokeMedia")
                                                        Next
                                                        If bDoneSubTot Then
                                                            PrepareSubTotal(objJournal, gblOptions.szAppPath, False, objTrans, objCurrentClerk, objSalesBroadcast, objRearForm, objRearDisplay, objCCTVDevice, objThisEcr, objKeyEventArgs, bUnattended, False, True, False, cLog.eLogType.Critical)
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                    End If

                                Else
                                    objRetValue.m_iRetCode = eNumRetCode.ResultError
                                    objRetValue.m_szText = String.Empty
                                End If
                            Else
                                objRetValue.m_iRetCode = eNumRetCode.ResultError
                                objRetValue.m_szText = ""
                            End If
                        Else
                            ' A detail list with no Loke customer means no tab was chosen, which
                            ' is reported as an error.
                            objRetValue.m_iRetCode = eNumRetCode.ResultError
                            objRetValue.m_szText = cUsrTxt.Txt("No Tab Selected")
                        End If
                    Else
                        objRetValue.m_iRetCode = eNumRetCode.ResultError
                        objRetValue.m_szText = objDetailsList.m_szError
                    End If
                Else
                    ' A Nothing detail list after a successful entry ends as an error with empty
                    ' text.
                    objRetValue.m_iRetCode = eNumRetCode.ResultError

                End If

            End If
        End If
        Return objRetValue
    End Function
End Class
