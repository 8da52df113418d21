Public Class cKeyboardHeadRec

    Public m_iPriceLevel As Integer

    Public Enum eKeyBoardType
        CONDIMENTKYBD_1
        [Default]
        eAjustmentsLoyaltyRewards
        eCondiment
        eCondimentKeyb
        eKBAdmin
        eKBBackOffice
        ekeyboard_TILL
        eKeyBoardCondiment
        eKeypadKeys
        EMAIL
        eMainKeyb
        eMainMenu
        eMaster
        eMenu
        eMenusButtonsKeyboard
        eNormal
        ePageOrKeyboard
        ePanel
        ePOSFunctionBar
        eQuickService
        eStandard
        eTableKeys
        eTrader
        FLOORPLAN
        FunctionBar
        kbPayments
        KioskScreen
        Main
        MainKeyboard
        MainMenu
        Mbrs
        Primary
        ProgramMode
        QSKeyboard
        QSRTop
        QUICKSERVE
        QuickServe_4
        QuickServiceKeyboard
        TYPE_PLU
        TypeKeybGroups
    End Enum

    Public Enum eScreenMode
        DeptKeysOnly
        eDefault
        eFull
        eNormal
        ePartial
        eScreenMode_Standard
        Full
        FullJournalOnly
        Portrait
        vgaScreen
    End Enum

End Class
