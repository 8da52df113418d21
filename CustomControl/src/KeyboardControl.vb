Public Class KeyboardControl
    Inherits UserControl
    Public Enum eImageScaleMode
        eScaleToAspectRatio
        eImageScale_None
        Stretch
        eTitleOnly
        NotSpecified
        ScaleWithNoBorder
        eCentre
        eStretch
        [Default]
        eNone
        eBestFit
        Normal
    End Enum

    Public Enum eItemChange
        None
        Enabled
        Disabled
        NoChange
        Disable
        Enable
        Increase
        Decrease
    End Enum

    Public Enum eMode
        eProgramMode
    End Enum

    Public Enum eNumCountDownType
        eCDGROUP
        ePLU
        eADJUSTMENT
    End Enum

    Public Enum ePageScrollPos
        Top
        eRight
        ePageScrollPos_None
        None
        eInvisible
        FunctionKeys
        NoKeys
        TopRight
        eNone
        LeftRight
        posBottom
        Middle
        compositionCollection
        Bottom
        NeverShow
        eShowAtBottom
        eDontShow
    End Enum

    Public Enum eScreenMode
        PCScreen
        Full
        FullJournalOnly
        DeptKeysOnly
        eNormalScreen
        eScreenMode_Standard
        FullScreen
        eNumericOnly
        eCondimentKeyboard
        eSubstitutionKeyboard
        NoHomeButtonNoPaging
        vgaScreen
        eDisplayAll
        eDisplayAllWoJournal
        eDisplayMainKeyboardOnly
        eDisplayAllWoKeyboardAndJournal
        eNumeric
        eBoth
        eFunction
        eNormal
        Touchscreen
        Standard
    End Enum

    Public Class cButton
        Public Enum eExtendedKeyboardOption
            EXIT_TABLE_KEYBOARD
            EXIT_SCREEN
        End Enum

        Public Enum eKeyBoardType
            eKeyBoard
            eMainKeys
            ktMain
            [eNum]
            QuickServiceKeyboard
            Mbrs
            ADJREWARD
            Standard
            eReportsKeyboard
            Numeric
            Quickservice
            NotSpecified
            ReportsKeyboard
            MainMenu
            ProgramMode
            kbPayments
            NumericKeyBoard
            FunctionKey
            EmployeeReward
            AdjustmentsRewards
            TableReservation
            PaymentButtons
            eKeyBoardTypeText
            eNone
            eMainMenu
            eNumeric
            ePopupBtn
            eStandardBtn
            eMainKeyboard
            eQuickServe
            eButtons
            eGeneralKeypad
            eButtonCondiment
            KeyAction
            eStandard
            EposKeyboard
            MainKeyBoard
            FunctionKeyBoard
            eFunctionBar
        End Enum

        Public Enum enumExtendedKeyTypes
            eMediaKey
            eAdjustment
            eKeyboardKey
            ePageOrKeyboardKey
            eModifier
            eSpecialFunction
            eKeyboardFunctions
            eIdleScreen
        End Enum

        Public Enum enumKeyTypes
            ePlu
            PLU
            FUNCTION_KEY
            HOTKEYS
            KEYBOARD
            EMULATED
            KEYPAD_KEY
            KEY_GROUP_KEY
            MEDIALOOK
            MODIFIER
            MACRO
            CLERK
            ADJUSTMENTS
            REPORTS
            MANAGER_SETTINGS
            MAIN_MENU_OPTIONS
            PROGRAMMING_OPTIONS_FUNCTION_KEY
            GET_DATA_PROGRAMMING_OPTIONS
            SEND_DATA_PROGRAMMING_OPTIONS
            CONDIMENTS
            UNASSIGNED
            eNone
            ktNumeric
            eAssignPlu
            eSellPriceKey
            eMacro
            NextPageKey
            eFunction
            eOperation
            typAdjRewardLoyalty
            typPageKeys
            typAdjReward
            ExitMode
            None
            AutoPluNo
            AutoAdjustmentNo
            MoveToKeyboardNo
            CallKeyboardNo
            cMainMenuOption
            cLogon
            cFunction
            cFunction_Default
            cProgramMode
            SingleFunction
            eListAdvance
            eExit
            eNext
            EXIT_BUTTON
            BAR_CODE
            eLinkPageLinkKey
            ePluKey
            eCondiments
            OtherFunction
            eMedia
            eBatchReports
            eProgramOptions
            eMainMenuOption
            ePageKey
            eCondimentList
            eClerk
            eEngineerOptions
            eSendData
            eGetData
            eAdjustments
            eQuickServiceKeyboard
            eKeyboardGroup
            eModifiers
            eKeyboard
            eEmulateButtonKey
            eImages
            eNoAction
            eNextPage
            eExitMode
            eTableBooking
            eResKeyboard
            Engineer
            FunctionKey
            FunctionKeyReadOnly
            Program
            SendDataToPOS
            GetDataFromPOS
            ProgramOptions
            Media
            Booking
            Adjustment
            UseLoyaltyReward
            UseEmployeeReward
            ReservationKeyboardChange
            KeyboardQuickService
            BatchReports
            KeyboardGroup
            MessagePLU
            PageKeys
            CondimentListSelect
            TablePlanViews
            TableWalkInTime
            MainMenuOptions
            ecmdPopupMenuKey
            KeyBoardButtonNothing
            KeyBoardButtonPLU
            KeyBoardPromptButton
            KeyBoardButtonFunction
            HashCondiments
            Functions
            eWideText
            WaiterOption
            Standard
            eClerkLogon
            eNumeric
            TYPE_PLU
            TYPE_KEYBOARD
            TYPE_KEYBOARD_TOP_LEFT
            TYPE_NEXT_PAGE
            eEmulatedKey
            ePageDownDummyKey
            kFunction
            kPriceLookup
            eCmdPushKey
            eKeyFunction
            eCmdNoKey
            eCmdStockItem
            eFunctionKey
        End Enum

        Public Property BottomLeftText As Object
        Public Property ButtonColour As Color
        Public Property ButtonGroup As Object
        Public Property ButtonImage As Object
        Public Property ButtonState As Theme.States
        Public Property Changed As Boolean
        Public Property DatabaseID As Object
        Public Property DontDisableKeyboard As Boolean
        Public Property FontName As Object
        Public Property FontSize As Object
        Public Property FontStyle As Object
        Public Property FuncData As Object
        Public Property HiglightIfDown As Boolean
        Public Property IgnoreCondiments As Boolean
        Public Property ImagePosition As Theme.ImagePosition
        Public Property KeyHidden As Boolean
        Public Property KeyOffset As Integer
        Public Property KeysRight As Integer
        Public Property KeyText As String
        Public Property KeyType As enumKeyTypes
        Public Property Modifier As Integer
        Public Property OverridePrice As Boolean
        Public Property Price As Double
        Public Property PriceLevel As Integer
        Public Property PrintGroup As Long
        Public Property PromptGroup As Integer
        Public Property PushKey As Boolean
        Public Property PushKeyGroup As Integer
        Public Property RepeatKey As Boolean
        Public Property SecurityEnabled As Object
        Public Property SizeToFit As Boolean
        Public Property StickyKey As Boolean
        Public Property TextAlignment As Object
        Public Property TextColour As Object
        Public Property UseItemDescription As Object
        Public Property UserID As Object
        Private m_szAppPath As String = String.Empty
        Private m_szImageFileName As String = String.Empty

        Public Sub New()
        End Sub

        ''' <summary>A key of the given colour at a column and row of a page of keyboard lKeyboardNo.</summary>
        Public Sub New(ByVal objColour As Color, ByVal iCol As Integer, ByVal iRow As Integer, ByVal iPageNo As Integer, ByVal lKeyboardNo As Long,
                       Optional ByVal eType As eKeyBoardType = CType(0, eKeyBoardType))
            ButtonColour = objColour
            Col = iCol
            Row = iRow
            PageNo = iPageNo
            KeyboardNo = lKeyboardNo
            KeyBoardType = eType
        End Sub

        Public Property Col As Integer
        Public Property Row As Integer
        Public Property PageNo As Integer
        Public Property KeyboardNo As Long
        Public Property KeyBoardType As eKeyBoardType
        Public Property KeysDown As Integer
        Public Property KeyDisabled As Boolean
        Public Property SecurityGroupsFlag As String = String.Empty
        Public Property ItemData As Object
        Public Property MultiQty As Double
        Public Property TopRightImages As Hashtable
        Public Property InitFromClass As Boolean
        Public Property SingleKey As Boolean

        ''' <summary>The key's picture: a file in the Images\Keyboard folder under the application's path.</summary>
        Public ReadOnly Property ImageFileName As String
            Get
                Return m_szImageFileName
            End Get
        End Property

        Public Sub SetImageFileName(ByVal szAppPath As String, ByVal szFileName As String)
            m_szAppPath = If(szAppPath, String.Empty)
            m_szImageFileName = If(szFileName, String.Empty)
            ButtonImage = If(m_szImageFileName.Length = 0, Nothing, cImageCache.ImageFromFile(IO.Path.Combine(m_szAppPath, "Images", "Keyboard", m_szImageFileName), True))
        End Sub
    End Class

    Public Class cKeyboardEventArgs
        Inherits EventArgs
        Public Property Key As cButton
        Public Property StartRow As Integer
        Public Property EndRow As Integer
        Public Property StartCol As Integer
        Public Property EndCol As Integer
    End Class

    Public Class cStockQty
        Public m_bEnabled As Boolean
        Public m_dQty As Double
    End Class

    Public Event OnButtonUp(ByVal sender As Object, ByVal e As cKeyboardEventArgs)
    Public Event OnDrop(ByVal sender As Object, ByVal e As cKeyboardEventArgs)
    Public Event OnRepeatKey(ByVal sender As Object, ByVal e As cKeyboardEventArgs)

    Public Property AddedToHistory As Boolean
    Public Property BackgroundImageFile As String
    Public Property BeepDisabled As Boolean
    Public Property CurrentPage As Integer
    Public Property DecimalPlaces As Integer
    Public Property DefaultButtonColor As Color
    Public Property DefaultFontColor As Color
    Public Property DefaultFontName As String
    Public Property DefaultFontSize As Single
    Public Property DefaultFontStyle As FontStyle
    Public Property EnableDragAwayKey As String
    Public Property FlashWhenStockQtyBelow As Integer
    Public Property HeaderBackColour As Color
    Public Property HeaderBitMapImage As Object
    Public Property HeaderFontName As String
    Public Property HeaderFontSize As Single
    Public Property HeaderFontStyle As FontStyle
    Public Property HeaderSize As Integer
    Public Property HeaderTextColour As Color
    Public Property HeaderTheme As fsButton.Themes
    Public Property HilightEnabled As Boolean
    Public Property HomeButtonLocation As Object
    Public Property IgnoreSetStickeyKey As Boolean
    Public Property ImageScaleFormat As eImageScaleMode
    Public Property IsDefaultLevel As Boolean
    Public Property KeyboardGroupsKeyboard As Boolean
    Public Property KeyboardTheme As fsButton.Themes
    Public Property KeyGap As Integer
    Public Property KeysAccross As Integer
    Public Property KeysDown As Integer
    Public Property MouseEventsDisabled As Boolean
    Public Property OutlineStickeyKeys As Boolean
    Public Property PaneText1 As String
    Public Property PaneText2 As String
    Public Property Password As Boolean
    Public Property PriceLevel As Integer
    Public Property QtyText As String
    Public Property QuickService As Boolean
    Public Property ResetKeyPadAfterSeconds As Integer
    Public Property ScreenMode As eScreenMode
    Public Property ShowInuseKeys As Boolean
    Public Property ShowPageScrollKeys As ePageScrollPos
    Public Property SmallDevice As Boolean
    Public Property SuspendUpdate As Boolean
    Public Property TextPane As Boolean
    Public Property Title As String
    Public Property TitleBar As Boolean
End Class
