' Applies the result of whichever modal container form the engine showed (bill splits, reorder,
' wastage, web orders, pre-bookings, table plan edits) to the shared current transaction and
' journal, then opens the screen named by the saved return mode. Form handling and navigation both
' work through m_objCurrentSplitBill, m_objCurrentSplitBillForm, m_ObjJournal and
' gblOptions.objCurrentTransaction. Each branch that swaps the current transaction refills the
' journal right after, so the journal always shows the transaction that is now current. The
' journal event handlers reset the base form's inactivity timer and then act on item clicks and
' transaction paging according to the current mode. Two shared helpers decide whether a scheduled
' time has come due.
Imports PosLink
Imports EposDatabase
Imports CustomControl
Imports SoapApis
Imports SoapApis.EposDataImport
Imports EposComms
Imports PosLink.EngineEnums
Imports PosLink.cEngineUtils.DelegatePrintText
Imports PosLink.cEngineUtils.DelegateMultiReceiptPrint
Imports EposWebComms
Namespace Global.PosLink
Partial Public Class cEposEngine
    Inherits cEngineBase






    ''' <summary>
    ''' Runs in three phases. First, results are handled according to m_objCurrentSplitBill.m_eMode.
    ''' Second, the next screen is chosen from m_eReturnMode, which the first phase may rewrite.
    ''' Third, the form is disposed and stock taking is resumed. The form is disposed only after the
    ''' first phase reads its DialogResult and properties. When bPocketPc is True, the form is
    ''' neither disposed nor cleared and the base form is not brought to front.
    ''' </summary>
    Private Sub SplitBillFormClosed(ByVal bPocketPc As Boolean, ByRef objCurrentclerk As EposDatabase.cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs)

        Dim eFormMode As EngineEnums.eContainterForm
        eFormMode = m_objCurrentSplitBill.m_eMode
        Select Case eFormMode
            Case EngineEnums.eContainterForm.eShowWebOrders
                Dim objForm As frmWebOrders = CType(m_objCurrentSplitBillForm, frmWebOrders)
                ' The web order count is read back whatever the DialogResult was, and the
                ' notification is then refreshed.
                m_iWebOrdersQty = objForm.WebOrdersQty
                SetWebOrdersNotification(Nothing)

            Case EngineEnums.eContainterForm.eShowWastageRecord
                Dim objForm As frmWastageBook = CType(m_objCurrentSplitBillForm, frmWastageBook)
                If m_objCurrentSplitBillForm.DialogResult = Windows.Forms.DialogResult.OK Then
                    If objForm.WastageItems IsNot Nothing Then
                        ' A new wastage number and a new GUID are made each time this form closes
                        ' with OK and has items.
                        Dim wastageNO As Long = (New EposDatabase.cControl).NextNumber(EposDatabase.cControl.ControlTypes.eWastageNumber)

                        Dim bError As EposDataImport.cPosLinkWastageResult = SubmitWastageProc(objForm.WastageItems, objCurrentclerk.ClerkID, String.Empty, False, gblOptions.cThisECR.BusinessDate, wastageNO, Guid.NewGuid.ToString)
                        ' The form is reset only when the submission reports no error. It is reset
                        ' with the wastage number returned in the result, which need not be the
                        ' one passed in.
                        If bError.m_bError = False Then
                            objForm.ResetWastage(gblOptions.cThisECR.BusinessDate, bError.m_lWastageNo)
                        End If
                    End If
                End If

            Case EngineEnums.eContainterForm.eSplitBill
                Dim objForm As frmSplitBill = CType(m_objCurrentSplitBillForm, frmSplitBill)
                ' On OK the clerk's half becomes current. On cancel the untouched original is
                ' restored. Either way the journal is refilled from the form's transaction.
                If m_objCurrentSplitBillForm.DialogResult = Windows.Forms.DialogResult.OK Then

                    If objForm.ClerkTransaction IsNot Nothing Then
                        If objForm.TableTransaction IsNot Nothing Then
                            ' Items that left the table are found by comparing the table
                            ' transaction with the original. Each one is reported to tab
                            ' notifications while gblOptions.objCurrentTransaction still holds the
                            ' pre-split transaction, because it is replaced only further down.
                            Dim objRemoved As cTransaction.cRemovedItemsResult() = objForm.TableTransaction.GetRemovedItems(objForm.OriginalTransaction)
                            If objRemoved IsNot Nothing AndAlso objRemoved.Length > 0 Then
                                For Each objRec As cTransaction.cRemovedItemsResult In objRemoved
                                    If m_objTabNotifications IsNot Nothing Then
                                        m_objTabNotifications.RemoveItemsAfterSplit(gblOptions.szAppPath, objRec, gblOptions.objCurrentTransaction, gblOptions.cThisECR, False, gblOptions.szVersionString)
                                    End If
                                Next
                            End If

                            Dim objtraking As New cTracking
                            ' A table transaction that still has correctable items is stored back
                            ' to tracking. When none are left, its tracking entry is removed
                            ' instead.
                            If objForm.TableTransaction.ItemsThatCanBeCorrected(True) > 0 Then
                                StoreTrack(objtraking, Nothing, objForm.TableTransaction, -1, False, False, False, False, False, False, True, False, False, Nothing, Nothing, False, objCurrentclerk, Nothing, False, False, Nothing, gblOptions.cThisECR, Nothing, "SplitBillEventsONOK", , , gblOptions.szAppPath, gblOptions.objRearDisplay, gblOptions.objCCTVDevice, gblOptions.objSalesBroadcast, Me.GetCurrentSession)
                            Else
                                RemoveTrack(objtraking, objForm.TableTransaction, , Nothing, , objCurrentclerk, , , True, , , , gblOptions.cThisECR, , gblOptions.szAppPath, False, Me.GetCurrentSession)
                            End If
                            ' The tracking object is disconnected after both the store path and
                            ' the remove path.
                            objtraking.Disconnect()
                        End If

                        gblOptions.objCurrentTransaction = objForm.ClerkTransaction
                        gblOptions.objCurrentTransaction.FillJournal(m_ObjJournal, True, gblOptions.cThisECR, , , m_objRearForm)
                        ' A pending return to the table plan becomes sales mode, so the navigation
                        ' below opens the sales screen on the split transaction.
                        If m_objCurrentSplitBill.m_eReturnMode = EngineEnums.eMode.eTablePlan Then
                            m_objCurrentSplitBill.m_eReturnMode = EngineEnums.eMode.eSalesMode
                        End If
                    End If


                Else
                    gblOptions.objCurrentTransaction = objForm.OriginalTransaction
                    gblOptions.objCurrentTransaction.FillJournal(m_ObjJournal, True, gblOptions.cThisECR, , , m_objRearForm)
                End If


            Case EngineEnums.eContainterForm.eSplitBillBySeat
                Dim objForm As frmSplitBillBySeat = CType(m_objCurrentSplitBillForm, frmSplitBillBySeat)
                If m_objCurrentSplitBillForm.DialogResult = Windows.Forms.DialogResult.OK Then

                    ' A seat split only replaces the current transaction. Unlike the plain split,
                    ' it does not report removed items or update tracking.
                    If objForm.Transaction IsNot Nothing Then
                        gblOptions.objCurrentTransaction = objForm.Transaction
                        gblOptions.objCurrentTransaction.FillJournal(m_ObjJournal, True, gblOptions.cThisECR, , , m_objRearForm)
                        If m_objCurrentSplitBill.m_eReturnMode = EngineEnums.eMode.eTablePlan Then
                            m_objCurrentSplitBill.m_eReturnMode = EngineEnums.eMode.eSalesMode
                        End If
                        ' This check runs after the table plan redirect, so a request for the
                        ' payment screen overrides any earlier return mode.
                        If objForm.ShowPaymentScreen Then
                            m_objCurrentSplitBill.m_eReturnMode = EngineEnums.eMode.ePaymentScreen
                        End If
                    End If
                Else
                    ' On cancel this form's Transaction property is used as it stands. The plain
                    ' split form, by contrast, falls back to OriginalTransaction.
                    gblOptions.objCurrentTransaction = objForm.Transaction
                    gblOptions.objCurrentTransaction.FillJournal(m_ObjJournal, True, gblOptions.cThisECR, , , m_objRearForm)
                End If
                ' A UseSeat of -1 leaves the seat unchanged. Both 0 and a positive value are
                ' copied to CurrentSeatNo, so UseSeat 3 gives seat 3, and the journal is then
                ' drawn again. This runs on both OK and cancel.
                If objForm.UseSeat > -1 Then
                    If objForm.UseSeat = 0 Then
                        gblOptions.objCurrentTransaction.CurrentSeatNo = 0
                    Else
                        gblOptions.objCurrentTransaction.CurrentSeatNo = objForm.UseSeat
                    End If
                    gblOptions.objCurrentTransaction.FillJournal(m_ObjJournal, True, gblOptions.cThisECR, , , m_objRearForm)
                End If


            Case EngineEnums.eContainterForm.eSplitBillAdvanced
                Dim objForm As frmSplitBillByItem = CType(m_objCurrentSplitBillForm, frmSplitBillByItem)
                If m_objCurrentSplitBillForm.DialogResult = Windows.Forms.DialogResult.OK Then
                    If objForm.Transaction IsNot Nothing Then
                        ' As with the plain split, removed items are found against the original
                        ' and reported before the current transaction is replaced. No tracking
                        ' store follows.
                        Dim objRemoved As cTransaction.cRemovedItemsResult() = objForm.Transaction.GetRemovedItems(objForm.OriginalTransaction)
                        If objRemoved IsNot Nothing AndAlso objRemoved.Length > 0 Then
                            For Each objRec As cTransaction.cRemovedItemsResult In objRemoved
                                If m_objTabNotifications IsNot Nothing Then
                                    m_objTabNotifications.RemoveItemsAfterSplit(gblOptions.szAppPath, objRec, gblOptions.objCurrentTransaction, gblOptions.cThisECR, False, gblOptions.szVersionString)
                                End If
                            Next
                        End If

                        gblOptions.objCurrentTransaction = objForm.Transaction
                        gblOptions.objCurrentTransaction.FillJournal(m_ObjJournal, True, gblOptions.cThisECR, , , m_objRearForm)

                        If m_objCurrentSplitBill.m_eReturnMode = EngineEnums.eMode.eTablePlan Then
                            m_objCurrentSplitBill.m_eReturnMode = EngineEnums.eMode.eSalesMode
                        End If

                        If objForm.ShowPaymentScreen Then
                            m_objCurrentSplitBill.m_eReturnMode = EngineEnums.eMode.ePaymentScreen
                        End If

                    End If


                Else
                    gblOptions.objCurrentTransaction = objForm.Transaction
                    gblOptions.objCurrentTransaction.FillJournal(m_ObjJournal, True, gblOptions.cThisECR, , , m_objRearForm)
                End If

            Case EngineEnums.eContainterForm.eReOrderItems
                Dim objForm As frmReOrder = CType(m_objCurrentSplitBillForm, frmReOrder)
                If objForm.DialogResult = Windows.Forms.DialogResult.OK Then
                    ' The selected lines are taken before the form's transaction becomes current.
                    ' DoReorder then works on that transaction, and the journal is refilled after
                    ' it. Nothing happens unless the result is OK.
                    Dim objItems As ArrayList = objForm.GetSelectedItems()
                    gblOptions.objCurrentTransaction = objForm.GetTransaction()
                    DoReorder(objItems, gblOptions.objCurrentTransaction, objCurrentclerk, gblOptions.objRearDisplay, gblOptions.objCCTVDevice, gblOptions.objSalesBroadcast, gblOptions.cThisECR)
                    gblOptions.objCurrentTransaction.FillJournal(m_ObjJournal, True, gblOptions.cThisECR, , , m_objRearForm)
                    If m_objCurrentSplitBill.m_eReturnMode = EngineEnums.eMode.eTablePlan Then
                        m_objCurrentSplitBill.m_eReturnMode = EngineEnums.eMode.eSalesMode
                    End If
                End If
            ' DialogResult is not checked here and the current transaction is not replaced. Only
            ' its subtotal is recalculated and the journal redrawn.
            Case EngineEnums.eContainterForm.eCompItems
                gblOptions.objCurrentTransaction.RECalcSubtotal(m_ObjJournal, m_objRearForm)
                gblOptions.objCurrentTransaction.FillJournal(m_ObjJournal, True, gblOptions.cThisECR, , , m_objRearForm)
                If m_objCurrentSplitBill.m_eReturnMode = EngineEnums.eMode.eTablePlan Then
                    m_objCurrentSplitBill.m_eReturnMode = EngineEnums.eMode.eSalesMode
                End If

            Case EngineEnums.eContainterForm.eReservationPreBookings
                ' Each pre-booked item is made into a PLU key that carries its own price, print
                ' group, price level and modifier, with OverridePrice set. The key is then fed
                ' through PLU_Keyaction, the same path a key press takes, with m_iUsedQty as the
                ' quantity.
                If m_objCurrentSplitBillForm.DialogResult = Windows.Forms.DialogResult.OK Then
                    Dim objForm As frmReservationPreBookings = CType(m_objCurrentSplitBillForm, frmReservationPreBookings)
                    If objForm.ItemsAdded.Count > 0 Then
                        For Each m_objItem As cRCloudRequests.cPreOrderItemRec In objForm.ItemsAdded
                            Dim objKey As New CustomControl.KeyboardControl.cButton(, 1, 1, 1, 1)
                            objKey.KeyOffset = m_objItem.m_lPLU
                            objKey.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePLU
                            objKey.Price = m_objItem.m_dPrice
                            objKey.PrintGroup = m_objItem.m_lPrintGroup
                            objKey.PriceLevel = m_objItem.m_iPriceLevel
                            objKey.Modifier = m_objItem.m_iModifier
                            objKey.OverridePrice = True
                            objKey.IgnoreCondiments = m_objItem.m_bIgnoreCondiments
                            PLU_Keyaction(m_ObjJournal, gblOptions.objCurrentTransaction, objKey, Nothing, m_objItem.m_iUsedQty, m_objItem.m_bIgnoreCondiments, , , objKey.Price, objKey.OverridePrice, , False, objKeyEventArgs, m_objRearForm, , , objCurrentclerk, Nothing, Nothing, Nothing, String.Empty, m_objItem.m_iModifier, m_objItem.m_iPromptGroup, m_objItem.m_iPriceLevel, m_objItem.m_lPrintGroup)
                        Next

                    End If
                End If

            Case EngineEnums.eContainterForm.eEditTablePlan
                If m_objCurrentSplitBillForm.DialogResult = Windows.Forms.DialogResult.OK Then
                    ' The table layout for the current program offset is sent first. All levels
                    ' are then sent with offset 0, and each sender is disposed straight after
                    ' Start. ReInitTablePan marks the table plan for rebuilding.
                    Dim objProgSender As New frmSendProgram(m_objCurrentProgram.m_lOffset, cProgramItems.enumProgramOptions.Status_TableLayout)
                    objProgSender.Start()
                    objProgSender.Dispose()

                    ' Downloading levels
                    objProgSender = New frmSendProgram(0, cProgramItems.enumProgramOptions.Status_All)
                    objProgSender.Start()
                    objProgSender.Dispose()
                    ReInitTablePan = True
                End If

            ' Seating area printer redirects are sent for the current program offset only when the
            ' form closed with OK.
            Case EngineEnums.eContainterForm.eEditSeatingAreaPrinterRedirect
                If m_objCurrentSplitBillForm.DialogResult = Windows.Forms.DialogResult.OK Then
                    SendData(m_objCurrentProgram.m_lOffset, cProgramItems.enumProgramOptions.Status_SeatingAreaRedirect)
                End If

            ' Nothing is applied for in-store orders, so this mode goes straight on to navigation.
            Case EngineEnums.eContainterForm.eShowInStoreOrders

        End Select
        ' The programming panel is hidden for every mode before the next screen is shown.
        m_objProgPanel.Visible = False
        ' The table plan is shown at its current level both after sign-off and in the normal case.
        Select Case m_objCurrentSplitBill.m_eReturnMode
            Case EngineEnums.eMode.eSalesMode
                ShowSalesScreen(gblOptions.objCurrentTransaction)
            Case EngineEnums.eMode.eTablePlanSignedOff
                ShowTablePlan(m_objTablePlan.CurrentLevel, False, gblOptions.objCurrentTransaction)
            Case EngineEnums.eMode.eTablePlan
                ShowTablePlan(m_objTablePlan.CurrentLevel, False, gblOptions.objCurrentTransaction)
            Case EngineEnums.eMode.ePaymentScreen
                ' A non-zero return code means the payment screen did not go ahead. The engine
                ' falls back to sales mode and shows the returned text in an error box when there
                ' is any.
                Dim objKeyReturn As KEYRETURN_STRUCT = PaymentScreen(m_ObjJournal, gblOptions.objCurrentTransaction, objCurrentclerk, objKeyEventArgs, m_objRearForm, , gblOptions.objRearDisplay, gblOptions.objCCTVDevice, gblOptions.objSalesBroadcast, gblOptions.cThisECR)
                If objKeyReturn.iRetCode <> 0 Then
                    CurrentMode = EngineEnums.eMode.eSalesMode
                    ShowSalesScreen(gblOptions.objCurrentTransaction)
                    If objKeyReturn.szText.Length > 0 Then
                        SafeShowMsgBox(cUsrTxt.Txt("Error"), objKeyReturn.szText, 30, cUsrTxt.Txt("OK"), String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    End If
                End If

            Case EngineEnums.eMode.eProgramMode
                ShowProgramModeScreen(gblOptions.objCurrentTransaction)
            Case EngineEnums.eMode.eReportMode
                ShowReportsScreen(gblOptions.objCurrentTransaction)

            Case Else
                ' Any other return mode only sets CurrentMode. No layout method is called here.
                CurrentMode = m_objCurrentSplitBill.m_eReturnMode

        End Select

        ' Disposal comes last so that every case above could still read the form's properties. The
        ' reference is cleared so that a disposed form is not reused.
        If bPocketPc = False Then
            If m_objCurrentSplitBillForm IsNot Nothing Then
                m_objCurrentSplitBillForm.Dispose()
                m_objCurrentSplitBillForm = Nothing
            End If


            If m_ObjBaseForm IsNot Nothing Then
                m_ObjBaseForm.BringToFront()
            End If
        End If

        ' After the stock count entry form closes, StockTaking_Function is called again with the
        ' function record, transaction and clerk that were saved when the form opened.
        Select Case m_objCurrentSplitBill.m_eMode
            Case EngineEnums.eContainterForm.eStockTaking_EnterCount
                StockTaking_Function(m_objCurrentSplitBill.m_objFunctionsRec, m_objCurrentSplitBill.m_objTrans, m_objCurrentSplitBill.m_objCurrentClerk, True)
        End Select

    End Sub

    ''' <summary>
    ''' The previous mode is captured before CurrentMode changes, so SafeDoLayout receives both the
    ''' old mode and the new one. Swapping these two lines would pass the new mode as the old.
    ''' </summary>
    Private Sub ShowReportsScreen(ByRef objTrans As cTransaction)
        Dim lastMode As EngineEnums.eMode = Me.CurrentMode

        CurrentMode = EngineEnums.eMode.eReportMode
        SafeDoLayout(lastMode, objTrans)

    End Sub

    ''' <summary>
    ''' This follows the same order as the reports screen: the old mode is saved, then the mode is
    ''' switched, then the layout is done.
    ''' </summary>
    Private Sub ShowProgramModeScreen(ByRef objTrans As cTransaction)

        Dim lastMode As EngineEnums.eMode = Me.CurrentMode

        CurrentMode = EngineEnums.eMode.eProgramMode
        SafeDoLayout(lastMode, objTrans)


    End Sub

    ''' <summary>
    ''' This follows the same save, switch and layout order for the split bill mode.
    ''' </summary>
    Private Sub ShowSplitBillScreen(ByRef objTrans As cTransaction)
        Dim lastMode As EngineEnums.eMode = Me.CurrentMode

        CurrentMode = EngineEnums.eMode.eSplitBill
        SafeDoLayout(lastMode, objTrans)

    End Sub

    ''' <summary>
    ''' Any press on the journal area counts as activity and resets the base form's inactivity
    ''' tracking.
    ''' </summary>
    Private Sub m_ObjJournal_OnJournalAreaPressed(ByVal sender As Object, ByVal e As CustomControl.CustomJournal.CustomJournalEventArgs) Handles m_ObjJournal.OnJournalAreaPressed


        If Me.m_ObjBaseForm IsNot Nothing Then
            Me.m_ObjBaseForm.ResetActivity()
        End If

    End Sub


    ''' <summary>
    ''' After resetting activity, the handler checks the selection rules of hold/unhold mode and
    ''' records the clicked key. Then, for a signed-in clerk, it either restores the keyboard the
    ''' item was sold from in quick sales mode, or reopens the condiment keyboard in condiment mode.
    ''' </summary>
    Private Sub m_ObjJournal_OnJournalItemClicked(ByVal sender As Object, ByVal e As CustomControl.CustomJournal.CustomJournalEventArgs) Handles m_ObjJournal.OnJournalItemClicked
        Dim bKeyBeep As Boolean = False
        Dim m_objItem As cTransItem
        If Me.m_ObjBaseForm IsNot Nothing Then
            Me.m_ObjBaseForm.ResetActivity()
        End If


        If e.JournalItem IsNot Nothing AndAlso m_objJournalSelectMode.m_eMode <> EngineEnums.EnumJournalSelectMode.eNone Then


            Select Case m_objJournalSelectMode.m_eMode

                ' In kitchen hold/unhold mode, only item lines not yet sent to the kitchen may
                ' stay selected. Any other line is unhighlighted, deselected and answered with an
                ' error beep. A redraw is requested in every case.
                Case EngineEnums.EnumJournalSelectMode.eKPHoldUnhold

                    'need to ensure ony a line witch has not sent to Kitchen can be selected

                    If e.JournalItem.LineType = CustomControl.CustomJournal.eLineTypes.eitem Then
                        If e.JournalItem.SentToKPKV = False Then
                            e.Redraw = True
                        Else
                            e.JournalItem.HiLighted = False
                            e.Redraw = True
                            bKeyBeep = True
                        End If
                    Else
                        e.JournalItem.HiLighted = False
                        e.Redraw = True
                        bKeyBeep = True

                    End If
                    If bKeyBeep Then

                        Sounds.DoErrorBeep(1)
                        m_ObjJournal.DoSelect(e.JournalItem, False)
                    End If
            End Select
        End If
        ' The last selected key is kept even when the select mode is none. It is cleared when the
        ' click hit no line.
        If e.JournalItem IsNot Nothing Then
            m_szLastJournalSelectedKey = e.JournalItem.VisibleKey
        Else
            m_szLastJournalSelectedKey = String.Empty
        End If

        If gblOptions.objCurrentClerk IsNot Nothing Then
            ' Both keyboard handling steps below run only for a clerk with an ID above zero.
            If gblOptions.objCurrentClerk.ClerkID > 0 Then

                If Me.CurrentMode = EngineEnums.eMode.eSalesMode Then
                    If gblOptions.objCurrentTransaction IsNot Nothing AndAlso e.JournalItem IsNot Nothing Then
                        m_objItem = gblOptions.objCurrentTransaction.Item(e.JournalItem.VisibleKey)
                        If m_objItem IsNot Nothing AndAlso gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.eQuickMode Then
                            ' The keyboard is switched only for items that were not sold as
                            ' condiments, that have a recorded keyboard above zero, and whose
                            ' keyboard differs from the current level.
                            If m_objItem.SoldAsCondiment = False AndAlso m_objItem.SoldFrom_KeyboardNo > 0 Then
                                If m_objItem.SoldFrom_KeyboardNo <> m_objMainKeyboard.KeyboardLevel Then
                                    If m_objItem.SoldFrom_GroupsKeyboard Then
                                        ' Groups keyboards are looked up in the cache with the
                                        ' stored number minus 50000, so 50003 looks up 3. Nothing
                                        ' changes if no record is found.
                                        Dim objKeyBoardGroup As cKeyboardGroupsRec = New cKeyboardGroups().FindCache(m_objItem.SoldFrom_KeyboardNo - 50000)
                                        If objKeyBoardGroup IsNot Nothing Then
                                            InitGroupsKeyboard(objKeyBoardGroup, False, gblOptions.objCurrentTransaction)
                                        End If
                                    Else
                                        ' A main keyboard is restored together with the page the
                                        ' item was sold from.
                                        SafeInitMainKeyboard(m_objItem.SoldFrom_KeyboardNo, True, True, False, gblOptions.objCurrentTransaction, m_objItem.SoldFrom_KeyboardPageNo)
                                    End If

                                End If
                            End If
                        End If
                    End If
                End If


                If CurrentMode = EngineEnums.eMode.eCondmentMode AndAlso e.JournalItem IsNot Nothing Then

                    m_objItem = gblOptions.objCurrentTransaction.Item(e.JournalItem.VisibleKey)


                    If m_objItem IsNot Nothing AndAlso m_objItem.MainPlu IsNot Nothing Then

                        ' A click reopens the condiment list only for a condiment line of the main
                        ' PLU now being edited, and only one that has a list position. SetList
                        ' then selects the list at that position.
                        If m_objItem.MainPlu.Key = gblOptions.objCurrentTransaction.ActiveCondiment.MainPluKey AndAlso m_objItem.SoldAsCondiment = True AndAlso m_objItem.CondimentListPositionUsed > 0 Then
                            Dim objcondiment As cCondiment = m_objItem.MainPlu.NewCondiments.SetList(m_objItem.CondimentListPositionUsed)
                            If objcondiment IsNot Nothing Then
                                ' Editing resumes from the last condiment line of that main item,
                                ' not from the clicked line.
                                Dim CntEditKey As String = gblOptions.objCurrentTransaction.LastCondItemKey(m_objItem.MainPlu)

                                ' set the last Journal key to edit from.
                                gblOptions.objCurrentTransaction.ActiveCondiment.EditLastJournalKey = CntEditKey

                                InitCondimentKeyboard(m_ObjJournal, objcondiment, , True, True, gblOptions.objCurrentClerk, gblOptions.objCurrentTransaction)

                            End If

                        End If


                    End If
                End If
            End If
        End If
    End Sub

    Private Sub m_ObjJournal_OnJournalScroll(ByVal sender As Object, ByVal e As EventArgs) Handles m_ObjJournal.OnJournalScroll


        If Me.m_ObjBaseForm IsNot Nothing Then
            Me.m_ObjBaseForm.ResetActivity()
        End If

    End Sub

    ''' <summary>
    ''' Paging is ignored while condiments or PLU options are being edited. Otherwise the position
    ''' is saved, the transaction moves forward or back, and the rest runs only if the position
    ''' actually changed. At either end of the list nothing is redrawn.
    ''' </summary>
    Private Sub m_ObjJournal_OnTransactionChange(ByVal sender As Object, ByVal e As CustomControl.CustomJournal.cTransactionChangeEventArgs) Handles m_ObjJournal.OnTransactionChange
        Dim iLastTransPos As Integer
        If Me.m_ObjBaseForm IsNot Nothing Then
            Me.m_ObjBaseForm.ResetActivity()
        End If


        If gblOptions.objCurrentTransaction IsNot Nothing Then
            If CurrentMode <> EngineEnums.eMode.eCondmentMode AndAlso CurrentMode <> EngineEnums.eMode.ePluOptions Then
                iLastTransPos = gblOptions.objCurrentTransaction.TransactionPos
                If e.NextItem Then
                    gblOptions.objCurrentTransaction.MoveNextTransaction()
                Else
                    gblOptions.objCurrentTransaction.MoveBackTransaction()
                End If

                If iLastTransPos <> gblOptions.objCurrentTransaction.TransactionPos Then
                    gblOptions.objCurrentTransaction.FillJournal(m_ObjJournal, True, gblOptions.cThisECR, , , m_objRearForm)

                    ' In the payment screen the subtotal is prepared again and the payment
                    ' keyboard rebuilt for the transaction now shown. In every other mode the
                    ' subtotal lines are removed instead.
                    If CurrentMode = EngineEnums.eMode.ePaymentScreen Then
                        PrepareSubTotal(m_ObjJournal, gblOptions.szAppPath, False, gblOptions.objCurrentTransaction, gblOptions.objCurrentClerk, gblOptions.objSalesBroadcast, m_objRearForm, gblOptions.objRearDisplay, gblOptions.objCCTVDevice, gblOptions.cThisECR, New PosLinkKeyEventArgs)
                        SafeInitPaymentKeyboard(m_ObjJournal, True, False, gblOptions.objCurrentTransaction)
                    Else

                        gblOptions.objCurrentTransaction.RemoveSubTotalLines(gblOptions.szAppPath, , m_ObjJournal, CurrencySymbolFormatted, , gblOptions.objCurrentClerk, gblOptions.cThisECR, gblOptions.objSalesBroadcast, , m_objRearForm, gblOptions.objRearDisplay, gblOptions.objCCTVDevice)

                    End If
                End If
            End If

        End If

    End Sub


    ''' <summary>
    ''' Returns True once the current time reaches dtNextTime. It also returns True when the target
    ''' is more than iSeconds+1 seconds ahead. With iSeconds 10, a target 30 seconds ahead gives 30
    ''' &gt; 11, so True. A target 5 seconds ahead gives False.
    ''' </summary>
    Shared Function TimerSecondsNowDue(ByRef dtNextTime As Date, ByVal iSeconds As Integer) As Boolean
        Dim dtNow As Date = Date.Now
        Dim dtDiff As TimeSpan = dtNextTime - dtNow

        If dtNow >= dtNextTime Then
            Return True
        ElseIf dtDiff.TotalSeconds < 0 Then
            Return True
        ElseIf dtDiff.TotalSeconds > iSeconds + 1 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Works like the seconds version but without the one-unit margin, and it compares fractional
    ''' minutes. With iMinutes 5, a target 5.5 minutes ahead is due, while one 4 minutes ahead is
    ''' not.
    ''' </summary>
    Shared Function TimerMinutesNowDue(ByRef dtNextTime As Date, ByVal iMinutes As Integer) As Boolean
        Dim dtNow As Date = Date.Now
        Dim dtDiff As TimeSpan = dtNextTime - dtNow

        If dtNow >= dtNextTime Then
            Return True
        ElseIf dtDiff.TotalSeconds < 0 Then
            Return True
        ElseIf dtDiff.TotalMinutes > iMinutes Then
            Return True
        Else
            Return False
        End If

    End Function
End Class
End Namespace
