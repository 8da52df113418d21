Public Class cProgramItems

    Public Enum enumProgramOptions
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
        ePLUs
        eProgParkingImages
        eProgramAfterTermEdit
        eProgramClerkPrivs
        eProgramClerks
        eProgramCurrencyDetails
        eProgramEFTDevices
        eProgramExtDevices
        eProgramGlobalFlagDetails
        eProgramGlobalServers
        eProgramGlobalSettings
        eProgramIRCLocation
        eProgramKitchenVideo
        eProgramPassword
        eProgramPLUEntry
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
    End Enum

End Class
