' Loads the program-wide settings held by the shared cGlobalOptions object into the controls of
' this settings form, and on save persists the form and closes it. LoadRecord first fills several
' lookup combos through cGlobalOptions helpers and a cTaxRates instance. It then copies each
' option value into its text box, combo, check box or colour button, reading
' cGlobalOptions.GetOption afresh for every assignment. SaveRecord runs SaveForm before CloseForm,
' so the values are written before the form is dismissed with an OK result. GetValFromControl
' turns a control's text into a Double and falls back to 0.
Option Explicit On

Imports System.Data.OleDb
Imports EposDatabase.clsAccess
Imports EposDatabase
Imports EposComms.CComms
Imports EposComms

Partial Public Class frmGlobalFlags
    Inherits frmProgramBase

    ''' <summary>
    ''' Takes its values from the global options, not from a record chosen by offset or item data,
    ''' and returns True once every control has been assigned.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        ' Layout is suspended here and resumed just before returning, so the many control
        ' assignments below don't each trigger a layout pass.
        Me.SuspendLayout()

        ' The web order flags control is set up here, before its Flag value is assigned further
        ' down from WebOrderFlag1.
        cGlobalOptions.initWebOrderFlags(Me.WebOrderFlags1)

        ' These Init calls fill the combos before the matching SelectedItemData assignments
        ' further down, so the items are present when a stored value is selected in each combo.
        cGlobalOptions.InitJournalDisplayCombo(Me.comJournalDisplay)
        cGlobalOptions.InitFeedBackTypeCombo(Me.comFeedBackSystem)
        cGlobalOptions.InitWIFIManagementCombo(Me.comWIFIManagement)
        cGlobalOptions.InitEmailReceiptTypeCombo(Me.comEmailReceiptType)
        cGlobalOptions.InitEmbeddedBarcodeTypeCombo(Me.comEmbeddedBarCodeType)
        cGlobalOptions.InitShowTableInfo(Me.comShowTableInfo)
        ' The tax rate list comes from a cTaxRates instance rather than cGlobalOptions. It fills
        ' comDefaultTaxRate, with "<<NONE>>" passed as the extra text, before m_iDefaultTaxRate is
        ' selected in it further down.
        Dim tr As New cTaxRates
        tr.InitCombo(Me.comDefaultTaxRate, "<<NONE>>")

        ' Filled here, then given the stored WebOrdersPollType value further down.
        cGlobalOptions.InitWebOrdersType(Me.comWebOrdersPollType)


        ' The receipt format, tax format, tax calculation and allergen combos are filled here and
        ' then given their m_e values further down, in the same order.
        cGlobalOptions.InitReceiptSystemCombo(Me.comReceiptPrintFormat)
        cGlobalOptions.InitReceiptTaxFormatCombo(Me.comReceiptTaxFormat)
        cGlobalOptions.InitTaxCalcSystem(Me.comTaxCalcSystem)
        cGlobalOptions.InitAllergenAndDietarySuitabilityMethod(Me.comAllergenAndDietarySuitabilityMethod)

        ' Numeric option values are assigned straight to Text. Option Strict is not turned on, so
        ' VB converts them to strings implicitly.
        Me.txtBillInactivity.Text = cGlobalOptions.GetOption.m_TableInactivityBill
        Me.txtMainInactivity.Text = cGlobalOptions.GetOption.m_TableInactivityMain
        Me.txtJournalItemGap.Text = cGlobalOptions.GetOption.m_iJournalItemGap
        Me.txtMinCookingTimeMins.Text = cGlobalOptions.GetOption.MinCookingTimeMins
        ' Unlike the combos set up at the top, this combo is not filled in this method, so its
        ' items must already be present when the printer group value is selected.
        Me.comUnknownprinterGroup.SelectedItemData = cGlobalOptions.GetOption.UnknownPrinterGroup
        Me.txtWebOrderReceiptCopies.Text = cGlobalOptions.GetOption.WebOrderReceiptCopies

        Me.comKioskAdminKeyboard.SelectedItemData = cGlobalOptions.GetOption.KioskAdminKeyboard
        Me.comKioskStartKeyboard.SelectedItemData = cGlobalOptions.GetOption.KioskStartKeyboard
        Me.txtYourServerTextLine1.Text = cGlobalOptions.GetOption.YourServerIsTextLine1
        Me.txtYourServerTextLine2.Text = cGlobalOptions.GetOption.YourServerIsTextLine2

        Me.txtEposDataImportTimeout.Text = cGlobalOptions.GetOption.EposDataImportTimeout
        Me.txtFileImportServiceTimeout.Text = cGlobalOptions.GetOption.FileImportServiceTimeout
        Me.txtLoyaltyWebTimeout.Text = cGlobalOptions.GetOption.LoyaltyWebServiceTimeout

        Me.txtWebOrdersTimeout.Text = cGlobalOptions.GetOption.WebOrdersAPIWebServiceTimeout
        Me.txtWebOrdersURL.Text = cGlobalOptions.GetOption.WebOrdersServiceURL

        ' Each web order channel (deliveries, collections, at table) has both a receipt printer
        ' number and a kitchen printer number, and each number goes to its own combo.
        Me.comDeliveriesReceipt.SelectedItemData = cGlobalOptions.GetOption.DeliveriesWebOrdersPrinterNo
        Me.comCollectionsReceipt.SelectedItemData = cGlobalOptions.GetOption.CollectionsWebOrdersPrinterNo
        Me.comAtTableKP.SelectedItemData = cGlobalOptions.GetOption.AtTableWebOrdersKPNo
        Me.comAtTableReceipt.SelectedItemData = cGlobalOptions.GetOption.AtTableWebOrdersPrinterNo
        Me.comDeliveriesKP.SelectedItemData = cGlobalOptions.GetOption.DeliveriesWebOrdersKPNo
        Me.comCollectionsKP.SelectedItemData = cGlobalOptions.GetOption.CollectionsWebOrdersKPNo

        Me.comKeyGap.SelectedItemData = cGlobalOptions.GetOption.KeyGap

        Me.comNonRoomSalesSiteId.SelectedItemData = cGlobalOptions.GetOption.m_lNonRoomSalesSiteId

        ' The flags control was initialised at the top of this method, before this value is
        ' assigned.
        Me.WebOrderFlags1.Flag = cGlobalOptions.GetOption.WebOrderFlag1

        Me.txtPlayLinkStartHour.Text = cGlobalOptions.GetOption.PlayLinkStartHour
        Me.txtPlayLinkStartMin.Text = cGlobalOptions.GetOption.PlayLinkStartMin
        Me.txtPlayLinkSlotDuration.Text = cGlobalOptions.GetOption.PlayLinkSlotDuration
        Me.txtPlayLinkEndHour.Text = cGlobalOptions.GetOption.PlayLinkEndHour
        Me.txtPlayLinkEndMin.Text = cGlobalOptions.GetOption.PlayLinkEndMin
        Me.txtPlayMaxCapacity.Text = cGlobalOptions.GetOption.PlayLinkMaxCapacity
        Me.txtPlayLinkUnitDescription.Text = cGlobalOptions.GetOption.PlayLinkUnitDescription
        ' The play link band colours are read from indexes 1 to 10, one colour control per band.
        ' Index 0 is not read here.
        Me.BandColour1.Color = cGlobalOptions.GetOption.PlayLinkBandColours(1)
        Me.BandColour2.Color = cGlobalOptions.GetOption.PlayLinkBandColours(2)
        Me.BandColour3.Color = cGlobalOptions.GetOption.PlayLinkBandColours(3)
        Me.BandColour4.Color = cGlobalOptions.GetOption.PlayLinkBandColours(4)
        Me.BandColour5.Color = cGlobalOptions.GetOption.PlayLinkBandColours(5)
        Me.BandColour6.Color = cGlobalOptions.GetOption.PlayLinkBandColours(6)
        Me.BandColour7.Color = cGlobalOptions.GetOption.PlayLinkBandColours(7)
        Me.BandColour8.Color = cGlobalOptions.GetOption.PlayLinkBandColours(8)
        Me.BandColour9.Color = cGlobalOptions.GetOption.PlayLinkBandColours(9)
        Me.BandColour10.Color = cGlobalOptions.GetOption.PlayLinkBandColours(10)
        Me.comPlayLinkDefaultArea.SelectedItemData = cGlobalOptions.GetOption.PlayLinkDefaultArea

        ' The in-use check boxes use the same 1 to 10 indexes as the colours above, so
        ' chkBandInuseN and BandColourN describe the same band.
        Me.chkBandInuse1.Checked = cGlobalOptions.GetOption.PlayLinkBandInUse(1)
        Me.chkBandInuse2.Checked = cGlobalOptions.GetOption.PlayLinkBandInUse(2)
        Me.chkBandInuse3.Checked = cGlobalOptions.GetOption.PlayLinkBandInUse(3)
        Me.chkBandInuse4.Checked = cGlobalOptions.GetOption.PlayLinkBandInUse(4)
        Me.chkBandInuse5.Checked = cGlobalOptions.GetOption.PlayLinkBandInUse(5)
        Me.chkBandInuse6.Checked = cGlobalOptions.GetOption.PlayLinkBandInUse(6)
        Me.chkBandInuse7.Checked = cGlobalOptions.GetOption.PlayLinkBandInUse(7)
        Me.chkBandInuse8.Checked = cGlobalOptions.GetOption.PlayLinkBandInUse(8)
        Me.chkBandInuse9.Checked = cGlobalOptions.GetOption.PlayLinkBandInUse(9)
        Me.chkBandInuse10.Checked = cGlobalOptions.GetOption.PlayLinkBandInUse(10)
        Me.txtCompanyCode.Text = cGlobalOptions.GetOption.CompanyCode
        Me.txtLocationCode.Text = cGlobalOptions.GetOption.LocationCode
        Me.txtStockLinkLocationCode.Text = cGlobalOptions.GetOption.StockLinkLocationCode
        Me.txtTALocationCode.Text = cGlobalOptions.GetOption.TALocationCode
        Me.txtStockLinkDatabaseLocation.Text = cGlobalOptions.GetOption.StockLinkDataBasePath
        Me.txtStockLinkDataBaseOwner.Text = cGlobalOptions.GetOption.StockLinkDataBaseOwner
        ' The user name and password are read from the option's m_ fields directly, not through
        ' properties.
        Me.txtStockLinkDataBaseUser.Text = cGlobalOptions.GetOption.m_szStockLinkDataBaseUser
        Me.txtStockLinkDataBasePass.Text = cGlobalOptions.GetOption.m_szStockLinkDataBasePass


        Me.txtWebService.Text = cGlobalOptions.GetOption.LoyaltyWebServiceURL
        Me.txtSalesPostingURL.Text = cGlobalOptions.GetOption.SalesPostingServiceURL
        Me.txtFileImportURL.Text = cGlobalOptions.GetOption.FileImportServiceURL
        Me.txtSecondsAllowedForEC.Text = cGlobalOptions.GetOption.MinimumErrorCorrectSeconds
        ' Two custom customer master error lines are shown, at indexes 1 and 2.
        Me.txtCustomMasterError1.Text = cGlobalOptions.GetOption.m_szCustomerMasterError(1)
        Me.txtCustomMasterError2.Text = cGlobalOptions.GetOption.m_szCustomerMasterError(2)

        ' These six combos were filled at the top of this method, so the stored values can be
        ' matched against their items here.
        Me.comJournalDisplay.SelectedItemData = cGlobalOptions.GetOption.JournalDisplay
        Me.comFeedBackSystem.SelectedItemData = cGlobalOptions.GetOption.FeedBackIDType
        Me.comWIFIManagement.SelectedItemData = cGlobalOptions.GetOption.WIFIManagementType
        Me.comEmailReceiptType.SelectedItemData = cGlobalOptions.GetOption.EmailReceiptType
        Me.comEmbeddedBarCodeType.SelectedItemData = cGlobalOptions.GetOption.EmbeddedBarCodeType
        Me.comShowTableInfo.SelectedItemData = cGlobalOptions.GetOption.ShowTableInfo
        Me.txtFeedBackQRCode.Text = cGlobalOptions.GetOption.FeedBackQRCode


        Me.chkSavingTextBold.Checked = cGlobalOptions.GetOption.m_bSavingTextBold
        Me.chkSavingTextDBLHeight.Checked = cGlobalOptions.GetOption.m_bSavingTextDBLHeight
        Me.chkSavingTextDBLWidth.Checked = cGlobalOptions.GetOption.m_bSavingTextDBLWidth

        Me.txtMaxMultiply.Text = cGlobalOptions.GetOption.m_MaxMultiplyNo
        Me.txtMaxTableNo.Text = cGlobalOptions.GetOption.MaxTableNo
        Me.txtMaxTabNo.Text = cGlobalOptions.GetOption.MaxTabNo
        Me.txtDialogTimeout.Text = cGlobalOptions.GetOption.DialogTimeoutSeconds
        Me.txtMaxBillNo.Text = cGlobalOptions.GetOption.MaxBillNo
        Me.txtMaxCovers.Text = cGlobalOptions.GetOption.m_iMaxCovers
        Me.txtBusDateStartHour.Text = cGlobalOptions.GetOption.BusDayStartHour
        Me.txtBusDateStartMin.Text = cGlobalOptions.GetOption.BusDayStartMin
        Me.txtDelayEODHoursTolarance.Text = cGlobalOptions.GetOption.DelayEODUntilEOSHours
        Me.txtBarcodePricePos.Text = cGlobalOptions.GetOption.BarcodePriceAtPosition

        Me.comWebOrdersPollType.SelectedItemData = cGlobalOptions.GetOption.WebOrdersPollType

        Me.comReceiptPrintFormat.SelectedItemData = cGlobalOptions.GetOption.m_eReceiptPrintSystem
        Me.comReceiptTaxFormat.SelectedItemData = cGlobalOptions.GetOption.m_eReceiptTaxFormat
        Me.comTaxCalcSystem.SelectedItemData = cGlobalOptions.GetOption.m_eTaxCalcSystem
        Me.comAllergenAndDietarySuitabilityMethod.SelectedItemData = cGlobalOptions.GetOption.m_eAllergenAndDietarySuitabilityMethod
        ' The report time zone combo is not filled in this method, so its items must already be in
        ' place before this value is selected.
        Me.comReportTimeZone.SelectedItemData = cGlobalOptions.GetOption.m_eReportTimeZone

        Me.comDefaultTaxRate.SelectedItemData = cGlobalOptions.GetOption.m_iDefaultTaxRate

        Me.comCashBackMediaNo.SelectedItemData = cGlobalOptions.GetOption.CashBackMediaNo
        Me.comWebOrdersPollTerminal.SelectedItemData = cGlobalOptions.GetOption.WebOrdersPollTerminal

        ' fonts selection
        Me.comFontName.SelectedItem = cGlobalOptions.GetOption.DefaultFontName
        ' Font names are set by SelectedItem, which matches the item itself. Sizes and styles are
        ' set by SelectedItemData, like the other coded settings.
        Me.comKioskOrderFontSize.SelectedItemData = cGlobalOptions.GetOption.KioskOrderNoFontSize
        Me.comFontSize.SelectedItemData = cGlobalOptions.GetOption.DefaultFontSize
        Me.comSubTotalFontSize.SelectedItemData = cGlobalOptions.GetOption.SubTotalFontSize

        Me.txtPullProgramDays.Text = cGlobalOptions.GetOption.PullProgramWhenOffLineDays
        Me.txtDontUseDepositsAfterDays.Text = cGlobalOptions.GetOption.DontUseDepositsAfterXDaysOfPartyDate


        Me.comFontStyle.SelectedItemData = cGlobalOptions.GetOption.DefaultFontStyle
        Me.comDefaultCardType.SelectedItemData = cGlobalOptions.GetOption.m_eDefaultCardType

        Me.comZeroPricePriceLevel.SelectedItemData = cGlobalOptions.GetOption.PriceLevelToUseWhenZeroValue
        Me.comBatchReportToRunOnEOD.SelectedItemData = cGlobalOptions.GetOption.m_lBatchReportToRunAtEOD

        'Journal Font Selection
        Me.comJournalFontName.SelectedItem = cGlobalOptions.GetOption.m_JournalFontName
        ' The journal font has a separate kiosk size setting, alongside its normal size and style.
        Me.comJournalFontSize.SelectedItemData = cGlobalOptions.GetOption.JournalFontSize
        Me.comKioskJournalFontSize.SelectedItemData = cGlobalOptions.GetOption.KioskJournalFontSize
        Me.comjournalFontStyle.SelectedItemData = cGlobalOptions.GetOption.m_JournalFontStyle

        ' Header Font Selection
        Me.comHeaderFontName.SelectedItem = cGlobalOptions.GetOption.HeaderFontName
        ' The header font name was set above by SelectedItem, and its size and style follow here
        ' by item data.
        Me.comheaderFontSize.SelectedItemData = cGlobalOptions.GetOption.HeaderFontSize
        Me.comHeaderFontStyle.SelectedItemData = cGlobalOptions.GetOption.m_HeaderFontStyle

        ' Report Font Selection
        Me.comReportFontName.SelectedItem = cGlobalOptions.GetOption.m_ReportFontName

        ' keypad text Font
        Me.comKeyTextFontName.SelectedItem = cGlobalOptions.GetOption.m_KeyPadTextFontName
        ' The keypad text font follows the same pattern: the name by item, then the size and style
        ' by item data.
        Me.comKeyTextFontSize.SelectedItemData = cGlobalOptions.GetOption.KeyPadTextFontSize
        Me.comKeyTextFontStyle.SelectedItemData = cGlobalOptions.GetOption.m_KeyPadTextFontStyle


        ' background theme selection

        Me.comTheme.SelectedItemData = cGlobalOptions.GetOption.DefaultTheme
        Me.comStatusBarTheme.SelectedItemData = cGlobalOptions.GetOption.StatusBarTheme
        ' colours tab.......
        Me.btnButtonColour.Color = cGlobalOptions.GetOption.m_ButtonColour
        ' The offline loyalty redeem tolerance is a numeric option shown as text.
        Me.txtLoyMaxOffLineRedeem.Text = cGlobalOptions.GetOption.m_dRedeemToleranceForOffLineLoyalty
        Me.comWeight.SelectedItemData = cGlobalOptions.GetOption.Weight

        Me.btnJournalSelectColour.Color = cGlobalOptions.GetOption.JournalHilightColour
        Me.btnSentToKPColour.Color = cGlobalOptions.GetOption.SentToKPColour
        Me.btnJournalBackColour.Color = cGlobalOptions.GetOption.JournalBackGroundColour
        Me.btnJournalTextColour.Color = cGlobalOptions.GetOption.JournalTextColour

        ' Table status colours 1 to 5 map in turn to not open, stored, bill printed, in use, and
        ' in use with items added. The flash and hold colours are set separately.
        Me.btnTableNotOpen.Color = cGlobalOptions.GetOption.m_TableStatus1Colour
        Me.btnTableStored.Color = cGlobalOptions.GetOption.m_TableStatus2Colour
        Me.btnTableBillPrinted.Color = cGlobalOptions.GetOption.m_TableStatus3Colour
        Me.btnTableInUse.Color = cGlobalOptions.GetOption.m_TableStatus4Colour
        Me.btnTableInuseItemsAdded.Color = cGlobalOptions.GetOption.m_TableStatus5Colour
        Me.btnTableFlash.Color = cGlobalOptions.GetOption.m_TableStatusFlashColour

        Me.comKioskOrderFontColour.Color = cGlobalOptions.GetOption.KioskOrderFontColour

        Me.btnTableHold.Color = cGlobalOptions.GetOption.m_TableStatusHoldColour

        Me.txtWebServiceUserName.Text = cGlobalOptions.GetOption.WebServiceUserName
        Me.txtWebServicePassword.Text = cGlobalOptions.GetOption.WebServicePassword

        Me.btnButtonTextColour.Color = cGlobalOptions.GetOption.m_ButtonTextColour
        Me.btnTextColour.Color = cGlobalOptions.GetOption.m_TextColour
        Me.btnMsgColour1.Color = cGlobalOptions.GetOption.m_BackGround1
        Me.btnMsgColour2.Color = cGlobalOptions.GetOption.m_BackGround2
        Me.btnScreenColor.Color = cGlobalOptions.GetOption.m_ScreenBackgroundColour
        Me.btnHeaderColour1.Color = cGlobalOptions.GetOption.m_HeaderBackGround1
        Me.btnHeaderTextColour.Color = cGlobalOptions.GetOption.m_HeaderTextColour

        ' The five custom totaliser texts are read from indexes 1 to 5 of m_szTotalizerText.
        Me.txtCustomTotalizer1.Text = cGlobalOptions.GetOption.m_szTotalizerText(1)
        Me.txtCustomTotalizer2.Text = cGlobalOptions.GetOption.m_szTotalizerText(2)
        Me.txtCustomTotalizer3.Text = cGlobalOptions.GetOption.m_szTotalizerText(3)
        Me.txtCustomTotalizer4.Text = cGlobalOptions.GetOption.m_szTotalizerText(4)
        Me.txtCustomTotalizer5.Text = cGlobalOptions.GetOption.m_szTotalizerText(5)

        Me.txtStorePostCode.Text = cGlobalOptions.GetOption.StorePostCode
        Me.txtAdjustmentSavingText.Text = cGlobalOptions.GetOption.AdjustmentSavingText
        Me.txtGiftCardDescription.Text = cGlobalOptions.GetOption.GiftCardDescription
        Me.txtStockQtyFlashMin.Text = cGlobalOptions.GetOption.m_iStockQtyFlashMin
        Me.txtTrackNumberDescription.Text = cGlobalOptions.GetOption.TrackNumberDescription

        Me.comMealDealModifier.SelectedItemData = cGlobalOptions.GetOption.MealDealModifier

        ' This matches the SuspendLayout call at the start of the method.
        Me.ResumeLayout()
        ' The result is always True, whatever values were loaded.
        Return True

    End Function

    ''' <summary>
    ''' Reads a control's text as a Double using Val, which takes the leading numeric part and
    ''' ignores spaces. For example "12.5 kg" gives 12.5, "1 000" gives 1000 and "abc" gives 0. Val
    ''' always treats the period as the decimal separator, so "1,5" gives 1 whatever the culture.
    ''' </summary>
    Function GetValFromControl(ByVal objControl As Windows.Forms.Control) As Double
        '
        '  use to get value regardless of any formating
        '
        Dim dReturn As Double = 0

        ' Empty text skips Val entirely and leaves the default of 0.
        If objControl.Text.Length > 0 Then
            Try
                dReturn = Val(objControl.Text)
            Catch ex As Exception
                ' Any exception from Val is turned into 0 rather than passed to the caller.
                dReturn = 0

            End Try
        End If
        Return dReturn

    End Function

    ''' <summary>
    ''' Saves through SaveForm(True) and then closes the form with an OK result. SaveForm runs first
    ''' so the settings are stored before the form goes away. The result is always True.
    ''' </summary>
    Public Overrides Function SaveRecord() As Boolean


        SaveForm(True)

        CloseForm(Windows.Forms.DialogResult.OK)

        Return True

    End Function

End Class
