''' <summary>
''' Numbers the programs of the programming menus in one enum; the table classes pass these numbers
''' as cProgInfo.ProgramNo, which ties each table to its program. Members count up from 0 by
''' position, except that eProgramCurrencyDetails is pinned at 12 and the aliases at the end reuse
''' earlier numbers.
''' </summary>
Public Class cProgramItems

    Public Enum enumProgramOptions
        ''' <summary>
        ''' Counting starts here at 0. Inserting, removing or reordering an implicit member shifts
        ''' the number of every member after it, up to the next explicit value.
        ''' </summary>
        AutoFillOffers
        AutoFillPriceMix
        AutoFillPriceOffers
        BottomKeyboard
        Clerks
        CompanyCodes
        DeletePriceBarcodes
        DeletePriceMix
        DeletePriceOffers
        eCompanyConfig
        ''' <summary>
        ''' Is 10. The value 11 has no member because the next one is set to 12.
        ''' </summary>
        eProgParkingImages
        ' eProgramAfterTermEdit is optConfiguration (below); the programs after it keep their numbers.
        eProgramCurrencyDetails = 12
        ''' <summary>
        ''' Is 13, and each later member is one more: optConfiguration is 36, PLU is 37, security is
        ''' 46 and Tablelevels is 51.
        ''' </summary>
        eProgramEFTDevices
        eProgramExtDevices
        eProgramGlobalFlagDetails
        eProgramGlobalServers
        eProgramGlobalSettings
        eProgramIRCLocation
        eProgramKitchenVideo
        eProgramPassword
        eProgramPoleDisplay
        eProgramReCacheGlobals
        eProgramScreenConfig
        eProgramStock
        eProgramTablePlanDetails
        eProgTenderImages
        eProgUserText
        FunctionKey
        KeyboardLevels
        Keys
        KPProgramOptions
        KVProgramOptions
        Locations
        OP_EDIT_REDIRECT
        OP_TABLE_PLAN
        optConfiguration
        PLU
        Pricelevels
        PriceOffers
        Printers
        ProductUpdated
        QuickServiceKeys
        SchedulePrices
        SchedulePricesAuto
        SchedulePricesCheck
        security
        Status_All
        Status_SeatingAreaRedirect
        Status_TableLayout
        StockInstruction
        Tablelevels
        ' The programs of the tables whose forms 003 opens by name (cRecordset.cProgInfo.SetupForm).
        eProgramAdjustmentGroups
        eProgramAllergens
        eProgramBatchReports
        eProgramCIDTypes
        eProgramCustomCashDec
        eProgramDeliveryLocationMappings
        eProgramDietaryRequirements
        eProgramDietarySuitability
        eProgramEFTCardMappings
        eProgramExternalAppConfig
        eProgramFunctions
        eProgramIntervalAreas
        eProgramKeyboardGroups
        eProgramLoyaltyBonusOffers
        eProgramLoyaltySchemes
        eProgramLoyaltyStampCards
        eProgramMacros
        eProgramMagCardConfig
        eProgramMainMenuKeyboard
        eProgramMajorGroups
        eProgramMedias
        eProgramMediaPromptGroups
        eProgramMembershipSchemes
        eProgramModifiers
        eProgramPaymentsKeyboard
        eProgramPLUOptions
        eProgramProgramKeyboard
        eProgramReportsKeyboard
        eProgBackgroundImages
        eProgramAdjustmentReasons
        eProgramCompReasons
        eProgramErrorCorrectReasons
        eProgramKPMessages
        eProgramKVTicketTypes
        eProgramNoSaleReasons
        eProgramPaidInReasons
        eProgramPaidOutReasons
        eProgramRefundReasons
        eProgramRefusalReasons
        eProgramRoomChargeCodes
        eProgramRoomMediaChargeCodes
        eProgramSeatNames
        eProgramTAJobCodes
        eProgramTableStatusCodes
        eProgramTrackNames
        eProgramVoidReasons
        eProgramPagerTypes
        eProgramPagers
        eProgramPlayLinkAreas
        eProgramPlayLinkGroups
        eProgramPLUCountDownGroups
        eProgramPresetItems
        eProgramPrimaryGroups
        eProgramPrinterText
        eProgramPrintingGroups
        eProgramPromptGroups
        eProgramRearImages
        eProgramReceiptDesign
        eProgramRoomSiteIds
        eProgramSalesGroups
        eProgramSeatingAreas
        eProgramStockBuffers
        eProgramTaxGroupLinks
        eProgramTaxGroups
        eProgramTaxRates
        eProgramUpSelling
        eProgramUSBPortMappings
        eProgramWIFIAccessPoints
        eProgramAdjustments
        eProgramAdjustmentWatches
        eProgramDRSValues
        ''' <summary>
        ''' The last counted member, 123. A new program added after it leaves every existing number
        ''' unchanged.
        ''' </summary>
        eProgramVoucherDesign
        ' One program under the names 003 gives it in different places.
        eProgramClerks = Clerks
        eProgramClerkPrivs = security
        ePLUs = PLU
        eProgramPLUEntry = PLU
        eProgramAfterTermEdit = optConfiguration
    End Enum

End Class
