' Lets a user edit one PLU: its descriptions, trigger lists, sales group, modifier and condiment
' prices for each price level, and its stock countdown settings. LoadRecord reads everything in
' and SaveRecord writes it back. All price rows of the PLU are held in a Hashtable keyed by price
' level, and the price-level combo swaps the 18 modifier and 18 condiment price boxes in and out
' of that cache. Only cache entries reporting changes are written at save. Countdown settings live
' in a stock record keyed by the PLU's countdown group when it has one, otherwise by the PLU
' number. LoadRecord sets m_lCurrentOffset, so it must run before prices or the record are saved.
Imports EposDatabase

Public Class frmEditPluFromMainKeyboard
    Private m_rstPlu As New cPlu
    ''' <summary>
    ''' Price level whose values the price boxes currently show; SavePrices stores the boxes under
    ''' this level, so it must still hold the previous level when the combo changes.
    ''' </summary>
    Private m_iCurrentPriceLevel As Integer
    Private m_rstPluPrices As New cPluPrices
    Private m_rstPluStock As New cPluStock
    ''' <summary>
    ''' Maps a price level (Integer) to the cPluPricesRec for the current PLU; filled by LoadPrices
    ''' and SavePrices, and written to the database only at the end of SaveRecord.
    ''' </summary>
    Private m_arrPricesCache As New Hashtable

    ''' <summary>
    ''' Rebuilds the price cache from every PluPrices row of the current PLU; the cache is cleared
    ''' first so levels from a previously loaded PLU do not leak into this one.
    ''' </summary>
    Private Sub LoadPrices()
        m_arrPricesCache.Clear()
        If m_rstPluPrices.Open("Select * From PluPrices Where PluNo = " & m_lCurrentOffset, False) = True Then
            While m_rstPluPrices.EOF = False
                Dim recPrice As cPluPricesRec

                ' A level seen for the first time gets a new record; if the query returns two rows
                ' for the same level, the later row is loaded into the same record, so the cache
                ' still holds one entry per level.
                If Me.m_arrPricesCache.Contains(m_rstPluPrices.IntValue("PriceLevel")) = False Then
                    recPrice = New cPluPricesRec
                    m_arrPricesCache.Add(m_rstPluPrices.IntValue("PriceLevel"), recPrice)
                Else
                    recPrice = Me.m_arrPricesCache(m_rstPluPrices.IntValue("PriceLevel"))
                End If

                recPrice.InitFromDatabase(m_rstPluPrices)
                m_rstPluPrices.MoveNext()
            End While

        End If
        ' Close runs whether or not Open succeeded, so a failed query leaves an empty cache and
        ' the price boxes show blank.
        m_rstPluPrices.Close()
    End Sub

    ''' <summary>
    ''' Takes the price level from the combo, stores it in m_iCurrentPriceLevel and shows that
    ''' level's cached prices in the 36 price boxes.
    ''' </summary>
    Private Sub InitPrices()
        Dim recPrice As cPluPricesRec = Nothing
        Dim objItem As CustomControl.ComboBoxExItem

        objItem = CType(Me.comPriceLevel.SelectedItem, CustomControl.ComboBoxExItem)
        ' With nothing selected, level 1 is assumed, so SavePrices will later file the boxes under
        ' level 1.
        If objItem Is Nothing = True Then
            m_iCurrentPriceLevel = 1
        Else
            m_iCurrentPriceLevel = cUtilities.ObjectToInt(objItem.ItemData)
        End If

        If Me.m_arrPricesCache.ContainsKey(Me.m_iCurrentPriceLevel) = True Then
            recPrice = Me.m_arrPricesCache.Item(Me.m_iCurrentPriceLevel)
        End If

        ' Prices use the "#0.00" format, so 2.5 shows as "2.50" and 0 as "0.00"; a level with no
        ' cached record shows blank boxes rather than zeros.
        If Not recPrice Is Nothing Then
            Me.txtModPrice1.Text = Format(recPrice.Price(ePluModifiers.Modifier1), "#0.00")
            Me.txtModPrice2.Text = Format(recPrice.Price(ePluModifiers.Modifier2), "#0.00")
            Me.txtModPrice3.Text = Format(recPrice.Price(ePluModifiers.Modifier3), "#0.00")
            Me.txtModPrice4.Text = Format(recPrice.Price(ePluModifiers.Modifier4), "#0.00")
            Me.txtModPrice5.Text = Format(recPrice.Price(ePluModifiers.Modifier5), "#0.00")
            Me.txtModPrice6.Text = Format(recPrice.Price(ePluModifiers.Modifier6), "#0.00")
            Me.txtModPrice7.Text = Format(recPrice.Price(ePluModifiers.Modifier7), "#0.00")
            Me.txtModPrice8.Text = Format(recPrice.Price(ePluModifiers.Modifier8), "#0.00")
            Me.txtModPrice9.Text = Format(recPrice.Price(ePluModifiers.Modifier9), "#0.00")
            Me.txtModPrice10.Text = Format(recPrice.Price(ePluModifiers.Modifier10), "#0.00")
            Me.txtModPrice11.Text = Format(recPrice.Price(ePluModifiers.Modifier11), "#0.00")
            Me.txtModPrice12.Text = Format(recPrice.Price(ePluModifiers.Modifier12), "#0.00")
            Me.txtModPrice13.Text = Format(recPrice.Price(ePluModifiers.Modifier13), "#0.00")
            Me.txtModPrice14.Text = Format(recPrice.Price(ePluModifiers.Modifier14), "#0.00")
            Me.txtModPrice15.Text = Format(recPrice.Price(ePluModifiers.Modifier15), "#0.00")
            Me.txtModPrice16.Text = Format(recPrice.Price(ePluModifiers.Modifier16), "#0.00")
            Me.txtModPrice17.Text = Format(recPrice.Price(ePluModifiers.Modifier17), "#0.00")
            Me.txtModPrice18.Text = Format(recPrice.Price(ePluModifiers.Modifier18), "#0.00")

            Me.txtCondPrice01.Text = Format(recPrice.CondimentPrice(ePluModifiers.Modifier1), "#0.00")
            Me.txtCondPrice02.Text = Format(recPrice.CondimentPrice(ePluModifiers.Modifier2), "#0.00")
            Me.txtCondPrice03.Text = Format(recPrice.CondimentPrice(ePluModifiers.Modifier3), "#0.00")
            Me.txtCondPrice04.Text = Format(recPrice.CondimentPrice(ePluModifiers.Modifier4), "#0.00")
            Me.txtCondPrice05.Text = Format(recPrice.CondimentPrice(ePluModifiers.Modifier5), "#0.00")
            Me.txtCondPrice06.Text = Format(recPrice.CondimentPrice(ePluModifiers.Modifier6), "#0.00")
            Me.txtCondPrice07.Text = Format(recPrice.CondimentPrice(ePluModifiers.Modifier7), "#0.00")
            Me.txtCondPrice08.Text = Format(recPrice.CondimentPrice(ePluModifiers.Modifier8), "#0.00")
            Me.txtCondPrice09.Text = Format(recPrice.CondimentPrice(ePluModifiers.Modifier9), "#0.00")
            Me.txtCondPrice10.Text = Format(recPrice.CondimentPrice(ePluModifiers.Modifier10), "#0.00")
            Me.txtCondPrice11.Text = Format(recPrice.CondimentPrice(ePluModifiers.Modifier11), "#0.00")
            Me.txtCondPrice12.Text = Format(recPrice.CondimentPrice(ePluModifiers.Modifier12), "#0.00")
            Me.txtCondPrice13.Text = Format(recPrice.CondimentPrice(ePluModifiers.Modifier13), "#0.00")
            Me.txtCondPrice14.Text = Format(recPrice.CondimentPrice(ePluModifiers.Modifier14), "#0.00")
            Me.txtCondPrice15.Text = Format(recPrice.CondimentPrice(ePluModifiers.Modifier15), "#0.00")
            Me.txtCondPrice16.Text = Format(recPrice.CondimentPrice(ePluModifiers.Modifier16), "#0.00")
            Me.txtCondPrice17.Text = Format(recPrice.CondimentPrice(ePluModifiers.Modifier17), "#0.00")
            Me.txtCondPrice18.Text = Format(recPrice.CondimentPrice(ePluModifiers.Modifier18), "#0.00")


        Else

            Me.txtModPrice1.Text = String.Empty
            Me.txtModPrice2.Text = String.Empty
            Me.txtModPrice3.Text = String.Empty
            Me.txtModPrice4.Text = String.Empty
            Me.txtModPrice5.Text = String.Empty
            Me.txtModPrice6.Text = String.Empty
            Me.txtModPrice7.Text = String.Empty
            Me.txtModPrice8.Text = String.Empty
            Me.txtModPrice9.Text = String.Empty
            Me.txtModPrice10.Text = String.Empty
            Me.txtModPrice11.Text = String.Empty
            Me.txtModPrice12.Text = String.Empty
            Me.txtModPrice13.Text = String.Empty
            Me.txtModPrice14.Text = String.Empty
            Me.txtModPrice15.Text = String.Empty
            Me.txtModPrice16.Text = String.Empty
            Me.txtModPrice17.Text = String.Empty
            Me.txtModPrice18.Text = String.Empty

            Me.txtCondPrice01.Text = String.Empty
            Me.txtCondPrice02.Text = String.Empty
            Me.txtCondPrice03.Text = String.Empty
            Me.txtCondPrice04.Text = String.Empty
            Me.txtCondPrice05.Text = String.Empty
            Me.txtCondPrice06.Text = String.Empty
            Me.txtCondPrice07.Text = String.Empty
            Me.txtCondPrice08.Text = String.Empty
            Me.txtCondPrice09.Text = String.Empty
            Me.txtCondPrice10.Text = String.Empty
            Me.txtCondPrice11.Text = String.Empty
            Me.txtCondPrice12.Text = String.Empty
            Me.txtCondPrice13.Text = String.Empty
            Me.txtCondPrice14.Text = String.Empty
            Me.txtCondPrice15.Text = String.Empty
            Me.txtCondPrice16.Text = String.Empty
            Me.txtCondPrice17.Text = String.Empty
            Me.txtCondPrice18.Text = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Copies the 36 price boxes into the cache entry for m_iCurrentPriceLevel, creating the entry
    ''' if the level had none. Nothing reaches the database here; SaveRecord writes the cache later.
    ''' </summary>
    Private Sub SavePrices()
        ' Level 0 or below means no level has been set up yet, so the boxes are not stored
        ' anywhere.
        If m_iCurrentPriceLevel > 0 Then
            Dim recPrice As cPluPricesRec

            If Me.m_arrPricesCache.ContainsKey(Me.m_iCurrentPriceLevel) = True Then
                recPrice = Me.m_arrPricesCache.Item(Me.m_iCurrentPriceLevel)
            Else
                ' A new record gets the PLU number and level now, because it was not read from the
                ' database and has no key otherwise.
                recPrice = New cPluPricesRec
                recPrice.m_lPluNo = m_lCurrentOffset
                recPrice.m_iPriceLevel = m_iCurrentPriceLevel
                Me.m_arrPricesCache.Add(Me.m_iCurrentPriceLevel, recPrice)
            End If

            recPrice.SetPrice(ePluModifiers.Modifier1, Me.txtModPrice1.DoubleValue)
            recPrice.SetPrice(ePluModifiers.Modifier2, Me.txtModPrice2.DoubleValue)
            recPrice.SetPrice(ePluModifiers.Modifier3, Me.txtModPrice3.DoubleValue)
            recPrice.SetPrice(ePluModifiers.Modifier4, Me.txtModPrice4.DoubleValue)
            recPrice.SetPrice(ePluModifiers.Modifier5, Me.txtModPrice5.DoubleValue)
            recPrice.SetPrice(ePluModifiers.Modifier6, Me.txtModPrice6.DoubleValue)
            recPrice.SetPrice(ePluModifiers.Modifier7, Me.txtModPrice7.DoubleValue)
            recPrice.SetPrice(ePluModifiers.Modifier8, Me.txtModPrice8.DoubleValue)
            recPrice.SetPrice(ePluModifiers.Modifier9, Me.txtModPrice9.DoubleValue)
            recPrice.SetPrice(ePluModifiers.Modifier10, Me.txtModPrice10.DoubleValue)
            recPrice.SetPrice(ePluModifiers.Modifier11, Me.txtModPrice11.DoubleValue)
            recPrice.SetPrice(ePluModifiers.Modifier12, Me.txtModPrice12.DoubleValue)
            recPrice.SetPrice(ePluModifiers.Modifier13, Me.txtModPrice13.DoubleValue)
            recPrice.SetPrice(ePluModifiers.Modifier14, Me.txtModPrice14.DoubleValue)
            recPrice.SetPrice(ePluModifiers.Modifier15, Me.txtModPrice15.DoubleValue)
            recPrice.SetPrice(ePluModifiers.Modifier16, Me.txtModPrice16.DoubleValue)
            recPrice.SetPrice(ePluModifiers.Modifier17, Me.txtModPrice17.DoubleValue)
            recPrice.SetPrice(ePluModifiers.Modifier18, Me.txtModPrice18.DoubleValue)

            recPrice.SetCondimentPrice(ePluModifiers.Modifier1, Me.txtCondPrice01.DoubleValue)
            recPrice.SetCondimentPrice(ePluModifiers.Modifier2, Me.txtCondPrice02.DoubleValue)
            recPrice.SetCondimentPrice(ePluModifiers.Modifier3, Me.txtCondPrice03.DoubleValue)
            recPrice.SetCondimentPrice(ePluModifiers.Modifier4, Me.txtCondPrice04.DoubleValue)
            recPrice.SetCondimentPrice(ePluModifiers.Modifier5, Me.txtCondPrice05.DoubleValue)
            recPrice.SetCondimentPrice(ePluModifiers.Modifier6, Me.txtCondPrice06.DoubleValue)
            recPrice.SetCondimentPrice(ePluModifiers.Modifier7, Me.txtCondPrice07.DoubleValue)
            recPrice.SetCondimentPrice(ePluModifiers.Modifier8, Me.txtCondPrice08.DoubleValue)
            recPrice.SetCondimentPrice(ePluModifiers.Modifier9, Me.txtCondPrice09.DoubleValue)
            recPrice.SetCondimentPrice(ePluModifiers.Modifier10, Me.txtCondPrice10.DoubleValue)
            recPrice.SetCondimentPrice(ePluModifiers.Modifier11, Me.txtCondPrice11.DoubleValue)
            recPrice.SetCondimentPrice(ePluModifiers.Modifier12, Me.txtCondPrice12.DoubleValue)
            recPrice.SetCondimentPrice(ePluModifiers.Modifier13, Me.txtCondPrice13.DoubleValue)
            recPrice.SetCondimentPrice(ePluModifiers.Modifier14, Me.txtCondPrice14.DoubleValue)
            recPrice.SetCondimentPrice(ePluModifiers.Modifier15, Me.txtCondPrice15.DoubleValue)
            recPrice.SetCondimentPrice(ePluModifiers.Modifier16, Me.txtCondPrice16.DoubleValue)
            recPrice.SetCondimentPrice(ePluModifiers.Modifier17, Me.txtCondPrice17.DoubleValue)
            recPrice.SetCondimentPrice(ePluModifiers.Modifier18, Me.txtCondPrice18.DoubleValue)

        End If
    End Sub

    ''' <summary>
    ''' Order matters: SavePrices runs while m_iCurrentPriceLevel still names the level being left,
    ''' so its edits go to that level; InitPrices then switches to the new selection. Swapping the
    ''' calls would file the old level's edits under the new level.
    ''' </summary>
    Private Sub comPriceLevel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comPriceLevel.SelectedIndexChanged
        SavePrices()
        InitPrices()
    End Sub

    ''' <summary>
    ''' Fills the lookup combos and modifier captions once per form instance. The PLU data itself is
    ''' loaded later by LoadRecord.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        Me.m_bDoesNotBroadcast = True

        Dim rstSalesGroups As New cSalesGroups
        Dim rstPrintGroups As New cPrintGroup
        Dim rstPricelevles As New cPricelevels
        Dim rstTrig As New cKeyboardHead
        Dim rstModifiers As New cModifiers
        Dim rstKeyboardGroups As New cKeyboardGroups
        Dim objRstPromptGroups As New cPrompGroupsHead
        Dim rstReasonCodes As New cReasonCodes

        rstPricelevles.InitCombo(comPriceLevel, "")

        ' Each of the ten trigger combos lists the main-keyboard entries plus a "<<NONE>>" choice.
        rstTrig.InitCombo(cKeyboardHeadRec.eKeyBoardType.MainKeyboard, Me.comTriggerList01, "<<NONE>>")
        rstTrig.InitCombo(cKeyboardHeadRec.eKeyBoardType.MainKeyboard, Me.comTriggerList02, "<<NONE>>")
        rstTrig.InitCombo(cKeyboardHeadRec.eKeyBoardType.MainKeyboard, Me.comTriggerList03, "<<NONE>>")
        rstTrig.InitCombo(cKeyboardHeadRec.eKeyBoardType.MainKeyboard, Me.comTriggerList04, "<<NONE>>")
        rstTrig.InitCombo(cKeyboardHeadRec.eKeyBoardType.MainKeyboard, Me.comTriggerList05, "<<NONE>>")
        rstTrig.InitCombo(cKeyboardHeadRec.eKeyBoardType.MainKeyboard, Me.comTriggerList06, "<<NONE>>")
        rstTrig.InitCombo(cKeyboardHeadRec.eKeyBoardType.MainKeyboard, Me.comTriggerList07, "<<NONE>>")
        rstTrig.InitCombo(cKeyboardHeadRec.eKeyBoardType.MainKeyboard, Me.comTriggerList08, "<<NONE>>")
        rstTrig.InitCombo(cKeyboardHeadRec.eKeyBoardType.MainKeyboard, Me.comTriggerList09, "<<NONE>>")
        rstTrig.InitCombo(cKeyboardHeadRec.eKeyBoardType.MainKeyboard, Me.comTriggerList10, "<<NONE>>")

        ' Captions come from the modifiers table by ModifierNo. Modifier numbers outside 1 to 18
        ' are skipped, and labels for numbers with no row keep their designer text.
        If rstModifiers.Find("", True) = True Then
            While rstModifiers.EOF = False
                Select Case rstModifiers.IntValue("ModifierNo")
                    Case 1
                        Me.lblModDesc1.Text = rstModifiers.StringValue("Description")
                    Case 2
                        Me.lblModDesc2.Text = rstModifiers.StringValue("Description")
                    Case 3
                        Me.lblModDesc3.Text = rstModifiers.StringValue("Description")
                    Case 4
                        Me.lblModDesc4.Text = rstModifiers.StringValue("Description")
                    Case 5
                        Me.lblModDesc5.Text = rstModifiers.StringValue("Description")
                    Case 6
                        Me.lblModDesc6.Text = rstModifiers.StringValue("Description")
                    Case 7
                        Me.lblModDesc7.Text = rstModifiers.StringValue("Description")
                    Case 8
                        Me.lblModDesc8.Text = rstModifiers.StringValue("Description")
                    Case 9
                        Me.lblModDesc9.Text = rstModifiers.StringValue("Description")
                    Case 10
                        Me.lblModDesc10.Text = rstModifiers.StringValue("Description")
                    Case 11
                        Me.lblModDesc11.Text = rstModifiers.StringValue("Description")
                    Case 12
                        Me.lblModDesc12.Text = rstModifiers.StringValue("Description")
                    Case 13
                        Me.lblModDesc13.Text = rstModifiers.StringValue("Description")
                    Case 14
                        Me.lblModDesc14.Text = rstModifiers.StringValue("Description")
                    Case 15
                        Me.lblModDesc15.Text = rstModifiers.StringValue("Description")
                    Case 16
                        Me.lblModDesc16.Text = rstModifiers.StringValue("Description")
                    Case 17
                        Me.lblModDesc17.Text = rstModifiers.StringValue("Description")
                    Case 18
                        Me.lblModDesc18.Text = rstModifiers.StringValue("Description")
                End Select
                rstModifiers.MoveNext()
            End While
        End If
        rstModifiers.Close()

    End Sub

    ''' <summary>
    ''' Writes the PLU row, the countdown stock record and every changed price level for
    ''' m_lCurrentOffset. It returns True on every path shown.
    ''' </summary>
    Public Overrides Function SaveRecord() As Boolean
        Dim m_StockRst As New cPluStock
        ' An existing PLU row is edited in place; otherwise a new row is added and keyed with the
        ' current PLU number.
        If m_rstPlu.Find("PluNo = " & m_lCurrentOffset, False) = True Then
            m_rstPlu.Edit()
        Else
            m_rstPlu.AddNew()
            m_rstPlu.SetFields("PluNo", m_lCurrentOffset)
        End If

        m_rstPlu.SetFields("Description", Me.txtDescription.Text)
        m_rstPlu.SetFields("AltKPDescription", Me.txtKPDescription.Text)
        m_rstPlu.SetFields("AltReceiptDescription", Me.txtReceiptDescription.Text)
        m_rstPlu.SetFields("SecondaryReceiptDesc", Me.txtSecondaryDescription.Text)
        m_rstPlu.SetFields("PluDisabled", Me.chkDisabled.Checked)

        m_rstPlu.SetFields("TriggerList01", Me.comTriggerList01.SelectedItemData())
        m_rstPlu.SetFields("TriggerList02", Me.comTriggerList02.SelectedItemData())
        m_rstPlu.SetFields("TriggerList03", Me.comTriggerList03.SelectedItemData())
        m_rstPlu.SetFields("TriggerList04", Me.comTriggerList04.SelectedItemData())
        m_rstPlu.SetFields("TriggerList05", Me.comTriggerList05.SelectedItemData())
        m_rstPlu.SetFields("TriggerList06", Me.comTriggerList06.SelectedItemData())
        m_rstPlu.SetFields("TriggerList07", Me.comTriggerList07.SelectedItemData())
        m_rstPlu.SetFields("TriggerList08", Me.comTriggerList08.SelectedItemData())
        m_rstPlu.SetFields("TriggerList09", Me.comTriggerList09.SelectedItemData())
        m_rstPlu.SetFields("TriggerList10", Me.comTriggerList10.SelectedItemData())
        ' SalesGroupNo is written only while the sales group combo is visible. When
        ' ShowSalesGroup(False) has hidden it, an edited PLU keeps its stored group and a new PLU
        ' gets none from this form.
        If Me.comSalesGroup.Visible = True Then
            m_rstPlu.SetFields("SalesGroupNo", Me.comSalesGroup.SelectedItemData())
        End If

        Dim recPluStock As cPluStockRec
        Dim eCountDownType As cPluStockRec.eNumCountDownType
        ' A PLU in a countdown group shares the group's stock record, keyed by the group number.
        ' Countdown changes made here then apply to the whole group, not just this PLU.
        Dim lGroupNoNo As Long = cPLUCountDownGroupsDet.FindGroupForPLU(m_lCurrentOffset)
        If lGroupNoNo > 0 Then
            eCountDownType = cPluStockRec.eNumCountDownType.CountDownGroup
            recPluStock = m_StockRst.FindCache(cPluStockRec.eNumCountDownType.CountDownGroup, lGroupNoNo)
        Else
            eCountDownType = cPluStockRec.eNumCountDownType.Plu
            recPluStock = m_StockRst.FindCache(cPluStockRec.eNumCountDownType.Plu, m_lCurrentOffset)
        End If
        m_rstPlu.Update()
        m_rstPlu.Close()

        ' Captures any unsaved edits in the visible price boxes into the cache before the cache is
        ' written below.
        SavePrices()

        ' With an existing stock record, it is rewritten only if one of the three countdown values
        ' differs. With none, a record is created only if a value is not at its default. For
        ' example, qty 10 stored and "12" typed triggers an update.
        Dim bUpdateStock As Boolean = False
        If Not recPluStock Is Nothing Then
            If recPluStock.m_bEnablePluCountdown <> Me.chkCountDownEnabled.Checked Then
                bUpdateStock = True
            End If
            ' Val reads the leading number of the text, so "" gives 0 and "5x" gives 5.
            If recPluStock.PluCountDownQty <> Val(Me.txtPluCountDownLevel.Text) Then
                bUpdateStock = True
            End If
            If recPluStock.m_bPhohibitSaleBelowZero <> Me.chkDisableWhenZero.Checked Then
                bUpdateStock = True
            End If
        Else
            If Me.chkCountDownEnabled.Checked = True Then
                bUpdateStock = True
            End If
            If Val(Me.txtPluCountDownLevel.Text) > 0 Then
                bUpdateStock = True
            End If
            If Me.chkDisableWhenZero.Checked = True Then
                bUpdateStock = True
            End If
            recPluStock = New cPluStockRec
        End If

        If bUpdateStock = True Then
            ' The key and type are set on every write, so a record created just above gets the
            ' same key used for the lookup.
            recPluStock.m_lOffset = If(lGroupNoNo > 0, lGroupNoNo, m_lCurrentOffset)
            recPluStock.m_eType = eCountDownType
            recPluStock.PluCountDownQty = Val(Me.txtPluCountDownLevel.Text)
            recPluStock.m_bPhohibitSaleBelowZero = Me.chkDisableWhenZero.Checked
            recPluStock.m_bEnablePluCountdown = Me.chkCountDownEnabled.Checked
            m_StockRst.UpdateRec(recPluStock)
        End If

        Dim recItem As DictionaryEntry
        Dim recPrice As cPluPricesRec
        Dim itemEnumerator As IDictionaryEnumerator
        itemEnumerator = m_arrPricesCache.GetEnumerator()
        While itemEnumerator.MoveNext()
            recItem = itemEnumerator.Current
            recPrice = recItem.Value
            ' Every cached level is stamped with the current PLU number before writing. Only
            ' records whose Changed flag is set are passed to WriteChanges.
            recPrice.m_lPluNo = m_lCurrentOffset
            If recPrice.Changed = True Then
                recPrice.WriteChanges(True)
            End If
        End While

        Return True

    End Function

    ''' <summary>
    ''' Hides the prices tab when bShow is False. True does nothing, so a removed tab is not
    ''' restored by calling again.
    ''' </summary>
    Public Sub ShowPrices(ByVal bShow As Boolean)
        If bShow = False Then
            Me.TabControl1.TabPages.Remove(Me.TabPage1)
        End If
    End Sub

    ''' <summary>
    ''' Same removal rule as ShowPrices, applied to the condiment lists tab.
    ''' </summary>
    Public Sub ShowCondiments(ByVal bShow As Boolean)
        If bShow = False Then
            Me.TabControl1.TabPages.Remove(Me.TabPageCondLists)
        End If
    End Sub

    ''' <summary>
    ''' The flag is inverted: True disables the main, receipt and secondary description boxes, and
    ''' False enables them. The KP description is handled separately by DisableEditKPDescription.
    ''' </summary>
    Public Sub DisableEditDescription(ByVal bDisableEditDescription As Boolean)
        Me.txtDescription.Enabled = bDisableEditDescription = False
        Me.txtReceiptDescription.Enabled = bDisableEditDescription = False
        Me.txtSecondaryDescription.Enabled = bDisableEditDescription = False
    End Sub

    Public Sub DisableEditKPDescription(ByVal bDisableEditKPDescription As Boolean)
        If bDisableEditKPDescription = True Then
            Me.txtKPDescription.Enabled = False
        Else
            Me.txtKPDescription.Enabled = True
        End If
    End Sub

    Public Property KeyboardText() As String
        Get
            Return txtKeyboardText.Text
        End Get
        Set(ByVal Value As String)
            txtKeyboardText.Text = Value
        End Set
    End Property

    Public Sub ShowEditKeyboardDescription(ByVal bShowEditKeyboardDescription As Boolean)
        Me.lblKeyboardText.Visible = bShowEditKeyboardDescription
        Me.txtKeyboardText.Visible = bShowEditKeyboardDescription
    End Sub

    ''' <summary>
    ''' Also decides whether SaveRecord writes SalesGroupNo, because that write is skipped while the
    ''' combo is hidden.
    ''' </summary>
    Public Sub ShowSalesGroup(ByVal bShow As Boolean)
        Me.lblSalesGroup.Visible = bShow
        Me.comSalesGroup.Visible = bShow
    End Sub

    ''' <summary>
    ''' Removes the stock tab when bShow is False. As with the other tabs, it cannot be brought back
    ''' by passing True.
    ''' </summary>
    Public Sub ShowPluStock(ByVal bShow As Boolean)
        If bShow = False Then
            Me.TabControl1.TabPages.Remove(Me.TabPage8)
        End If
    End Sub

    ''' <summary>
    ''' Loads the PLU numbered lOffset into every field. It sets m_lCurrentOffset, which SavePrices
    ''' and SaveRecord depend on, so it must run before either. szItemData is not used by the code
    ''' shown.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        m_lCurrentOffset = lOffset
        Me.txtOffset.Text = m_lCurrentOffset
        ' Prices are loaded before InitPrices runs at the end, so the cache is ready when the
        ' boxes are filled.
        LoadPrices()

        Dim rstSalesGroups As New cSalesGroups
        ' The sales group combo is refilled on each load, before the PLU's SalesGroupNo is
        ' selected in it.
        rstSalesGroups.InitCombo(comSalesGroup, "")

        If m_rstPlu.Find("PluNo = " & m_lCurrentOffset, True) = True Then
            Me.txtDescription.Text = m_rstPlu.StringValue("Description")
            Me.chkDisabled.Checked = m_rstPlu.BoolValue("PluDisabled")
            Me.txtKPDescription.Text = m_rstPlu.StringValue("AltKPDescription")
            Me.txtReceiptDescription.Text = m_rstPlu.StringValue("AltReceiptDescription")
            Me.txtSecondaryDescription.Text = m_rstPlu.StringValue("SecondaryReceiptDesc")

            Me.comTriggerList01.SelectedItemData = m_rstPlu.LongValue("TriggerList01")
            Me.comTriggerList02.SelectedItemData = m_rstPlu.LongValue("TriggerList02")
            Me.comTriggerList03.SelectedItemData = m_rstPlu.LongValue("TriggerList03")
            Me.comTriggerList04.SelectedItemData = m_rstPlu.LongValue("TriggerList04")
            Me.comTriggerList05.SelectedItemData = m_rstPlu.LongValue("TriggerList05")
            Me.comTriggerList06.SelectedItemData = m_rstPlu.LongValue("TriggerList06")
            Me.comTriggerList07.SelectedItemData = m_rstPlu.LongValue("TriggerList07")
            Me.comTriggerList08.SelectedItemData = m_rstPlu.LongValue("TriggerList08")
            Me.comTriggerList09.SelectedItemData = m_rstPlu.LongValue("TriggerList09")
            Me.comTriggerList10.SelectedItemData = m_rstPlu.LongValue("TriggerList10")

            Me.comSalesGroup.SelectedItemData = m_rstPlu.LongValue("SalesGroupNo")

        Else
            Me.txtDescription.Text = String.Empty
            Me.chkDisabled.Checked = False
            Me.txtKPDescription.Text = String.Empty
            Me.txtReceiptDescription.Text = String.Empty
            Me.txtSecondaryDescription.Text = String.Empty

            Me.comSalesGroup.SelectedItemData = 0
            Me.comTriggerList01.SelectedItemData = 0
            Me.comTriggerList02.SelectedItemData = 0
            Me.comTriggerList03.SelectedItemData = 0
            Me.comTriggerList04.SelectedItemData = 0
            Me.comTriggerList05.SelectedItemData = 0
            Me.comTriggerList06.SelectedItemData = 0
            Me.comTriggerList07.SelectedItemData = 0
            Me.comTriggerList08.SelectedItemData = 0
            Me.comTriggerList09.SelectedItemData = 0
            Me.comTriggerList10.SelectedItemData = 0

            Me.DELETEButtonVisible = False
        End If

        Dim rstPluStock As New cPluStock
        Dim recPluStock As cPluStockRec = Nothing
        Dim eCountDownType As cPluStockRec.eNumCountDownType
        ' Uses the same group-or-PLU lookup as SaveRecord, so the values shown are those that a
        ' save compares and rewrites.
        Dim lGroupNo As Long = cPLUCountDownGroupsDet.FindGroupForPLU(m_lCurrentOffset)
        If lGroupNo > 0 Then
            eCountDownType = cPluStockRec.eNumCountDownType.CountDownGroup
            recPluStock = rstPluStock.FindCache(eCountDownType, lGroupNo)
        Else
            eCountDownType = cPluStockRec.eNumCountDownType.Plu
            recPluStock = rstPluStock.FindCache(eCountDownType, m_lCurrentOffset)
        End If

        If Not recPluStock Is Nothing Then
            txtPluCountDownLevel.Text = recPluStock.PluCountDownQty
            chkCountDownEnabled.Checked = recPluStock.m_bEnablePluCountdown
            chkDisableWhenZero.Checked = recPluStock.m_bPhohibitSaleBelowZero
        Else
            txtPluCountDownLevel.Text = "0"
            chkCountDownEnabled.Checked = False
            chkDisableWhenZero.Checked = False
        End If

        ' InitPrices runs before the default price level is chosen. It takes m_iCurrentPriceLevel
        ' from whatever the combo currently selects and shows this PLU's prices for it.
        InitPrices()
        ' If assigning SelectedItemData raises SelectedIndexChanged, the handler first stores the
        ' boxes under the level set just above, then shows the default level.
        comPriceLevel.SelectedItemData = gblOptions.cThisECR.DefaultPriceLevel
        m_rstPlu.Close()
        ' Focus is also set in Load and Activated, so the description box is active however the
        ' form is reached.
        txtDescription.Focus()
        Return True
    End Function

    Private Sub frmEditPluFromMainKeyboard_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        txtDescription.Focus()
    End Sub

    Private Sub frmEditPluFromMainKeyboard_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtDescription.Focus()
    End Sub

    ''' <summary>
    ''' Delete is passed to DeleteRecord, which is not defined in this class.
    ''' </summary>
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnDeletePressed
        DeleteRecord()
    End Sub

    ''' <summary>
    ''' The Boolean from SaveRecord is ignored here.
    ''' </summary>
    Private Sub frmCID_OnOKPressed(ByVal sender As System.Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles MyBase.OnOKPressed
        SaveRecord()
    End Sub
End Class
