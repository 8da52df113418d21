Public Class cGlobalSettings

    Public Class cBaseGlobalSettingsRec
    End Class

    Public Class cCashDrawerSettings
        Inherits cBaseGlobalSettingsRec

        <Flags> Public Enum eCashDrawerFlags
            eOpenDrawerOnPayment = 1
            FireOnAccounts = 2
            FireOnEFTCash = 4
            ShowChangeDialog = 8
        End Enum

    End Class

    Public Class cCurrencySettings
        Inherits cBaseGlobalSettingsRec
    End Class

    Public Class cRearDisplaySettings
        Inherits cBaseGlobalSettingsRec
    End Class

    Public Class cScreenSaverSettings
        Inherits cBaseGlobalSettingsRec
    End Class

    Public Enum eGlobalSettingsType
        Currency
        CURRENCY_GLOBALSETTINGS
        Currency_Settings
        CurrencySettings
        CurrencyType
        eAuditRoll
        eCashDrawer
        eCashDrawerSettings
        eCurrencies
        eCurrency
        eCurrencyGlobalSettings
        eCurrencyInterface
        eCurrencySettings
        eDefaultCurrency
        eExchangeSettings
        eGlobalSettingsType_CurrencySettings
        eGlobalType_Currency
        EGST_CURRENCY
        eJournalCurency
        eLocaleSettings
        enumRearDisplaySettings
        eRearDisplay
        eRearDisplaySettings
        eRearScreenWidth
        eScreenSaver
        eTouchScreen
        eWebFilters
        gsCurrenciesSetting
        gstCurrencySettings
        IFRS
        RearDisplaySettings
        SET_CURRENCY
        TYPE_CURRENCY
        TypeCurrency
    End Enum

End Class
