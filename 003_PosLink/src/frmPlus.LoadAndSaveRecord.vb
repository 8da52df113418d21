' Moves one PLU between the database and this form's controls. LoadRecord sets m_lCurrentOffset,
' rebuilds the dependent lists, tabs and trees, then fills the controls from the Plus, PluInfo,
' Barcodes and stock data; SaveRecord writes those controls back under the same number, and
' DeleteRecord removes the rows kept under it and refreshes the caches. The OK and Delete events
' route to SaveRecord and DeleteRecord. The two stepping buttons save first, build an ordered list
' of every PLU number once, then load the next or previous one, wrapping at either end.
' m_lOrigPrinterControlFlag holds the PLU's own printer flags apart from the control, which may be
' showing the sales group's flags instead.
Imports PosLink
Imports EposDatabase
Imports CustomControl.ListBoxEx
Imports CustomControl
Imports PosLink.mainModule

Namespace Global.PosLink
Partial Public Class frmPlus
    Inherits PosLink.frmProgramBase


#Region "Diet Suitabilitty"
    ''' <summary>
    ''' Reads this PLU's diet-suitability rows in Offset order and matches each row to the list item
    ''' whose ItemData equals its Offset. A "Yes" row sets the combo to index 1, sets that item's
    ''' toggle from IsDietarySuitabilityPresent and carries on with the next row. A "Not Specified"
    ''' or "No" row sets index 0 or 2 and stops reading altogether. Rows with no matching item are
    ''' skipped. Example: rows (1, Yes, True) then (2, No) leave item 1 toggled on and the combo at
    ''' index 2.
    ''' </summary>
    Private Sub LoadDietSuitability()

        Dim rstDS As New cPLUDietarySuitability

        If rstDS.Open("SELECT PLU, Offset, ContainsDietarySuitability, IsDietarySuitabilityPresent " &
                      "FROM PLUDietarySuitability WHERE PLU=" & m_lCurrentOffset & " " &
                      "ORDER BY Offset", True) Then

            ' Index 0 is the "Not Specified" position, so it is what a PLU with no rows shows;
            ' when Open fails, the combo is left as it was.
            comContainsDeitarySuitability.SelectedIndex = 0

            While rstDS.EOF = False

                For Each itm As CustomControl.RoundedListview.RoundedListViewItem In lstDietSuitability.GetItems

                    If cUtilities.ObjectToLong(itm.ItemData) = rstDS.LongValue("Offset") Then

                        If rstDS.StringValue("ContainsDietarySuitability") = "Yes" Then
                            comContainsDeitarySuitability.SelectedIndex = 1
                            itm.ToggleState = rstDS.BoolValue("IsDietarySuitabilityPresent")
                            Exit For
                        End If

                        If rstDS.StringValue("ContainsDietarySuitability") = "Not Specified" Then
                            comContainsDeitarySuitability.SelectedIndex = 0
                            ' Leaving the While here means that later "Yes" rows never reach their
                            ' items' toggles.
                            Exit While
                        End If

                        If rstDS.StringValue("ContainsDietarySuitability") = "No" Then
                            comContainsDeitarySuitability.SelectedIndex = 2
                            Exit While
                        End If

                        ' Any other value: the item was matched but nothing is set, so this moves
                        ' on to the next row.
                        Exit For

                    End If
                Next

                rstDS.MoveNext()

            End While

        End If

        ' Reached whether or not Open succeeded.
        rstDS.Close()

    End Sub
#End Region

#Region "Variants List"

    ''' <summary>
    ''' Lets the user pick a PLU to add as a variant of the current one. objListItem is assigned
    ''' only when the dialog returns OK with a number above zero that is not already in column 1.
    ''' The new row holds the variant PLU number in column 1 and its description in column 2.
    ''' </summary>
    Private Sub m_objVariantsList_OnAddRow(ByVal sender As Object, ByVal objListView As System.Windows.Forms.ListView, ByRef objListItem As cListHandler.cListItemRec) Handles m_objVariantsList.OnAddRow

        Dim frmChild As frmEnquiry
        frmChild = New frmEnquiry(frmEnquiry.eEnquiryType.ePlus, gblOptions.cThisECR, -1, -1, False, True, Nothing)
        Dim fsw As Size = cUtilities.ScaleDimensions(frmChild.Size, Me.ClientRectangle.Size, 150)
        Dim PluNo As Long = 0

        frmChild.Size = fsw
        frmChild.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        frmChild.ShowDialog(Me)

        If frmChild.DialogResult = System.Windows.Forms.DialogResult.OK Then
            Try
                ' Any exception while reading SelectedOffset is taken as no selection, which the
                ' check below then ignores.
                PluNo = frmChild.SelectedOffset
            Catch ex As Exception
                PluNo = 0
            End Try
        End If

        frmChild.Dispose()
        frmChild = Nothing

        If PluNo > 0 Then

            ' ColValExists returns something when column 1 already holds this PLU number, so a
            ' duplicate variant is refused and no row is supplied.
            If Not (m_objVariantsList.ColValExists(1, PluNo) Is Nothing) Then
                ShowError("Error", "Plu Already Exists")
                Exit Sub
            End If

            Dim objVarRec As New cPLUVariants.cPLUVariantsRec

            ' The record is not saved here; within this method it only supplies the description
            ' for column 2.
            objVarRec.m_lPluNo = m_lCurrentOffset
            objVarRec.m_lVariantPlu = PluNo
            objListItem = New cListHandler.cListItemRec
            objListItem.AddColItem(1, objVarRec.m_lVariantPlu)
            objListItem.AddColItem(2, objVarRec.GetDescription)

        End If

    End Sub

    ''' <summary>
    ''' Reopens the PLU enquiry on the row's current variant. OK with a different PLU that is not
    ''' already listed rewrites both columns. OK with the same PLU, or with 0, changes nothing, and
    ''' Abort removes the row. Example: a row holding 120 becomes 135 with 135's description when
    ''' 135 is picked and not yet listed; picking 120 again leaves it as it is.
    ''' </summary>
    Private Sub m_objVariantsList_OnEditRow(ByVal sender As Object, ByVal objListView As System.Windows.Forms.ListView, ByRef objListItem As System.Windows.Forms.ListViewItem) Handles m_objVariantsList.OnEditRow

        Dim objVarRec As New cPLUVariants.cPLUVariantsRec
        objVarRec.m_lVariantPlu = Me.m_objVariantsList.GetListValueLong(1, objListItem)

        Dim frmChild As frmEnquiry
        frmChild = New frmEnquiry(frmEnquiry.eEnquiryType.ePlus, gblOptions.cThisECR, objVarRec.m_lVariantPlu, -1, False, True, Nothing)
        Dim fsw As Size = cUtilities.ScaleDimensions(frmChild.Size, Me.ClientRectangle.Size, 150)
        Dim PluNo As Long = 0

        frmChild.Size = fsw
        frmChild.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        frmChild.ShowDialog(Me)

        If frmChild.DialogResult = System.Windows.Forms.DialogResult.OK Then
            Try
                PluNo = frmChild.SelectedOffset
            Catch ex As Exception
                PluNo = 0
            End Try

            ' Excluding the row's own number keeps the duplicate check from matching the row being
            ' edited.
            If (PluNo > 0 AndAlso PluNo <> objVarRec.m_lVariantPlu) Then
                If Not (m_objVariantsList.ColValExists(1, PluNo) Is Nothing) Then
                    ShowError("Error", "Plu Already Exists")
                Else
                    objVarRec.m_lVariantPlu = PluNo
                    m_objVariantsList.SetListValue(1, objVarRec.m_lVariantPlu, objListItem)
                    m_objVariantsList.SetListValue(2, objVarRec.GetDescription, objListItem)
                End If
            End If
        End If

        ' DialogResult is still read from the form here, so this check must stay before the
        ' Dispose below.
        If frmChild.DialogResult = System.Windows.Forms.DialogResult.Abort Then
            Me.m_objVariantsList.RemoveItem(objListItem)
        End If

        frmChild.Dispose()
        frmChild = Nothing

    End Sub

#End Region

    ''' <summary>
    ''' Shows the PLU numbered lOffset. m_lCurrentOffset must be set before the helpers run, since
    ''' LoadDietSuitability and the queries below filter on it, and LoadDietSuitability can only
    ''' match items already present in lstDietSuitability. Every path that completes returns True.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        m_lCurrentOffset = lOffset

        txtOffset.Text = m_lCurrentOffset

        InitDietSuitability()

        LoadPrices()

        InitBaskets()

        InitDietRequirements()

        InitTaxTree()

        SetControls()

        LoadDietSuitability()

        LoadAllergens()


        ' A single filter field, so the variants list loads only the rows whose PluNo equals
        ' lOffset.
        Dim objFields(0) As cListHandler.FieldDef

        objFields(0) = New cListHandler.FieldDef("PluNo", lOffset, False)

        m_objVariantsList.LoadListView(objFields)

        Me.txtModPrice1.MaxLength = 8

        ' Reset here because the not-found branch below leaves both priority printers alone, so a
        ' new PLU shows 0 rather than the previous PLU's choice.
        comPriorityKPPrinter.SelectedItemData = 0

        comPriorityKVPrinter.SelectedItemData = 0

        ' With category tax rates off, the tax code combo is hidden and the tax-groups tab stays.
        ' With them on, the tax code combo is shown and the tax-groups tab is removed.
        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.EnableCategoryTaxRates) = False Then
            comTaxCode.Visible = False
            Me.lblTaxRate.Text = "System Is Set To Use Tax Groups"
            Me.lblTaxRate.AutoSize = True
            Me.lblTaxRate.ForeColor = System.Drawing.Color.Red
        Else
            comTaxCode.Visible = True
            Me.lblTaxRate.Text = "Tax Rate:"
            TabControl1.TabPages.Remove(TabTaxGroups)
        End If

        ' Method 0 keeps only the diet-requirements tab, method 1 keeps the suitability and
        ' allergen tabs, and any other value removes all three.
        Select Case (cGlobalOptions.GetOption.m_eAllergenAndDietarySuitabilityMethod)
            Case 0
                TabControl1.TabPages.Remove(tabDietarySuitability)
                TabControl1.TabPages.Remove(tabAllergens)
            Case 1
                TabControl1.TabPages.Remove(tabDietReq)
            Case Else
                TabControl1.TabPages.Remove(tabDietReq)
                TabControl1.TabPages.Remove(tabDietarySuitability)
                TabControl1.TabPages.Remove(tabAllergens)
        End Select

        ' When the PLU exists, its fields fill the controls and Copy and Delete are offered.
        ' Otherwise the listed controls get defaults and Delete is hidden.
        If m_rstPlu.Find("PluNo = " & m_lCurrentOffset, True) Then

            COPYButtonVisible = True
            DELETEButtonVisible = True

            txtDescription.Text = m_rstPlu.StringValue("Description")
            txtSecondaryDescription.Text = m_rstPlu.StringValue("SecondaryReceiptDesc")
            txtKPDescription.Text = m_rstPlu.StringValue("AltKPDescription")
            txtReceiptDescription.Text = m_rstPlu.StringValue("AltReceiptDescription")
            chkDisabled.Checked = m_rstPlu.BoolValue("PluDisabled")

            txtAgeLimit.Text = m_rstPlu.Fields("AgeLimit")
            comRoomChargeCode.SelectedItemData = m_rstPlu.Fields("RoomChargeCode")

            txtMaxQtyPerSale.Text = m_rstPlu.LongValue("MaxQtyPerSale")

            txtEmployeePointsValue.Text = m_rstPlu.LongValue("EmployeePoints")

            txtMinMultiPly.Text = m_rstPlu.Fields("MinMultiPly")
            txtMaxMultiPly.Text = m_rstPlu.Fields("MaxMultiPly")
            txtBonusPoints.Text = m_rstPlu.IntValue("BonusPoints")
            txtNonLoopCondimentAfterXItems.Text = m_rstPlu.Fields("NonLoopCondimentAfterXItems")
            txtReportQtyFactor.Text = m_rstPlu.LongValue("ReportQtyFactor")
            txtCoversQtyFactor.Text = m_rstPlu.DoubleValue("CoversFactor")

            txtModifier1Prefix.Text = m_rstPlu.StringValue("Modifier1Prefix")
            txtModifier1Suffix.Text = m_rstPlu.StringValue("Modifier1Suffix")

            comSalesGroup.SelectedItemData = m_rstPlu.Fields("SalesGroupNo")
            comPrintGroup.SelectedItemData = m_rstPlu.Fields("PrintGroupNo")
            comKeyboardGroup.SelectedItemData = m_rstPlu.Fields("KeybGroup")
            comPromptGroup.SelectedItemData = m_rstPlu.Fields("PromptGroup")

            comQSRItemType.SelectedItemData = m_rstPlu.IntValue("QSRItemType")

            chkIsMealDeal.Checked = m_rstPlu.BoolValue("IsMealDeal")

            txtShelfLife.Text = m_rstPlu.IntValue("ShelfLife")

            comTaxCode.SelectedItemData = m_rstPlu.IntValue("TaxCode")
            comDRSValue.SelectedItemData = m_rstPlu.IntValue("DRSValue")
            comPlayLinkGroup.SelectedItemData = m_rstPlu.IntValue("PlayLinkGroup")
            comTriggerList01.SelectedItemData = m_rstPlu.Fields("TriggerList01")
            comTriggerList02.SelectedItemData = m_rstPlu.Fields("TriggerList02")
            comTriggerList03.SelectedItemData = m_rstPlu.Fields("TriggerList03")
            comTriggerList04.SelectedItemData = m_rstPlu.Fields("TriggerList04")
            comTriggerList05.SelectedItemData = m_rstPlu.Fields("TriggerList05")
            comTriggerList06.SelectedItemData = m_rstPlu.Fields("TriggerList06")
            comTriggerList07.SelectedItemData = m_rstPlu.Fields("TriggerList07")
            comTriggerList08.SelectedItemData = m_rstPlu.Fields("TriggerList08")
            comTriggerList09.SelectedItemData = m_rstPlu.Fields("TriggerList09")
            comTriggerList10.SelectedItemData = m_rstPlu.Fields("TriggerList10")

            txtChargeTime.Text = m_rstPlu.LongValue("ChargeTime")
            txtCookingTimeMins.Text = m_rstPlu.DoubleValue("CookingTimeMins")

            comCreditPluType.SelectedItemData = m_rstPlu.IntValue("CreditPluType")

            KPFlags.Flag = m_rstPlu.Fields("KPFlag")
            KVFlags.Flag = m_rstPlu.Fields("KVFlag")
            Flags1.Flag = m_rstPlu.Fields("Flag1")
            Flags2.Flag = m_rstPlu.Fields("Flag2")
            PrinterControlFlags.Flag = m_rstPlu.Fields("PrinterFlags")

            ' Stored before UsePrinterControlFlags is selected just below, because that combo's
            ' change handler restores the control from this value.
            m_lOrigPrinterControlFlag = m_rstPlu.Fields("PrinterFlags")

            txtTicketsToPrint.Text = m_rstPlu.IntValue("TicketsToPrint")

            comPrinterControlFlagsFrom.SelectedItemData = m_rstPlu.IntValue("UsePrinterControlFlags")

            comPriorityKPPrinter.SelectedItemData = m_rstPlu.IntValue("PriorityPrinter")

            comPriorityKVPrinter.SelectedItemData = m_rstPlu.IntValue("KVPriorityPrinter")

            txtMinOpenValue.Text = m_rstPlu.DoubleValue("MinOpenValue")
            txtMaxOpenValue.Text = m_rstPlu.DoubleValue("MaxOpenValue")

            comPluOptionsList.SelectedItemData = m_rstPlu.LongValue("PluOptionsList")


        Else

            comPluOptionsList.SelectedItemData = 0

            txtChargeTime.Text = "0"
            txtCookingTimeMins.Text = "0"

            txtMinOpenValue.Text = "0.00"
            txtMaxOpenValue.Text = "0.00"

            DELETEButtonVisible = False

            comPrintGroup.SelectedItemData = 0
            comKeyboardGroup.SelectedItemData = 0
            comPromptGroup.SelectedItemData = 0
            comQSRItemType.SelectedItemData = 0
            comTaxCode.SelectedItemData = 0
            comDRSValue.SelectedItemData = 0
            comPlayLinkGroup.SelectedItemData = 0

            comTriggerList01.SelectedItemData = 0
            comTriggerList02.SelectedItemData = 0
            comTriggerList03.SelectedItemData = 0
            comTriggerList04.SelectedItemData = 0
            comTriggerList05.SelectedItemData = 0
            comTriggerList06.SelectedItemData = 0
            comTriggerList07.SelectedItemData = 0
            comTriggerList08.SelectedItemData = 0
            comTriggerList09.SelectedItemData = 0
            comTriggerList10.SelectedItemData = 0

            txtTicketsToPrint.Text = "0"

            comCreditPluType.SelectedItemData = 0

            comPrinterControlFlagsFrom.SelectedItemData = 0

            txtMinMultiPly.Text = "0"
            txtMaxMultiPly.Text = "0"
            txtBonusPoints.Text = "0"
            txtNonLoopCondimentAfterXItems.Text = "0"

            comRoomChargeCode.SelectedItemData = 0

        End If


        'report qty tracking
        Dim objPLUStock As New cPluStock

        InitPluOptions()

        Dim objPLUStockRec As cPluStockRec
        Dim lGroupNumber As Long

        ' A PLU that belongs to a countdown group shows the group's stock record. Example: PLU 42
        ' in group 3 reads FindCache(Group, 3); a PLU in no group reads its own record.
        lGroupNumber = cPLUCountDownGroupsDet.FindGroupForPLU(m_lCurrentOffset)

        If (lGroupNumber > 0) Then
            objPLUStockRec = objPLUStock.FindCache(cPluStockRec.eNumCountDownType.Group, lGroupNumber)
        Else
            objPLUStockRec = objPLUStock.FindCache(cPluStockRec.eNumCountDownType.Plu, m_lCurrentOffset)
        End If


        ' No cached record shows as a zero level with both boxes cleared.
        If objPLUStockRec IsNot Nothing Then

            txtPluCountDownLevel.Text = objPLUStockRec.PluCountDownQty
            chkCountDownEnabled.Checked = objPLUStockRec.m_bEnablePluCountdown
            chkDisableWhenZero.Checked = objPLUStockRec.m_bPhohibitSaleBelowZero

        Else

            txtPluCountDownLevel.Text = "0"
            chkCountDownEnabled.Checked = False
            chkDisableWhenZero.Checked = False

        End If

        ' Cleared first so that a PLU with no PluInfo row does not keep showing the notes and
        ' image of the record loaded before it.
        txtNotes.Text = String.Empty
        comImage.SelectedItemData = String.Empty

        If m_rstPluInfo.Open("Select PluNotes,PluImage From PluInfo Where PluNo = " & m_lCurrentOffset, True) Then
            If (m_rstPluInfo.EOF = False) Then
                txtNotes.Text = m_rstPluInfo.Fields("PluNotes")
                comImage.SelectedItemData = m_rstPluInfo.Fields("PluImage")
            End If
        End If

        InitPrices()

        ' Price level 1 is selected after InitPrices, so the prices view always opens on level 1.
        comPriceLevel.SelectedItemData = 1

        ' Both recordsets are closed here, and SaveRecord opens them again for writing.
        m_rstPlu.Close()
        m_rstPluInfo.Close()

        ' Emptied before refilling so that stepping between PLUs does not mix their barcodes.
        ListBoxExBarcodes.Items.Clear()

        If (m_rstBarCodes.Find(("PluNo  = " & m_lCurrentOffset), True)) Then
            While (m_rstBarCodes.EOF = False)
                Dim objBarcodeRecord As New ListBoxExItem
                objBarcodeRecord.SetItem(1, 1, m_rstBarCodes.StringValue("Barcode"))
                Me.ListBoxExBarcodes.Items.Add(objBarcodeRecord)
                Call m_rstBarCodes.MoveNext()
            End While
        End If

        m_rstBarCodes.Close()

        txtDescription.Focus()

        ' The on-screen keyboard is bound to the notes box in multi-line mode.
        NotesInputKeyboard.FocusControl = txtNotes
        NotesInputKeyboard.MultiLine = True

        Return True

    End Function

    ''' <summary>
    ''' Writes what LoadRecord shows: the PLU's row, its prices at every level shown, its stock
    ''' countdown, notes and image, barcodes, variants, and its diet, allergen, basket and tax links.
    ''' </summary>
    Public Overrides Function SaveRecord() As Boolean
        ' Edits the existing Plus row when one is found; otherwise adds one keyed by the current
        ' number. The same pattern is used for PluInfo below.
        If m_rstPlu.Open("SELECT * FROM Plus WHERE PLUNo=@p0", False, m_lCurrentOffset) AndAlso m_rstPlu.EOF = False Then
            m_rstPlu.Edit()
        Else
            m_rstPlu.AddNew()
            m_rstPlu.SetFields("PLUNo", m_lCurrentOffset)
        End If

        m_rstPlu.SetFields("Description", txtDescription.Text)
        m_rstPlu.SetFields("SecondaryReceiptDesc", txtSecondaryDescription.Text)
        m_rstPlu.SetFields("AltKPDescription", txtKPDescription.Text)
        m_rstPlu.SetFields("AltReceiptDescription", txtReceiptDescription.Text)
        m_rstPlu.SetFields("PluDisabled", chkDisabled.Checked)
        m_rstPlu.SetFields("AgeLimit", txtAgeLimit.IntValue)
        m_rstPlu.SetFields("RoomChargeCode", comRoomChargeCode.SelectedItemData)
        m_rstPlu.SetFields("MaxQtyPerSale", txtMaxQtyPerSale.LongValue)
        m_rstPlu.SetFields("EmployeePoints", txtEmployeePointsValue.LongValue)
        m_rstPlu.SetFields("MinMultiPly", txtMinMultiPly.IntValue)
        m_rstPlu.SetFields("MaxMultiPly", txtMaxMultiPly.IntValue)
        m_rstPlu.SetFields("BonusPoints", txtBonusPoints.IntValue)
        m_rstPlu.SetFields("NonLoopCondimentAfterXItems", txtNonLoopCondimentAfterXItems.IntValue)
        m_rstPlu.SetFields("ReportQtyFactor", txtReportQtyFactor.LongValue)
        m_rstPlu.SetFields("CoversFactor", txtCoversQtyFactor.DoubleValue)
        m_rstPlu.SetFields("Modifier1Prefix", txtModifier1Prefix.Text)
        m_rstPlu.SetFields("Modifier1Suffix", txtModifier1Suffix.Text)
        m_rstPlu.SetFields("SalesGroupNo", comSalesGroup.SelectedItemData)
        m_rstPlu.SetFields("PrintGroupNo", comPrintGroup.SelectedItemData)
        m_rstPlu.SetFields("KeybGroup", comKeyboardGroup.SelectedItemData)
        m_rstPlu.SetFields("PromptGroup", comPromptGroup.SelectedItemData)
        m_rstPlu.SetFields("QSRItemType", comQSRItemType.SelectedItemData)
        m_rstPlu.SetFields("IsMealDeal", chkIsMealDeal.Checked)
        m_rstPlu.SetFields("ShelfLife", txtShelfLife.IntValue)
        m_rstPlu.SetFields("TaxCode", comTaxCode.SelectedItemData)
        m_rstPlu.SetFields("DRSValue", comDRSValue.SelectedItemData)
        m_rstPlu.SetFields("PlayLinkGroup", comPlayLinkGroup.SelectedItemData)
        Dim arrTriggers() As ComboBoxEx = {comTriggerList01, comTriggerList02, comTriggerList03, comTriggerList04, comTriggerList05,
                                           comTriggerList06, comTriggerList07, comTriggerList08, comTriggerList09, comTriggerList10}
        ' Example: iList 1 writes arrTriggers(0) to "TriggerList01", and iList 10 writes
        ' arrTriggers(9) to "TriggerList10".
        For iList As Integer = 1 To arrTriggers.Length
            m_rstPlu.SetFields("TriggerList" & iList.ToString("00"), arrTriggers(iList - 1).SelectedItemData)
        Next
        m_rstPlu.SetFields("ChargeTime", txtChargeTime.LongValue)
        m_rstPlu.SetFields("CookingTimeMins", txtCookingTimeMins.DoubleValue)
        m_rstPlu.SetFields("CreditPluType", comCreditPluType.SelectedItemData)
        m_rstPlu.SetFields("KPFlag", KPFlags.Flag)
        m_rstPlu.SetFields("KVFlag", KVFlags.Flag)
        m_rstPlu.SetFields("Flag1", Flags1.Flag)
        m_rstPlu.SetFields("Flag2", Flags2.Flag)
        ' The PLU's own flags; the control shows the sales group's while those are used.
        m_rstPlu.SetFields("PrinterFlags", m_lOrigPrinterControlFlag)
        m_rstPlu.SetFields("TicketsToPrint", txtTicketsToPrint.IntValue)
        m_rstPlu.SetFields("UsePrinterControlFlags", comPrinterControlFlagsFrom.SelectedItemData)
        m_rstPlu.SetFields("PriorityPrinter", comPriorityKPPrinter.SelectedItemData)
        m_rstPlu.SetFields("KVPriorityPrinter", comPriorityKVPrinter.SelectedItemData)
        m_rstPlu.SetFields("MinOpenValue", txtMinOpenValue.DoubleValue)
        m_rstPlu.SetFields("MaxOpenValue", txtMaxOpenValue.DoubleValue)
        m_rstPlu.SetFields("PluOptionsList", comPluOptionsList.SelectedItemData)
        ' Only the Plus update decides the return value; the results of the writes that follow are
        ' not folded in.
        Dim bSaved As Boolean = m_rstPlu.Update()
        m_rstPlu.Close()
        ' The cached copy is dropped so that the next read sees the row just written.
        m_rstPlu.RemoveCacheRec(m_lCurrentOffset)

        ' The level on show is not in the cache until SavePrices copies it there.
        SavePrices()
        ' Each cached price level is stamped with the current PLU number, and only levels marked
        ' Changed are written.
        For Each recPrice As cPluPricesRec In m_arrPricesCache.Values
            recPrice.m_lPluNo = m_lCurrentOffset
            If recPrice.Changed Then recPrice.WriteChanges(True)
        Next

        ' The countdown is kept on the PLU's group when it has one, as LoadRecord reads it.
        Dim lGroupNumber As Long = cPLUCountDownGroupsDet.FindGroupForPLU(m_lCurrentOffset)
        Dim eType As cPluStockRec.eNumCountDownType = If(lGroupNumber > 0, cPluStockRec.eNumCountDownType.Group, cPluStockRec.eNumCountDownType.Plu)
        Dim objStockRec As cPluStockRec = m_rstPluStock.FindCache(eType, If(lGroupNumber > 0, lGroupNumber, m_lCurrentOffset))
        ' A stock record is written if one already exists or if any countdown control differs from
        ' its default. Example: countdown off, level 0 and prohibit unchecked, with no existing
        ' record, writes nothing.
        If objStockRec IsNot Nothing OrElse chkCountDownEnabled.Checked OrElse txtPluCountDownLevel.DoubleValue <> 0 OrElse chkDisableWhenZero.Checked Then
            If objStockRec Is Nothing Then objStockRec = New cPluStockRec
            objStockRec.m_eType = eType
            objStockRec.m_lOffset = If(lGroupNumber > 0, lGroupNumber, m_lCurrentOffset)
            objStockRec.PluCountDownQty = txtPluCountDownLevel.DoubleValue
            objStockRec.m_bEnablePluCountdown = chkCountDownEnabled.Checked
            objStockRec.m_bPhohibitSaleBelowZero = chkDisableWhenZero.Checked
            m_rstPluStock.UpdateRec(objStockRec)
        End If

        If m_rstPluInfo.Open("SELECT * FROM PluInfo WHERE PluNo=@p0", False, m_lCurrentOffset) AndAlso m_rstPluInfo.EOF = False Then
            m_rstPluInfo.Edit()
        Else
            m_rstPluInfo.AddNew()
            m_rstPluInfo.SetFields("PluNo", m_lCurrentOffset)
        End If
        m_rstPluInfo.SetFields("PluNotes", txtNotes.Text)
        m_rstPluInfo.SetFields("PluImage", comImage.SelectedItemData)
        m_rstPluInfo.Update()
        m_rstPluInfo.Close()
        m_rstPluInfo.RemoveCacheRec(m_lCurrentOffset)

        ' The barcode list stands for all of the PLU's barcodes.
        m_rstBarCodes.Open("DELETE FROM Barcodes WHERE PLUNo=@p0", False, m_lCurrentOffset)
        ' Each list item's text at (1, 1) becomes one Barcodes row, and Cache then reloads the
        ' barcode cache from the table.
        For Each objItem As ListBoxExItem In ListBoxExBarcodes.Items
            m_rstBarCodes.AddNew()
            m_rstBarCodes.SetFields("PLUNo", m_lCurrentOffset)
            m_rstBarCodes.SetFields("BarCode", cUtilities.ObjectToString(objItem.Item(1, 1)))
            m_rstBarCodes.Update()
        Next
        m_rstBarCodes.Close()
        m_rstBarCodes.Cache()

        ' The variants, diet, allergen, basket and tax-link savers run after the main row, so
        ' their results do not affect bSaved.
        m_objVariantsList.SaveListView()
        SaveDietSuitability()
        SaveAllergens()
        SaveDietReq()
        SaveBasketStatus()
        SaveTaxGroupLinks()

        Return bSaved
    End Function

    ''' <summary>Deletes the PLU's row with the prices, notes, barcodes and variants kept under its number.</summary>
    Public Overrides Function DeleteRecord() As Boolean
        ' Only the Plus delete sets the result; the other deletes run whatever it returns. The
        ' barcode cache is reloaded as a whole instead of dropping a single entry.
        DeleteRecord = m_rstPlu.Open("DELETE FROM Plus WHERE PLUNo=@p0", False, m_lCurrentOffset)
        m_rstPluPrices.Open("DELETE FROM PluPrices WHERE PLUNo=@p0", False, m_lCurrentOffset)
        m_rstPluInfo.Open("DELETE FROM PluInfo WHERE PluNo=@p0", False, m_lCurrentOffset)
        m_rstBarCodes.Open("DELETE FROM Barcodes WHERE PLUNo=@p0", False, m_lCurrentOffset)
        m_rstVariants.Open("DELETE FROM PLUVariants WHERE PLUNo=@p0", False, m_lCurrentOffset)

        m_rstPlu.RemoveCacheRec(m_lCurrentOffset)
        m_rstPluPrices.RemoveCacheRec(m_lCurrentOffset)
        m_rstPluInfo.RemoveCacheRec(m_lCurrentOffset)
        m_rstBarCodes.Cache()
    End Function

    ''' <summary>
    ''' Pressing Delete removes the rows straight away; DeleteRecord's result is not used here.
    ''' </summary>
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub

    ''' <summary>
    ''' OK saves through SaveRecord; its result is not checked here.
    ''' </summary>
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub

    ''' <summary>
    ''' Picks an image through the selection dialog. An empty returned path leaves the current image
    ''' unchanged.
    ''' </summary>
    Private Sub FsButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FsButton1.Click

        Dim frmChild As New frmImageSelect
        Dim szImagePath As String

        frmChild.ShowDialog()

        If frmChild.DialogResult = System.Windows.Forms.DialogResult.OK Then
            szImagePath = frmChild.ReturnString
            If szImagePath.Length > 0 Then
                comImage.SelectedItemData = szImagePath
            End If
        End If

        frmChild.Dispose()
        frmChild = Nothing

    End Sub

    ''' <summary>
    ''' Each change first shows the PLU's own flags with the control enabled. ItemData 1 instead
    ''' shows the selected sales group's flags read-only, falling back to the PLU's own flags when
    ''' that group is not cached. With no sales group selected, group 0 is looked up.
    ''' </summary>
    Private Sub comPrinterControlFlagsFrom_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comPrinterControlFlagsFrom.SelectedIndexChanged

        Dim oSelectedItem As ComboBoxExItem = comPrinterControlFlagsFrom.SelectedItem

        PrinterControlFlags.Flag = m_lOrigPrinterControlFlag
        PrinterControlFlags.Enabled = True

        If (Not oSelectedItem Is Nothing) Then
            If (oSelectedItem.ItemData = 1) Then
                Dim objRec As cSalesGroupRec
                Dim objSalesGroups As New cSalesGroups

                Dim lSalesGroup As Long = 0

                Dim oCBItem As ComboBoxExItem = comSalesGroup.SelectedItem

                If (Not oCBItem Is Nothing) Then
                    lSalesGroup = oCBItem.ItemData
                End If

                objRec = objSalesGroups.FindCache(CInt(lSalesGroup))

                If Not objRec Is Nothing Then
                    PrinterControlFlags.Flag = objRec.PrinterControlFlags.Flag
                Else
                    PrinterControlFlags.Flag = m_lOrigPrinterControlFlag
                End If

                PrinterControlFlags.Enabled = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Flag edits made in the control become the PLU's own flags that SaveRecord writes.
    ''' </summary>
    Private Sub PrinterControlFlags_OnFlagChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrinterControlFlags.OnFlagChange
        m_lOrigPrinterControlFlag = PrinterControlFlags.Flag
    End Sub

    ''' <summary>
    ''' Saves, then steps to the next PLU by number. The ordered number list is built on the first
    ''' step only and kept in m_arrOffsets for later steps. Because SaveRecord runs first, the
    ''' current PLU is already in Plus when the list is built, so its position can be found.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        SaveRecord()

        If m_arrOffsets Is Nothing Then
            m_rstPlu.OrderBy = "PLUNO"
            If m_rstPlu.Find("", True) Then
                While m_rstPlu.EOF = False
                    If m_arrOffsets Is Nothing Then
                        m_arrOffsets = New ArrayList
                    End If
                    Dim iIndex As Integer = m_arrOffsets.Add(m_rstPlu.LongValue("PLUNO"))
                    If m_rstPlu.LongValue("PLUNO") = m_lCurrentOffset Then
                        m_iCurrentPOS = iIndex
                    End If
                    m_rstPlu.MoveNext()
                End While
            End If
            m_rstPlu.Close()
        End If

        ' Wraps from the last PLU to the first. Example: numbers [5, 9, 12] at position 2 go to
        ' -1, then 0, and PLU 5 is loaded.
        If m_iCurrentPOS >= m_arrOffsets.Count - 1 Then
            m_iCurrentPOS = -1
        End If

        m_iCurrentPOS += 1
        m_lCurrentOffset = m_arrOffsets(m_iCurrentPOS)
        LoadRecord(m_lCurrentOffset, String.Empty)
    End Sub

    ''' <summary>
    ''' Saves, then steps to the previous PLU using the same shared number list as the next button.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        SaveRecord()

        If m_arrOffsets Is Nothing Then
            m_rstPlu.OrderBy = "PLUNO"
            If m_rstPlu.Find("", True) Then
                While m_rstPlu.EOF = False
                    If m_arrOffsets Is Nothing Then
                        m_arrOffsets = New ArrayList
                    End If
                    Dim iIndex As Integer = m_arrOffsets.Add(m_rstPlu.LongValue("PLUNO"))
                    If m_rstPlu.LongValue("PLUNO") = m_lCurrentOffset Then
                        m_iCurrentPOS = iIndex
                    End If
                    m_rstPlu.MoveNext()
                End While
            End If
            m_rstPlu.Close()
        End If

        ' Wraps from the first PLU to the last. Example: numbers [5, 9, 12] at position 0 go to 3,
        ' then 2, and PLU 12 is loaded.
        If m_iCurrentPOS < 1 Then
            m_iCurrentPOS = m_arrOffsets.Count
        End If

        m_iCurrentPOS -= 1
        m_lCurrentOffset = m_arrOffsets(m_iCurrentPOS)
        LoadRecord(m_lCurrentOffset, String.Empty)
    End Sub

    ''' <summary>
    ''' Adds a seating-area rule beneath the selected tax-group link node. This needs at least one
    ''' tax group and one seating area cached, plus a selected node that has a parent. The new
    ''' record takes its link type and item offset from the selected link. OK with a valid record
    ''' adds a blue child node, and Abort removes the selected node.
    ''' </summary>
    Private Sub btnaddRule_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnaddRule.Click

        If (cTaxGroupsHeader.CacheCount = 0) Then
            Dim frmChild As New frmMsgBox("Error", "No Tax Groups Defined")
            frmChild.initOK()
            frmChild.ShowDialog()
            frmChild.Dispose()
            Exit Sub
        End If

        If cSeatingAreas.CacheCount = 0 Then
            Dim frmChild As New frmMsgBox("Error", "No Seating Areas Defined")
            frmChild.initOK()
            frmChild.ShowDialog()
            frmChild.Dispose()
            Exit Sub
        End If


        Dim lastParentNode As TreeNode
        Dim lastNode As TreeNode

        If treeTaxGroupLinks.SelectedNode Is Nothing Then
            Dim frmChild As New frmMsgBox("Error", "Select A Item From The Tree")
            frmChild.initOK()
            frmChild.ShowDialog()
            frmChild.Dispose()
            Exit Sub
        Else
            lastParentNode = treeTaxGroupLinks.SelectedNode.Parent
            lastNode = treeTaxGroupLinks.SelectedNode
        End If

        ' Any other selection, such as a root node or a node of another type, adds nothing; focus
        ' still returns to the tree.
        If lastNode IsNot Nothing AndAlso lastNode.Tag IsNot Nothing AndAlso lastParentNode IsNot Nothing AndAlso TypeOf lastNode.Tag Is cTaxGroupLinks.cTaxGroupsLinksTreeRec Then

            Dim taxGroupTreeRec As cTaxGroupLinks.cTaxGroupsLinksTreeRec = DirectCast(lastNode.Tag, cTaxGroupLinks.cTaxGroupsLinksTreeRec)

            If taxGroupTreeRec IsNot Nothing AndAlso taxGroupTreeRec.m_eNodeType = cTaxGroupLinks.cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.TaxGroupLink Then

                Dim newtaxGroupTreeRec = New cTaxGroupLinks.cTaxGroupsLinksTreeRec(cTaxGroupLinks.cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.SeatArea, taxGroupTreeRec.m_eLinkType, 0, 0, 0, taxGroupTreeRec.m_lItemOffset)

                Dim frmChild As New frmTaxGroupLinksAdd(True, newtaxGroupTreeRec, treeTaxGroupLinks, lastNode)

                ' When no seating area is available, the dialog is disposed without ever being
                ' shown.
                If frmChild.AnyAreasValid Then
                    frmChild.ShowDialog()

                    Select Case frmChild.DialogResult
                        Case System.Windows.Forms.DialogResult.OK

                            If newtaxGroupTreeRec.IsValid Then
                                Dim childNode As TreeNode = treeTaxGroupLinks.AddTreeNode(lastNode.Nodes, newtaxGroupTreeRec.NodeText, 0, CheckBoxState.Unchecked, newtaxGroupTreeRec)
                                childNode.ForeColor = System.Drawing.Color.Blue
                            End If

                        Case System.Windows.Forms.DialogResult.Abort
                            lastNode.Remove()
                    End Select
                End If

                frmChild.Dispose()
                frmChild = Nothing

            End If

        End If

        treeTaxGroupLinks.Focus()

    End Sub

End Class

End Namespace
