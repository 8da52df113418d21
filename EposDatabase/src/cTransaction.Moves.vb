Partial Public Class cTransaction

#Region "Lines moved between bills and tracks"
    ' The lines taken out of another bill (or track) come onto the bill being worked on; condiments
    ' moved with their main item are put back under it when asked. Lines from a track keep their
    ' stored (sent) state.
    Public Sub AddTransferedArray(ByVal szAppPath As String, ByVal eLogType As cLog.eLogType, ByVal objSourceWindow As CustomControl.CustomJournal,
                                  ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal objCurrentClerk As cClerkRec,
                                  ByVal objThisEcr As cECRRec, ByVal objCCTVDevice As cCCTVDevice, ByVal objSalesBroadcast As cSalesBroadcast,
                                  ByVal arrItemBuffer As ArrayList, ByVal objRearForm As CustomControl.frmRearScreen, ByVal objRearDisplay As cRearDisplay,
                                  ByVal bFromTrack As Boolean, ByVal bRelinkCondiments As Boolean, ByVal objOtherTrans As cTransaction)
        Dim colMoved As New Dictionary(Of String, cTransItem)
        For Each objTransfer As cTransferItems In arrItemBuffer
            Dim objItem As cTransItem = objTransfer.m_objNewItem
            objItem.BillNo = BillNo
            If Not bFromTrack Then objItem.Stored = False
            Lines.Add(objItem)
            If objTransfer.m_objOriginalItem IsNot Nothing Then colMoved(objTransfer.m_objOriginalItem.Key) = objItem
        Next
        If bRelinkCondiments Then Relink(colMoved.Values, colMoved)
        TransactionChanged = True
        If objOtherTrans IsNot Nothing Then objOtherTrans.TransactionChanged = True
        FillJournal(objJournal, True, objThisEcr)
        cLog.Log(szAppPath, eLogType, "AddTransferedArray " & arrItemBuffer.Count & " lines to " & TransactionGUID & " bill " & TransactionPos)
    End Sub

    ' Lines sold under a main item that moved point to the main item's new line.
    Private Shared Sub Relink(ByVal arrLines As IEnumerable(Of cTransItem), ByVal colByOldKey As Dictionary(Of String, cTransItem))
        For Each objLine As cTransItem In arrLines
            Dim objNewMain As cTransItem = Nothing
            If objLine.MainPlu IsNot Nothing AndAlso colByOldKey.TryGetValue(objLine.MainPlu.Key, objNewMain) Then objLine.MainPlu = objNewMain
        Next
    End Sub

    ' Copies of lines under new keys (and line keys), their condiments under the copies of their main items.
    Private Shared Function CopyLines(ByVal arrLines As IEnumerable(Of cTransItem)) As List(Of cTransItem)
        Dim colByOldKey As New Dictionary(Of String, cTransItem)
        Dim arrRet As New List(Of cTransItem)
        For Each objLine As cTransItem In arrLines
            Dim objCopy As cTransItem = objLine.Clone
            objCopy.SetNewKey()
            colByOldKey(objLine.Key) = objCopy
            arrRet.Add(objCopy)
        Next
        Relink(arrRet, colByOldKey)
        Return arrRet
    End Function

    ' Another track moved (merged) into this one: all its bills' lines and its covers come across.
    Public Sub CopyFromTrack(ByVal objJournal As CustomControl.CustomJournal, ByVal szCurrencySymbol As String, ByVal objPreviousTrack As cTransaction,
                             ByVal objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal objSalesBroadcast As cSalesBroadcast,
                             ByVal objCCTVDevice As cCCTVDevice, ByVal objRearForm As CustomControl.frmRearScreen)
        If objPreviousTrack Is Nothing Then Exit Sub
        For Each objLine As cTransItem In CopyLines(objPreviousTrack.AllLines)
            objLine.BillNo = BillNo
            Lines.Add(objLine)
        Next
        m_iCovers += objPreviousTrack.Covers(False)
        CopyInAllergens(New Hashtable(objPreviousTrack.Allergens))
        TransactionChanged = True
        FillJournal(objJournal, True, objThisEcr, True, eJournalAddTypes.eNone, objRearForm)
    End Sub

    ' The items of a finished sale (recalled after it was refunded) are sold again in this one.
    Public Sub CopyFromClosedTrack(ByVal objClosedTrans As cTransaction, ByVal objThisEcr As cECRRec, ByVal objCurrentClerk As cClerkRec)
        For Each objLine As cTransItem In CopyLines(objClosedTrans.Lines.Where(Function(o) o.LineType = cTransItem.eLineTypes.eItem AndAlso Not o.ErrorCorrected))
            objLine.ClearAdjustmentLinks()
            objLine.Stored = False
            objLine.Refunded = False
            objLine.BillNo = BillNo
            objLine.DateTimeSold = Date.Now
            If objCurrentClerk IsNot Nothing Then objLine.ClerkSoldItem = objCurrentClerk.ClerkID
            If objThisEcr IsNot Nothing Then objLine.EcrSoldItem = objThisEcr.EcrNo
            Lines.Add(objLine)
        Next
        TransactionChanged = True
    End Sub

    ' A finished sale becomes its own refund: every line goes back (items and adjustments unsigned
    ' and marked refunded, media and change negated), so that nothing is left to pay, under a new
    ' GUID that remembers the original.
    Public Sub RefundClosedTrack(ByVal objThisEcr As cECRRec, ByVal eRefundType As cTransItem.eRefundType)
        RefundFlags.IsRefund = True
        RefundFlags.RefundType = eRefundType
        RefundFlags.OriginalTransGuid = TransactionGUID
        RefundFlags.m_bRefundnByTransaction = True
        OriginalTransID = TransNo
        For Each objLine As cTransItem In Lines.Where(Function(o) Not o.ErrorCorrected)
            Select Case objLine.LineType
                Case cTransItem.eLineTypes.eMedia, cTransItem.eLineTypes.eChange, cTransItem.eLineTypes.Cashback
                    objLine.TotalValue = -objLine.TotalValue
                    objLine.MediaBaseValue = -objLine.MediaBaseValue
                Case Else
                    If objLine.AddToSubTotal Then objLine.Refunded = Not objLine.Refunded
            End Select
            objLine.RefundType = eRefundType
        Next
        TransNo = 0
        TransactionGUID = Guid.NewGuid.ToString
        SaleCashedOff = False
        Transaction.CashedOff = False
        If objThisEcr IsNot Nothing Then LastTerminalUsed = objThisEcr.EcrNo
        TransactionChanged = True
    End Sub

    ' A simple split moved part of the table's bill to a clerk's bill: both show their new balance.
    Public Sub RecordSimpleSplitBill(ByVal objThisEcr As cECRRec, ByVal objOriginalClerkTransaction As cTransaction, ByVal objClerkTrans As cTransaction,
                                     ByVal objCurrentClerk As cClerkRec, ByVal objOriginalTableTransaction As cTransaction, ByVal dStartBalance As Decimal,
                                     ByVal szCurrencySymbol As String)
        Dim dBalance As Decimal = SaleTotal(True)
        Dim dTableBefore As Decimal = If(objOriginalTableTransaction Is Nothing, dStartBalance, objOriginalTableTransaction.SaleTotal(True))
        If dBalance = dTableBefore Then Exit Sub
        AddTrackSplitBalanceMarker(Nothing, szCurrencySymbol, dBalance, objCurrentClerk, objThisEcr, Nothing, Nothing, Nothing, Nothing)
        If objClerkTrans Is Nothing Then Exit Sub
        Dim dClerkBefore As Decimal = If(objOriginalClerkTransaction Is Nothing, 0D, objOriginalClerkTransaction.SaleTotal(True))
        If objClerkTrans.SaleTotal(True) <> dClerkBefore Then
            objClerkTrans.AddTrackSplitBalanceMarker(Nothing, szCurrencySymbol, objClerkTrans.SaleTotal(True), objCurrentClerk, objThisEcr, Nothing, Nothing, Nothing, Nothing)
        End If
    End Sub
#End Region

End Class
