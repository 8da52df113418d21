' Lets the user move items between a table transaction and a clerk transaction, each shown in its
' own journal, and then either commit or abandon the split. The constructor keeps copies of both
' transactions for Cancel, fills the two journals and records the table's starting total. A first
' tap on a journal makes it the source, and its selected items are marked. A tap on the other
' journal moves those items across, asking how many to move when an item has a quantity above one.
' OK records the split using the starting total; Cancel points both properties back at the copies.
Imports EposDatabase
Imports CustomControl

Public Class frmSplitBill

#Region "Declarations"
    ''' <summary>
    ''' Live table transaction passed in ByRef; items moved in this form change it directly.
    ''' </summary>
    Private m_objCurrentTableTrans As cTransaction
    Private m_objClerkTrans As cTransaction
    ''' <summary>
    ''' Copy taken at construction, returned by TableTransaction after Cancel and passed to
    ''' RecordSimpleSplitBill on OK.
    ''' </summary>
    Private m_objOriginalTableTransaction As cTransaction
    Private m_objOriginalClerkTransaction As cTransaction
    ''' <summary>
    ''' Holds cTransferItems pairs (new item, original item) for one transfer; created lazily by
    ''' ClearItemBuffer, which must run before AddItemBuffer.
    ''' </summary>
    Private m_arrItemBuffer As ArrayList = Nothing
    ''' <summary>
    ''' Journal whose selected items will be moved; Nothing means no source has been chosen yet.
    ''' </summary>
    Private m_objSourceWindow As CustomJournal = Nothing
    ''' <summary>
    ''' Transaction behind m_objSourceWindow, set and cleared together with it.
    ''' </summary>
    Private m_objSourceTrans As cTransaction = Nothing
    ''' <summary>
    ''' Table sale total taken before any item moves, handed to RecordSimpleSplitBill when OK is
    ''' pressed.
    ''' </summary>
    Private m_dStartBalance As Decimal = 0.0
    Private m_bPickupMarkerAdded As Boolean = False
#End Region

#Region "Properties"
    Public ReadOnly Property OriginalTransaction() As cTransaction
        Get
            Return m_objOriginalTableTransaction
        End Get
    End Property

    ''' <summary>
    ''' Both journals copy width, item spacing, font and header styling from the main journal, so
    ''' the split view matches the sale screen.
    ''' </summary>
    Public Sub New(ByRef objTableTransaction As cTransaction, _
                     ByVal objClerkTrans As cTransaction, _
                     ByVal objMainJournal As CustomJournal)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.Title = cUsrTxt.Txt("Split Bill")
        Me.AllowMoveDialog = False
        ' Add any initialization after the InitializeComponent() call.

        Me.JournalCurrent.Width = objMainJournal.Width
        Me.JournalCurrent.ItemSpace = objMainJournal.ItemSpace
        Me.JournalCurrent.Font = CustomControl.cFonts.GetFont(objMainJournal.Font.Name, objMainJournal.Font.Size, objMainJournal.Font.Style)
        Me.JournalCurrent.BackGroundColour = cGlobalOptions.GetOption.JournalBackGroundColour
        Me.JournalCurrent.JournalTextColour = cGlobalOptions.GetOption.JournalTextColour
        Me.JournalCurrent.JournalHilightColour = cGlobalOptions.GetOption.JournalHilightColour
        Me.JournalCurrent.SentToKPColour = cGlobalOptions.GetOption.SentToKPColour

        Me.JournalClerk.Width = objMainJournal.Width
        Me.JournalClerk.Font = CustomControl.cFonts.GetFont(objMainJournal.Font.Name, objMainJournal.Font.Size, objMainJournal.Font.Style)
        Me.JournalClerk.ItemSpace = objMainJournal.ItemSpace
        Me.JournalClerk.BackGroundColour = cGlobalOptions.GetOption.JournalBackGroundColour
        Me.JournalClerk.JournalTextColour = cGlobalOptions.GetOption.JournalTextColour
        Me.JournalClerk.JournalHilightColour = cGlobalOptions.GetOption.JournalHilightColour
        Me.JournalClerk.SentToKPColour = cGlobalOptions.GetOption.SentToKPColour

        Me.JournalClerk.HeaderTextColour = objMainJournal.HeaderTextColour
        Me.JournalClerk.HeaderBackColour = objMainJournal.HeaderBackColour
        Me.JournalClerk.HeaderFontName = objMainJournal.HeaderFontName
        Me.JournalClerk.HeaderFontSize = objMainJournal.HeaderFontSize
        Me.JournalClerk.HeaderFontStyle = objMainJournal.HeaderFontStyle
        Me.JournalCurrent.HeaderTextColour = objMainJournal.HeaderTextColour
        Me.JournalCurrent.HeaderBackColour = objMainJournal.HeaderBackColour
        Me.JournalCurrent.HeaderFontName = objMainJournal.HeaderFontName
        Me.JournalCurrent.HeaderFontSize = objMainJournal.HeaderFontSize
        Me.JournalCurrent.HeaderFontStyle = objMainJournal.HeaderFontStyle

        JournalCurrent.InitTheme(gblOptions.cThisECR.ButtonTheme, cGlobalOptions.GetOption.m_ButtonColour)
        JournalClerk.InitTheme(gblOptions.cThisECR.ButtonTheme, cGlobalOptions.GetOption.m_ButtonColour)

        ' Copies are taken before either transaction is touched, so they hold the state Cancel
        ' returns to.
        m_objOriginalTableTransaction = objTableTransaction.CreateCopy
        m_objOriginalClerkTransaction = objClerkTrans.CreateCopy
        m_objCurrentTableTrans = objTableTransaction
        m_objClerkTrans = objClerkTrans

        ' The table journal is filled with eAddToNextPrintQty and the clerk journal with eNormal,
        ' so the two fills differ.
        m_objCurrentTableTrans.FillJournal(Me.JournalCurrent, True, gblOptions.cThisECR, False, cTransaction.eJournalAddTypes.eAddToNextPrintQty, Nothing)
        JournalCurrent.SelectTopItem(False)
        Me.JournalCurrent.MultiSelectMode = True

        m_objClerkTrans.FillJournal(Me.JournalClerk, True, gblOptions.cThisECR, False, cTransaction.eJournalAddTypes.eNormal, Nothing)
        JournalClerk.SelectTopItem(False)
        Me.JournalClerk.MultiSelectMode = True

        ' Read after both journals are filled but before any transfer, so it is the table total at
        ' the moment the form opened.
        m_dStartBalance = m_objCurrentTableTrans.SaleTotal(True, False)

    End Sub

    Public ReadOnly Property ClerkTransaction() As cTransaction
        Get
            Return Me.m_objClerkTrans
        End Get
    End Property

    Public ReadOnly Property TableTransaction() As cTransaction
        Get
            Return Me.m_objCurrentTableTrans
        End Get
    End Property

    Private Sub frmListSelection_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed

        ' The caller's objects have already been changed by any moves; only these fields switch to
        ' the copies, so callers must read TableTransaction and ClerkTransaction to see the
        ' restored state.
        m_objCurrentTableTrans = m_objOriginalTableTransaction
        m_objClerkTrans = m_objOriginalClerkTransaction
        Me.CloseForm(DialogResult.Cancel)

        Me.Close()

    End Sub

    Private Sub frmListSelection_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        Dim currencySettings = CType((New cGlobalSettings()).GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrencySettings), cGlobalSettings.cCurrencySettings)

        ' Gets the original and current versions of both transactions plus the opening table
        ' total, so the recorded split can compare before and after.
        m_objCurrentTableTrans.RecordSimpleSplitBill(gblOptions.cThisECR, m_objOriginalClerkTransaction, m_objClerkTrans, gblOptions.objCurrentClerk, m_objOriginalTableTransaction, m_dStartBalance, currencySettings.CurrencySymbolFormatted)
        m_objCurrentTableTrans.HasJustSplit = True
        ' The clerk transaction is null-checked here but the table transaction is not.
        If Not m_objClerkTrans Is Nothing Then m_objClerkTrans.HasJustSplit = True

        Me.CloseForm(DialogResult.OK)
        Me.Close()

    End Sub

    Private Sub DrawJournals()
        ' Total width of both journals plus 120 pixels; half of what is left becomes the left
        ' margin, so the pair is centred.
        Dim iJournalWidth As Integer = (JournalCurrent.Width * 2) + 80 + 40
        Dim iLeft As Integer
        ' Example: journal width 300 and client width 1000 give 720 here and a left margin of
        ' (1000 - 720) / 2 = 140.
        Dim iAllJournalsWidth As Integer = (Me.ClientRectangle.Width - iJournalWidth) / 2

        iLeft = iAllJournalsWidth
        JournalCurrent.Left = iLeft
        JournalCurrent.Top = 50
        ' Both journals start at 50 and stop 50 short of the bottom, so a 700-pixel-high client
        ' gives journals 600 high.
        JournalCurrent.Height = Me.ClientRectangle.Height - 100

        iLeft += JournalCurrent.Width + 20
        ' With the example above, the clerk journal's left edge is 140 + 300 + 20 + 80 = 540.
        iLeft += 80

        JournalClerk.Left = iLeft
        JournalClerk.Top = 50
        JournalClerk.Height = Me.ClientRectangle.Height - 100

    End Sub

    Private Sub frmSplitBill_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        DrawJournals()
    End Sub

    Private Sub frmSplitBill_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        DrawJournals()
    End Sub

    ''' <summary>
    ''' Both journals send taps to one shared handler, which tells them apart by control name.
    ''' </summary>
    Private Sub JournalCurrent_OnJournalAreaPressed(ByVal sender As Object, ByVal e As CustomControl.CustomJournal.CustomJournalEventArgs) Handles JournalCurrent.OnJournalAreaPressed
        OnJournalAreaPressed(CType(sender, CustomJournal), e.JournalItem)
    End Sub

    Private Sub JournalClerk_OnJournalAreaPressed(ByVal sender As Object, ByVal e As CustomControl.CustomJournal.CustomJournalEventArgs) Handles JournalClerk.OnJournalAreaPressed
        OnJournalAreaPressed(CType(sender, CustomJournal), e.JournalItem)
    End Sub

    Private Sub ClearItemBuffer()
        If m_arrItemBuffer Is Nothing Then
            m_arrItemBuffer = New ArrayList
        Else
            m_arrItemBuffer.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Appends a pair to m_arrItemBuffer, which ClearItemBuffer must already have created.
    ''' </summary>
    Private Sub AddItemBuffer(ByVal objNewItem As cTransItem, ByVal objOriginalItem As cTransItem)
        Dim objTransfer As New cTransferItems

        objTransfer.m_objNewItem = objNewItem
        objTransfer.m_objOriginalItem = objOriginalItem
        m_arrItemBuffer.Add(objTransfer)
    End Sub

    Private Sub OnJournalAreaPressed(ByVal obj As CustomJournal, ByVal objSelectedItem As CustomJournal.CJournalItem)

        Dim bCurrentWindow As Boolean

        Dim objCurrentTrans As cTransaction
        Dim objOtherTrans As cTransaction

        Dim objOriginalItem As cTransItem
        Dim objNewItem As cTransItem

        Dim currencySettings = CType((New cGlobalSettings()).GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrencySettings), cGlobalSettings.cCurrencySettings)
        Dim bTrack As Boolean

        bTrack = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eSplitBillTracking)


        'untick the no cursor/move selection for the split bill kp check colored condiments
        If Not (objSelectedItem Is Nothing) AndAlso Not objSelectedItem.AllowSplitItemMove Then
            objSelectedItem.HiLighted = False
            ' Items that may not be split are unhighlighted and ignored, and the current source
            ' choice is kept.
            Exit Sub
        End If

        ' Tapping an unhighlighted item in the source journal once nothing is left selected
        ' cancels the source choice, so the next tap picks a new source.
        If Not m_objSourceWindow Is Nothing AndAlso Not (objSelectedItem Is Nothing) AndAlso Not objSelectedItem.HiLighted AndAlso m_objSourceWindow.Name = obj.Name AndAlso m_objSourceWindow.SelectedItems.Count = 0 Then
            m_objSourceWindow = Nothing
            m_objSourceTrans = Nothing
            Exit Sub
        End If


        ' Only the name "JournalClerk" selects the clerk side; any other journal is treated as the
        ' table.
        If obj.Name = "JournalClerk" Then
            objCurrentTrans = Me.m_objClerkTrans
            objOtherTrans = Me.m_objCurrentTableTrans
        Else
            objCurrentTrans = Me.m_objCurrentTableTrans
            objOtherTrans = Me.m_objClerkTrans
        End If

        'If no source selected then this is the new source journal
        If m_objSourceWindow Is Nothing Then
            bCurrentWindow = True
            m_objSourceWindow = obj
            m_objSourceWindow.MultiSelectMode = True
            m_objSourceTrans = objCurrentTrans
        ElseIf m_objSourceWindow.Name = obj.Name Then
            bCurrentWindow = True
        End If

        ' A tap in the journal that is not the source is the destination tap, and it moves every
        ' selected source item.
        If Not bCurrentWindow Then
            ClearItemBuffer()
            ' The loop variable reuses the objSelectedItem parameter, so the tapped item is no
            ' longer used after this point.
            For Each objSelectedItem In m_objSourceWindow.SelectedItems
                objOriginalItem = m_objSourceTrans.Item(objSelectedItem.VisibleKey)

                If Not objOriginalItem Is Nothing Then
                    'Check if quantity
                    If objOriginalItem.Quantity > 1 Then
                        Dim iQty As Long
                        ' The entry dialog starts at the item's full quantity and MaxValue caps it
                        ' there, so no more than the line holds can be moved.
                        Dim frmMain As New frmEntry("Quantity", cMagCardConfig.eNumCardTypes.eNone, 5, False, False, String.Empty)
                        Dim bCancelled As Boolean
                        iQty = objOriginalItem.Quantity
                        bCancelled = False
                        frmMain.Text = CStr(objOriginalItem.Quantity)
                        frmMain.MaxValue = objOriginalItem.Quantity
                        frmMain.ShowDialog()
                        If frmMain.DialogResult = Windows.Forms.DialogResult.OK Then
                            iQty = CLng(frmMain.ReturnValue)
                        Else
                            bCancelled = True
                        End If
                        frmMain.Dispose()
                        If bCancelled Then
                            ' Cancelling stops the loop, but items already buffered before this
                            ' one are still transferred below.
                            Exit For
                        End If
                        ' Run on both transactions before each item is moved.
                        objCurrentTrans.CheckTrackPickUpMarker(Nothing, currencySettings.CurrencySymbol, gblOptions.objCurrentClerk, gblOptions.cThisECR, Nothing, Nothing, String.Empty)
                        objOtherTrans.CheckTrackPickUpMarker(Nothing, currencySettings.CurrencySymbol, gblOptions.objCurrentClerk, gblOptions.cThisECR, Nothing, Nothing, String.Empty)

                        objNewItem = objOriginalItem.CreateCopy
                        objNewItem.SetNewKey()
                        ' Example: an item of quantity 5 at price 2.00 with 2 entered becomes a
                        ' new line of quantity 2, total 4.00 and stock StockQtyForOne × 2.
                        objNewItem.StockQuantity = objNewItem.StockQtyForOne * iQty
                        objNewItem.Quantity = CInt(iQty)
                        objNewItem.TotalValue = objNewItem.ItemPrice * iQty
                        'need to reset what can be taken, on either transfer, we assume that the whole thing is sent away and therefore can be reconstituted in the paired half
                        objNewItem.ResetKPKVSendQty()

                        'remove them from the original transaction
                        AddItemBuffer(objNewItem, CType(objOriginalItem.Clone, cTransItem))

                        ' Continuing the example, the original drops to quantity 3 with total
                        ' 10.00 - 4.00 = 6.00; entering 5 leaves 0 and the line is removed below.
                        objOriginalItem.ReduceQty(CInt(iQty), objNewItem.StockQuantity)
                        objOriginalItem.TotalValue -= objOriginalItem.ItemPrice * iQty
                        'need to reset what can be taken, on either transfer, we assume that the whole thing is sent away and therefore can be reconstituted in the paired half
                        objOriginalItem.ResetKPKVSendQty()
                        If objOriginalItem.Quantity = 0 Then
                            m_objSourceTrans.RemoveItem(m_objSourceWindow, objOriginalItem, bTrack, Nothing)
                        Else
                            ' A partly moved line stays in the source; its journal row is updated
                            ' in place instead of the journal being refilled.
                            Dim objJournalItem As CustomControl.CustomJournal.CJournalItem.cItem
                            objJournalItem = objSelectedItem.GetItem(objSelectedItem.VisibleKey)
                            If Not objJournalItem Is Nothing Then
                                objJournalItem.Qty = objOriginalItem.Quantity
                                objJournalItem.Value = objOriginalItem.TotalValue
                                m_objSourceWindow.SafeInvalidate(False)
                            End If
                        End If
                    Else
                        objCurrentTrans.CheckTrackPickUpMarker(Nothing, currencySettings.CurrencySymbol, gblOptions.objCurrentClerk, gblOptions.cThisECR, Nothing, Nothing, String.Empty)
                        objOtherTrans.CheckTrackPickUpMarker(Nothing, currencySettings.CurrencySymbol, gblOptions.objCurrentClerk, gblOptions.cThisECR, Nothing, Nothing, String.Empty)

                        ' A quantity-one item moves whole, so both halves of the pair are clones
                        ' of it before it is removed from the source.
                        AddItemBuffer(CType(objOriginalItem.Clone, cTransItem), CType(objOriginalItem.Clone, cTransItem))
                        m_objSourceTrans.RemoveItem(m_objSourceWindow, objOriginalItem, bTrack, Nothing)
                    End If
                End If
            Next

            If m_arrItemBuffer.Count > 0 Then
                ' The whole buffer is added to the destination transaction in one call, using the
                ' source and destination journals and the other transaction.
                objCurrentTrans.AddTransferedArray(gblOptions.szAppPath, cLog.eLogType.eSplitBill, m_objSourceWindow, obj, currencySettings.CurrencySymbol, gblOptions.objCurrentClerk, gblOptions.cThisECR, _
                gblOptions.objCCTVDevice, gblOptions.objSalesBroadcast, m_arrItemBuffer, Nothing, gblOptions.objRearDisplay, bTrack, True, objOtherTrans)
                ClearItemBuffer()
            End If

            ' Once items are moved, both subtotals are recalculated and the selection is cleared,
            ' so the next tap starts a new source choice.
            If Not m_objSourceWindow Is Nothing Then
                If Not m_objSourceTrans Is Nothing Then
                    m_objSourceTrans.RECalcSubtotal(m_objSourceWindow, Nothing)
                End If
                m_objSourceWindow.UnselectAll()
                m_objSourceWindow = Nothing
                objCurrentTrans.RECalcSubtotal(obj, Nothing)
            End If
            m_objSourceTrans = Nothing
        End If

    End Sub

#End Region

End Class
