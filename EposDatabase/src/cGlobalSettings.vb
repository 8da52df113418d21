''' <summary>
''' These declarations join the partial classes of the same names in cGlobalSettings.Records.vb,
''' which add the records' fields, loading and properties.
''' </summary>
Public Class cGlobalSettings

    Public Class cBaseGlobalSettingsRec
    End Class

    Public Class cCashDrawerSettings
        Inherits cBaseGlobalSettingsRec

        ''' <summary>
        ''' Each member is one bit, so values combine. For example, 9 is eOpenDrawerOnPayment with
        ''' ShowChangeDialog.
        ''' </summary>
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

    ''' <summary>A kind of global settings: its row's SettingsType (from 1, as the program list adds them). The names one kind goes by share its value.</summary>
    Public Enum eGlobalSettingsType
        ''' <summary>
        ''' The values count on from 1: eRearDisplay 2, eCashDrawer 3, eScreenSaver 4, eAuditRoll 5,
        ''' eTouchScreen 6, eWebFilters 7. They are the rows' SettingsType, so reordering the
        ''' members would point kinds at other rows.
        ''' </summary>
        Currency = 1
        eRearDisplay
        eCashDrawer
        eScreenSaver
        eAuditRoll
        eTouchScreen
        eWebFilters
        ''' <summary>
        ''' The aliases below add no kind, since each equals an earlier member. EGST_CURRENCY is 1
        ''' and reads the currency row, and eCashDrawerSettings is 3.
        ''' </summary>
        CURRENCY_GLOBALSETTINGS = Currency
        Currency_Settings = Currency
        CurrencySettings = Currency
        CurrencyType = Currency
        eCurrencies = Currency
        eCurrency = Currency
        eCurrencyGlobalSettings = Currency
        eCurrencyInterface = Currency
        eCurrencySettings = Currency
        eDefaultCurrency = Currency
        eExchangeSettings = Currency
        eGlobalSettingsType_CurrencySettings = Currency
        eGlobalType_Currency = Currency
        EGST_CURRENCY = Currency
        eJournalCurency = Currency
        eLocaleSettings = Currency
        gsCurrenciesSetting = Currency
        gstCurrencySettings = Currency
        IFRS = Currency
        SET_CURRENCY = Currency
        TYPE_CURRENCY = Currency
        TypeCurrency = Currency
        eRearDisplaySettings = eRearDisplay
        enumRearDisplaySettings = eRearDisplay
        RearDisplaySettings = eRearDisplay
        eRearScreenWidth = eRearDisplay
        eCashDrawerSettings = eCashDrawer
    End Enum

End Class
