' Copies the values shown on the global flags form into the shared options record returned by
' cGlobalOptions.GetOption. Combo boxes supply their selected item data or item text, text boxes
' supply text or numeric values, and colour buttons supply colours. Integer item data is cast to
' the matching cOptionsRec enums where needed. The record is written to storage only when bSave is
' True, and the global flags tree is then passed to a new cGlobalFlags with the same flag.
' InitAlignCombo fills a combo with three print alignment entries whose item data is the
' ePrintAlign value.
Imports EposDatabase

Partial Public Class frmGlobalFlags
    Inherits frmProgramBase

    ''' <summary>
    ''' Every assignment below changes the in-memory options record whatever bSave is, so a call
    ''' with bSave False still overwrites the live options; bSave controls only the SaveOptions call
    ''' and the flag passed to SaveTree.
    ''' </summary>
    Private Sub SaveForm(ByVal bSave As Boolean)
        ' Set before any option is touched, to the inverse of bSave, so it is True when the values
        ' below go into memory without being saved and False after a real save.
        m_bCacheBackOldOptions = Not bSave

        ' SelectedItemData returns the data stored on the chosen combo entry, while the font name
        ' lines use CStr of SelectedItem, the entry itself, so names are stored as text and styles
        ' and sizes as their item data.
        cGlobalOptions.GetOption.DefaultFontStyle = comFontStyle.SelectedItemData()
        cGlobalOptions.GetOption.DefaultFontName = CStr(comFontName.SelectedItem)
        cGlobalOptions.GetOption.DefaultFontSize = comFontSize.SelectedItemData()
        cGlobalOptions.GetOption.KioskOrderNoFontSize = comKioskOrderFontSize.SelectedItemData()
        cGlobalOptions.GetOption.SubTotalFontSize = comSubTotalFontSize.SelectedItemData
        ' Day counts are read with IntValue from the text box rather than from a combo, so
        ' whatever number was typed is stored without a range check here.
        cGlobalOptions.GetOption.PullProgramWhenOffLineDays = txtPullProgramDays.IntValue()
        cGlobalOptions.GetOption.DontUseDepositsAfterXDaysOfPartyDate = txtDontUseDepositsAfterDays.IntValue

        ' Journal font style and name are written straight to public fields, while the size lines
        ' use properties; a field assignment runs no setter code, so any logic a matching property
        ' has is skipped for these two.
        cGlobalOptions.GetOption.m_JournalFontStyle = comjournalFontStyle.SelectedItemData()
        cGlobalOptions.GetOption.m_JournalFontName = CStr(comJournalFontName.SelectedItem)
        cGlobalOptions.GetOption.JournalFontSize = comJournalFontSize.SelectedItemData()
        cGlobalOptions.GetOption.KioskJournalFontSize = comKioskJournalFontSize.SelectedItemData()

        cGlobalOptions.GetOption.m_HeaderFontStyle = comHeaderFontStyle.SelectedItemData()
        cGlobalOptions.GetOption.HeaderFontName = CStr(comHeaderFontName.SelectedItem)
        cGlobalOptions.GetOption.HeaderFontSize = comheaderFontSize.SelectedItemData()
        cGlobalOptions.GetOption.KioskAdminKeyboard = comKioskAdminKeyboard.SelectedItemData()
        cGlobalOptions.GetOption.KioskStartKeyboard = comKioskStartKeyboard.SelectedItemData()
        cGlobalOptions.GetOption.UnknownPrinterGroup = comUnknownprinterGroup.SelectedItemData()
        cGlobalOptions.GetOption.WebOrderReceiptCopies = txtWebOrderReceiptCopies.IntValue()

        ' Each CType turns the combo's integer item data into the enum type the record expects; VB
        ' does not check that an integer matches a declared enum member, so the combo's item data
        ' decides which values can reach the record.
        cGlobalOptions.GetOption.JournalDisplay = CType(comJournalDisplay.SelectedItemData(), cOptionsRec.eJournalDisplay)
        cGlobalOptions.GetOption.FeedBackIDType = CType(comFeedBackSystem.SelectedItemData(), cOptionsRec.eFeedBackIDType)
        cGlobalOptions.GetOption.WIFIManagementType = CType(comWIFIManagement.SelectedItemData(), cOptionsRec.eWIFIManagementSystem)
        cGlobalOptions.GetOption.EmailReceiptType = CType(comEmailReceiptType.SelectedItemData(), cOptionsRec.eEmailReceiptType)
        cGlobalOptions.GetOption.EmbeddedBarCodeType = CType(comEmbeddedBarCodeType.SelectedItemData(), cOptionsRec.eEmbeddedBarCodeType)
        cGlobalOptions.GetOption.ShowTableInfo = comShowTableInfo.SelectedItemData()
        cGlobalOptions.GetOption.FeedBackQRCode = txtFeedBackQRCode.Text

        ' The PlayLink start and end times are stored as separate hour and minute values taken
        ' from LongValue, with no check here that the end comes after the start or that the values
        ' fall in clock range.
        cGlobalOptions.GetOption.PlayLinkStartHour = txtPlayLinkStartHour.LongValue
        cGlobalOptions.GetOption.PlayLinkStartMin = txtPlayLinkStartMin.LongValue
        cGlobalOptions.GetOption.PlayLinkSlotDuration = txtPlayLinkSlotDuration.LongValue
        cGlobalOptions.GetOption.PlayLinkEndHour = txtPlayLinkEndHour.LongValue
        cGlobalOptions.GetOption.PlayLinkEndMin = txtPlayLinkEndMin.LongValue
        cGlobalOptions.GetOption.PlayLinkMaxCapacity = txtPlayMaxCapacity.LongValue

        cGlobalOptions.GetOption.PlayLinkUnitDescription = txtPlayLinkUnitDescription.Text
        cGlobalOptions.GetOption.PlayLinkDefaultArea = comPlayLinkDefaultArea.SelectedItemData()

        ' Band colours are set through one-based indexes 1 to 10, each index paired with the
        ' button of the same number; renumbering a button without changing its index would move
        ' its colour to another band.
        cGlobalOptions.GetOption.SetPlayLinkBandColours(1, BandColour1.Color())
        cGlobalOptions.GetOption.SetPlayLinkBandColours(2, BandColour2.Color())
        cGlobalOptions.GetOption.SetPlayLinkBandColours(3, BandColour3.Color())
        cGlobalOptions.GetOption.SetPlayLinkBandColours(4, BandColour4.Color())
        cGlobalOptions.GetOption.SetPlayLinkBandColours(5, BandColour5.Color())
        cGlobalOptions.GetOption.SetPlayLinkBandColours(6, BandColour6.Color())
        cGlobalOptions.GetOption.SetPlayLinkBandColours(7, BandColour7.Color())
        cGlobalOptions.GetOption.SetPlayLinkBandColours(8, BandColour8.Color())
        cGlobalOptions.GetOption.SetPlayLinkBandColours(9, BandColour9.Color())
        cGlobalOptions.GetOption.SetPlayLinkBandColours(10, BandColour10.Color())

        ' The in-use flags use the same indexes 1 to 10 as the colours above, so band n's colour
        ' and in-use state come from BandColourn and chkBandInusen.
        cGlobalOptions.GetOption.SetPlayLinkBandInUse(1, chkBandInuse1.Checked)
        cGlobalOptions.GetOption.SetPlayLinkBandInUse(2, chkBandInuse2.Checked)
        cGlobalOptions.GetOption.SetPlayLinkBandInUse(3, chkBandInuse3.Checked)
        cGlobalOptions.GetOption.SetPlayLinkBandInUse(4, chkBandInuse4.Checked)
        cGlobalOptions.GetOption.SetPlayLinkBandInUse(5, chkBandInuse5.Checked)
        cGlobalOptions.GetOption.SetPlayLinkBandInUse(6, chkBandInuse6.Checked)
        cGlobalOptions.GetOption.SetPlayLinkBandInUse(7, chkBandInuse7.Checked)
        cGlobalOptions.GetOption.SetPlayLinkBandInUse(8, chkBandInuse8.Checked)
        cGlobalOptions.GetOption.SetPlayLinkBandInUse(9, chkBandInuse9.Checked)
        cGlobalOptions.GetOption.SetPlayLinkBandInUse(10, chkBandInuse10.Checked)


        ' The whole flag value of the WebOrderFlags1 control is stored in one step instead of one
        ' option per check box.
        cGlobalOptions.GetOption.WebOrderFlag1 = WebOrderFlags1.Flag
        cGlobalOptions.GetOption.m_iDefaultTaxRate = comDefaultTaxRate.SelectedItemData()
        cGlobalOptions.GetOption.m_ReportFontName = CType(comReportFontName.SelectedItem, String)

        ' Custom error texts go into one-based array slots 1 and 2; index 0, if the array has one,
        ' is not written here.
        cGlobalOptions.GetOption.m_szCustomerMasterError(1) = txtCustomMasterError1.Text
        cGlobalOptions.GetOption.m_szCustomerMasterError(2) = txtCustomMasterError2.Text
        cGlobalOptions.GetOption.m_KeyPadTextFontName = CStr(comKeyTextFontName.SelectedItem)

        cGlobalOptions.GetOption.KeyPadTextFontSize = comKeyTextFontSize.SelectedItemData()
        cGlobalOptions.GetOption.m_KeyPadTextFontStyle = comKeyTextFontStyle.SelectedItemData()

        cGlobalOptions.GetOption.m_bSavingTextBold = chkSavingTextBold.Checked()
        cGlobalOptions.GetOption.m_bSavingTextDBLHeight = chkSavingTextDBLHeight.Checked()
        cGlobalOptions.GetOption.m_bSavingTextDBLWidth = chkSavingTextDBLWidth.Checked()

        cGlobalOptions.GetOption.DefaultTheme = comTheme.SelectedItemData()
        cGlobalOptions.GetOption.StatusBarTheme = comStatusBarTheme.SelectedItemData()

        cGlobalOptions.GetOption.m_ButtonColour = btnButtonColour.Color()
        cGlobalOptions.GetOption.m_ButtonTextColour = btnButtonTextColour.Color()
        cGlobalOptions.GetOption.m_TextColour = btnTextColour.Color()

        cGlobalOptions.GetOption.WebServiceUserName = txtWebServiceUserName.Text
        cGlobalOptions.GetOption.WebServicePassword = txtWebServicePassword.Text


        ' Message, screen and header colours are copied from the Color values of their buttons,
        ' following the same pattern as the button and text colours above.
        cGlobalOptions.GetOption.m_BackGround1 = btnMsgColour1.Color()
        cGlobalOptions.GetOption.m_BackGround2 = btnMsgColour2.Color()
        cGlobalOptions.GetOption.m_ScreenBackgroundColour = btnScreenColor.Color()
        cGlobalOptions.GetOption.m_HeaderBackGround1 = btnHeaderColour1.Color()
        cGlobalOptions.GetOption.m_HeaderTextColour = btnHeaderTextColour.Color()

        cGlobalOptions.GetOption.CompanyCode = txtCompanyCode.Text()

        ' The default card type is cast to the card type enum of cMagCardConfig, not to an enum of
        ' cOptionsRec like the other casts.
        cGlobalOptions.GetOption.m_eDefaultCardType = CType(comDefaultCardType.SelectedItemData(), cMagCardConfig.eNumCardTypes)
        cGlobalOptions.GetOption.PriceLevelToUseWhenZeroValue = comZeroPricePriceLevel.SelectedItemData()
        cGlobalOptions.GetOption.m_lBatchReportToRunAtEOD = comBatchReportToRunOnEOD.SelectedItemData
        ' The report time zone is stored as a band interval value of cReportTotals.cTimeBandArray,
        ' again cast from the combo's integer item data.
        cGlobalOptions.GetOption.m_eReportTimeZone = CType(comReportTimeZone.SelectedItemData(), cReportTotals.cTimeBandArray.eBandIntervals)
        cGlobalOptions.GetOption.EposDataImportTimeout = txtEposDataImportTimeout.LongValue
        cGlobalOptions.GetOption.YourServerIsTextLine1 = txtYourServerTextLine1.Text
        cGlobalOptions.GetOption.YourServerIsTextLine2 = txtYourServerTextLine2.Text

        cGlobalOptions.GetOption.FileImportServiceTimeout = txtFileImportServiceTimeout.LongValue
        cGlobalOptions.GetOption.LoyaltyWebServiceTimeout = txtLoyaltyWebTimeout.LongValue
        cGlobalOptions.GetOption.WebOrdersAPIWebServiceTimeout = txtWebOrdersTimeout.LongValue

        cGlobalOptions.GetOption.WebOrdersServiceURL = txtWebOrdersURL.Text

        ' These values go through GetValFromControl instead of the control's own IntValue or
        ' LongValue, so how they are converted depends on that helper.
        cGlobalOptions.GetOption.m_TableInactivityBill = GetValFromControl(txtBillInactivity)
        cGlobalOptions.GetOption.m_TableInactivityMain = GetValFromControl(txtMainInactivity)
        cGlobalOptions.GetOption.m_iJournalItemGap = GetValFromControl(txtJournalItemGap)
        cGlobalOptions.GetOption.MinCookingTimeMins = txtMinCookingTimeMins.LongValue

        ' Printer and kitchen printer numbers for delivery, collection and at-table web orders all
        ' come from the item data of their combos; the at-table receipt printer is set further
        ' down.
        cGlobalOptions.GetOption.DeliveriesWebOrdersPrinterNo = comDeliveriesReceipt.SelectedItemData
        cGlobalOptions.GetOption.CollectionsWebOrdersPrinterNo = comCollectionsReceipt.SelectedItemData
        cGlobalOptions.GetOption.AtTableWebOrdersKPNo = comAtTableKP.SelectedItemData
        cGlobalOptions.GetOption.DeliveriesWebOrdersKPNo = comDeliveriesKP.SelectedItemData
        cGlobalOptions.GetOption.CollectionsWebOrdersKPNo = comCollectionsKP.SelectedItemData

        cGlobalOptions.GetOption.KeyGap = comKeyGap.SelectedItemData

        cGlobalOptions.GetOption.m_lNonRoomSalesSiteId = comNonRoomSalesSiteId.SelectedItemData
        cGlobalOptions.GetOption.AtTableWebOrdersPrinterNo = comAtTableReceipt.SelectedItemData()

        cGlobalOptions.GetOption.LocationCode = txtLocationCode.text
        cGlobalOptions.GetOption.StockLinkLocationCode = txtStockLinkLocationCode.Text
        cGlobalOptions.GetOption.TALocationCode = txtTALocationCode.Text


        cGlobalOptions.GetOption.StockLinkDataBasePath = txtStockLinkDatabaseLocation.Text
        cGlobalOptions.GetOption.m_szStockLinkDataBaseUser = txtStockLinkDataBaseUser.Text
        cGlobalOptions.GetOption.m_szStockLinkDataBaseOwner = txtStockLinkDataBaseOwner.Text
        cGlobalOptions.GetOption.m_szStockLinkDataBasePass = txtStockLinkDataBasePass.Text
        cGlobalOptions.GetOption.LoyaltyWebServiceURL = txtWebService.Text
        cGlobalOptions.GetOption.SalesPostingServiceURL = txtSalesPostingURL.Text
        cGlobalOptions.GetOption.FileImportServiceURL = txtFileImportURL.Text
        cGlobalOptions.GetOption.MinimumErrorCorrectSeconds = txtSecondsAllowedForEC.LongValue()
        ' The maximum multiply value and the table, tab and cover limits below also use
        ' GetValFromControl, while the dialog timeout and maximum bill number use IntValue.
        cGlobalOptions.GetOption.m_MaxMultiplyNo = GetValFromControl(txtMaxMultiply)
        cGlobalOptions.GetOption.DialogTimeoutSeconds = txtDialogTimeout.IntValue()
        cGlobalOptions.GetOption.MaxBillNo = txtMaxBillNo.IntValue()

        cGlobalOptions.GetOption.MealDealModifier = comMealDealModifier.SelectedItemData()
        cGlobalOptions.GetOption.MaxTableNo = GetValFromControl(txtMaxTableNo)
        cGlobalOptions.GetOption.MaxTabNo = GetValFromControl(txtMaxTabNo)
        cGlobalOptions.GetOption.m_iMaxCovers = GetValFromControl(txtMaxCovers)
        ' The business day start is stored as a separate hour and minute read with LongValue, in
        ' the same way as the PlayLink times.
        cGlobalOptions.GetOption.BusDayStartHour = txtBusDateStartHour.LongValue
        cGlobalOptions.GetOption.BusDayStartMin = txtBusDateStartMin.LongValue
        cGlobalOptions.GetOption.DelayEODUntilEOSHours = txtDelayEODHoursTolarance.Longvalue
        cGlobalOptions.GetOption.BarcodePriceAtPosition = txtBarcodePricePos.LongValue
        cGlobalOptions.GetOption.TrackNumberDescription = txtTrackNumberDescription.Text

        cGlobalOptions.GetOption.m_iStockQtyFlashMin = GetValFromControl(txtStockQtyFlashMin)
        cGlobalOptions.GetOption.m_dRedeemToleranceForOffLineLoyalty = GetValFromControl(txtLoyMaxOffLineRedeem)

        cGlobalOptions.GetOption.Weight = comWeight.SelectedItemData()
        cGlobalOptions.GetOption.JournalHilightColour = btnJournalSelectColour.Color
        cGlobalOptions.GetOption.SentToKPColour = btnSentToKPColour.Color
        cGlobalOptions.GetOption.JournalBackGroundColour = btnJournalBackColour.Color
        cGlobalOptions.GetOption.JournalTextColour = btnJournalTextColour.Color

        cGlobalOptions.GetOption.m_TableStatus1Colour = btnTableNotOpen.Color()
        cGlobalOptions.GetOption.m_TableStatus2Colour = btnTableStored.Color
        cGlobalOptions.GetOption.m_TableStatus3Colour = btnTableBillPrinted.Color
        cGlobalOptions.GetOption.m_TableStatus4Colour = btnTableInUse.Color
        cGlobalOptions.GetOption.m_TableStatus5Colour = btnTableInuseItemsAdded.Color
        cGlobalOptions.GetOption.m_TableStatusFlashColour = btnTableFlash.Color
        cGlobalOptions.GetOption.KioskOrderFontColour = comKioskOrderFontColour.Color
        cGlobalOptions.GetOption.m_TableStatusHoldColour = btnTableHold.Color

        cGlobalOptions.GetOption.WebOrdersPollType = comWebOrdersPollType.SelectedItemData()

        ' The receipt print system, tax format, tax calculation system and allergen method all go
        ' through CType, so each combo must hold item data from its own cOptionsRec enum.
        cGlobalOptions.GetOption.m_eReceiptPrintSystem = CType(comReceiptPrintFormat.SelectedItemData(), cOptionsRec.eReceiptPrintSystem)
        cGlobalOptions.GetOption.m_eReceiptTaxFormat = CType(comReceiptTaxFormat.SelectedItemData(), cOptionsRec.eNumReceiptTaxFormat)
        cGlobalOptions.GetOption.m_eTaxCalcSystem = CType(comTaxCalcSystem.SelectedItemData(), cOptionsRec.eTaxCalcSystem)
        cGlobalOptions.GetOption.m_eAllergenAndDietarySuitabilityMethod = CType(comAllergenAndDietarySuitabilityMethod.SelectedItemData(), cOptionsRec.eAllergenAndDietarySuitabilityMethod)
        cGlobalOptions.GetOption.CashBackMediaNo = comCashBackMediaNo.SelectedItemData()

        cGlobalOptions.GetOption.WebOrdersPollTerminal = comWebOrdersPollTerminal.SelectedItemData

        ' Totalizer texts fill one-based slots 1 to 5 of m_szTotalizerText, each taken from the
        ' text box with the same number.
        cGlobalOptions.GetOption.m_szTotalizerText(1) = txtCustomTotalizer1.Text
        cGlobalOptions.GetOption.m_szTotalizerText(2) = txtCustomTotalizer2.Text
        cGlobalOptions.GetOption.m_szTotalizerText(3) = txtCustomTotalizer3.Text
        cGlobalOptions.GetOption.m_szTotalizerText(4) = txtCustomTotalizer4.Text
        cGlobalOptions.GetOption.m_szTotalizerText(5) = txtCustomTotalizer5.Text

        cGlobalOptions.GetOption.StorePostCode = txtStorePostCode.Text

        cGlobalOptions.GetOption.AdjustmentSavingText = txtAdjustmentSavingText.Text

        cGlobalOptions.GetOption.GiftCardDescription = txtGiftCardDescription.Text

        ' Only persisting depends on bSave; by this point the shared record already holds every
        ' value from the form.
        If bSave Then
            cGlobalOptions.SaveOptions()
        End If

        ' A new cGlobalFlags is created on each call and handed the tree together with bSave, so
        ' settings held in the tree follow the same save or no-save choice. This runs after
        ' SaveOptions, so the record is already saved when the tree is processed.
        Dim objGlobal As New cGlobalFlags()
        objGlobal.SaveTree(TreeGlobalFlags, bSave)
    End Sub

    ''' <summary>
    ''' Adds a column, removes any existing items, and then adds Center, Left and Right entries,
    ''' each carrying its ePrintAlign value as item data, so callers read the choice back with
    ''' SelectedItemData instead of relying on list position.
    ''' </summary>
    Private Sub InitAlignCombo(ByRef objCombo As CustomControl.ComboBoxEx)
        ' The column is set up before any items are added, and each entry's SetItem(1, ...) writes
        ' its text into column 1.
        objCombo.AddCol(1, 400)
        objCombo.Items.Clear()
        ' A new ComboBoxExItem is created for each entry; reusing one instance would add the same
        ' object repeatedly, so all entries would share its last text and data.
        Dim ctemp As New CustomControl.ComboBoxExItem()

        ' The display order is Center, Left, Right, but because each entry carries its enum in
        ' ItemData, changing this order does not change the stored value.
        ctemp.SetItem(1, "Center")
        ctemp.ItemData = cOptionsRec.ePrintAlign.CentreAlign
        objCombo.Items.Add(ctemp)

        ctemp = New CustomControl.ComboBoxExItem()
        ctemp.SetItem(1, "Left")
        ctemp.ItemData = cOptionsRec.ePrintAlign.LeftAlign
        objCombo.Items.Add(ctemp)

        ctemp = New CustomControl.ComboBoxExItem()
        ctemp.SetItem(1, "Right")
        ctemp.ItemData = cOptionsRec.ePrintAlign.RightAlign
        objCombo.Items.Add(ctemp)
    End Sub

End Class
