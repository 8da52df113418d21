' Splits one open transaction into several bills, with one journal control per sub-transaction
' position. Lines move between journals, or the Share key divides them evenly across several
' journals. Each journal is named after its position, and every handler maps the tapped journal
' back to that position and sets m_objTrans.TransactionPos before touching items, so the single
' transaction object addresses the right bill. Shared lines get penny-rounded values with the
' remainder on the last bill, and their unfinished adjustments are spread through cItemsShared. OK
' and Finalise record split and balance markers against the totals captured in New, while Cancel
' hands back a copy taken there.
Imports EposDatabase

Public Class frmSplitBillByItem
    Inherits frmPopupBase
    Private Class cItemTransfered
        Public m_objItem As cTransItem
        Public m_iShare As Integer
    End Class

    ''' <summary>
    ''' Value type, so a For Each variable or a local assigned from m_objJournals is a copy; any
    ''' change meant to last must be written back to the array element.
    ''' </summary>
    Private Structure Journal
        Dim objJournal As CustomControl.CustomJournal
        Dim iTransactionPos As Integer
        Dim iSeatNo As Integer
    End Structure

    ''' <summary>
    ''' Records one shared copy of an item placed in another bill, together with the key of the line
    ''' it came from and that bill's journal name and position. It also gathers the adjustment
    ''' shares MoveAdjustments assigns to the copy until ProcessAdjustments posts them.
    ''' </summary>
    Private Class cItemsShared
        ''' <summary>
        ''' One cloned adjustment line belonging to a shared copy, plus the adjustment totals that
        ''' link it to that copy; its TotalValue grows with each share added.
        ''' </summary>
        Public Class cAdjustmentItem
            Public m_lAdjustmentNo As Long
            Public m_objAdjustmentItem As cTransItem
            Public m_arrTotals As New ArrayList
            ''' <summary>
            ''' Adds dNewValue to the clone's total and records a new cAdjustmentTotal that mirrors
            ''' objTotal but carries the share value, a fresh line GUID and the clone's key, so the
            ''' link points at the clone rather than at the original adjustment line.
            ''' </summary>
            Public Sub AddTotal(ByVal objPLUItem As cTransItem, ByVal objTotal As cAdjustmentTotal, ByVal dNewValue As Double)
                Dim eLineType As cTransItem.eLineTypes = objPLUItem.LineType
                m_objAdjustmentItem.TotalValue += dNewValue
                Dim objAdjustment As New cAdjustmentTotal
                With objAdjustment
                    .lLineKey = objTotal.lLineKey
                    .bServiceCharge = objTotal.bServiceCharge
                    .lPluNo = objTotal.lPluNo
                    .szKey = m_objAdjustmentItem.Key
                    .PluDiscLineGUID = Guid.NewGuid.ToString
                    .bCorrected = objTotal.bCorrected
                    .bIgnoreTax = objTotal.bIgnoreTax
                    .dPoints += objTotal.dPoints
                    .dValue += dNewValue
                    .dValueAtTimeOfAdjustment = objTotal.dValueAtTimeOfAdjustment
                    .iQty += objTotal.iQty
                    .iUseItemQty = objTotal.iUseItemQty
                    .lAdjustMentNo = objTotal.lAdjustMentNo
                    .lReasonCode = objTotal.lReasonCode
                    .lCanUpgradeTo = objTotal.lCanUpgradeTo
                    .lPriority = objTotal.lPriority
                End With
                m_arrTotals.Add(objAdjustment)
            End Sub
        End Class
        Private m_szJournalName As String
        Private m_objNewitem As cTransItem
        Private m_szOldKey As String
        ''' <summary>
        ''' Keyed by the original adjustment total's szKey, so several totals that point at the same
        ''' adjustment line collect into one clone.
        ''' </summary>
        Private m_arrAdjustments As New Hashtable
        ''' <summary>
        ''' Position of the bill holding the shared copy; ProcessAdjustments selects it before
        ''' posting.
        ''' </summary>
        Private m_iTransPos As Integer

        ''' <summary>
        ''' Posts each gathered adjustment into the copy's bill. It selects that position, drops any
        ''' adjustment links the copy still carries, then passes each clone with its non-null totals
        ''' to AddAdj2, linked to the copy. The table is emptied afterwards, so a second call posts
        ''' nothing.
        ''' </summary>
        Public Sub ProcessAdjustments(ByVal objTrans As cTransaction, ByVal objJournal As CustomControl.CustomJournal, ByRef objRearForm As CustomControl.frmRearScreen, ByVal objThisEcr As cECRRec)

            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLink, "In ProcessAdjustments")
            ' Selecting the copy's position first means the adjustments are posted while the
            ' copy's bill is the current one.
            objTrans.TransactionPos = m_iTransPos
            m_objNewitem.ClearAdjustmentLinks()
            If m_arrAdjustments.Count > 0 Then
                Dim objDE As DictionaryEntry
                Dim objAdjustment As cItemsShared.cAdjustmentItem
                For Each objDE In m_arrAdjustments
                    objAdjustment = objDE.Value
                    Dim arrTotals As New ArrayList
                    For Each objTotal As cAdjustmentTotal In objAdjustment.m_arrTotals
                        If objTotal IsNot Nothing Then
                            arrTotals.Add(objTotal)
                        End If
                    Next
                    ' A clone with no totals left is skipped rather than posted without links.
                    If arrTotals.Count > 0 Then
                        objTrans.AddAdj2(gblOptions.szAppPath, objJournal, objAdjustment.m_objAdjustmentItem, arrTotals, m_objNewitem, True, gblOptions.objCurrentClerk, objThisEcr)
                    End If
                Next
            End If
            m_arrAdjustments.Clear()
        End Sub
        ''' <summary>
        ''' Called by MoveAdjustments once per shared copy and adjustment total. The first call for
        ''' a given key clones the adjustment line with zero value and stock, a new key and
        ''' IgnoreQtyForReports set, so its value comes only from the shares added through AddTotal.
        ''' Later calls for the same key reuse that clone.
        ''' </summary>
        Public Sub AddAdjustment(ByVal objTotal As cAdjustmentTotal, ByVal dNewValue As Double, ByVal objAdjustment As cTransItem, ByVal objPluItem As cTransItem)
            Dim eLineType As cTransItem.eLineTypes = objPluItem.LineType
            Dim eAdjLineType As cTransItem.eLineTypes = objAdjustment.LineType

            Dim objAdjustmentItem As cAdjustmentItem
            If m_arrAdjustments.ContainsKey(objTotal.szKey) Then
                objAdjustmentItem = m_arrAdjustments.Item(objTotal.szKey)
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLink, "In AddAdjustment Use Existing: " & objTotal.lAdjustMentNo)
            Else
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLink, "In AddAdjustment Add New: " & objTotal.lAdjustMentNo)

                objAdjustmentItem = New cAdjustmentItem()
                With objAdjustmentItem
                    .m_lAdjustmentNo = objTotal.lAdjustMentNo
                    .m_objAdjustmentItem = objAdjustment.Clone
                    .m_objAdjustmentItem.IgnoreQtyForReports = True
                    .m_objAdjustmentItem.TotalValue = 0
                    .m_objAdjustmentItem.Quantity = objAdjustment.Quantity
                    .m_objAdjustmentItem.StockQuantity = 0
                    .m_objAdjustmentItem.SetNewKey()
                End With
                m_arrAdjustments.Add(objTotal.szKey, objAdjustmentItem)
            End If
            objAdjustmentItem.AddTotal(objPluItem, objTotal, dNewValue)

            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLink, "In AddAdjustment Add New: " & objTotal.lAdjustMentNo & " Val: " & objTotal.dValue & " Corr: " & objTotal.bCorrected)
        End Sub
        Public ReadOnly Property JournalName() As String
            Get
                Return m_szJournalName
            End Get
        End Property
        Public ReadOnly Property NewItem() As cTransItem
            Get
                Return m_objNewitem
            End Get
        End Property
        Public ReadOnly Property OldKey() As String
            Get
                Return m_szOldKey
            End Get
        End Property
        ''' <summary>
        ''' Captures the shared copy and its context; adjustments arrive later through
        ''' AddAdjustment.
        ''' </summary>
        Public Sub New(ByVal objNewItem As cTransItem, ByVal szOldKey As String, ByVal szJournalName As String, ByVal iTransPos As Integer)
            m_szJournalName = szJournalName
            m_objNewitem = objNewItem
            m_szOldKey = szOldKey
            m_iTransPos = iTransPos

        End Sub
    End Class

    ''' <summary>
    ''' Transaction being split; every bill is a position within it, chosen through TransactionPos.
    ''' </summary>
    Private m_objTrans As cTransaction
    ''' <summary>
    ''' Number of journals in use; New, AddJournal callers and RemoveJournal keep it in step with
    ''' m_objJournals.
    ''' </summary>
    Private m_iNoTransactions As Integer
    ''' <summary>
    ''' One entry per open bill; index 0 is always drawn at the left and the rest scroll.
    ''' </summary>
    Private m_objJournals() As Journal
    ''' <summary>
    ''' Index of the first scrolling journal after journal 0; btnLeft and btnRight change it and
    ''' DrawJournals lays out from it.
    ''' </summary>
    Private m_iCurrentJournal As Integer = 1
    ''' <summary>
    ''' Set by DrawJournals to how many scrolling journals fit on screen; btnRight uses it as its
    ''' limit.
    ''' </summary>
    Private m_iVisibleJournals As Integer = 0
    ''' <summary>
    ''' Copy taken in New before any change; OnCancelPressed puts it back as the result.
    ''' </summary>
    Private m_objOriginalTrans As cTransaction
    Private m_objMainJournal As CustomControl.CustomJournal
    ''' <summary>
    ''' Pairs of new and original items waiting for AddTransferedArray; ClearItemBuffer resets it
    ''' before and after each transfer.
    ''' </summary>
    Private m_arrItemBuffer As ArrayList = Nothing
    ''' <summary>
    ''' Journal whose selected lines will be moved; Nothing when no source has been chosen.
    ''' </summary>
    Private m_objSourceWindow As CustomControl.CustomJournal = Nothing
    ''' <summary>
    ''' Tells the caller whether Finalise asked for the payment screen.
    ''' </summary>
    Private m_bShowPaymentScreen As Boolean
    ''' <summary>
    ''' Set once seat items have been distributed, so OK clears the seat allocation.
    ''' </summary>
    Private m_bClearSeatAllocation As Boolean = False
    ''' <summary>
    ''' Subtotal of each bill, keyed by TransPos, as it stood at the end of New; SaveAndClose
    ''' compares against it.
    ''' </summary>
    Private m_arrSplitBalanceTotals As New Hashtable
    ''' <summary>
    ''' Bill count and sale total at entry, passed to the split marker when the number of bills has
    ''' changed.
    ''' </summary>
    Private m_iOriginalBillCount As Integer = 0
    Private m_dStartBalance As Decimal = 0
    Private m_bFromSeats As Boolean = False
    Private m_bDisableShareOption As Boolean = False
    Private m_bInternetOK As Boolean
    Private m_iKeyWidth As Integer
    Private m_rstGlobalSettings As New cGlobalSettings
    Private m_objCurrencySettings As cGlobalSettings.cCurrencySettings

    ''' <summary>
    ''' Detaches handlers and disposes every journal control as the form closes.
    ''' </summary>
    Private Sub frmSplitBillByItem_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        For Each objJournal As Journal In m_objJournals
            RemoveJournal(objJournal)
        Next
    End Sub

    Public ReadOnly Property ShowPaymentScreen() As Boolean
        Get
            Return m_bShowPaymentScreen
        End Get
    End Property
    ''' <summary>
    ''' Takes the current bill out of the split. It marks the bill cashed off, tears down every
    ''' journal control, then rebuilds the journal array from the bills still open, in collection
    ''' order. Seat numbers are saved by position first and restored afterwards, with the seat name
    ''' or "Seat n" as the header. Callers must already have set TransactionPos to the bill being
    ''' removed.
    ''' </summary>
    Public Sub RemoveJournal()
        Dim objJournal As Journal
        Dim arrSeatNos As New Hashtable
        m_objTrans.Transaction.CashedOff = True
        For Each objJournal In m_objJournals
            If objJournal.iSeatNo > 0 Then
                arrSeatNos.Add(objJournal.iTransactionPos, objJournal.iSeatNo)
            End If
            RemoveJournal(objJournal)
        Next

        Dim iCount As Integer = 0
        ' OpenTransactionCount sizes the array to the bills not cashed off, which the loop below
        ' fills slot by slot.
        ReDim m_objJournals(m_objTrans.OpenTransactionCount - 1)
        For I As Integer = 0 To m_objTrans.Transactions.Items.Count - 1
            Dim objKeys As cTransactionItems = m_objTrans.Transactions.Item(I)
            ' The collection key holds the bill's position, which need not match the slot index.
            Dim iTransPos As Integer = Val(m_objTrans.Transactions.GetKey(I))
            If Not objKeys.CashedOff Then
                AddJournal(iCount, iTransPos)
                iCount += 1
            End If
        Next

        If arrSeatNos.Count > 0 Then
            For iJournal As Integer = 0 To m_objJournals.Length - 1
                objJournal = m_objJournals(iJournal)
                If arrSeatNos.ContainsKey(objJournal.iTransactionPos) Then
                    objJournal.iSeatNo = arrSeatNos.Item(objJournal.iTransactionPos)
                    ' objJournal is a copy of the array element, so the seat number is stored back
                    ' into the array explicitly.
                    m_objJournals(iJournal).iSeatNo = objJournal.iSeatNo
                    If objJournal.iSeatNo > 0 Then
                        Dim objSeatInfo As cSeatInfo = m_objTrans.GetSeat(objJournal.iSeatNo)
                        If objSeatInfo IsNot Nothing Then
                            objJournal.objJournal.SetMessage(False, objSeatInfo.SeatName)
                        Else
                            objJournal.objJournal.SetMessage(False, "Seat " & objJournal.iSeatNo)
                        End If
                        ' Only fills an empty track name; an existing one is kept.
                        If m_objTrans.TrackName.Length = 0 Then m_objTrans.TrackName = If(objSeatInfo IsNot Nothing, objSeatInfo.SeatName, "Seat " & objJournal.iSeatNo)
                    End If
                End If
            Next
        End If
        ' The journal count must match the rebuilt array before the layout is redrawn.
        m_iNoTransactions = iCount
        DrawJournals()
    End Sub
    ''' <summary>
    ''' Handles the journal keys. ItemData is the number passed as the last argument to
    ''' UserKey1–UserKey4 in AddJournal, and the pressed journal's bill is selected first so each
    ''' case works on it.
    ''' </summary>
    Private Sub OnUserKeyPress(ByVal sender As Object, ByVal e As CustomControl.CustomJournal.cKeyPressEventArgs)
        Dim objCustomJournal As CustomControl.CustomJournal = CType(sender, CustomControl.CustomJournal)
        If m_objTrans IsNot Nothing Then
            Dim objCurrentJournal As Journal
            For Each objCurrentJournal In m_objJournals
                If objCurrentJournal.objJournal.Name = objCustomJournal.Name Then
                    m_objTrans.TransactionPos = objCurrentJournal.iTransactionPos
                    Exit For
                End If
            Next

            Select Case e.ItemData
                Case "1" 'PRINT BILL
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLink, "In SplitBillByItem User Pressed PrintBill")
                    ' A bill with no items is not printed.
                    If m_objTrans.TotalItemsCount(False, False) <> 0 Then
                        cPrinting.PrintBill(objCustomJournal, m_objTrans, 1, False, gblOptions.objCurrentClerk, False, cPrinting.eStubPrintOptions.eDefault, True, gblOptions.cThisECR.ReceiptPrinter, 0, Nothing, False, False, gblOptions.cThisECR, cPrinting.eNumSendType.ePrinter, m_bInternetOK, gblOptions.objRearDisplay, gblOptions.objCCTVDevice, gblOptions.objSalesBroadcast, True, False)
                    End If
                Case "2" 'FINALISE'
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLink, "In SplitBillByItem User Pressed Finalise")
                    ' A bill with correctable items goes to payment. An empty bill is removed
                    ' after confirmation while other bills remain, and a sole remaining bill goes
                    ' to payment even when empty.
                    If m_objTrans.ItemsThatCanBeCorrected(False) <> 0 Then
                        'Show Payment Screen
                        m_bShowPaymentScreen = True
                        SaveAndClose()
                    Else
                        If m_objJournals.Length > 1 Then
                            Dim objMsgBox As New frmMsgBox(cUsrTxt.Txt("Remove Customer"), cUsrTxt.Txt("Remove") & " " & m_objTrans.TrackName) With {.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds}
                            objMsgBox.initOKCancel()
                            objMsgBox.ShowDialog()
                            If objMsgBox.ButtonSelected = eButtonSelected.eButton1 Then
                                RemoveJournal()
                            End If
                            objMsgBox.Dispose()
                        Else
                            'Single Bill On Last Transaction
                            'Show Payment Screen
                            m_bShowPaymentScreen = True
                            SaveAndClose()
                        End If
                    End If
                Case "4" 'SELECT ALL
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLink, "In SplitBillByItem User Pressed Select All")
                    ' Selects every item and total line and makes this journal the source, so the
                    ' next tap on another journal moves everything.
                    objCustomJournal.selectALL(CustomControl.CustomJournal.eLineTypes.eitemLine)
                    objCustomJournal.selectALL(CustomControl.CustomJournal.eLineTypes.eTotalLine)

                    m_objSourceWindow = objCustomJournal
                    m_objSourceWindow.MultiSelectMode = True
                Case "3"
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLink, "In SplitBillByItem User Pressed Share/Dutch")

                    If m_objTrans.TotalItemsCount(False, False) <> 0 Then
                        ' Orders the bills to share across: the pressed journal first, then the
                        ' others in array order. Only the first iNoSharing of these receive a
                        ' share, so the pressed bill always takes part.
                        Dim arrJournal As New ArrayList
                        For Each objCurrentJournal In m_objJournals
                            If objCurrentJournal.objJournal.Name = objCustomJournal.Name Then
                                m_objSourceWindow = objCurrentJournal.objJournal
                                arrJournal.Add(objCurrentJournal)
                                Exit For
                            End If
                        Next
                        For Each objCurrentJournal In m_objJournals
                            If Not arrJournal.Contains(objCurrentJournal) Then arrJournal.Add(objCurrentJournal)
                        Next
                        If m_objSourceWindow.SelectedItems.Count = 0 Then
                            Dim objMsgBox As New frmMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("No Items Selected"))
                            Call objMsgBox.initOK()
                            Call objMsgBox.ShowDialog()
                            objMsgBox.Dispose()
                        Else
                            Dim objItem As cTransItem = Nothing
                            Dim iNoSharing As Integer = m_objJournals.Length
                            Dim objEntry As New frmEntry("Share", cMagCardConfig.eNumCardTypes.eSwipe, 2, False, False, String.Empty)
                            Dim boolDialogOK As Boolean = False
                            objEntry.Text = String.Empty
                            ' The dialog caps the count at the number of bills. A cancelled dialog
                            ' or a count of 1 or less leaves everything unchanged.
                            objEntry.MaxValue = m_objJournals.Length
                            objEntry.ShowDialog()
                            If objEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                                boolDialogOK = True
                                iNoSharing = objEntry.ReturnValue
                            End If
                            objEntry.Dispose()
                            objEntry = Nothing
                            If boolDialogOK Then
                                If iNoSharing > 1 Then
                                    ' Position of the pressed bill. It is restored for each
                                    ' selected line because the inner loop moves TransactionPos to
                                    ' each target bill.
                                    Dim lTransPos As Integer = m_objTrans.TransactionPos
                                    If m_objSourceWindow IsNot Nothing Then
                                        If m_objSourceWindow.SelectedItems.Count = 0 Then
                                            Dim objMsgBox As New frmMsgBox(cUsrTxt.Txt("Error"), cUsrTxt.Txt("No Items Selected"))
                                            Call objMsgBox.initOK()
                                            Call objMsgBox.ShowDialog()
                                            objMsgBox.Dispose()
                                        End If
                                        ' arrSwappedItems maps an original key plus journal name
                                        ' to the copy made there. arrItemsSold keeps every copy
                                        ' for condiment relinking after the loop. arrItemsShared
                                        ' keeps only the current line's copies, for
                                        ' MoveAdjustments.
                                        Dim arrSwappedItems As New Hashtable
                                        Dim arrItemsSold As New Hashtable
                                        Dim arrItemsShared As New Hashtable
                                        ' Passed by reference to MoveAdjustments, which flips it
                                        ' each time it rounds a share, so the alternation carries
                                        ' across lines in this share.
                                        Dim bRoundUp As Boolean = True

                                        Dim dAmountToDeduct As Double
                                        Dim dMediaBaseAmount As Double
                                        Dim dStockQuantity As Double
                                        Dim dCompValue As Double
                                        Dim dSetMenuDeductValue As Double

                                        Dim dAmountToDeductEach As Double
                                        Dim dMediaBaseAmountEach As Double
                                        Dim dStockQuantityEach As Double
                                        Dim dCompValueEach As Double
                                        Dim dSetMenuDeductValueEach As Double

                                        Dim dAmountToDeductEachPenny As Double
                                        Dim dMediaBaseAmountEachPenny As Double
                                        Dim dStockQuantityEachPenny As Double
                                        Dim dCompEachPenny As Double
                                        Dim dSetMenuDeductValueEachPenny As Double

                                        For Each objSourceItem As CustomControl.CustomJournal.CJournalItem In m_objSourceWindow.SelectedItems
                                            If AllowMove(objSourceItem) Then
                                                m_objTrans.TransactionPos = lTransPos
                                                objItem = m_objTrans.Item(objSourceItem.VisibleKey)
                                                If objItem IsNot Nothing Then
                                                    m_objTrans.CheckTrackPickUpMarker(Nothing, m_objCurrencySettings.CurrencySymbol, gblOptions.objCurrentClerk, gblOptions.cThisECR, Nothing, Nothing, String.Empty)
                                                    ' Each value is divided by the share count and
                                                    ' rounded to pennies; the rounded share times the
                                                    ' count can miss the original, and the gap goes to
                                                    ' the last participating bill. For 10.00 over 3:
                                                    ' 3.3333 rounds to 3.33, 3 × 3.33 = 9.99, the
                                                    ' difference is 0.01, so two bills get 3.33 and the
                                                    ' last gets 3.34.
                                                    dAmountToDeductEach = objItem.TotalValueIgnoreComps / iNoSharing
                                                    dMediaBaseAmountEach = objItem.MediaBaseValue / iNoSharing
                                                    dStockQuantityEach = objItem.StockQuantity / iNoSharing
                                                    dCompValueEach = (objItem.CompValue) / iNoSharing
                                                    dSetMenuDeductValueEach = (objItem.SetMenuDeductionValueForCondiment) / iNoSharing

                                                    dAmountToDeductEachPenny = Math.Round(dAmountToDeductEach, 2)
                                                    dMediaBaseAmountEachPenny = Math.Round(dMediaBaseAmountEach, 2)
                                                    dStockQuantityEachPenny = Math.Round(dStockQuantityEach, 2)
                                                    dCompEachPenny = Math.Round(dCompValueEach, 2)
                                                    dSetMenuDeductValueEachPenny = Math.Round(dSetMenuDeductValueEach, 2)

                                                    dAmountToDeduct = dAmountToDeductEachPenny * iNoSharing
                                                    dMediaBaseAmount = dMediaBaseAmountEachPenny * iNoSharing
                                                    dStockQuantity = dStockQuantityEachPenny * iNoSharing
                                                    dCompValue = (dCompEachPenny * iNoSharing)
                                                    dSetMenuDeductValue = dSetMenuDeductValueEachPenny * iNoSharing

                                                    ' The differences are rounded to 2 places so
                                                    ' floating-point residue is not added to the last
                                                    ' share.
                                                    Dim dAmountToDeductDiff As Double = Math.Round(objItem.TotalValueIgnoreComps - dAmountToDeduct, 2)
                                                    Dim dMediaBaseDiff As Double = Math.Round(objItem.MediaBaseValue - dMediaBaseAmount, 2)
                                                    Dim dStockQuantityDiff As Double = Math.Round(objItem.StockQuantity - dStockQuantity, 2)
                                                    Dim dCompValueDiff As Double = Math.Round(objItem.CompValue - dCompValue, 2)
                                                    Dim dSetMenuDeductionValueDiff As Double = Math.Round(objItem.SetMenuDeductionValueForCondiment - dSetMenuDeductValue, 2)

                                                    Dim dAmountToDeductEachTotal As Double = 0
                                                    Dim dMediaBaseAmountEachTotal As Double = 0
                                                    Dim dStockQuantityEachTotal As Double = 0
                                                    Dim dCompValueEachTotal As Double = 0
                                                    Dim dSetMenuDeductionValuesEachTotal As Double = 0
                                                    Dim iCount As Integer = 0
                                                    ' iCount counts participating bills. The first is
                                                    ' always the pressed bill, so it takes a plain share
                                                    ' and the last takes the share plus the differences.
                                                    For Each objJournal As Journal In arrJournal
                                                        If iCount < iNoSharing Then
                                                            If iCount = iNoSharing - 1 Then
                                                                'Add Difference To Last Item
                                                                dAmountToDeductEachTotal = dAmountToDeductEachPenny + dAmountToDeductDiff
                                                                dCompValueEachTotal = dCompEachPenny + dCompValueDiff

                                                                dMediaBaseAmountEachTotal = dMediaBaseAmountEachPenny + dMediaBaseDiff
                                                                dStockQuantityEachTotal = dStockQuantityEachPenny + dStockQuantityDiff
                                                                dSetMenuDeductionValuesEachTotal += dSetMenuDeductionValueDiff
                                                            Else
                                                                dCompValueEachTotal = dCompEachPenny
                                                                dAmountToDeductEachTotal = dAmountToDeductEachPenny
                                                                dMediaBaseAmountEachTotal = dMediaBaseAmountEachPenny
                                                                dStockQuantityEachTotal = dStockQuantityEachPenny
                                                                dSetMenuDeductionValuesEachTotal = dSetMenuDeductValueEachPenny
                                                            End If

                                                            iCount += 1
                                                            m_objTrans.TransactionPos = objJournal.iTransactionPos
                                                            ' Looks up the same key in the target bill to see
                                                            ' whether it already holds a line for this item.
                                                            Dim objNewItem As cTransItem = m_objTrans.Item(objItem.Key)
                                                            ' In the pressed bill the original line is cut down
                                                            ' to one share and marked as a split item, with the
                                                            ' unit price recomputed from the share. For example,
                                                            ' a 3.33 share on quantity 1 gives a price of 3.33.
                                                            If objCustomJournal.Name = objJournal.objJournal.Name Then
                                                                If objNewItem IsNot Nothing Then
                                                                    objNewItem.TotalValue = dAmountToDeductEachTotal
                                                                    objNewItem.CompValue = dCompValueEachTotal
                                                                    objNewItem.MediaBaseValue = dMediaBaseAmountEachTotal
                                                                    objNewItem.StockQuantity = dStockQuantityEachTotal
                                                                    objNewItem.ItemSplitType = cTransItem.eItemSplitType.eSplitItem
                                                                    objNewItem.SetMenuDeductionValueForCondiment = dSetMenuDeductionValuesEachTotal
                                                                    If objNewItem.Quantity <> 0 Then objNewItem.ItemPrice = dAmountToDeductEachTotal / objNewItem.Quantity
                                                                End If
                                                            Else
                                                                'MOVE TO SHARED ITEM ARRAY'
                                                                If objNewItem Is Nothing Then
                                                                    ' The copy carries one share, is marked as a shared
                                                                    ' item and has CoversFactor set to 0.
                                                                    Dim objSharedItem As cTransItem = objItem.CreateCopy
                                                                    objSharedItem.TotalValue = dAmountToDeductEachTotal
                                                                    objSharedItem.SetMenuDeductionValueForCondiment = dSetMenuDeductionValuesEachTotal
                                                                    objSharedItem.CompValue = dCompValueEachTotal
                                                                    objSharedItem.MediaBaseValue = dMediaBaseAmountEachTotal
                                                                    objSharedItem.StockQuantity = dStockQuantityEachTotal
                                                                    objSharedItem.CoversFactor = 0
                                                                    objSharedItem.ItemSplitType = cTransItem.eItemSplitType.eSharedItem
                                                                    If objSharedItem.Quantity <> 0 Then objSharedItem.ItemPrice = dAmountToDeductEachTotal / objSharedItem.Quantity
                                                                    ' A parent line is recorded under its key and
                                                                    ' journal. A condiment whose parent was already
                                                                    ' copied into the same journal is re-pointed to that
                                                                    ' copy instead of the original parent, which
                                                                    ' requires the parent to come before its condiments
                                                                    ' in the selection.
                                                                    If objSharedItem.MainPlu Is Nothing Then
                                                                        If Not arrSwappedItems.ContainsKey(objSharedItem.Key & "-" & objJournal.objJournal.Name) Then
                                                                            arrSwappedItems.Add(objSharedItem.Key & "-" & objJournal.objJournal.Name, objSharedItem)
                                                                        End If
                                                                    Else
                                                                        If arrSwappedItems.ContainsKey(objSharedItem.MainPlu.Key & "-" & objJournal.objJournal.Name) Then
                                                                            objSharedItem.MainPlu = arrSwappedItems(objSharedItem.MainPlu.Key & "-" & objJournal.objJournal.Name)
                                                                        End If
                                                                    End If
                                                                    ' The map entry above is written with the key the
                                                                    ' copy had before SetNewKey runs here.
                                                                    objSharedItem.SetNewKey()
                                                                    ' Adjustments are not inherited from the original;
                                                                    ' MoveAdjustments recreates this bill's share of
                                                                    ' them through cItemsShared.
                                                                    objSharedItem.ClearAdjustmentLinks()

                                                                    objSharedItem.ClearKPKVSendQty()
                                                                    arrItemsSold.Add(objSharedItem.Key, New cItemsShared(objSharedItem, objItem.Key, objJournal.objJournal.Name, objJournal.iTransactionPos))
                                                                    arrItemsShared.Add(objSharedItem.Key, New cItemsShared(objSharedItem, objItem.Key, objJournal.objJournal.Name, objJournal.iTransactionPos))
                                                                    ' The buffer holds only this copy and its original
                                                                    ' while it is transferred into the target bill, and
                                                                    ' is emptied again afterwards.
                                                                    ClearItemBuffer()
                                                                    AddItemBuffer(objSharedItem, objItem.Clone)
                                                                    m_objTrans.AddTransferedArray(gblOptions.szAppPath, cLog.eLogType.ePosLink, m_objSourceWindow, objJournal.objJournal, m_objCurrencySettings.CurrencySymbol, gblOptions.objCurrentClerk, gblOptions.cThisECR, gblOptions.objCCTVDevice, gblOptions.objSalesBroadcast, m_arrItemBuffer, Nothing, gblOptions.objRearDisplay, False, False, Nothing)
                                                                    ClearItemBuffer()
                                                                Else
                                                                    ' The target bill already has a line with this key,
                                                                    ' for example from an earlier share of the same
                                                                    ' item, so the share is added to it and the unit
                                                                    ' price recomputed from the new total.
                                                                    objNewItem.TotalValue += dAmountToDeductEachTotal
                                                                    objNewItem.CompValue += dCompValueEachTotal
                                                                    objNewItem.SetMenuDeductionValueForCondiment += dSetMenuDeductionValuesEachTotal
                                                                    objNewItem.MediaBaseValue += dMediaBaseAmountEachTotal
                                                                    objNewItem.StockQuantity += dStockQuantityEachTotal
                                                                    If objNewItem.Quantity <> 0 Then objNewItem.ItemPrice = objNewItem.TotalValue / objNewItem.Quantity
                                                                End If
                                                            End If
                                                        End If
                                                    Next
                                                    ' Splits this line's unfinished adjustments across
                                                    ' the copies just made; arrItemsShared is then
                                                    ' cleared so the next line starts with only its own
                                                    ' copies.
                                                    MoveAdjustments(gblOptions.objCurrentClerk, objItem, arrItemsShared, iNoSharing, gblOptions.cThisECR, bRoundUp, m_objCurrencySettings.CurrencySymbol)
                                                    arrItemsShared.Clear()
                                                End If
                                            End If
                                        Next

                                        ' Once every line is shared, each journal's main copies
                                        ' have their condiment references switched from the old
                                        ' keys to the copies made in that journal.
                                        For Each objJournal As Journal In arrJournal
                                            Dim arrOldkeys As New ArrayList
                                            Dim arrNewKeys As New ArrayList
                                            Dim arrMainItems As New ArrayList
                                            For Each objDE As DictionaryEntry In arrItemsSold
                                                Dim objItemSold As cItemsShared = objDE.Value
                                                If objItemSold.JournalName = objJournal.objJournal.Name Then
                                                    arrOldkeys.Add(objItemSold.OldKey)
                                                    arrNewKeys.Add(objItemSold.NewItem)
                                                    If objItemSold.NewItem.MainPlu Is Nothing Then
                                                        arrMainItems.Add(objItemSold.NewItem)
                                                    End If
                                                End If
                                            Next
                                            For Each objsharedItem As cTransItem In arrMainItems
                                                objsharedItem.NewCondiments.ReplaceItemSold(arrOldkeys, arrNewKeys)
                                            Next
                                        Next

                                        arrSwappedItems.Clear()
                                        ' Every journal is refilled from its bill so the displayed
                                        ' lines show the new values.
                                        For Each objJournal As Journal In m_objJournals
                                            m_objTrans.TransactionPos = objJournal.iTransactionPos
                                            m_objTrans.FillJournal(objJournal.objJournal, False, gblOptions.cThisECR, False, cTransaction.eJournalAddTypes.eTopUpAddItem, Nothing)
                                        Next

                                        ' Clears the selection and releases the source so the next
                                        ' tap starts fresh.
                                        If m_objSourceWindow IsNot Nothing Then
                                            m_objSourceWindow.UnselectAll()
                                            m_objSourceWindow = Nothing
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Divides each uncorrected adjustment total of objMainItem across iTotalShare bills. The
    ''' adjustment line is found by the total's szKey, and each copy in arrSwappedItems takes one
    ''' share through ReducePlusDiscount, AddAdjustment and ReduceItemValue. objTotal.dValue shrinks
    ''' by each share, so the original keeps what remains. Each copy then posts its gathered
    ''' adjustments into its own bill.
    ''' </summary>
    Private Sub MoveAdjustments(ByRef objCurrentClerk As cClerkRec, ByVal objMainItem As cTransItem, ByVal arrSwappedItems As Hashtable, ByVal iTotalShare As Integer, ByVal objThisEcr As cECRRec, ByRef bRoundUp As Boolean, ByVal szCurrencySymbol As String)

        If objMainItem IsNot Nothing Then
            Dim eLineType As cTransItem.eLineTypes = objMainItem.LineType
            Dim objAdjustmentItem As cTransItem
            For Each objTotal As cAdjustmentTotal In objMainItem.AdjustMentKeys.Items
                If Not objTotal.bCorrected Then
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLink, "In MoveAdjustments: " & objMainItem.Offset & " - " & objMainItem.Description)
                    objAdjustmentItem = m_objTrans.FindItem(objTotal.szKey)
                    If objAdjustmentItem IsNot Nothing Then
                        ' A share with more than two decimals is rounded up or down to 2 places
                        ' according to bRoundUp, which is then flipped; shorter shares are left
                        ' alone. Decimals are counted from the invariant-culture string: 0.90 / 3
                        ' gives "0.3", one place, so no rounding.
                        Dim dNewValue As Double = objTotal.dValue / iTotalShare
                        Dim dNewValuePost As String() = dNewValue.ToString("0.###############", System.Globalization.CultureInfo.InvariantCulture).Split("."c)
                        If dNewValuePost.Length = 2 AndAlso dNewValuePost(1).Length > 2 Then
                            If bRoundUp Then
                                dNewValue = cUtilities.RoundUp(dNewValue, 2)
                            Else
                                dNewValue = cUtilities.RoundDown(dNewValue, 2)
                            End If
                            bRoundUp = Not bRoundUp
                        End If

                        Dim dVarPassed As Double = 0
                        Dim iCount As Integer = 1
                        ' The difference starts as the total less one share and drops by every
                        ' share passed, and the last copy receives what is left of it. For 0.90
                        ' over 3 bills with two copies, the first copy gets 0.30 and the last gets
                        ' the remaining 0.30. objTotal.dValue falls from 0.90 to 0.30, which stays
                        ' with the original.
                        Dim dAdjValueDifference As Double = objTotal.dValue - dNewValue
                        dAdjValueDifference = Math.Round(dAdjValueDifference, 4)
                        ' A zero share skips the adjustment, leaving its whole value on the
                        ' original.
                        If dNewValue <> 0 Then
                            For Each objDE As DictionaryEntry In arrSwappedItems
                                Dim objItemShared As cItemsShared

                                If iCount = arrSwappedItems.Count Then
                                    dVarPassed = dAdjValueDifference
                                Else
                                    dVarPassed = dNewValue
                                End If
                                Dim iKind As Integer = iCount
                                Dim iKindOf As Integer = arrSwappedItems.Count
                                ' ReducePlusDiscount and AddAdjustment receive the share before it
                                ' is rounded to pennies; the running total and ReduceItemValue use
                                ' the rounded value.
                                m_objTrans.ReducePlusDiscount(gblOptions.szAppPath, cLog.eLogType.ePosLink, objCurrentClerk, objTotal, dVarPassed, objAdjustmentItem, objThisEcr)

                                objItemShared = objDE.Value
                                objItemShared.AddAdjustment(objTotal, dVarPassed, objAdjustmentItem, objMainItem)
                                dVarPassed = Math.Round(dVarPassed, 2)
                                objTotal.dValue = Math.Round(objTotal.dValue - dVarPassed, 4)
                                m_objTrans.ReduceItemValue(objAdjustmentItem, dVarPassed, objCurrentClerk, objThisEcr, szCurrencySymbol)
                                iCount = iCount + 1
                                dAdjValueDifference -= dVarPassed
                            Next
                        Else
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLink, "In MoveAdjustments NewVal = 0")
                        End If
                    Else
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLink, "In MoveAdjustments Adj Not Found: " & objTotal.szKey)
                    End If
                End If
            Next
            ' Each copy's adjustments are posted in its own journal, found by the journal name
            ' stored in cItemsShared.
            For Each objDE As DictionaryEntry In arrSwappedItems
                Dim objItemShared As cItemsShared = objDE.Value
                Dim objJournal As CustomControl.CustomJournal = Nothing
                For Each objCurrentJournal As Journal In m_objJournals
                    If objCurrentJournal.objJournal.Name = objItemShared.JournalName Then
                        objJournal = objCurrentJournal.objJournal
                        Exit For
                    End If
                Next

                objItemShared.ProcessAdjustments(m_objTrans, objJournal, Nothing, objThisEcr)
            Next
        End If
    End Sub
    Public ReadOnly Property Transaction() As cTransaction
        Get
            Return m_objTrans
        End Get
    End Property
    Public ReadOnly Property OriginalTransaction() As cTransaction
        Get
            Return m_objOriginalTrans
        End Get
    End Property
    Private Sub frmSplitBillByItem_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Lays out the journals created in New.
        DrawJournals()
    End Sub

    ''' <summary>
    ''' Adds an empty bill at one past the highest position in use, so it cannot clash with
    ''' positions left by removed bills.
    ''' </summary>
    Private Sub frmSplitBillByItem_OnAddNewPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnAddNewPressed
        m_iNoTransactions += 1
        ReDim Preserve m_objJournals(m_iNoTransactions - 1)
        Dim iTransPos As Integer = m_objTrans.MaxTransPos + 1
        AddJournal(m_iNoTransactions - 1, iTransPos)

        DrawJournals()
    End Sub

    Private Sub frmSplitBillByItem_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLink, "**** In OnCancelPressed ****")
        ' Discards every change: m_objTrans is replaced by the copy taken in New, so Transaction
        ' returns the transaction as it was.
        m_objTrans = m_objOriginalTrans
        CloseForm(DialogResult.Cancel)
        Me.Close()
    End Sub
    ''' <summary>
    ''' Records the split before closing. A split marker is added if the number of bills differs
    ''' from the start. Each bill then gets a balance marker with its change in subtotal since New:
    ''' a bill that began at 40.00 and ends at 25.00 gets -15.00. TransactionPos moves for each
    ''' marker and is restored before closing.
    ''' </summary>
    Private Sub SaveAndClose()
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLink, "**** In SaveAndClose ****")
        Dim lCurrentTransPos As Integer = m_objTrans.TransactionPos
        If m_iOriginalBillCount <> m_objTrans.Transactions.Count Then
            m_objTrans.AddTrackSplitMarker(m_objMainJournal, m_objCurrencySettings.CurrencySymbol, m_iOriginalBillCount, m_objTrans.Transactions.Count, gblOptions.objCurrentClerk, gblOptions.cThisECR, Nothing, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, m_dStartBalance)
        End If
        m_objTrans.HasJustSplit = True

        For Each objTransItems As cTransactionItems In m_objTrans.Transactions.Items
            Dim decBalance As Decimal = 0
            Dim objTotals As cTotals
            If m_arrSplitBalanceTotals.ContainsKey(objTransItems.TransPos) Then
                objTotals = m_arrSplitBalanceTotals.Item(objTransItems.TransPos)
            Else
                objTotals = New cTotals
            End If
            decBalance = objTransItems.SubTotal - objTotals.dValue
            If decBalance <> 0 Then
                m_objTrans.TransactionPos = objTransItems.TransPos
                m_objTrans.AddTrackSplitBalanceMarker(m_objMainJournal, m_objCurrencySettings.CurrencySymbol, decBalance, gblOptions.objCurrentClerk, gblOptions.cThisECR, Nothing, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice)
            End If
        Next

        m_objTrans.TransactionPos = lCurrentTransPos

        CloseForm(DialogResult.OK)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Detaches and removes the control registered under this bill's name and disposes it; a
    ''' missing control is only logged.
    ''' </summary>
    Private Sub RemoveJournal(ByVal objjournal As Journal)
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLink, "In RemoveJournal")
        If Me.Controls.ContainsKey("Journal" & objjournal.iTransactionPos) Then
            Dim objTransJournal As CustomControl.CustomJournal = Me.Controls.Item("Journal" & objjournal.iTransactionPos)
            RemoveHandler objTransJournal.OnJournalAreaPressed, AddressOf OnJournalAreaPressed
            RemoveHandler objTransJournal.OnUserKeyPress, AddressOf OnUserKeyPress
            Me.Controls.Remove(objTransJournal)
            If objjournal.objJournal IsNot Nothing Then
                objjournal.objJournal.Dispose()
                objjournal.objJournal = Nothing
            End If
        Else
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLink, "In RemoveJournal Journal Not Found")
        End If
    End Sub
    ''' <summary>
    ''' Creates and styles the journal for slot x and binds it to bill iTransPos. It fills the
    ''' journal from that bill and names it "Journal" plus the position, which is how every handler
    ''' finds the bill. It also adds the keys whose ItemData OnUserKeyPress dispatches on.
    ''' m_objJournals must already have room for slot x.
    ''' </summary>
    Private Sub AddJournal(ByVal x As Integer, ByVal iTransPos As Integer)
        With m_objJournals(x)
            .objJournal = New CustomControl.CustomJournal() With {.BackGroundColour = cGlobalOptions.GetOption.JournalBackGroundColour, .JournalTextColour = cGlobalOptions.GetOption.JournalTextColour, .JournalHilightColour = cGlobalOptions.GetOption.JournalHilightColour, .SentToKPColour = cGlobalOptions.GetOption.SentToKPColour, .Width = m_iKeyWidth * 3, .Font = CustomControl.cFonts.GetFont(m_objMainJournal.Font.Name, m_objMainJournal.Font.Size, m_objMainJournal.Font.Style)}
        End With
        m_objJournals(x).objJournal.InitTheme(gblOptions.cThisECR.ButtonTheme, cGlobalOptions.GetOption.m_ButtonColour)

        m_objJournals(x).iTransactionPos = iTransPos
        ' Leaves TransactionPos on this bill, so a caller that builds several journals ends on the
        ' last one.
        m_objTrans.TransactionPos = iTransPos
        ' Unnamed bills get "Customer" with a 1-based number, e.g. position 0 becomes Customer 1;
        ' seat splitting names its bills itself.
        If m_objTrans.TrackName.Length = 0 AndAlso Not m_bFromSeats Then m_objTrans.TrackName = cUsrTxt.Txt("Customer") & " " & iTransPos + 1

        m_objTrans.FillJournal(m_objJournals(x).objJournal, False, gblOptions.cThisECR, True, cTransaction.eJournalAddTypes.eTopUpAddItem, Nothing)
        m_objJournals(x).objJournal.MultiSelectMode = True
        m_objJournals(x).objJournal.SelectTopItem(False)
        m_objJournals(x).objJournal.Name = "Journal" & iTransPos
        m_objJournals(x).objJournal.SetMessage(False, m_objTrans.TrackName)
        m_objJournals(x).objJournal.TransactionOffsetNo = m_objMainJournal.TransactionOffsetNo
        m_objJournals(x).objJournal.TransactionType = m_objMainJournal.TransactionType
        m_objJournals(x).objJournal.BackColor = Color.White
        m_objJournals(x).objJournal.HeaderTextColour = m_objMainJournal.HeaderTextColour
        m_objJournals(x).objJournal.HeaderBackColour = m_objMainJournal.HeaderBackColour
        m_objJournals(x).objJournal.HeaderFontSize = m_objMainJournal.HeaderFontSize
        m_objJournals(x).objJournal.HeaderFontStyle = m_objMainJournal.HeaderFontStyle
        m_objJournals(x).objJournal.UserKey1(cUsrTxt.Txt("Print Bill"), cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, True, True, 1)
        m_objJournals(x).objJournal.UserKey2(cUsrTxt.Txt("Finalise"), cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, True, True, 2)
        ' With sharing disabled the third key shows Select All but keeps ItemData 4, so it still
        ' reaches the Select All case.
        If Not m_bDisableShareOption Then
            m_objJournals(x).objJournal.UserKey3(cUsrTxt.Txt("Share"), cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, True, True, 3)
            m_objJournals(x).objJournal.UserKey4(cUsrTxt.Txt("Select All"), cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, True, True, 4)
        Else
            m_objJournals(x).objJournal.UserKey3(cUsrTxt.Txt("Select All"), cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, True, True, 4)
        End If
        ' Handlers are attached only when no control of this name is on the form, which avoids
        ' wiring the same journal twice.
        If Not Me.Controls.ContainsKey("Journal" & iTransPos) Then
            AddHandler m_objJournals(x).objJournal.OnJournalAreaPressed, AddressOf OnJournalAreaPressed
            AddHandler m_objJournals(x).objJournal.OnUserKeyPress, AddressOf OnUserKeyPress
            Me.Controls.Add(m_objJournals(x).objJournal)
        End If
        m_objJournals(x).objJournal.Show()
    End Sub

    ''' <summary>
    ''' Leaves m_arrItemBuffer empty but never Nothing, which later Count checks rely on.
    ''' </summary>
    Private Sub ClearItemBuffer()
        If m_arrItemBuffer Is Nothing Then
            m_arrItemBuffer = New ArrayList
        Else
            m_arrItemBuffer.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Builds one journal per open bill. If the transaction already has several bills they are
    ''' mapped from its collection. Otherwise iNoTransactions bills are created at positions 0
    ''' upward, and with bFromSeats the items are moved to bills by seat. Last, the starting
    ''' subtotal of every bill is stored for SaveAndClose.
    ''' </summary>
    Public Sub New(ByVal objTrans As cTransaction, ByVal objMainJournal As CustomControl.CustomJournal, ByVal iNoTransactions As Integer, ByVal bFromSeats As Boolean, ByVal bDisableShareOption As Boolean, ByVal bInternetOK As Boolean, ByVal iKeyWidth As Integer, ByVal iCurrentSession As Integer)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        m_objCurrencySettings = m_rstGlobalSettings.GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrency)
        ' Add any initialization after the InitializeComponent() call.
        Me.PrintButtonText = cUsrTxt.Txt("Print All Bills")
        Me.AddNewButtonText = cUsrTxt.Txt("Add New Bill")
        Me.Title = cUsrTxt.Txt("Split Bill")
        m_iKeyWidth = iKeyWidth
        m_bInternetOK = bInternetOK
        m_bDisableShareOption = bDisableShareOption
        m_bFromSeats = bFromSeats
        m_objTrans = objTrans : m_objMainJournal = objMainJournal : m_iNoTransactions = iNoTransactions
        ' Snapshot taken before any change, for Cancel.
        m_objOriginalTrans = objTrans.CreateCopy
        m_iOriginalBillCount = m_objTrans.Transactions.Count
        m_dStartBalance = m_objTrans.SaleTotal(False, False)
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLink, "In SplitBillByItem GUID: " & objTrans.TransactionGUID & " NoOfTrans: " & iNoTransactions & " FromSeats: " & bFromSeats & " DisableShareOption: " & bDisableShareOption & " OriginalBillCount: " & m_iOriginalBillCount)
        Me.AllowMoveDialog = False
        If m_objTrans.TotalTransactionCount > 1 Then
            'ADDED AS TRANSPOS MAY NOT BE IN SEQ ANYMORE BETWEEN JOURNALS
            Dim lCount As Integer = 0
            ReDim m_objJournals(m_objTrans.OpenTransactionCount - 1)
            For I As Integer = 0 To m_objTrans.Transactions.Items.Count - 1
                Dim objKeys As cTransactionItems = m_objTrans.Transactions.Item(I)
                Dim iTransPos As Integer = Val(m_objTrans.Transactions.GetKey(I))
                If Not objKeys.CashedOff Then
                    AddJournal(lCount, iTransPos)
                    lCount += 1
                End If
            Next
        Else
            ' Single bill: journal slots 0 to iNoTransactions - 1 map directly to the positions of
            ' the same number.
            ReDim m_objJournals(m_iNoTransactions - 1)
            For I As Integer = 0 To m_iNoTransactions - 1
                AddJournal(I, I)
            Next
            ' Seat split: each seat with live items gets its own bill in seat order, and journal 0
            ' keeps the items without a seat.
            If bFromSeats Then
                objTrans.TransactionPos = 0
                Dim iCount As Integer = 0
                Dim arrSeats As New SortedList
                Dim szKey As String = String.Empty
                Dim lNoSeats As Integer = 0
                For Each objItem As cTransItem In objTrans.TransItems.Items
                    If Not objItem.ErrorCorrected AndAlso objItem.AddToSubTotal Then
                        If objItem.SeatNo > 0 Then
                            ' Seat numbers are zero-padded so the SortedList orders them
                            ' numerically, e.g. 0000000002 before 0000000010.
                            szKey = objItem.SeatNo.ToString.PadLeft(10, "0"c)
                            If Not arrSeats.ContainsKey(szKey) Then arrSeats.Add(szKey, objItem.SeatNo)
                        Else
                            lNoSeats += 1
                        End If
                    End If
                Next
                m_objSourceWindow = m_objJournals(iCount).objJournal
                m_objSourceWindow.SetMessage(False, cTransaction.TrackTypeDescription(objTrans.TrackType, objTrans.Offset))
                If m_objTrans.TrackName.Length = 0 Then m_objTrans.TrackName = cTransaction.TrackTypeDescription(objTrans.TrackType, objTrans.Offset)

                For Each objDE As DictionaryEntry In arrSeats
                    Dim lSeatNo As Integer = objDE.Value
                    iCount += 1
                    ' Seats beyond the number of journals are not moved and stay on bill 0.
                    If iCount < m_objJournals.Length Then
                        Dim objJournal As CustomControl.CustomJournal = m_objJournals(iCount).objJournal
                        m_objJournals(iCount).iSeatNo = lSeatNo
                        Dim objSeatInfo As cSeatInfo = objTrans.GetSeat(lSeatNo)
                        If objSeatInfo IsNot Nothing Then
                            objJournal.SetMessage(False, objSeatInfo.SeatName)
                        Else
                            objJournal.SetMessage(False, "Seat " & lSeatNo)
                        End If
                        ClearItemBuffer()
                        objTrans.TransactionPos = 0
                        Dim arrItems As New ArrayList
                        ' Only item lines of this seat are moved. Clones are buffered for the
                        ' transfer and the lines are removed from bill 0 before being added to the
                        ' seat's bill.
                        For Each objItem As cTransItem In objTrans.TransItems.Items
                            If objItem.SeatNo = lSeatNo AndAlso objItem.LineType = cTransItem.eLineTypes.eitemLine Then
                                AddItemBuffer(objItem.Clone, Nothing)
                                arrItems.Add(objItem.Clone)
                            End If
                        Next

                        For Each objItem As cTransItem In arrItems
                            m_objTrans.RemoveItem(m_objSourceWindow, objItem, False, Nothing)
                        Next

                        m_objTrans.TransactionPos = m_objJournals(iCount).iTransactionPos
                        m_objTrans.AddTransferedArray(gblOptions.szAppPath, cLog.eLogType.ePosLink, m_objSourceWindow, objJournal, m_objCurrencySettings.CurrencySymbol, gblOptions.objCurrentClerk, gblOptions.cThisECR, gblOptions.objCCTVDevice, gblOptions.objSalesBroadcast, m_arrItemBuffer, Nothing, gblOptions.objRearDisplay, False, False, Nothing)
                        ClearItemBuffer()
                        m_objTrans.RECalcSubtotal(m_objSourceWindow, Nothing)
                        m_objSourceWindow.UnselectAll()
                        objJournal.ScrollToTop()
                        m_bClearSeatAllocation = True
                    End If
                Next
                ' Bill 0 is recalculated and, if nothing was left without a seat, removed; that
                ' marks position 0 cashed off and rebuilds the journals.
                m_objSourceWindow = m_objJournals(0).objJournal
                m_objTrans.TransactionPos = 0
                m_objTrans.RECalcSubtotal(m_objSourceWindow, Nothing)
                If m_objSourceWindow.Items.Count = 0 Then
                    RemoveJournal()
                End If
            End If
        End If

        ' The Print All Bills button is offered only when a receipt printer is configured.
        If gblOptions.cThisECR.ReceiptPrinter > 0 Then
            Me.WantPrintButton = True
        Else
            Me.WantPrintButton = False
        End If
        ' Baselines are taken after seat distribution, so moves made here count as the starting
        ' state for the balance markers.
        For Each objTransItem As cTransactionItems In m_objTrans.Transactions.Items
            Dim objTotal As New cTotals
            objTotal.dValue = objTransItem.SubTotal
            m_arrSplitBalanceTotals.Add(objTransItem.TransPos, objTotal)
        Next
    End Sub

    ''' <summary>
    ''' Queues a new item with the original it came from; objOriginalItem may be Nothing, as in seat
    ''' distribution.
    ''' </summary>
    Private Sub AddItemBuffer(ByVal objNewItem As cTransItem, ByVal objOriginalItem As cTransItem)
        If m_arrItemBuffer Is Nothing Then m_arrItemBuffer = New ArrayList
        Dim objItemTrans As New cTransferItems
        objItemTrans.m_objNewItem = objNewItem
        objItemTrans.m_objOriginalItem = objOriginalItem
        m_arrItemBuffer.Add(objItemTrans)
    End Sub
    ''' <summary>
    ''' Buffers every movable selected line of the source journal and takes it out of the current
    ''' bill; the caller then transfers the buffer. For a line with quantity above 1 and bAskQty
    ''' set, the user picks how many to move. Cancelling stops the whole loop, and lines already
    ''' buffered stay buffered.
    ''' </summary>
    Private Sub MoveSelectedItems(ByVal bAskQty As Boolean)
        Dim objTransItem As cTransItem

        For Each objSelectedItem As CustomControl.CustomJournal.CJournalItem In m_objSourceWindow.SelectedItems
            objTransItem = m_objTrans.Item(objSelectedItem.VisibleKey)
            If objTransItem IsNot Nothing Then
                If AllowMove(objSelectedItem) Then
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLink, "In SplitBillByItem MoveSelectedItems For: " & objSelectedItem.Description)
                    If objTransItem.Quantity > 1 Then
                        Dim iQty As Integer = objTransItem.Quantity
                        Dim bCancel As Boolean
                        bCancel = False
                        If bAskQty Then
                            Dim objEntry As New frmEntry("Quantity", cMagCardConfig.eNumCardTypes.eSwipe, 5, False, False, String.Empty)
                            objEntry.Text = objTransItem.Quantity
                            objEntry.MaxValue = objTransItem.Quantity
                            objEntry.ShowDialog()
                            If objEntry.DialogResult = Windows.Forms.DialogResult.OK Then
                                iQty = objEntry.ReturnValue
                            Else
                                bCancel = True
                            End If
                            objEntry.Dispose()
                            objEntry = Nothing

                        End If
                        If Not bCancel Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLink, "In SplitBillByItem MoveSelectedItems iQty: " & iQty & " objTransItem.Quantity: " & objTransItem.Quantity)
                            'MOVE ITEM TO SEAT / RECEPIT ARRAY SET TO DIFFERENT TRANS POS
                            m_objTrans.CheckTrackPickUpMarker(Nothing, m_objCurrencySettings.CurrencySymbol, gblOptions.objCurrentClerk, gblOptions.cThisECR, Nothing, Nothing, String.Empty)

                            ' Part quantity: a new line with a new key takes iQty units and the
                            ' original keeps the rest. Moving 2 of 5 at 2.00 gives a 4.00 line and
                            ' drops the original from 10.00 to 6.00. If nothing is left the
                            ' original is removed; otherwise its visible line is updated in place.
                            If iQty <> objTransItem.Quantity Then
                                Dim objTransItemCopy As cTransItem = objTransItem.CreateCopy
                                objTransItemCopy.SetNewKey()
                                objTransItemCopy.StockQuantity = objTransItemCopy.StockQtyForOne * iQty
                                objTransItemCopy.Quantity = iQty
                                objTransItemCopy.CoversFactor = 0
                                objTransItemCopy.TotalValue = objTransItemCopy.ItemPrice * iQty
                                objTransItemCopy.ResetKPKVSendQty()
                                AddItemBuffer(objTransItemCopy, objTransItem.Clone)
                                objTransItem.ReduceQty(iQty, objTransItemCopy.StockQuantity)
                                objTransItem.TotalValue = objTransItem.TotalValue - (objTransItem.ItemPrice * iQty)
                                objTransItem.ResetKPKVSendQty()
                                If objTransItem.Quantity = 0 Then
                                    m_objTrans.RemoveItem(m_objSourceWindow, objTransItem, False, Nothing)
                                Else
                                    Dim objVisItm As CustomControl.CustomJournal.CJournalItem.cItem = objSelectedItem.GetItem(objSelectedItem.VisibleKey)
                                    If objVisItm IsNot Nothing Then
                                        objVisItm.Qty = objTransItem.Quantity
                                        objVisItm.Value = objTransItem.TotalValue
                                        m_objSourceWindow.SafeInvalidate(False)
                                    End If
                                End If
                            Else
                                ' Whole quantity: the line itself is buffered and removed from
                                ' this bill.
                                Dim objTransItemCopy As cTransItem = objTransItem.Clone
                                AddItemBuffer(objTransItemCopy, objTransItem.Clone)
                                m_objTrans.RemoveItem(m_objSourceWindow, objTransItem, False, Nothing)
                            End If
                        Else
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLink, "In SplitBillByItem MoveSelectedItems Cancel Pressed")
                            Exit Sub
                        End If
                    Else
                        m_objTrans.CheckTrackPickUpMarker(Nothing, m_objCurrencySettings.CurrencySymbol, gblOptions.objCurrentClerk, gblOptions.cThisECR, Nothing, Nothing, String.Empty)
                        Dim objTransItemCopy As cTransItem = objTransItem.Clone
                        AddItemBuffer(objTransItemCopy, objTransItem.Clone)
                        m_objTrans.RemoveItem(m_objSourceWindow, objTransItem, False, Nothing)
                    End If
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' A line may move only if the journal allows it. A total (media) line is also blocked when its
    ''' media record has NoMoveOnSplitBill set. Returns False for Nothing.
    ''' </summary>
    Private Function AllowMove(ByVal objSelectedItem As CustomControl.CustomJournal.CJournalItem) As Boolean
        Dim bAllow As Boolean
        Dim objMedia As New cMedia
        If objSelectedItem IsNot Nothing Then
            bAllow = objSelectedItem.AllowSplitItemMove
            If bAllow Then
                If objSelectedItem.LineType = CustomControl.CustomJournal.eLineTypes.eTotalLine Then
                    Dim objMediaRec As cMediaRec = objMedia.FindCache(objSelectedItem.Offset)
                    If objMediaRec IsNot Nothing Then
                        If objMediaRec.NoMoveOnSplitBill Then bAllow = False
                    End If
                End If
            End If
        End If
        Return bAllow
    End Function
    ''' <summary>
    ''' With no source, tapping a journal that has items makes it the source, and tapping the source
    ''' again only changes the selection. Tapping any other journal moves the source's selected
    ''' lines into that journal's bill and releases the source. A tap on a line that may not move
    ''' just un-highlights it.
    ''' </summary>
    Private Sub OnJournalAreaPressed(ByVal sender As Object, ByVal e As CustomControl.CustomJournal.CustomJournalEventArgs)
        Dim objCustomJournal As CustomControl.CustomJournal = CType(sender, CustomControl.CustomJournal)
        Dim iNoShared As Integer = 0
        Dim bMoveFromJournal As Boolean = False
        If e.JournalItem IsNot Nothing AndAlso Not AllowMove(e.JournalItem) Then
            e.JournalItem.HiLighted = False
        Else
            ' Deselecting the last selected line in the source journal releases the source.
            If m_objSourceWindow IsNot Nothing AndAlso e.JournalItem IsNot Nothing AndAlso Not e.JournalItem.HiLighted AndAlso m_objSourceWindow.Name = objCustomJournal.Name Then
                If m_objSourceWindow.SelectedItems.Count = 0 Then
                    m_objSourceWindow = Nothing
                    Exit Sub
                End If
            End If

            Dim objCurrentJournal As Journal
            For Each objCurrentJournal In m_objJournals
                If objCurrentJournal.objJournal.Name = objCustomJournal.Name Then
                    m_objTrans.TransactionPos = objCurrentJournal.iTransactionPos
                    Exit For
                End If
            Next

            If m_objSourceWindow Is Nothing Then
                If objCustomJournal.ItemCount < 1 Then
                    bMoveFromJournal = False
                    Exit Sub
                Else
                    bMoveFromJournal = True
                    m_objSourceWindow = objCustomJournal
                    m_objSourceWindow.MultiSelectMode = True
                End If
            ElseIf m_objSourceWindow.Name = objCustomJournal.Name Then
                bMoveFromJournal = True
            End If
            If bMoveFromJournal Then
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLink, "In SplitBillByItem Selecting Source")
            Else
                ' iTemp holds the target bill and iMoveFromPos the source bill; lines are taken
                ' out under the source position and added under the target.
                Dim iTemp As Integer = m_objTrans.TransactionPos
                Dim iMoveFromPos As Integer = m_objTrans.TransactionPos

                ClearItemBuffer()
                For Each objCurrentJournal In m_objJournals
                    If objCurrentJournal.objJournal.Name = m_objSourceWindow.Name Then
                        iMoveFromPos = objCurrentJournal.iTransactionPos
                        Exit For
                    End If
                Next

                m_objTrans.TransactionPos = iMoveFromPos
                cLog.Log(gblOptions.szAppPath, cLog.eLogType.ePosLink, "In SplitBillByItem Transferring From TransPos: " & m_objTrans.TransactionPos)
                MoveSelectedItems(True)
                ' iNoShared only flags that something was moved, so both subtotals get
                ' recalculated.
                If m_arrItemBuffer.Count > 0 Then
                    iNoShared = 1
                End If
                m_objTrans.TransactionPos = iTemp
                m_objTrans.AddTransferedArray(gblOptions.szAppPath, cLog.eLogType.ePosLink, m_objSourceWindow, objCustomJournal, m_objCurrencySettings.CurrencySymbol, gblOptions.objCurrentClerk, gblOptions.cThisECR, gblOptions.objCCTVDevice, gblOptions.objSalesBroadcast, m_arrItemBuffer, Nothing, gblOptions.objRearDisplay, False, True, Nothing)
                ClearItemBuffer()
                If m_objSourceWindow IsNot Nothing Then
                    If iNoShared = 1 Then
                        m_objTrans.RECalcSubtotal(objCustomJournal, Nothing)
                        m_objTrans.TransactionPos = iMoveFromPos
                        ' The source bill is flagged for adjustment recalculation before its
                        ' subtotal is rebuilt.
                        m_objTrans.Transaction.NeedSubAdjustmentRecalc = True
                        m_objTrans.RECalcSubtotal(m_objSourceWindow, Nothing)
                    End If
                    m_objSourceWindow.UnselectAll()
                    m_objSourceWindow = Nothing
                End If

            End If
        End If
    End Sub
    ''' <summary>
    ''' Journal 0 is pinned at the left at full height and the others are laid out from
    ''' m_iCurrentJournal. When every bill fits as a full-height column they sit side by side;
    ''' otherwise they stack two per column at half height. Journals that do not fit are hidden and
    ''' the scroll buttons shown as needed.
    ''' </summary>
    Private Sub DrawJournals()
        Dim iLeft As Integer = 5
        Dim iTop As Integer = 50
        Dim iItemGap As Integer = 5
        Dim iSpace As Integer = 10
        ' Height left below the header and above the buttons. A 768-high form gives 768 − 140 − 50
        ' = 578, and a half height of (578 − 5) / 2 = 286.5, which the Integer assignment rounds
        ' to 286.
        Dim iTotalHeight As Integer = Me.Height - 140 - iTop
        Dim iHalfHeight As Integer = (iTotalHeight - iItemGap) / 2
        Dim I As Integer
        Dim bDraw As Boolean = True
        Dim iCurrrentLeft As Integer
        Dim objJournal As CustomControl.CustomJournal = Nothing
        If m_objJournals IsNot Nothing Then
            ' An index outside the array is caught and treated as no journal.
            Try
                objJournal = m_objJournals(0).objJournal
            Catch ex As Exception
                objJournal = Nothing
            End Try
            If objJournal IsNot Nothing Then
                objJournal.Left = iLeft
                objJournal.Top = iTop
                objJournal.Height = iTotalHeight
                objJournal.Visible = bDraw
                objJournal.ItemSpace = cGlobalOptions.GetOption.m_iJournalItemGap
                iLeft = iLeft + objJournal.Width + iSpace
                btnLeft.Top = objJournal.Top + objJournal.Height + 2
                btnRight.Top = objJournal.Top + objJournal.Height + 2
            End If

            btnLeft.Left = iLeft

            If m_iCurrentJournal < 1 Then m_iCurrentJournal = 1
            m_iVisibleJournals = 0
            ' Journals before m_iCurrentJournal are hidden; the one at m_iCurrentJournal is shown
            ' again by the layout loops below.
            For I = 1 To m_iCurrentJournal
                Try
                    objJournal = m_objJournals(I).objJournal
                    If objJournal IsNot Nothing Then
                        objJournal.Visible = False
                    End If
                Catch ex As Exception

                End Try
            Next

            ' Counts how many columns fit across the form, starting at 1 for journal 0.
            Dim iColumnsVisible As Integer = 1
            Dim iTempLeft As Integer = iLeft
            For I = 0 To m_objJournals.Length - 1
                Try
                    objJournal = m_objJournals(I).objJournal
                Catch ex As Exception
                    objJournal = Nothing
                End Try
                If objJournal IsNot Nothing Then
                    If iTempLeft + objJournal.Width <= Me.ClientRectangle.Width Then
                        iColumnsVisible += 1
                    End If
                    iTempLeft += objJournal.Width + iSpace
                End If
            Next

            If m_iNoTransactions <= iColumnsVisible Then
                For I = m_iCurrentJournal To m_objJournals.Length - 1
                    Try
                        objJournal = m_objJournals(I).objJournal
                    Catch ex As Exception
                        objJournal = Nothing
                    End Try
                    If objJournal IsNot Nothing Then
                        If iLeft + objJournal.Width + iSpace > Me.ClientRectangle.Width Then
                            bDraw = False
                        Else
                            iCurrrentLeft = iLeft + objJournal.Width
                            m_iVisibleJournals += 1
                        End If
                        objJournal.Left = iLeft
                        objJournal.Top = iTop
                        objJournal.Height = iTotalHeight
                        objJournal.Visible = bDraw
                        objJournal.ItemSpace = cGlobalOptions.GetOption.m_iJournalItemGap
                        iLeft = iLeft + objJournal.Width + iSpace
                    End If
                Next
            Else
                For I = m_iCurrentJournal To m_objJournals.Length - 1
                    Try
                        objJournal = m_objJournals(I).objJournal
                    Catch ex As Exception
                        objJournal = Nothing
                    End Try
                    If objJournal IsNot Nothing Then
                        ' Once a journal overflows the width, bDraw stays False, so it and every
                        ' later journal are hidden.
                        If iLeft + objJournal.Width + iSpace > Me.ClientRectangle.Width Then
                            bDraw = False
                        Else
                            iCurrrentLeft = iLeft + objJournal.Width
                            m_iVisibleJournals += 1
                        End If
                        objJournal.Left = iLeft
                        objJournal.Top = iTop
                        objJournal.Height = iHalfHeight
                        objJournal.Visible = bDraw
                        objJournal.ItemSpace = cGlobalOptions.GetOption.m_iJournalItemGap
                        ' With the example heights the second journal starts at 50 + 286 + 5 =
                        ' 341, and after it iTop is 632, above 578, so the next journal starts a
                        ' new column at the top.
                        iTop = iTop + objJournal.Height + iItemGap
                        If iTop > iTotalHeight Then
                            iLeft = iLeft + objJournal.Width + iSpace
                            iTop = 50
                        End If
                    End If
                Next
            End If

            If m_iNoTransactions <= iColumnsVisible Then
                btnRight.Visible = False
                btnLeft.Visible = False
            Else
                If m_iCurrentJournal > 1 Then
                    btnLeft.Visible = True
                Else
                    btnLeft.Visible = False
                End If

                ' btnRight is offered while journals remain beyond the last visible one, and it
                ' sits at the right edge of that journal.
                If m_iCurrentJournal + m_iVisibleJournals < m_objJournals.Length Then
                    btnRight.Visible = True

                Else
                    btnRight.Visible = False
                End If

                If m_iVisibleJournals < m_iNoTransactions Then
                    btnRight.Left = iCurrrentLeft - btnRight.Width
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns to the first bill and, if seats were distributed, clears the seat allocation before
    ''' saving.
    ''' </summary>
    Private Sub frmSplitBillByItem_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        m_objTrans.MoveFirstTransaction()
        If m_bClearSeatAllocation Then
            m_objTrans.ClearSeatAllocation()
        End If
        SaveAndClose()
    End Sub

    ''' <summary>
    ''' Prints each non-empty bill. The first failure stops the run and shows its error message,
    ''' when there is one, in a box with an automatic close of 20.
    ''' </summary>
    Private Sub frmSplitBillByItem_OnPrintButtonPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnPrintButtonPressed
        For Each objJournal As Journal In m_objJournals
            m_objTrans.TransactionPos = objJournal.iTransactionPos
            If m_objTrans.TotalItemsCount(False, False) <> 0 Then
                Dim res As cPrinting.cPrintResult = cPrinting.PrintBill(objJournal.objJournal, m_objTrans, 1, False, gblOptions.objCurrentClerk, False, cPrinting.eStubPrintOptions.eDefault, False, gblOptions.cThisECR.ReceiptPrinter, 0, Nothing, False, False, gblOptions.cThisECR, cPrinting.eNumSendType.ePrinter, m_bInternetOK, gblOptions.objRearDisplay, gblOptions.objCCTVDevice, gblOptions.objSalesBroadcast, True, False)
                If res.Printed = False Then
                    If res.ErrorMessage.Length > 0 Then
                        Dim msg As New frmMsgBox("Error", res.ErrorMessage)
                        msg.initOK()
                        msg.SetAutoCloseTimeOut(20, eButtonSelected.eButton1)
                        msg.ShowDialog()
                        msg.Dispose()
                    End If
                    Exit For
                End If
            End If
        Next
    End Sub

    Private Sub frmSplitBillByItem_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        DrawJournals()
    End Sub

    ''' <summary>
    ''' Scrolls back one journal, never below index 1, since journal 0 is pinned.
    ''' </summary>
    Private Sub btnLeft_OnButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLeft.OnButtonClick
        If m_iCurrentJournal - 1 >= 1 Then
            m_iCurrentJournal = m_iCurrentJournal - 1
            DrawJournals()
        End If
    End Sub

    ''' <summary>
    ''' Scrolls forward while unseen journals remain; with 6 bills and 3 visible, m_iCurrentJournal
    ''' can reach 3.
    ''' </summary>
    Private Sub btnRight_OnButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRight.OnButtonClick
        If m_iCurrentJournal + 1 <= m_iNoTransactions - m_iVisibleJournals Then
            m_iCurrentJournal = m_iCurrentJournal + 1
            DrawJournals()
        End If
    End Sub
End Class
