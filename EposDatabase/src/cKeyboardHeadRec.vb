Public Class cKeyboardHeadRec

    Public m_iPriceLevel As Integer
    Public m_KeyboardNo As Long
    Public m_eKeyboardType As eKeyBoardType
    Public m_MinItems As Integer
    Public m_MaxItems As Integer
    Public m_ClearOnMaxItems As Boolean
    ''' <summary>Condiments are taken until the list is cleared, not only up to the maximum.</summary>
    Public m_UntilClear As Boolean
    ''' <summary>The keyboard shown after a sale from this one (-1 stays, 0 the default).</summary>
    Public m_NextKeyboard As Long
    Public m_Theme As CustomControl.fsButton.Themes
    Public m_eImageScale As CustomControl.KeyboardControl.eImageScaleMode
    Public m_bExcludeFromMenuExport As Boolean
    Public Property Description As String = String.Empty
    Public Property KioskText As String = String.Empty
    Public Property BackGroundImage As String = String.Empty
    Public Property ScreenMode As CustomControl.KeyboardControl.eScreenMode

    Public Sub InitFromDatabase(ByVal objRs As cRecordset)
        m_KeyboardNo = objRs.LongValue("KeyboardNo")
        m_eKeyboardType = CType(objRs.IntValue("KeyboardType"), eKeyBoardType)
        Description = objRs.StringValue("Description")
        KioskText = objRs.StringValue("KioskText")
        BackGroundImage = objRs.StringValue("BackImage")
        ScreenMode = CType(objRs.IntValue("ScreenMode"), CustomControl.KeyboardControl.eScreenMode)
        m_MinItems = objRs.IntValue("MinItems")
        m_MaxItems = objRs.IntValue("MaxItems")
        m_ClearOnMaxItems = objRs.BoolValue("ClearOnMaxItems")
        m_UntilClear = objRs.BoolValue("UntilClear")
        m_NextKeyboard = objRs.LongValue("NextKeyboard")
        m_Theme = CType(objRs.IntValue("Theme"), CustomControl.fsButton.Themes)
        m_eImageScale = CType(objRs.IntValue("ImageScale"), CustomControl.KeyboardControl.eImageScaleMode)
        m_iPriceLevel = objRs.IntValue("PriceLevel")
        m_bExcludeFromMenuExport = objRs.BoolValue("ExcludeFromMenuExport")
    End Sub

    ''' <summary>
    ''' The kind of a keyboard (a head's KeyboardType). 003 names the same kind in several ways; those names share
    ''' one value, so a keyboard written under one is found under another.
    ''' </summary>
    Public Enum eKeyBoardType
        MainKeyboard
        [Default]
        eAjustmentsLoyaltyRewards
        eKBBackOffice
        eKeypadKeys
        eMainMenu
        eMenusButtonsKeyboard
        ePOSFunctionBar
        eQuickService
        eTrader
        kbPayments
        KioskScreen
        Mbrs
        ProgramMode
        TypeKeybGroups
        Main = MainKeyboard
        eMainKeyb = MainKeyboard
        eMenu = MainKeyboard
        eTableKeys = MainKeyboard
        Primary = MainKeyboard
        ekeyboard_TILL = MainKeyboard
        eNormal = MainKeyboard
        eStandard = MainKeyboard
        EMAIL = MainKeyboard
        FLOORPLAN = MainKeyboard
        ePanel = MainKeyboard
        ePageOrKeyboard = MainKeyboard
        TYPE_PLU = MainKeyboard
        eKBAdmin = MainKeyboard
        eMaster = MainKeyboard
        CONDIMENTKYBD_1 = MainKeyboard
        eCondiment = CONDIMENTKYBD_1
        eCondimentKeyb = CONDIMENTKYBD_1
        eKeyBoardCondiment = CONDIMENTKYBD_1
        FunctionBar = ePOSFunctionBar
        MainMenu = eMainMenu
        QSKeyboard = eQuickService
        QSRTop = eQuickService
        QUICKSERVE = eQuickService
        QuickServe_4 = eQuickService
        QuickServiceKeyboard = eQuickService
    End Enum

    ' Stored in ScreenMode and read as the keyboard's CustomControl.KeyboardControl.eScreenMode: the
    ' keyboard screen's Normal, Full and Partial are that enum's Full, FullJournalOnly and DeptKeysOnly.
    Public Enum eScreenMode
        DeptKeysOnly = 3
        eDefault = 1
        eFull = 2
        eNormal = 1
        ePartial = 3
        eScreenMode_Standard = 5
        Full = 1
        FullJournalOnly = 2
        Portrait = 8
        vgaScreen = 9
    End Enum

End Class
