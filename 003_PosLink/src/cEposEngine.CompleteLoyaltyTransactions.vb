' Finishes a completed sale with each external loyalty or voucher service that has an interface
' record, and takes a voucher tender through a validate-then-process exchange. Each Complete
' routine reads its interface record and stops unless the required connection fields are filled
' in. It then builds a request object from the till, the transaction and the global location and
' company codes, sends the data, and disposes of the request. For refunds by whole transaction,
' some routines first fetch the original transaction and copy it into a fresh refund transaction
' that is sent alongside. Where a routine reports an error, it shows a popup only when the till is
' attended; the voucher tender instead hands the text back in its result when unattended.
Option Explicit On
Option Strict Off

Partial Public Class cEposEngine
  Inherits cEngineBase

  ''' <summary>
  ''' Sends the finished transaction's items and payments to the service fetched below. Nothing is
  ''' sent, and nothing is reported, when the transaction is Nothing or the interface lacks a URL,
  ''' client ID or API key. The transaction must also either carry a basket reference or have the
  ''' historic-transactions flag set on the interface, otherwise it is skipped.
  ''' </summary>
  Private Sub CompleteYOYOTransaction(ByVal objThisEcr As EposDatabase.cECRRec, ByRef objTrans As EposDatabase.cTransaction, ByVal objMediaRec As EposDatabase.cMediaRec, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal lTransactionID As Long, ByVal bUnattended As Boolean, ByVal iTransPOS As Integer)

    If objTrans IsNot Nothing Then
      Dim objYOYOInterface As EposDatabase.cInterfaces.cYOYOInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eYOYOInterface)
      If objYOYOInterface IsNot Nothing AndAlso objYOYOInterface.URL.Length > 0 AndAlso objYOYOInterface.ClientID.Length > 0 AndAlso objYOYOInterface.APIKey.Length > 0 Then
        Dim objCommand As cYOYORequests.cProcessYOYOCommand = Nothing

        ' A transaction with a basket reference is always sent. One without is sent only on the
        ' historic path in the Else branch. The two calls differ only in the boolean passed after
        ' the transaction ID: False here, True there.
        If objTrans.Transaction.Basketref.Length > 0 Then
          Dim aTransItems() As cYOYORequests.cPaymentResult.cYOYOTransItem = Nothing
          Dim aPaymentItems() As cYOYORequests.cPaymentResult.cYOYOPayItem = Nothing
          ' Fills both arrays from the transaction by reference. An empty or Nothing item array
          ' means there is nothing worth sending, so no command is created.
          cYOYORequests.MakeYOYOTransArray(objThisEcr, objTrans, aTransItems, 0, True, aPaymentItems)
          If aTransItems IsNot Nothing AndAlso aTransItems.Length > 0 Then
            objCommand = New cYOYORequests.cProcessYOYOCommand()
            ' The completion handler is wired only for attended tills, because its only job is to
            ' pop up an error, which an unattended till must not show.
            If bUnattended = False Then
              AddHandler objCommand.OnSendComplete, New cYOYORequests.cProcessYOYOCommand.OnSendCompleteEventHandler(AddressOf Yoyo_OnSendComplete)
            End If
            ' The outcome comes back through the completion event rather than a return value, so
            ' this routine neither waits for nor inspects the result.
            objCommand.SendFinalTransaction(gblOptions.szAppPath, objYOYOInterface.APIKey, _
                                            objYOYOInterface.ClientID, EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                                            objThisEcr.EcrNo, objYOYOInterface.TimeOut, objYOYOInterface.URL, 0, objTrans, _
                                            aTransItems, aPaymentItems, objCurrentClerk, lTransactionID, False, bUnattended, gblOptions.szVersionString)
          End If
        Else
          ' Without a basket reference the same item and payment arrays are built, but only when
          ' the interface allows historic transactions to be added.
          If objYOYOInterface.YoYoFlag(EposDatabase.cInterfaces.cYOYOInterface.eNumYOYOFlags.AddHistoricTransactions) Then
            Dim aTransItems() As cYOYORequests.cPaymentResult.cYOYOTransItem = Nothing
            Dim aPaymentItems() As cYOYORequests.cPaymentResult.cYOYOPayItem = Nothing
            cYOYORequests.MakeYOYOTransArray(objThisEcr, objTrans, aTransItems, 0, True, aPaymentItems)
            If aTransItems IsNot Nothing AndAlso aTransItems.Length > 0 Then
              objCommand = New cYOYORequests.cProcessYOYOCommand()
              If bUnattended = False Then
                AddHandler objCommand.OnSendComplete, New cYOYORequests.cProcessYOYOCommand.OnSendCompleteEventHandler(AddressOf Yoyo_OnSendComplete)
              End If
              objCommand.SendFinalTransaction(gblOptions.szAppPath, objYOYOInterface.APIKey, _
                                              objYOYOInterface.ClientID, EposDatabase.cGlobalOptions.GetOption.CompanyCode, EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                                              objThisEcr.EcrNo, objYOYOInterface.TimeOut, objYOYOInterface.URL, 0, objTrans, _
                                              aTransItems, aPaymentItems, objCurrentClerk, lTransactionID, True, bUnattended, gblOptions.szVersionString)
            End If
          End If
        End If
      End If
    End If

  End Sub

  ''' <summary>
  ''' Receives the result of a send started above and detaches itself from the command first. A new
  ''' delegate built from the same method compares equal to the one that was added, so this removal
  ''' matches it.
  ''' </summary>
  Private Sub Yoyo_OnSendComplete(ByVal sender As Object, ByVal e As cYOYORequests.cProcessYOYOCommand.YoyoEventArgs)

    Dim objCommand As cYOYORequests.cProcessYOYOCommand = sender
    RemoveHandler objCommand.OnSendComplete, New cYOYORequests.cProcessYOYOCommand.OnSendCompleteEventHandler(AddressOf Yoyo_OnSendComplete)

    ' Also checks Unattended from the event data, so a command started for an unattended till
    ' stays quiet even if a handler is attached.
    If e.Unattended = False AndAlso e.IsError = True Then
      SafeShowMsgBox("YOYO Error", e.ErrorMessage, 20, EposDatabase.cUsrTxt.Txt("OK"), "", "", "", frmPopupBase.eButtonSelected.eButton1)
    End If

  End Sub

  ''' <summary>
  ''' Reports the finished transaction to the service in the interface below, either as a
  ''' reservation-linked transaction or as a loyalty earn, depending on an interface flag. A plain
  ''' sale goes straight through. A refund goes through only when it is a refund by whole
  ''' transaction; an item-level refund returns early with nothing sent.
  ''' </summary>
  Private Sub CompleteAtreemoLoyaltyTransaction(ByVal objThisECR As EposDatabase.cECRRec, ByRef objTrans As EposDatabase.cTransaction, ByVal dTotalToPay As Decimal, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal bUnattended As Boolean, ByVal szCurrentTransGUID As String, ByVal iCurrentPos As Integer, ByVal lCurrentTransNo As Long, ByVal objRearForm As CustomControl.frmRearScreen)

    ' When the transaction has no order name yet, the description of the last uncorrected
    ' order-name line at this position is copied onto it, so the later request carries the name.
    If objTrans.WebOrderName.Length = 0 Then
      'grab a sales item 
      Dim objItem As EposDatabase.cTransItem = Nothing
      Dim alItems As ArrayList = objTrans.GetLineItemsNotCorrectedWithTransPOS(EposDatabase.cTransItem.eLineTypes.eAtreemoOrderName, iCurrentPos)
      If alItems.Count > 0 Then
        ' Taking the last entry means that when several order names were keyed, the most recent
        ' one wins.
        objItem = alItems.Item(alItems.Count - 1)
        If objItem IsNot Nothing Then
          objTrans.WebOrderName = objItem.Description
        End If
      End If
    End If
    'check to see if the interface is set up 
    Dim objinterface As EposDatabase.cInterfaces.cAtreeMoInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eAtreemoInterface)
    ' Any empty URL, user name or password ends the routine without sending or reporting anything.
    If objinterface.URL.Length > 0 AndAlso objinterface.UserName.Length > 0 AndAlso objinterface.Password.Length > 0 Then
      Dim objRefundTrans As EposDatabase.cTransaction = Nothing
      Dim objRefundResults As frmRefundTransaction.cGetTransactionResult = Nothing
      If objTrans.RefundFlags.IsRefund = True Then
        If objTrans.RefundFlags.m_bRefundnByTransaction Then
          'refund by transaction not by item
          If objTrans.OriginalTransID > 0 Then
            Dim objForm As New frmRefundTransaction(SoapApis.EposDataImport.eTransactionQuery.eTransNo, objTrans.OriginalTransID, True, False)
            ' The original transaction is fetched through the refund form's lookup. The form is
            ' disposed straight after, since only its result is needed.
            objRefundResults = objForm.GetTransaction(objTrans.OriginalTransID, True)
            objForm.Dispose()
            If objRefundResults.m_bError = False Then
              If objRefundResults.m_objTrans IsNot Nothing Then
                objRefundTrans = New EposDatabase.cTransaction()
                ' Copies the original transaction into a fresh, empty refund transaction, which is
                ' then passed together with the lookup result to the request below.
                AddRefundToTransaction(objRefundTrans, objRefundResults.m_objTrans, Nothing, Nothing, String.Empty, objCurrentClerk, objThisECR, Nothing, Nothing, Nothing, True, gblOptions.szAppPath, objRearForm, False, bUnattended, Nothing)
              End If
            Else
              If bUnattended = False Then
                SafeShowMsgBox("PosLink Error", objRefundResults.m_szError, 30, "OK", "", "", "", frmPopupBase.eButtonSelected.eButton1)
              End If
              ' A failed lookup stops the whole routine, so no earn or reservation call is made
              ' without the refund details.
              Return
            End If
          End If
        Else
          ' Item-level refunds are not reported at all.
          Return
        End If
      End If

      'check if this store uses reservations lets us follow a different path
      Dim objTinyDBRequest As New cAtreemoRequests(objThisECR, gblOptions.szAppPath, objinterface.URL, objinterface.TimeOut,
                                                EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.CompanyCode, objinterface.UserName, objinterface.Password, gblOptions.szVersionString, objinterface.LocationID)

      ' The reservation path passes both refund objects, the supplier code and the discount-codes
      ' flag. The earn path passes only the lookup result and leaves out the copied refund
      ' transaction.
      If objinterface.Flag1(EposDatabase.cInterfaces.cAtreeMoInterface.eNumFlags.UseReservations) Then
        Dim objResults As cAtreemoRequests.cAddTransactionResult = objTinyDBRequest.AddTransaction(objTrans, lCurrentTransNo, iCurrentPos, szCurrentTransGUID,
                                                                                                   objRefundResults, objRefundTrans, True, objinterface.ReservationSupplierCode, objinterface.Flag1(EposDatabase.cInterfaces.cAtreeMoInterface.eNumFlags.UseDiscountCodes))
        If objResults.m_bError AndAlso bUnattended = False Then
          SafeShowMsgBox("Atreemo Error", objResults.m_szError, 30, "OK", "", "", "", frmPopupBase.eButtonSelected.eButton1)
        End If
      Else
        Dim objResults As cAtreemoRequests.cUsePointsResult = objTinyDBRequest.EarnLoyalty(objTrans, lCurrentTransNo, iCurrentPos, szCurrentTransGUID, objRefundResults)
        If objResults.m_bError AndAlso bUnattended = False Then
          SafeShowMsgBox("Atreemo Error", objResults.m_szError, 30, "OK", "", "", "", frmPopupBase.eButtonSelected.eButton1)
        End If
      End If
      ' Disposed after whichever call ran, including when that call reported an error.
      objTinyDBRequest.Dispose()
    End If

  End Sub

  ''' <summary>
  ''' Commits the sale to the card loyalty handler, but only when the transaction has a card line
  ''' whose StringData1 holds data. The transaction GUID is logged before the commit.
  ''' </summary>
  Private Sub CompleteLogicGroupTransaction(ByVal objThisECR As EposDatabase.cECRRec, ByRef objTrans As EposDatabase.cTransaction, ByVal dTotalToPay As Decimal, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal bUnattended As Boolean, ByVal szCurrentTransGUID As String, ByVal iCurrentPos As Integer)
    Dim objlogicLine As EposDatabase.cTransItem = objTrans.GetLineItem(EposDatabase.cTransItem.eLineTypes.eLogicGroupCard)
    If objlogicLine IsNot Nothing AndAlso objlogicLine.StringData1.Length > 0 Then
      'we have something to pass back 
      EposDatabase.cLog.Log(gblOptions.szAppPath, EposDatabase.cLog.eLogType.eDataTrace, "In ProcessMediaFinal TransGUID = " & szCurrentTransGUID & " LogicGroupCard.StringData1")
      ' The shared handler is set up on demand. The Nothing check that follows covers the case
      ' where setup leaves it unset, in which case nothing is committed.
      InitLogicGroupClass()
      If m_objLogicGroupLoyalty IsNot Nothing Then
        m_objLogicGroupLoyalty.CommitSale(objlogicLine)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Posts the transaction at most once, for a customer card line found at the given position.
  ''' Lines without a user ID are passed over, and the interface is read again for each candidate
  ''' line. The first line whose interface has URL, user name and password all set is posted, and
  ''' the routine returns, even if further card lines exist.
  ''' </summary>
  Private Sub Complete5LoyaltyTransaction(ByVal objThisEcr As EposDatabase.cECRRec, ByRef objTrans As EposDatabase.cTransaction, ByVal dTotalToPay As Decimal, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal bUnattended As Boolean, ByVal lCurrentTransNo As Long, ByVal iTransPOS As Integer)

    If objTrans IsNot Nothing Then
      Dim alLineitems As ArrayList = objTrans.GetLineItemsWithTransPOS(EposDatabase.cTransItem.eLineTypes.e5LoyaltyGroupcard, iTransPOS)
      For Each objItem As EposDatabase.cTransItem In alLineitems
        If objItem IsNot Nothing AndAlso objItem.UserID.Length > 0 Then
          Dim objInterface As EposDatabase.cInterfaces.c5LoyaltyInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.e5LoyaltyInterface, gblOptions.szAppPath)
          If objInterface.URL.Length > 0 AndAlso objInterface.UserName.Length > 0 AndAlso objInterface.Password.Length > 0 Then
            Dim objTinyDBRequest As New c5LoyaltyRequests(objThisEcr.EcrNo, gblOptions.szAppPath, objInterface.URL, objInterface.UserName, objInterface.Password, objInterface.TimeOut, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
            objTinyDBRequest.PostTransaction(objThisEcr, objItem.UserID, objTrans, lCurrentTransNo, iTransPOS)
            objTinyDBRequest.Dispose()
            Return
          End If
        End If
      Next
    End If

  End Sub

  ''' <summary>
  ''' Submits the sale lines built from the transaction; nothing is sent when no lines come back.
  ''' For a refund by whole transaction with a positive original ID, the original is fetched and
  ''' copied into a new refund transaction that is sent along. In every other case the refund
  ''' argument stays Nothing.
  ''' </summary>
  Private Sub CompleteiCouponTransaction(ByVal objThisEcr As EposDatabase.cECRRec, ByRef objTrans As EposDatabase.cTransaction, ByVal dTotalToPay As Decimal, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal bUnattended As Boolean, ByVal lCurrentTransNo As Long, ByVal iTransPOS As Integer, ByVal dtBusDate As Date, ByVal objRearForm As CustomControl.frmRearScreen)
    If objTrans IsNot Nothing Then
      Dim objInterface As EposDatabase.cInterfaces.ciCouponInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eiCouponInterface, gblOptions.szAppPath)
      If objInterface.URL.Length > 0 AndAlso objInterface.APIKey.Length > 0 AndAlso objInterface.ClientID.Length > 0 Then
        Dim objTinyDBRequest As New cICouponRequests(objThisEcr, gblOptions.szAppPath, objInterface.URL, objInterface.TimeOut, EposDatabase.cGlobalOptions.GetOption.LocationCode,
                                                     EposDatabase.cGlobalOptions.GetOption.CompanyCode, objInterface.ClientID, objInterface.APIKey, objInterface.LocationRef,
                                                     objInterface.ServiceProviderRef, objInterface.TradingOutletRef, LocationDescription, gblOptions.szVersionString)
        Dim alLines As ArrayList = objTinyDBRequest.MakeICouponLines(objTrans)
        If alLines.Count > 0 Then
          Dim objRefundTrans As EposDatabase.cTransaction = Nothing
          If objTrans.RefundFlags.IsRefund = True Then
            If objTrans.RefundFlags.m_bRefundnByTransaction = True Then
              If objTrans.OriginalTransID > 0 Then
                Dim objForm As New frmRefundTransaction(SoapApis.EposDataImport.eTransactionQuery.eTransNo, objTrans.OriginalTransID, True, False)
                Dim objResults As frmRefundTransaction.cGetTransactionResult = objForm.GetTransaction(objTrans.OriginalTransID, True)
                objForm.Dispose()
                ' Only the presence of the fetched transaction is checked, so a failed lookup
                ' means the sale is submitted without refund details and without any message.
                If objResults.m_objTrans IsNot Nothing Then
                  objRefundTrans = New EposDatabase.cTransaction
                  ' The refund type is set before the copy is made, so AddRefundToTransaction
                  ' works on a transaction already marked as a full automatic refund.
                  objRefundTrans.RefundFlags.SetRefundType(EposDatabase.cTransItem.eRefundType.eFullAutomaticRefund)
                  AddRefundToTransaction(objRefundTrans, objResults.m_objTrans, Nothing, Nothing, String.Empty, objCurrentClerk, objThisEcr, Nothing, Nothing, Nothing, True, gblOptions.szAppPath, objRearForm, False, bUnattended, Nothing)
                End If
              End If
            End If
          End If
          objTinyDBRequest.SubmitSales(objThisEcr, objTrans, lCurrentTransNo, iTransPOS, alLines, dtBusDate, objRefundTrans)
        End If
        ' The request is disposed whether or not any lines were submitted.
        objTinyDBRequest.Dispose()
        objTinyDBRequest = Nothing
      End If
    End If

  End Sub

  ''' <summary>
  ''' Sends the sale to the customer account on the customer line, for non-refund transactions only,
  ''' and skips lines whose WantNotifications is True. It may first record a payment to obtain or
  ''' reuse an order ID. It then sends the basket and any redeemed rewards to complete that order.
  ''' </summary>
  Private Sub CompletePepperTransaction(ByVal objThisEcr As EposDatabase.cECRRec, ByRef objTrans As EposDatabase.cTransaction, ByVal dTotalToPay As Decimal, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByVal bUnattended As Boolean)
    If objTrans.RefundFlags.IsRefund = False Then
      Dim objPepperLine As EposDatabase.cTransItem = objTrans.GetLineItem(EposDatabase.cTransItem.eLineTypes.ePepperCustomer)
      If objPepperLine IsNot Nothing AndAlso objPepperLine.WantNotifications = False Then
        Dim iOrderItem As Integer = 0
        Dim szUserID As String = objPepperLine.UserID
        Dim dCash As Decimal = 0.0
        Dim dCashBackTotal As Decimal = 0.0
        Dim iNumberPayments As Integer
        ' Counts the uncorrected media lines that are not cashback and sums their base values.
        ' Cashback lines go into dCash instead and do not count as payments.
        Dim alMedia As ArrayList = objTrans.GetLineItems(EposDatabase.cTransItem.eLineTypes.eMedia)
        If alMedia IsNot Nothing AndAlso alMedia.Count > 0 Then
          For Each objItem As EposDatabase.cTransItem In alMedia
            If objItem.ErrorCorrected = False Then
              If objItem.CardTypeUsed = EposDatabase.cTransItem.eCardType.eCashBack Then
                dCash += objItem.MediaBaseValue
              Else
                iNumberPayments = iNumberPayments + 1
                dCashBackTotal += objItem.MediaBaseValue
              End If
            End If
          Next
        End If
        'subtract cashback
        alMedia = objTrans.GetLineItems(EposDatabase.cTransItem.eLineTypes.eMediaHardFinal)
        ' Subtracts the uncorrected hard-final media values. Example: media of 10 and 5, a
        ' cashback line of 2 and a hard-final line of 1 give iNumberPayments 2 and dCashBackTotal
        ' 10 + 5 - 1 = 14.
        If alMedia IsNot Nothing AndAlso alMedia.Count > 0 Then
          For Each objItem As EposDatabase.cTransItem In alMedia
            If objItem.ErrorCorrected = False Then
              dCashBackTotal -= objItem.MediaBaseValue
            End If
          Next
        End If

        Dim objInterface As EposDatabase.cInterfaces.cPepperInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.ePepperInterface, gblOptions.szAppPath)
        ' A missing URL, API token or application ID ends the routine silently, before any payment
        ' or basket is sent.
        If objInterface.URL.Length > 0 AndAlso objInterface.APIToken.Length > 0 AndAlso objInterface.ApplicationID.Length > 0 Then

          Dim objRequest As New cPepperRequests(objThisEcr.EcrNo, objThisEcr.Description, objThisEcr.PepperTerminalCode,
                                                gblOptions.szAppPath, objInterface.URL, objInterface.ApplicationID, objInterface.APIToken, objInterface.LocationID,
                                                objInterface.TimeOut, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)

          ' A payment is sent only when at least one non-cashback tender was counted. A sale that
          ' is all cashback, or has no tenders, skips straight to completing the basket.
          If iNumberPayments > 0 Then

            'make the basket
            Dim objCurrency As EposDatabase.cCurrencylist = New EposDatabase.cCurrency().GetCurrencyObject(BaseCurrency)
            Dim szCurrencyCode As String = String.Empty
            If objCurrency IsNot Nothing Then
              szCurrencyCode = objCurrency.Code
            End If
            If objTrans.RefundFlags.IsRefund Then
              If objPepperLine.OrderID.Length > 0 Then
                'not allowed 
              End If
            Else
              ' The payment is sent as cash for the summed amount, reusing the order ID already on
              ' the line if there is one.
              Dim objPepperResults As cPepperRequests.cMakePepperPaymentResult = objRequest.SendPaymentToPepper(szUserID, cPepperRequests.eNumPaymentType.eCASH, dCashBackTotal, objPepperLine.OrderID)
              If objPepperResults IsNot Nothing Then
                ' The returned order ID is stored on the customer line only when the line has
                ' none. A repeated completion therefore keeps the first order, and the complete
                ' call below uses it.
                If objPepperLine.OrderID.Length = 0 Then
                  objPepperLine.OrderID = objPepperResults.OrderID
                Else
                  If objPepperResults.OrderID = objPepperLine.OrderID Then
                    'already logged so ignore anything else
                  End If
                End If
              End If
            End If
          End If
          Dim aBasketItems() As cPepperRequests.cPepperBasket = Nothing
          Dim colRedeemed As New Hashtable()
          Dim dRedeemTotal As Decimal = 0.0
          ' Each uncorrected item line is looked at once, and a single line can both go into the
          ' basket and count as a reward.
          For Each objItem As EposDatabase.cTransItem In objTrans.Transaction.Items.Items
            If objItem IsNot Nothing AndAlso objItem.ErrorCorrected = False Then
              Dim bAddItem As Boolean = False
              If objItem.AddToSubTotal Then bAddItem = True
              If objItem.LineType = EposDatabase.cTransItem.eLineTypes.eMedia Then bAddItem = True

              ' ReDim Preserve grows the array by one slot each time. With three items already
              ' held, iOrderItem becomes 3 and the array's bounds become 0 to 3.
              If bAddItem = True Then
                If aBasketItems Is Nothing Then
                  iOrderItem = 0
                Else
                  iOrderItem = aBasketItems.Length
                End If
                ReDim Preserve aBasketItems(iOrderItem)
                aBasketItems(iOrderItem) = New cPepperRequests.cPepperBasket()
                aBasketItems(iOrderItem).m_szID = objItem.Offset
                aBasketItems(iOrderItem).m_szCat = objItem.SalesGroup
                aBasketItems(iOrderItem).m_szTitle = objItem.Description
                aBasketItems(iOrderItem).m_dDiscount = objItem.Discount(False)
              End If

              If objItem.LineType = EposDatabase.cTransItem.eLineTypes.eUnitDiscount AndAlso objItem.VoucherSystem = EposDatabase.cTransItem.ePosLinkVoucher.ePepper Then
                'we have a pepper reward 
                Dim szKey As String = objItem.PepperRewardID & ":" & objItem.Offset
                Dim objPepperBasketReward As cPepperRequests.cPepperRedeemBasket = Nothing
                Dim bNewItem As Boolean = False
                If colRedeemed.ContainsKey(szKey) = True Then
                  objPepperBasketReward = colRedeemed.Item(szKey)
                Else
                  objPepperBasketReward = New cPepperRequests.cPepperRedeemBasket()
                  objPepperBasketReward.m_szAwardID = objItem.PepperRewardID
                  objPepperBasketReward.m_szToken = objItem.Offset
                  colRedeemed.Add(szKey, objPepperBasketReward)
                  bNewItem = True
                End If
                ' The first line of a group always adds its CardPointsUsed; later lines add only
                ' when MultiUseDiscount is False. Example: three lines with the same key, each
                ' using 1 point, give a quantity of 3 when single-use but 1 when multi-use.
                If bNewItem = False Then
                  'if multiple voucher pepper discounts will come back as 1 line so only add it the 1 time
                  If objItem.MultiUseDiscount = False Then
                    objPepperBasketReward.m_iQty += objItem.CardPointsUsed
                  End If
                Else
                  objPepperBasketReward.m_iQty += objItem.CardPointsUsed
                  'add the first time we see it so that we dont add it again in subsequent lines
                End If
                ' Unlike the quantity, the value of every matching line is added to dRedeemTotal,
                ' whatever its grouping.
                dRedeemTotal += objItem.TotalValue
              End If
            End If
          Next

          ' If no lines qualified, aBasketItems is still Nothing when it is passed here. The order
          ' ID is whatever the payment step left on the customer line, which may be empty.
          Dim objResults As cPepperRequests.cCompletePepperTransactionResult = objRequest.CompletePepperTransaction(szUserID, objPepperLine.OrderID, aBasketItems, colRedeemed, dTotalToPay, dRedeemTotal)
          ' Errors from the complete call are shown only on an attended till. The request is
          ' disposed afterwards either way.
          If objResults.m_bError AndAlso bUnattended = False Then
            SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Pepper Error"), objResults.m_szError, 30, "OK", String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
          End If
          objRequest.Dispose()
          objRequest = Nothing
        End If
      End If
    End If

  End Sub

  ''' <summary>
  ''' Creates the transaction with the service for the customer line. This happens only for
  ''' non-refund transactions that have that line and whose interface has a URL. The two
  ''' basket-level global flags are given to the request at construction. No result is checked or
  ''' shown.
  ''' </summary>
  Private Sub CompleteThankQTransaction(ByRef objThisEcr As EposDatabase.cECRRec, ByRef objTrans As EposDatabase.cTransaction, ByVal lTransNo As Long, ByVal dTotalToPay As Decimal)
    If objTrans IsNot Nothing Then
      If objTrans.RefundFlags.IsRefund = False Then
        'grab the line 
        Dim ThankQLine As EposDatabase.cTransItem = objTrans.GetLineItem(EposDatabase.cTransItem.eLineTypes.eThankQCustomer)
        If ThankQLine IsNot Nothing Then
          Dim objinterface As EposDatabase.cInterfaces.cThankQInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eThankQInterface)
          If objinterface.URL.Length > 0 Then
            Dim objThankQRequests As New cThankQRequests(objThisEcr, gblOptions.szAppPath, objinterface.URL, objinterface.TimeOut,
                                                         EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.ThankQBasketLevelDisc),
                                                         EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.ThankQBasketLevelRedeem),
                                                         objinterface.APIKey, objinterface.UserName, objinterface.Password, EposDatabase.cGlobalOptions.GetOption.LocationCode)

            Dim szReceiptDate As String = objThisEcr.BusinessDate.ToString("yyyy-MM-dd")
            objThankQRequests.CreateTransaction(ThankQLine, objTrans, lTransNo)
            objThankQRequests.Dispose()
          End If
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Follows the same pattern for the customer line of the type below, reading the same two
  ''' basket-level global flags. It also passes the till's business date formatted as yyyy-MM-dd,
  ''' the interface's item posting code and the total to pay. No result is checked or shown.
  ''' </summary>
  Private Sub CompleteNeonTransaction(ByRef objThisEcr As EposDatabase.cECRRec, ByRef objTrans As EposDatabase.cTransaction, ByVal lTransNo As Long, ByVal dTotalToPay As Decimal)
    If objTrans IsNot Nothing Then
      If objTrans.RefundFlags.IsRefund = False Then
        'grab the line 
        Dim NeonLine As EposDatabase.cTransItem = objTrans.GetLineItem(EposDatabase.cTransItem.eLineTypes.ePlaytechNeonCustomer)
        If NeonLine IsNot Nothing Then
          Dim objinterface As EposDatabase.cInterfaces.cPlaytechNeonInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.ePlaytechNeonInterface)
          If objinterface.URL.Length > 0 Then
            Dim objNeonRequests As New cPlaytechNeonRequests(objThisEcr, gblOptions.szAppPath, objinterface.URL, objinterface.TimeOut,
                                                   EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.ThankQBasketLevelDisc),
                                                   EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.ThankQBasketLevelRedeem),
                                                   objinterface.UserName, objinterface.Password, EposDatabase.cGlobalOptions.GetOption.LocationCode, objinterface.CasinoID)
            Dim szReceiptDate As String = objThisEcr.BusinessDate.ToString("yyyy-MM-dd")
            objNeonRequests.CreateTransactionData(NeonLine, objTrans, szReceiptDate, lTransNo, objinterface.ItemPostingCode, dTotalToPay)
            objNeonRequests.Dispose()
          End If
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Takes a Galtatia Clubcard voucher as a tender and returns the value to record, or an error code
  ''' with text for the caller to show.
  ''' </summary>
  Private Function HandleGaltatiaClubcardMedia(ByVal objThisEcr As EposDatabase.cECRRec, ByRef objJournal As CustomControl.CustomJournal, ByVal dValue As Double, ByRef objTrans As EposDatabase.cTransaction, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, ByVal bUnattended As Boolean, ByVal szVoucherCode As String, ByVal eMainOperation As cGaltatiaRequests.enumOperation) As cMediaCardResult
    ' Starts from success with the keyed value, so each later check only has to switch the code to
    ' ResultError. A result that stays OK carries the value the service reports.
    Dim ReturnResults As New cMediaCardResult
    ReturnResults.m_iRetCode = EngineEnums.eNumRetCode.ResultOK
    ReturnResults.m_szText = String.Empty
    ReturnResults.m_dValue = dValue
    ReturnResults.m_szGuestName = String.Empty
    ReturnResults.m_szJournalText = String.Empty
    ReturnResults.m_szCardRedeemedOn = String.Empty

    ' A refund fails at once. Every later step runs only while the code is still OK, so no
    ' interface read or voucher call happens.
    If objTrans IsNot Nothing Then
      'no refunding these with galtatia as keying in the code will just refund again and again 
      If objTrans.RefundFlags.IsRefund = True Then
        ReturnResults.m_iRetCode = EngineEnums.eNumRetCode.ResultError
        ReturnResults.m_szText = EposDatabase.cUsrTxt.Txt("Not Allowed In Refund Mode")
      End If
    End If

    If ReturnResults.m_iRetCode = EngineEnums.eNumRetCode.ResultOK Then
      Dim objinterface As EposDatabase.cInterfaces.cGaltatiaCubcardInterface = New EposDatabase.cInterfaces().GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eGaltatiaCubcardInterface)
      ' The configuration checks run in order and stop at the first empty field, each with its own
      ' message naming what is missing.
      If objinterface IsNot Nothing Then
        If objinterface.URL.Length > 0 Then
          If objinterface.APIKey.Length > 0 Then
            If objinterface.AppkeyToken.Length > 0 Then
              If objinterface.SupplierCode.Length > 0 Then
                ' With no code supplied, a scan-or-type dialog asks for one. Cancelling, or
                ' closing without OK, leaves the code empty.
                If szVoucherCode.Length = 0 Then
                  Dim objDialog As New frmScanEntry("Galtatia Clubcard Voucher", EposDatabase.cMagCardConfig.eNumCardTypes.eGaltatiaClubcardVoucher, False, 0, "Enter Clubcard Voucher Code", "Scan Clubcard Voucher", frmScanEntry.eManualEntryType.eAlphaCode)
                  objDialog.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
                  objDialog.ShowDialog(m_ObjBaseForm)
                  If objDialog.DialogResult = DialogResult.OK Then
                    szVoucherCode = objDialog.ReturnString
                  End If
                  objDialog.Dispose()
                  objDialog = Nothing
                End If

                ' An empty code, whether it was never given or never entered, ends in ResultError
                ' with no message text.
                If szVoucherCode.Length > 0 Then
                  'add it to the journal 
                  ReturnResults.m_szCardRedeemedOn = szVoucherCode

                  'try the redemption 
                  Dim objValidateResult As cGaltatiaRequests.cProcessVoucherResult
                  Dim objTinyDBRequest As New cGaltatiaRequests(objThisEcr, gblOptions.szAppPath, objinterface.URL, objinterface.APIKey, objinterface.AppkeyToken, objinterface.SupplierCode, objinterface.TimeOut, EposDatabase.cGlobalOptions.GetOption.LocationCode, EposDatabase.cGlobalOptions.GetOption.CompanyCode, gblOptions.szVersionString)
                  ' For a redemption the voucher is validated first. A failed validation is not
                  ' handled here but is caught by the block below.
                  If eMainOperation = cGaltatiaRequests.enumOperation.eRedeem Then
                    objValidateResult = objTinyDBRequest.ProcessVoucher(cGaltatiaRequests.enumOperation.eValidate, szVoucherCode)
                    ' Only a voucher worth more than the sale raises a warning. With a sale of 8
                    ' and a voucher of 10, an attended till asks the operator, while an unattended
                    ' one fails with the warning as its text.
                    If objValidateResult.m_bError = False AndAlso dValue < objValidateResult.m_dTotalValue Then
                      'check barcode or alphanumeric
                      If bUnattended = False Then
                        ' Any result other than the second button, Continue, counts as refusal.
                        If SafeShowMsgBox("Clubcard Voucher", "Warning Voucher Value Of " & EposDatabase.cUtilities.FormatVal(objValidateResult.m_dTotalValue) & " Is More Then The Sale Value Of " & FormatVal(dValue), 30, "Cancel", "Continue", "", "", frmPopupBase.eButtonSelected.eButton1) <> frmPopupBase.eButtonSelected.eButton2 Then
                          ReturnResults.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                        End If
                      Else
                        ReturnResults.m_szText = "Warning Voucher Value Of " & EposDatabase.cUtilities.FormatVal(objValidateResult.m_dTotalValue) & " Is More Then The Sale Value Of " & FormatVal(dValue)
                        ReturnResults.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                      End If
                    End If
                  Else
                    ' For other operations, a passing validation result holding the keyed value is
                    ' made up, so the shared block below runs the operation directly.
                    objValidateResult = New cGaltatiaRequests.cProcessVoucherResult()
                    objValidateResult.m_bError = False
                    objValidateResult.m_dTotalValue = dValue
                  End If

                  'allowed to do the process
                  If ReturnResults.m_iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                    If objValidateResult.m_bError = False Then
                      ' A value of zero ends as ResultError with zero value and no text, since
                      ' there is nothing to tender.
                      If objValidateResult.m_dTotalValue <> 0.0 Then
                        'allowed to process this voucher 
                        objValidateResult = objTinyDBRequest.ProcessVoucher(eMainOperation, szVoucherCode)

                        ' On success the tender value becomes the amount the service reports, not
                        ' the keyed one. In the example above, continuing past the warning records
                        ' 10 against a sale of 8.
                        If objValidateResult.m_bError = False Then
                          'we have good idea to be able to add this to the transaction as a tender 
                          ReturnResults.m_dValue = objValidateResult.m_dTotalValue
                          ReturnResults.m_szCardRedeemedOn = szVoucherCode
                          ReturnResults.m_szGuestName = szVoucherCode
                          ReturnResults.m_szTransRef = objValidateResult.m_szTransID
                          ReturnResults.m_szReference = szVoucherCode
                        Else
                          ReturnResults.m_dValue = 0.0
                          ReturnResults.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                          ReturnResults.m_szText = objValidateResult.ErrorString
                        End If
                      Else
                        ReturnResults.m_dValue = 0.0
                        'no value so may as well error it 
                        ReturnResults.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                      End If
                    Else
                      ReturnResults.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                      ReturnResults.m_szText = objValidateResult.ErrorString
                    End If
                  End If
                  ' The request is disposed on every path that created it, after both calls have
                  ' finished.
                  objTinyDBRequest.Dispose()
                  objTinyDBRequest = Nothing
                Else
                  ReturnResults.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                End If
              Else
                ReturnResults.m_iRetCode = EngineEnums.eNumRetCode.ResultError
                ReturnResults.m_szText = EposDatabase.cUsrTxt.Txt("No Supplier Code Set In Interface")
              End If
            Else
              ReturnResults.m_iRetCode = EngineEnums.eNumRetCode.ResultError
              ReturnResults.m_szText = EposDatabase.cUsrTxt.Txt("No AppKeyToken Set In Interface")
            End If
          Else
            ReturnResults.m_iRetCode = EngineEnums.eNumRetCode.ResultError
            ReturnResults.m_szText = EposDatabase.cUsrTxt.Txt("No API Key Set In Interface")
          End If
        Else
          ReturnResults.m_iRetCode = EngineEnums.eNumRetCode.ResultError
          ReturnResults.m_szText = EposDatabase.cUsrTxt.Txt("No URL Set In Interface")
        End If
      Else
        ReturnResults.m_iRetCode = EngineEnums.eNumRetCode.ResultError
        ReturnResults.m_szText = EposDatabase.cUsrTxt.Txt("No Interface")
      End If
    End If

    Return ReturnResults
  End Function

End Class
