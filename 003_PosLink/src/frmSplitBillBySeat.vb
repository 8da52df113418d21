' Lets staff split one bill across seats by moving items between per-seat journal panes, then keep
' or discard the result. The constructor takes a snapshot of the transaction and builds one
' Journal per pane: a CustomJournal control plus its seat number, with seat 0 standing for the
' table. It also records each sub-transaction's starting subtotal, keyed by TransPos.
' OnJournalAreaPressed runs a two-tap flow: the first tap picks a source pane and its items, and a
' tap on another pane moves them through MoveSelectedItems and DoMove, which rewrite each item's
' SeatNo. DrawJournals lays out and pages the panes, SaveAndClose writes split audit markers
' before returning OK, and cancel hands back the snapshot instead.
Imports EposDatabase
Imports CustomControl

''' <summary>
''' Results come out through read-only properties: Transaction holds the working transaction, or the
''' restored snapshot after cancel, and UseSeat holds the seat picked with a pane's Use key.
''' </summary>
Public Class frmSplitBillBySeat

    Private m_objTrans As cTransaction
    Private m_objCurrentClerk As cClerkRec
    Private m_iNoTransactions As Integer
    ''' <summary>
    ''' Both constructor branches put seat 0, the table, at index 0. DrawJournals pins that pane at
    ''' the left and pages through the rest.
    ''' </summary>
    Private m_objJournals() As Journal
    ''' <summary>
    ''' Index of the first pane drawn after the table pane. DrawJournals clamps it to at least 1,
    ''' and the arrow buttons move it by one.
    ''' </summary>
    Private m_iCurrentJournal As Integer = 1
    ''' <summary>
    ''' How many panes, counting from m_iCurrentJournal, DrawJournals found room for. btnRight and
    ''' the arrow visibility depend on it.
    ''' </summary>
    Private m_iVisibleJournals As Integer = 0
    ''' <summary>
    ''' Snapshot from CreateCopy, taken in the constructor before any move. Cancel swaps it back
    ''' into m_objTrans.
    ''' </summary>
    Private m_objOriginalTrans As cTransaction
    Private m_objMainJournal As CustomControl.CustomJournal
    ''' <summary>
    ''' Holds cTransferItems entries. The constructor fills it with each pane's uncorrected items,
    ''' and OnJournalAreaPressed clears it around each transfer.
    ''' </summary>
    Private m_arrItemBuffer As ArrayList = Nothing
    ''' <summary>
    ''' Pane chosen by the first tap of a move. While it is Nothing, the next tap on a non-empty
    ''' pane becomes the source.
    ''' </summary>
    Private m_objSourceWindow As Journal = Nothing
    Private m_bShowPaymentScreen As Boolean
    Private m_bClearSeatAllocation As Boolean = False
    ''' <summary>
    ''' Subtotal of each sub-transaction when the form opened, keyed by TransPos, and compared
    ''' against current subtotals in SaveAndClose.
    ''' </summary>
    Private m_arrSplitBalanceTotals As Hashtable = New Hashtable
    ''' <summary>
    ''' Transactions.Count at open. A different count at save triggers the split marker.
    ''' </summary>
    Private m_iOriginalBillCount As Integer = 0
    Private m_dStartBalance As Decimal = 0
    Private m_bInternetOK As Boolean
    ''' <summary>
    ''' Pane width unit: each pane is made three of these wide.
    ''' </summary>
    Private m_iKeyWidth As Integer
    ''' <summary>
    ''' Stays -1 unless a Use Seat or Use Table key is pressed; after that it holds that pane's
    ''' seat, 0 for the table.
    ''' </summary>
    Private m_iUseSeat As Integer = -1

    ''' <summary>
    ''' The control's Name is "Journal" followed by the seat number. Handlers and RemoveJournal use
    ''' that name to map a control back to its record.
    ''' </summary>
    Private Class Journal
        Public m_objJournal As CustomControl.CustomJournal
        Public m_iSeatNo As Integer
    End Class

    Private Class cItemTransfered
        Public m_objItem As cTransItem
        Public m_iShare As Integer
    End Class

    Private Class cItemsShared
        ''' <summary>
        ''' Gathers copies of adjustment totals under one adjustment line, keeping that line's
        ''' TotalValue in step with the sum of the copied values.
        ''' </summary>
        Public Class cAdjustmentItem
            Public m_lAdjustmentNo As Long
            Public m_objAdjustmentItem As cTransItem
            Public m_arrTotals As New ArrayList

            ''' <summary>
            ''' Adds dNewValue to m_objAdjustmentItem.TotalValue and appends a copy of objTotal
            ''' carrying dNewValue. For example, adding 2.50 and then 1.00 raises TotalValue by 3.50
            ''' and leaves two totals in m_arrTotals. m_objAdjustmentItem must be set before the
            ''' first call, because it is read unconditionally.
            ''' </summary>
            Public Sub AddTotal(ByVal objPLUItem As cTransItem, ByVal objTotal As cAdjustmentTotal, ByVal dNewValue As Double)
                Dim objNew As cAdjustmentTotal
                Select Case objPLUItem.LineType
                    Case cTransItem.LineTypes.SALE, cTransItem.LineTypes.REFUND

                End Select

                m_objAdjustmentItem.TotalValue += dNewValue

                objNew = New cAdjustmentTotal

                objNew.lLineKey = objTotal.lLineKey
                objNew.bServiceCharge = objTotal.bServiceCharge
                objNew.lPluNo = objTotal.lPluNo
                ' Each copy is keyed to the adjustment line instead of the source total's line,
                ' and a fresh GUID keeps copies of the same total distinct.
                objNew.szKey = m_objAdjustmentItem.Key
                objNew.PluDiscLineGUID = System.Guid.NewGuid.ToString
                objNew.bCorrected = objTotal.bCorrected
                objNew.bIgnoreTax = objTotal.bIgnoreTax
                objNew.dPoints += objTotal.dPoints
                objNew.dValue += dNewValue
                objNew.dValueAtTimeOfAdjustment = objTotal.dValueAtTimeOfAdjustment
                objNew.iQty += objTotal.iQty
                objNew.iUseItemQty = objTotal.iUseItemQty
                objNew.lAdjustMentNo = objTotal.lAdjustMentNo
                objNew.lReasonCode = objTotal.lReasonCode
                objNew.lCanUpgradeTo = objTotal.lCanUpgradeTo
                objNew.lPriority = objTotal.lPriority

                m_arrTotals.Add(objNew)

            End Sub

        End Class

        Private m_szJournalName As String
        Private m_objNewitem As cTransItem
        Private m_szOldKey As String
        Private m_arrAdjustments As New Hashtable
        Private m_iTransPos As Integer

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
        ''' Only stores the arguments; nothing is checked here.
        ''' </summary>
        Public Sub New(ByVal objNewItem As cTransItem, ByVal szOldKey As String, ByVal szJournalName As String, ByVal iTransPos As Integer)
            m_szJournalName = szJournalName
            m_objNewitem = objNewItem
            m_szOldKey = szOldKey
            m_iTransPos = iTransPos
        End Sub

    End Class



    ''' <summary>
    ''' Detaches and disposes every pane on close so none keeps raising events into this form.
    ''' </summary>
    Private Sub frmSplitBillBySeat_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        For Each objJournal As Journal In m_objJournals
            RemoveJournal(objJournal)
        Next

    End Sub

    Private Sub RemoveJournal(ByVal objJournal As Journal)
        Dim JournalControl As CustomJournal

        cLog.Log(gblOptions.szAppPath, cLog.eLogType.SPLIT_BILL, "In RemoveJournal")
        ' The control is found by the name AddJournal gave it, so a pane whose control is not in
        ' Controls is only logged.
        If Me.Controls.ContainsKey("Journal" & objJournal.m_iSeatNo) Then
            JournalControl = DirectCast(Me.Controls("Journal" & objJournal.m_iSeatNo), CustomJournal)

            RemoveHandler JournalControl.OnJournalAreaPressed, AddressOf OnJournalAreaPressed
            RemoveHandler JournalControl.OnUserKeyPress, AddressOf OnUserKeyPress

            Me.Controls.Remove(JournalControl)

            ' Nulling the field leaves the record without a reference to the disposed control.
            If Not objJournal.m_objJournal Is Nothing Then
                objJournal.m_objJournal.Dispose()
                objJournal.m_objJournal = Nothing
            End If
        Else
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.SPLIT_BILL, "In RemoveJournal Journal Not Found")
        End If
    End Sub
    Public ReadOnly Property UseSeat() As Integer
        Get
            Return m_iUseSeat
        End Get
    End Property

    Public ReadOnly Property ShowPaymentScreen() As Boolean
        Get
            Return m_bShowPaymentScreen
        End Get
    End Property

    ''' <summary>
    ''' Handles the two user keys AddJournal puts on each pane. The sending pane is found by
    ''' matching Name. ItemData "1" prints that seat's bill, and "2" records the seat in m_iUseSeat
    ''' and then saves and closes exactly as the OK button does.
    ''' </summary>
    Private Sub OnUserKeyPress(ByVal sender As Object, ByVal e As CustomJournal.cKeyPressEventArgs)
        Dim i As Integer
        Dim objSeatSelected As Journal = Nothing
        Dim JournalControl As CustomJournal

        JournalControl = DirectCast(sender, CustomControl.CustomJournal)

        If Not m_objTrans Is Nothing Then

            For i = 0 To m_objJournals.Length - 1
                If m_objJournals(i).m_objJournal.Name = JournalControl.Name Then
                    objSeatSelected = m_objJournals(i)
                    Exit For
                End If
            Next i

            Select Case e.ItemData
                Case "1"
                    If Not objSeatSelected Is Nothing Then

                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.SPLIT_BILL, "In SplitBillBySeat User Pressed PrintBill Seat: " & objSeatSelected.m_iSeatNo)
                        ' A seat with no item quantity gets an error message instead of an empty
                        ' print.
                        If m_objTrans.SeatItemQty(objSeatSelected.m_iSeatNo) > 0 Then
                            cPrinting.PrintBillForSeat(JournalControl, m_objTrans, 1, False, m_objCurrentClerk, False, 0, True, gblOptions.cThisECR.ReceiptPrinter, 0, Nothing, False, False, gblOptions.cThisECR, cPrinting.eNumSendType.ePrinter, m_bInternetOK, gblOptions.objRearDisplay, gblOptions.objCCTVDevice, gblOptions.objSalesBroadcast, objSeatSelected.m_iSeatNo)
                        Else
                            ShowError("Error", "No Items On Seat")
                        End If
                    End If

                Case "2"
                    If Not objSeatSelected Is Nothing Then
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.SPLIT_BILL, "In SplitBillBySeat Use Seat: " & objSeatSelected.m_iSeatNo)
                        ' Set before SaveAndClose so the chosen seat can be read through UseSeat
                        ' after the form closes.
                        m_iUseSeat = objSeatSelected.m_iSeatNo
                        SaveAndClose()
                    End If

            End Select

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

    ''' <summary>
    ''' Layout runs on Load because DrawJournals sizes panes from the form's Height and
    ''' ClientRectangle.
    ''' </summary>
    Private Sub frmSplitBillBySeat_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        DrawJournals()
    End Sub

    ''' <summary>
    ''' Appends an empty pane for a new seat numbered one above the highest existing seat. For
    ''' example, seats 0, 2 and 5 give seat 6 at index 3. It also bumps m_iNoTransactions, which
    ''' DrawJournals uses to pick one row or two and to limit paging.
    ''' </summary>
    Private Sub frmSplitBillBySeat_OnAddNewPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnAddNewPressed
        Dim iseatNo As Integer = 0
        Dim x As Integer

        m_iNoTransactions += 1

        'Get highest Seat Number
        x = 0
        iseatNo = 0
        If Not m_objJournals Is Nothing Then
            x = m_objJournals.Length
            For Each objJournal As Journal In m_objJournals
                If objJournal.m_iSeatNo > iseatNo Then
                    iseatNo = objJournal.m_iSeatNo
                End If
            Next
            iseatNo = iseatNo + 1
        Else
            ' With no panes at all, the new pane becomes the table pane, seat 0, at index 0.
            x = 0
        End If

        ' AddJournal fills the pane from any items already on that seat number.
        AddJournal(x, iseatNo)

        DrawJournals()

    End Sub

    Private Sub frmSplitBillBySeat_OnCancelPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        cLog.Log(gblOptions.szAppPath, cLog.eLogType.SPLIT_BILL, "**** In OnCancelPressed ****")
        ' After this swap, Transaction returns the snapshot taken at open instead of the
        ' transaction the moves changed.
        m_objTrans = m_objOriginalTrans
        CloseForm(System.Windows.Forms.DialogResult.Cancel)
        Me.Close()
    End Sub

    Private Sub SaveAndClose()
        Dim objCurrency As cGlobalSettings.cCurrencySettings = New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.CURRENCY_GLOBALSETTINGS)

        cLog.Log(gblOptions.szAppPath, cLog.eLogType.SPLIT_BILL, "**** In SaveAndClose ****")

        'Add a Split Marker to the Split Transaction for cashup purposes
        If m_iOriginalBillCount <> m_objTrans.Transactions.Count Then
            m_objTrans.AddTrackSplitMarker(m_objMainJournal, objCurrency.CurrencySymbol, m_iOriginalBillCount,
                                              m_objTrans.Transactions.Count, m_objCurrentClerk, gblOptions.cThisECR, Nothing,
                                              gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice, m_dStartBalance)

        End If

        m_objTrans.HasJustSplit = True

        For Each objTitem As cTransactionItems In m_objTrans.Transactions.Items
            Dim dBalancd As Decimal = 0
            Dim objTotals As cTotals

            dBalancd = 0

            ' Sub-transactions that appeared during the split have no start entry, so they are
            ' compared against a fresh cTotals.
            If m_arrSplitBalanceTotals.ContainsKey(objTitem.TransPos) Then
                objTotals = DirectCast(m_arrSplitBalanceTotals.Item(objTitem.TransPos), cTotals)
            Else
                objTotals = New cTotals
            End If

            ' Example: a sub-transaction that opened at 40.00 and now stands at 25.00 gives a
            ' balance of 15.00 and one balance marker. An unchanged one gives 0 and no marker.
            dBalancd = objTitem.SubTotal - objTotals.dValue

            If dBalancd <> 0 Then
                'Add Tracking Line for Audit record of transactions
                m_objTrans.AddTrackSplitBalanceMarker(m_objMainJournal, objCurrency.CurrencySymbol, dBalancd,
                                        m_objCurrentClerk, gblOptions.cThisECR, Nothing, gblOptions.objRearDisplay, gblOptions.objSalesBroadcast, gblOptions.objCCTVDevice)
            End If
        Next

        CloseForm(System.Windows.Forms.DialogResult.OK)
        Me.Close()

    End Sub

    ''' <summary>
    ''' x is the array slot and iSeatNo the seat shown. The array grows with ReDim Preserve so that
    ''' x fits and earlier panes are kept; for example, length 3 and x = 3 gives length 4. Any
    ''' record already at x is replaced.
    ''' </summary>
    Private Sub AddJournal(ByVal x As Integer, ByVal iSeatNo As Integer)

        If m_objJournals Is Nothing Then
            ReDim m_objJournals(x)
        ElseIf m_objJournals.Length < x + 1 Then
            ReDim Preserve m_objJournals(x)
        End If

        m_objJournals(x) = New Journal
        m_objJournals(x).m_objJournal = New CustomJournal

        m_objJournals(x).m_objJournal.BackGroundColour = cGlobalOptions.GetOption.JournalBackGroundColour
        m_objJournals(x).m_objJournal.JournalTextColour = cGlobalOptions.GetOption.JournalTextColour
        m_objJournals(x).m_objJournal.JournalHilightColour = cGlobalOptions.GetOption.JournalHilightColour
        m_objJournals(x).m_objJournal.SentToKPColour = cGlobalOptions.GetOption.SentToKPColour
        m_objJournals(x).m_objJournal.Width = m_iKeyWidth * 3
        ' The font is taken from the main journal so the seat panes match it.
        m_objJournals(x).m_objJournal.Font = CustomControl.cFonts.GetFont(Me.m_objMainJournal.Font.Name, Me.m_objMainJournal.Font.Size, Me.m_objMainJournal.Font.Style)
        m_objJournals(x).m_objJournal.InitTheme(gblOptions.cThisECR.ButtonTheme, cGlobalOptions.GetOption.m_ButtonColour)

        m_objJournals(x).m_iSeatNo = iSeatNo
        ' Loads the pane with the lines whose seat matches iSeatNo.
        m_objTrans.FillJournalForSeat(m_objJournals(x).m_objJournal, gblOptions.cThisECR, iSeatNo, cTransaction.eJournalAddTypes.SPLIT_BILL, Nothing)

        ' Multi-select lets several lines be tapped before a destination is chosen.
        m_objJournals(x).m_objJournal.MultiSelectMode = True
        m_objJournals(x).m_objJournal.SelectTopItem(False)

        ' This name is the lookup key used by RemoveJournal, OnUserKeyPress and
        ' OnJournalAreaPressed.
        m_objJournals(x).m_objJournal.Name = "Journal" & iSeatNo

        ' Seat 0 is labelled as the table. Other seats use their stored SeatName when GetSeat
        ' finds one, and "Seat n" otherwise.
        If m_objJournals(x).m_iSeatNo > 0 Then
            Dim objSeatInfo As cSeatInfo = m_objTrans.GetSeat(m_objJournals(x).m_iSeatNo)
            If Not objSeatInfo Is Nothing Then
                m_objJournals(x).m_objJournal.SetMessage(False, objSeatInfo.SeatName)
            Else
                m_objJournals(x).m_objJournal.SetMessage(False, "Seat " & m_objJournals(x).m_iSeatNo)
            End If
        Else
            m_objJournals(x).m_objJournal.SetMessage(False, "Table")
        End If

        ' Offset, type and header settings are copied from the main journal so every pane renders
        ' its lines the same way.
        m_objJournals(x).m_objJournal.TransactionOffsetNo = m_objMainJournal.TransactionOffsetNo
        m_objJournals(x).m_objJournal.TransactionType = m_objMainJournal.TransactionType

        m_objJournals(x).m_objJournal.BackColor = Color.White

        m_objJournals(x).m_objJournal.HeaderTextColour = m_objMainJournal.HeaderTextColour
        m_objJournals(x).m_objJournal.HeaderBackColour = m_objMainJournal.HeaderBackColour
        m_objJournals(x).m_objJournal.HeaderFontSize = m_objMainJournal.HeaderFontSize
        m_objJournals(x).m_objJournal.HeaderFontStyle = m_objMainJournal.HeaderFontStyle

        ' OnUserKeyPress acts on ItemData "1" for printing and "2" for using the seat or table.
        m_objJournals(x).m_objJournal.UserKey1(cUsrTxt.Txt("Print Seat Bill"), cGlobalOptions.GetOption.m_ButtonColour,
                                               cGlobalOptions.GetOption.m_ButtonTextColour, True, True, 1)
        If iSeatNo > 0 Then
            m_objJournals(x).m_objJournal.UserKey2(cUsrTxt.Txt("Use Seat"), cGlobalOptions.GetOption.m_ButtonColour,
                                               cGlobalOptions.GetOption.m_ButtonTextColour, True, True, 2)
        Else
            m_objJournals(x).m_objJournal.UserKey2(cUsrTxt.Txt("Use Table"), cGlobalOptions.GetOption.m_ButtonColour,
                                               cGlobalOptions.GetOption.m_ButtonTextColour, True, True, 2)
        End If
        ' Handlers and Controls.Add are skipped when a control with this name already exists, so
        ' no second control or handler pair is attached for that name.
        If Not Me.Controls.ContainsKey("Journal" & iSeatNo) Then
            AddHandler m_objJournals(x).m_objJournal.OnJournalAreaPressed, AddressOf OnJournalAreaPressed
            AddHandler m_objJournals(x).m_objJournal.OnUserKeyPress, AddressOf OnUserKeyPress
            Me.Controls.Add(m_objJournals(x).m_objJournal)
        End If

        m_objJournals(x).m_objJournal.Show()


    End Sub

    ''' <summary>
    ''' Creates the buffer on first use; afterwards it empties the same list.
    ''' </summary>
    Private Sub ClearItemBuffer()
        If m_arrItemBuffer Is Nothing Then
            m_arrItemBuffer = New ArrayList
        Else
            m_arrItemBuffer.Clear()
        End If
    End Sub

    ''' <summary>
    ''' iNoTransactions is used only when the transaction has no seats: it then sets how many seat
    ''' panes, beyond the table pane, are created.
    ''' </summary>
    Public Sub New(ByVal objTrans As cTransaction, ByVal objMainJournal As CustomControl.CustomJournal, ByVal iNoTransactions As Integer, bInternetOK As Boolean, iKeyWidth As Integer, iCurrentSession As Integer, objCurrentClerk As cClerkRec)
        Dim x As Integer
        Dim objTotals As cTotals
        Dim iSeatNo As Integer

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        PrintButtonText = cUsrTxt.Txt("Print All Seats")
        Me.AddNewButtonText = cUsrTxt.Txt("Add New Seat")

        Me.Title = cUsrTxt.Txt("Split Bill By Seat")
        m_iKeyWidth = iKeyWidth
        m_bInternetOK = bInternetOK

        m_objTrans = objTrans
        m_objCurrentClerk = objCurrentClerk
        m_objMainJournal = objMainJournal

        m_iNoTransactions = iNoTransactions

        ' The snapshot is taken before anything can change the transaction, so cancel restores the
        ' state at open.
        m_objOriginalTrans = objTrans.CreateCopy

        m_iOriginalBillCount = m_objTrans.Transactions.Count

        ' Opening sale total, handed to the split marker on save.
        m_dStartBalance = m_objTrans.SaleTotal(False, False)

        cLog.Log(gblOptions.szAppPath, cLog.eLogType.SPLIT_BILL, "In SplitBillBySeat GUID: " & objTrans.TransactionGUID & " NoOfTrans: " & iNoTransactions & " OriginalBillCount: " & m_iOriginalBillCount)

        Me.AllowMoveDialog = False

        Dim objSeats As SortedList = m_objTrans.Seats
        ' With seats, the table pane comes first and then one pane per Seats entry in sorted-list
        ' order, using each entry's Value as the seat number; for example, two seats give indexes
        ' 0, 1 and 2. Without seats, panes 0 to m_iNoTransactions are made with seat equal to
        ' index, so 2 gives seats 0, 1 and 2.
        If objSeats.Count > 0 Then
            Dim itemp As Integer = 1
            AddJournal(0, 0)
            For Each de As DictionaryEntry In objSeats
                iSeatNo = CInt(de.Value)
                AddJournal(itemp, iSeatNo)
                itemp += 1
            Next
        Else
            For x = 0 To m_iNoTransactions
                AddJournal(x, x)
            Next
        End If


        For Each objJournal As Journal In m_objJournals

            ' Error-corrected lines are left out of the buffer. The original item is Nothing
            ' because nothing has moved yet.
            For Each objTransItem As cTransItem In objTrans.TransItems.Items
                If objTransItem.SeatNo = objJournal.m_iSeatNo AndAlso
                    objTransItem.ErrorCorrected = False Then
                    AddItemBuffer(objTransItem, Nothing)
                End If
            Next

            ' Recalculates the subtotal shown on each pane.
            m_objTrans.RECalcSubtotalForSeat(objJournal.m_objJournal, objJournal.m_iSeatNo, cTransaction.eJournalAddTypes.SPLIT_BILL)

        Next

        ' Print All Seats is offered only when this terminal has a receipt printer number above 0.
        If gblOptions.cThisECR.ReceiptPrinter > 0 Then
            WantPrintButton = True
        Else
            WantPrintButton = False
        End If

        ' Hashtable.Add throws if two sub-transactions share a TransPos.
        For Each objTitem As cTransactionItems In m_objTrans.Transactions.Items
            objTotals = New cTotals
            objTotals.dValue = objTitem.SubTotal
            m_arrSplitBalanceTotals.Add(objTitem.TransPos, objTotals)
        Next

    End Sub

    ''' <summary>
    ''' Pairs a new item with the item it came from, which may be Nothing, and appends the pair to
    ''' the buffer.
    ''' </summary>
    Private Sub AddItemBuffer(ByVal objNewItem As cTransItem, ByVal objOriginalItem As cTransItem)
        Dim ItemComposite As cTransferItems


        If m_arrItemBuffer Is Nothing Then
            m_arrItemBuffer = New ArrayList
        End If

        ItemComposite = New cTransferItems
        ItemComposite.m_objNewItem = objNewItem
        ItemComposite.m_objOriginalItem = objOriginalItem

        m_arrItemBuffer.Add(ItemComposite)

    End Sub

    ''' <summary>
    ''' Needs m_objSourceWindow set, because the line is removed from that pane. The item's SeatNo
    ''' is changed first, then the journal line, with its nested Items list emptied, is added to the
    ''' destination before it is removed from the source.
    ''' </summary>
    Private Sub DoMove(ByVal objTransItem As cTransItem, ByVal objJrnlItem As CustomJournal.CJournalItem, ByVal objDestJournal As Journal)

        objTransItem.SeatNo = objDestJournal.m_iSeatNo

        objJrnlItem.Items.Clear()

        'Update the new journal item
        objDestJournal.m_objJournal.AddItem(objJrnlItem, objTransItem.Key, objTransItem.Quantity, objTransItem.TotalValueIgnoreComps, objTransItem.ErrorCorrected, False, True, False)

        'Update the original journal item
        m_objSourceWindow.m_objJournal.RemoveItem(objJrnlItem)

    End Sub

    ''' <summary>
    ''' Each highlighted source line is mapped back to its transaction item through VisibleKey.
    ''' Lines with no matching item, or refused by AllowMove, stay in the source pane.
    ''' </summary>
    Private Sub MoveSelectedItems(ByVal objDestJournal As Journal)
        Dim objTransitem As cTransItem

        If Not objDestJournal Is Nothing Then
            For Each objJrnlItem As CustomJournal.CJournalItem In m_objSourceWindow.m_objJournal.SelectedItems
                objTransitem = m_objTrans.Item(objJrnlItem.VisibleKey)
                If Not objTransitem Is Nothing Then
                    If AllowMove(objJrnlItem) Then
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.SPLIT_BILL, "In SplitBillBySeat MoveSelectedItems For: " & objJrnlItem.Description)
                        DoMove(objTransitem, objJrnlItem, objDestJournal)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Nothing gives False. Otherwise the line's own AllowSplitItemMove decides, and a MOP line is
    ''' also refused when its media record, found by Offset, has NoMoveOnSplitBill set. A media
    ''' record that cannot be found does not refuse the move.
    ''' </summary>
    Private Function AllowMove(ByVal objSelectedItem As CustomJournal.CJournalItem) As Boolean
        Dim objMedia As New cMedia
        Dim objMedRec As cMediaRec
        Dim bAllowMove As Boolean

        If Not objSelectedItem Is Nothing Then
            bAllowMove = objSelectedItem.AllowSplitItemMove
            If bAllowMove = True Then
                If objSelectedItem.LineType = CustomJournal.eLineTypes.MOP Then
                    objMedRec = objMedia.FindCache(objSelectedItem.Offset)
                    If Not objMedRec Is Nothing AndAlso objMedRec.NoMoveOnSplitBill Then
                        bAllowMove = False
                    End If
                End If
            End If
        End If

        Return bAllowMove

    End Function

    ''' <summary>
    ''' Two-tap move flow. The first tap on a non-empty pane makes it the source, and further taps
    ''' there only change the selection. A tap on any other pane moves the selected lines into it,
    ''' recalculates both subtotals and resets the flow.
    ''' </summary>
    Private Sub OnJournalAreaPressed(ByVal sender As Object, ByVal e As CustomJournal.CustomJournalEventArgs)
        Dim objDestJournal As Journal
        Dim x As Integer
        Dim JournalControl As CustomJournal
        Dim bSelectingSource As Boolean

        JournalControl = DirectCast(sender, CustomControl.CustomJournal)

        ' Tapping a line that may not move unhighlights it and stops, so it never joins the
        ' selection.
        If e.JournalItem IsNot Nothing Then
            If Not AllowMove(e.JournalItem) Then
                e.JournalItem.HiLighted = False
                Exit Sub
            End If
        End If

        ' Unhighlighting the last selected line in the source pane drops the source, so the next
        ' tap can start from another pane.
        If Not m_objSourceWindow Is Nothing Then
            If Not e.JournalItem Is Nothing Then
                If e.JournalItem.HiLighted = False Then
                    If m_objSourceWindow.m_objJournal.Name = JournalControl.Name Then
                        If m_objSourceWindow.m_objJournal.SelectedItems().Count = 0 Then
                            m_objSourceWindow = Nothing
                            Exit Sub
                        End If
                    End If
                End If
            End If
        End If

        'Find what journal has been selected
        objDestJournal = Nothing
        ' The tapped pane is found by name. It becomes either the source or the destination,
        ' depending on the state below.
        For x = 0 To m_objJournals.Length - 1
            If m_objJournals(x).m_objJournal.Name = JournalControl.Name Then
                objDestJournal = m_objJournals(x)
                Exit For
            End If
        Next x

        'Do we need to select a source window first ?
        If m_objSourceWindow Is Nothing Then

            'If they clicked onto an empty bill then leave
            If JournalControl.ItemCount < 1 Then
                bSelectingSource = False
                Exit Sub
            End If

            bSelectingSource = True
            m_objSourceWindow = objDestJournal
            m_objSourceWindow.m_objJournal.MultiSelectMode = True

        Else

            ' A tap in the source pane only edits the selection. bSelectingSource starts False, so
            ' a tap in any other pane is treated as a transfer.
            If m_objSourceWindow.m_objJournal.Name = JournalControl.Name Then
                bSelectingSource = True
            End If

        End If


        If bSelectingSource = True Then
            'Selecting Source
            cLog.Log(gblOptions.szAppPath, cLog.eLogType.SPLIT_BILL, "In SplitBillBySeat Selecting Source")
        Else
            ClearItemBuffer()

            cLog.Log(gblOptions.szAppPath, cLog.eLogType.SPLIT_BILL, "In SplitBillBySeat Transferring")
            If Not objDestJournal Is Nothing Then
                MoveSelectedItems(objDestJournal)

                Dim iItemCount As Integer = m_arrItemBuffer.Count
                Dim objCurrency As cGlobalSettings.cCurrencySettings = New cGlobalSettings().GetInterFace(cGlobalSettings.eGlobalSettingsType.CURRENCY_GLOBALSETTINGS)

                ClearItemBuffer()
                If Not m_objSourceWindow Is Nothing Then
                    ' Both panes changed, so both subtotals are recalculated before the source is
                    ' released.
                    m_objTrans.RECalcSubtotalForSeat(objDestJournal.m_objJournal, objDestJournal.m_iSeatNo, cTransaction.eJournalAddTypes.SPLIT_BILL)
                    m_objTrans.RECalcSubtotalForSeat(m_objSourceWindow.m_objJournal, m_objSourceWindow.m_iSeatNo, cTransaction.eJournalAddTypes.SPLIT_BILL)
                    m_objSourceWindow.m_objJournal.UnselectAll()
                    ' Clearing the source means the next tap starts a new move.
                    m_objSourceWindow = Nothing
                End If

                objDestJournal.m_objJournal.UnselectAll()
            End If
        End If

    End Sub

    ''' <summary>
    ''' The table pane is fixed at the left at full height. The other panes, starting at
    ''' m_iCurrentJournal, go in one full-height row when they fit, or otherwise in two stacked
    ''' rows. Panes that run past the right edge are hidden, and the arrow buttons are shown only
    ''' when paging is needed.
    ''' </summary>
    Private Sub DrawJournals()
        Dim x As Integer
        Dim y As Integer
        Dim lLastRightPos As Integer
        Dim lCountRightPos As Integer
        Dim JournalControl As CustomJournal = Nothing
        Dim iJournalLeftX As Integer = 5
        Dim iJournalTopX As Integer = 50
        Dim iJournalHGap As Integer = 5
        Dim iJournalWGap As Integer = 10
        ' Example: a form height of 768 gives 578 for the pane height. The half-height block is
        ' (578 - 5) / 2 = 286.5, which is stored as 286 because the Double-to-Integer conversion
        ' rounds halves to even.
        Dim iJournalHeight As Integer = Me.Height - 140 - iJournalTopX
        Dim iBlockHeight As Integer = ((iJournalHeight) - iJournalHGap) / 2
        Dim bSet As Boolean

        'If there are no journals for some reason then ... better just to leave !
        If m_objJournals Is Nothing Then
            Exit Sub
        End If

        ' bSet stays True until the first pane that does not fit. From then on every later pane is
        ' hidden as well.
        bSet = True

        ' A missing first slot or record falls through to Nothing, and then the table pane is not
        ' placed.
        Try
            JournalControl = m_objJournals(0).m_objJournal
        Catch ex As Exception
            JournalControl = Nothing
        End Try

        If Not JournalControl Is Nothing Then
            JournalControl.Left = iJournalLeftX
            JournalControl.Top = iJournalTopX
            JournalControl.Height = iJournalHeight
            JournalControl.Visible = bSet
            JournalControl.ItemSpace = cGlobalOptions.GetOption.m_iJournalItemGap
            iJournalLeftX = iJournalLeftX + JournalControl.Width + iJournalWGap
            ' Both arrow buttons sit 2 pixels below the table pane.
            btnLeft.Top = JournalControl.Top + JournalControl.Height + 2
            btnRight.Top = JournalControl.Top + JournalControl.Height + 2
        End If

        btnLeft.Left = iJournalLeftX

        If m_iCurrentJournal < 1 Then
            m_iCurrentJournal = 1
        End If
        m_iVisibleJournals = 0
        ' Hides the panes paged off to the left. The pane at m_iCurrentJournal is shown again by
        ' the layout loops, and out-of-range indexes are caught and ignored.
        For y = 1 To m_iCurrentJournal
            Try
                JournalControl = m_objJournals(y).m_objJournal
                If Not JournalControl Is Nothing Then
                    JournalControl.Visible = False
                End If
            Catch ex As Exception

            End Try
        Next

        y = 1
        lCountRightPos = iJournalLeftX

        ' y starts at 1 and gains one for each pane, in array order, whose right edge would still
        ' fall inside the client width if the panes sat side by side after the table pane.
        For x = 0 To m_objJournals.Length - 1
            Try
                JournalControl = m_objJournals(x).m_objJournal
            Catch ex As Exception
                JournalControl = Nothing
            End Try
            If Not JournalControl Is Nothing Then
                If lCountRightPos + JournalControl.Width <= Me.ClientRectangle.Width Then
                    y = y + 1
                End If
                lCountRightPos = lCountRightPos + JournalControl.Width + iJournalWGap
            End If
        Next x

        ' One full-height row is used only when m_iNoTransactions is below that count. Otherwise
        ' the panes are stacked two high.
        If m_iNoTransactions < y Then
            For x = m_iCurrentJournal To m_objJournals.Length - 1
                Try
                    JournalControl = m_objJournals(x).m_objJournal
                Catch ex As Exception
                    JournalControl = Nothing
                End Try
                If Not JournalControl Is Nothing Then
                    ' The fit test includes the gap after the pane, so a pane can be hidden even
                    ' when its own right edge would just fit.
                    If iJournalLeftX + JournalControl.Width + iJournalWGap > Me.ClientRectangle.Width Then
                        bSet = False
                    Else
                        lLastRightPos = iJournalLeftX + JournalControl.Width
                        m_iVisibleJournals += 1
                    End If

                    JournalControl.Left = iJournalLeftX
                    JournalControl.Top = iJournalTopX
                    JournalControl.Height = iJournalHeight
                    JournalControl.Visible = bSet
                    JournalControl.ItemSpace = cGlobalOptions.GetOption.m_iJournalItemGap
                    iJournalLeftX = iJournalLeftX + JournalControl.Width + iJournalWGap
                End If
            Next x
        Else
            For x = m_iCurrentJournal To m_objJournals.Length - 1
                Try
                    JournalControl = m_objJournals(x).m_objJournal
                Catch ex As Exception
                    JournalControl = Nothing
                End Try
                If Not JournalControl Is Nothing Then
                    If iJournalLeftX + JournalControl.Width + iJournalWGap > Me.ClientRectangle.Width Then
                        bSet = False
                    Else
                        lLastRightPos = iJournalLeftX + JournalControl.Width
                        m_iVisibleJournals += 1
                    End If

                    JournalControl.Left = iJournalLeftX
                    JournalControl.Top = iJournalTopX
                    JournalControl.Height = iBlockHeight - 0
                    JournalControl.Visible = bSet
                    JournalControl.ItemSpace = cGlobalOptions.GetOption.m_iJournalItemGap

                    ' Example with block height 286: the first pane sits at top 50, the next at 50
                    ' + 5 + 286 = 341, and the following top would be 632. That exceeds 578, so
                    ' the column moves right and the top resets to 50, giving two panes per
                    ' column.
                    iJournalTopX = iJournalTopX + iJournalHGap + JournalControl.Height

                    If iJournalTopX > iJournalHeight Then
                        iJournalLeftX = iJournalLeftX + JournalControl.Width + iJournalWGap
                        iJournalTopX = 50
                    End If
                End If
            Next x
        End If

        ' Arrows are hidden when everything fits in the single-row layout.
        If m_iNoTransactions < y Then
            btnRight.Visible = False
            btnLeft.Visible = False
        Else

            If m_iCurrentJournal > 1 Then
                btnLeft.Visible = True
            Else
                btnLeft.Visible = False
            End If

            ' Right is offered while panes remain past the visible ones, for example current 1
            ' plus 3 visible against 6 panes.
            If m_iCurrentJournal + m_iVisibleJournals < m_objJournals.Length Then
                btnRight.Visible = True
            Else
                btnRight.Visible = False
            End If

            If m_iVisibleJournals < m_iNoTransactions Then
                ' Aligns the right arrow with the right edge of the last pane that fitted.
                btnRight.Left = lLastRightPos - btnRight.Width
            End If
        End If

    End Sub

    Private Sub frmSplitBillBySeat_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        SaveAndClose()
    End Sub

    Private Sub frmSplitBillBySeat_OnPrintButtonPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnPrintButtonPressed
        Dim objPrintResult As cPrinting.cPrintResult

        For Each objJournal As Journal In m_objJournals
            ' The table pane, seat 0, and seats with no items are not printed here.
            If objJournal.m_iSeatNo > 0 Then
                If m_objTrans.SeatItemQty(objJournal.m_iSeatNo) > 0 Then
                    objPrintResult = cPrinting.PrintBillForSeat(objJournal.m_objJournal, m_objTrans, 1, False, m_objCurrentClerk, False, 0, False, gblOptions.cThisECR.ReceiptPrinter, 0, Nothing, False, False, gblOptions.cThisECR, cPrinting.eNumSendType.ePrinter, m_bInternetOK, gblOptions.objRearDisplay, gblOptions.objCCTVDevice, gblOptions.objSalesBroadcast, objJournal.m_iSeatNo)
                    ' A failed print stops the loop. With an error message, the message box is
                    ' shown and closes itself through SetAutoCloseTimeOut if nobody answers;
                    ' without a message, printing just stops.
                    If objPrintResult.Printed = False Then
                        If objPrintResult.ErrorMessage.Length > 0 Then
                            Dim dlg As frmMsgBox
                            dlg = New frmMsgBox("Error", objPrintResult.ErrorMessage)
                            dlg.initOK()
                            dlg.SetAutoCloseTimeOut(20, frmPopupBase.eButtonSelected.eButton1)
                            dlg.ShowDialog()
                            dlg.Dispose()
                            Exit Sub
                        End If
                        Exit For
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Every resize reruns the layout, since all positions come from the form's size.
    ''' </summary>
    Private Sub frmSplitBillBySeat_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        DrawJournals()
    End Sub

    Private Sub btnLeft_OnButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLeft.OnButtonClick
        If m_iCurrentJournal - 1 >= 1 Then
            m_iCurrentJournal -= 1
            DrawJournals()
        End If
    End Sub

    Private Sub btnRight_OnButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRight.OnButtonClick
        ' Paging right is limited by m_iNoTransactions less the number of panes visible on the
        ' last draw.
        If m_iCurrentJournal <= m_iNoTransactions - m_iVisibleJournals Then
            m_iCurrentJournal += 1
            DrawJournals()
        End If
    End Sub

End Class
