''' <summary>
''' A touch-screen keyboard whose keys are kept per page in hashtables keyed "column,row"; a big key
''' sits in its top-left cell and covers the cells its KeysRight and KeysDown span. Callers empty it
''' with ResetBeforeInit, add keys through Init, InitFromDatabase, InitFromButton or
''' AddKeyAtBlankPosition, then call DrawKeyboard, which lifts SuspendUpdate. Every redraw request
''' goes through SafeInvalidate, which SuspendUpdate holds back. OnPaint draws the header, the keys
''' of the page shown and the page strip. A press goes through HitKey to PressKey and raises
''' OnButtonUp; in program mode presses, drags and drops select or rewrite keys, and Changed and
''' DeletedKeys record what to save.
''' </summary>
Public Class KeyboardControl
    Inherits UserControl
    ''' <summary>
    ''' DrawBackground sorts these names into three ways of drawing the background picture:
    ''' eScaleToAspectRatio, eBestFit and ScaleWithNoBorder are scaled through DrawImageScale;
    ''' eCentre, eImageScale_None, eNone and Normal are centred at their own size; every other
    ''' value, Stretch, eStretch and Default among them, is stretched over the whole key area. The
    ''' values run from 0 (eScaleToAspectRatio) to 11 (Normal) in the order written.
    ''' </summary>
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

    ' A key's change as the deduct thread decides it and the engine and other tills read it: one value a meaning.
    Public Enum eItemChange
        None
        Enabled
        Disabled
        NoChange = None
        Disable = Disabled
        Enable = Enabled
        ''' <summary>
        ''' Increase is set to 3 so that it comes after the three named values, and Decrease follows
        ''' at 4. NoChange, Disable and Enable are only second names for None (0), Disabled (2) and
        ''' Enabled (1).
        ''' </summary>
        Increase = 3
        Decrease
    End Enum

    Public Enum eMode
        eProgramMode
    End Enum

    ' The kinds the engine passes over from a PluStock row (cPluStockRec.eNumCountDownType), at the same values.
    Public Enum eNumCountDownType
        ''' <summary>
        ''' StockKey writes these numbers into the text keys of the stock and disabled tables. PLU
        ''' 12 becomes "0:12", count-down group 12 becomes "1:12" and adjustment 12 becomes "2:12",
        ''' so the same number in two kinds never collides.
        ''' </summary>
        eCDGROUP = 1
        ePLU = 0
        eADJUSTMENT = 2
    End Enum

    ''' <summary>
    ''' ShowScrollStrip shows the page strip only for Bottom, posBottom, eShowAtBottom, LeftRight,
    ''' Top, TopRight, Middle and eRight, and only when there is more than one page. Whichever of
    ''' these is set, ScrollStrip still places the strip along the bottom edge. Every other value
    ''' hides it.
    ''' </summary>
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

    ' How much of the sales screen a keyboard leaves to the rest: everything (Full), the keyboard
    ' alone (FullJournalOnly), or all but the function bar (DeptKeysOnly); the names the layouts,
    ' the sizes, the designers and the condiment keyboards give those three share their values.
    Public Enum eScreenMode
        PCScreen
        Full
        FullJournalOnly
        DeptKeysOnly
        eNormalScreen
        eScreenMode_Standard
        FullScreen = Full
        ''' <summary>
        ''' Before this line the values count up from 0 to vgaScreen's neighbours: PCScreen 0, Full
        ''' 1, FullJournalOnly 2, DeptKeysOnly 3, eNormalScreen 4, eScreenMode_Standard 5. The
        ''' explicit 7 leaves 6 without a name, and the next four take 8 to 11 (vgaScreen 11).
        ''' eDisplayAllWoKeyboardAndJournal is the only value set to 15.
        ''' </summary>
        eNumericOnly = 7
        eCondimentKeyboard
        eSubstitutionKeyboard
        NoHomeButtonNoPaging
        vgaScreen
        eDisplayAll = Full
        eDisplayAllWoJournal = DeptKeysOnly
        eDisplayMainKeyboardOnly = FullJournalOnly
        eDisplayAllWoKeyboardAndJournal = 15
        eNumeric = FullJournalOnly
        eBoth = Full
        eFunction = DeptKeysOnly
        eNormal = Full
        Touchscreen = DeptKeysOnly
        Standard = Full
    End Enum

    ''' <summary>
    ''' One key: its place (keyboard, page, column, row and the cells it spans), its action (KeyType
    ''' with KeyOffset), how it looks, who may use it and its badge. Changed, through a snapshot of
    ''' its stored settings, records whether the key must be saved again.
    ''' </summary>
    Public Class cButton
        ' What the reservation keyboards' Exit key (an exit mode key, type 13) does: the function its offset names, the
        ' reservation keyboard again (eTableReservationKeyboard 245) from a nested one, and from the top one Exit (13), as the
        ' employee rewards keyboard's Exit.
        Public Enum eExtendedKeyboardOption
            EXIT_TABLE_KEYBOARD = 245
            EXIT_SCREEN = 13
        End Enum

        ''' <summary>
        ''' Counting on from each set value: eKeyBoard is 0 and NotSpecified 11, MainMenu 12,
        ''' ProgramMode 13 and kbPayments 14, so 15 is unnamed. FunctionKey sets 16, and eNone ends
        ''' that run at 22. eNumeric restarts at 24, so ePopupBtn is 25, eMainKeyboard 27 and
        ''' KeyAction 32. NumericKeyBoard and MainKeyBoard share eMainKeyboard's 27. The
        ''' constructor's default of 0 is eKeyBoard, while Init's default is NotSpecified (11).
        ''' </summary>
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
            ReportsKeyboard = eReportsKeyboard
            MainMenu = 12
            ProgramMode
            kbPayments
            NumericKeyBoard = eMainKeyboard
            FunctionKey = 16
            EmployeeReward
            AdjustmentsRewards
            TableReservation
            PaymentButtons
            eKeyBoardTypeText
            eNone
            eMainMenu = MainMenu
            eNumeric = 24
            ePopupBtn
            eStandardBtn
            eMainKeyboard
            eQuickServe
            eButtons
            eGeneralKeypad
            eButtonCondiment
            KeyAction
            eStandard = Standard
            EposKeyboard = 34
            MainKeyBoard = eMainKeyboard
            FunctionKeyBoard = 36
            eFunctionBar
            eKeyBoardButton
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

        ' Names the callers give one key type share its value. 003 writes four types as numbers: 0 no key,
        ' 13 exit mode (a key whose offset is the function type it runs), 15 page keys, 23 emulated keys.
        Public Enum enumKeyTypes
            ePlu = 1
            PLU = 1
            FUNCTION_KEY = 27
            HOTKEYS = 3
            KEYBOARD = 67
            EMULATED = 23
            KEYPAD_KEY = 6
            KEY_GROUP_KEY = 65
            MEDIALOOK = 53
            MODIFIER = 66
            MACRO = 25
            CLERK = 59
            ADJUSTMENTS = 63
            REPORTS = 54
            MANAGER_SETTINGS = 60
            MAIN_MENU_OPTIONS = 56
            PROGRAMMING_OPTIONS_FUNCTION_KEY = 55
            GET_DATA_PROGRAMMING_OPTIONS = 62
            SEND_DATA_PROGRAMMING_OPTIONS = 61
            CONDIMENTS = 58
            UNASSIGNED = 0
            eNone = 0
            ktNumeric = 22
            eAssignPlu = PLU
            eSellPriceKey = 24
            ''' <summary>
            ''' eMacro runs on from eSellPriceKey to 25, the same value as MACRO. In the same way
            ''' eOperation is 28 after eFunction, and AutoAdjustmentNo, MoveToKeyboardNo and
            ''' CallKeyboardNo are 35 to 37 after AutoPluNo.
            ''' </summary>
            eMacro
            NextPageKey = 15
            eFunction = 27
            eOperation
            typAdjRewardLoyalty = 85
            typPageKeys = 15
            typAdjReward = 63
            ExitMode = 13
            None = eNone
            AutoPluNo = 34
            AutoAdjustmentNo
            MoveToKeyboardNo
            CallKeyboardNo
            cMainMenuOption = 56
            cLogon = 39
            cFunction = eFunction
            cFunction_Default = 13
            cProgramMode = PROGRAMMING_OPTIONS_FUNCTION_KEY
            SingleFunction = 43
            eListAdvance
            ' The Exit key of the messages keyboard the engine builds: a keyboard key, to the keyboard its offset names.
            eExit = KEYBOARD
            eNext = 46
            EXIT_BUTTON = 13
            BAR_CODE = 48
            eLinkPageLinkKey
            ePluKey = PLU
            eCondiments = 51
            OtherFunction
            ''' <summary>
            ''' From eCondiments (51) the names count up by one: OtherFunction 52, eMedia 53 (as
            ''' MEDIALOOK), eBatchReports 54 (REPORTS), eProgramOptions 55 and eMainMenuOption 56.
            ''' After ePageKey's 15, eCondimentList sets 58, and the run goes on: eClerk 59 (CLERK),
            ''' eEngineerOptions 60, eSendData 61, eGetData 62, eAdjustments 63 (ADJUSTMENTS),
            ''' eQuickServiceKeyboard 64, eKeyboardGroup 65, eModifiers 66 and eKeyboard 67
            ''' (KEYBOARD). Aliases such as Program, Media and Adjustment take these values.
            ''' </summary>
            eMedia
            eBatchReports
            eProgramOptions
            eMainMenuOption
            ePageKey = 15
            eCondimentList = 58
            eClerk
            eEngineerOptions
            eSendData
            eGetData
            eAdjustments
            eQuickServiceKeyboard
            eKeyboardGroup
            eModifiers
            eKeyboard
            eEmulateButtonKey = EMULATED
            eImages = 69
            eNoAction = eNone
            eNextPage = 15
            eExitMode = 13
            eTableBooking = 83
            eResKeyboard = 87
            Engineer = 75
            FunctionKey = eFunction
            FunctionKeyReadOnly = 13
            Program = eProgramOptions
            SendDataToPOS = eSendData
            GetDataFromPOS = eGetData
            ProgramOptions = eEngineerOptions
            Media = eMedia
            Booking = 83
            Adjustment = eAdjustments
            UseLoyaltyReward = 85
            ''' <summary>
            ''' UseEmployeeReward follows UseLoyaltyReward at 86. ReservationKeyboardChange is 87,
            ''' the same value as eResKeyboard. In the same way TableWalkInTime is 95, WaiterOption
            ''' 105, Standard 106 and TYPE_KEYBOARD_TOP_LEFT 111.
            ''' </summary>
            UseEmployeeReward
            ReservationKeyboardChange
            KeyboardQuickService = eQuickServiceKeyboard
            BatchReports = eBatchReports
            KeyboardGroup = eKeyboardGroup
            MessagePLU = 91
            PageKeys = 15
            CondimentListSelect = eCondimentList
            TablePlanViews = 94
            TableWalkInTime
            MainMenuOptions = eMainMenuOption
            ecmdPopupMenuKey = 97
            KeyBoardButtonNothing = eNone
            KeyBoardButtonPLU = PLU
            KeyBoardPromptButton = EMULATED
            KeyBoardButtonFunction = eFunction
            HashCondiments = 102
            Functions = eFunction
            eWideText = 104
            WaiterOption
            Standard
            eClerkLogon = FunctionKeyReadOnly
            eNumeric = 108
            TYPE_PLU = PLU
            TYPE_KEYBOARD = 110
            TYPE_KEYBOARD_TOP_LEFT
            TYPE_NEXT_PAGE = PageKeys
            eEmulatedKey = EMULATED
            ePageDownDummyKey = 114
            kFunction = eFunction
            kPriceLookup = PLU
            eCmdPushKey = 117
            eKeyFunction = eFunction
            eCmdNoKey = eNone
            eCmdStockItem = PLU
            eFunctionKey = eFunction
        End Enum

        Public Property BottomLeftText As Object
        Public Property ButtonColour As Color
        Public Property ButtonGroup As Object
        Public Property ButtonImage As Object
        Public Property ButtonState As Theme.States
        ''' <summary>Set by the control's own edits; False marks the key as stored. A key not stored yet, or whose saved settings are set otherwise after that (on its edit screen), is changed too.</summary>
        Public Property Changed As Boolean
            Get
                ' When the flag is clear, the key reports itself changed if its settings text no
                ' longer matches the snapshot. A key whose Changed was never set has no snapshot;
                ' VB compares Nothing as empty text, and the joined text always holds eighteen
                ' separators, so such a key reads as changed.
                Return m_bChanged OrElse m_szStored <> StoredSettings()
            End Get
            Set(ByVal value As Boolean)
                ' Setting False takes a snapshot, so that edits made later through the plain
                ' properties, which never touch m_bChanged, still show as changes. Setting True
                ' drops the snapshot, because the flag alone answers.
                m_bChanged = value
                m_szStored = If(value, Nothing, StoredSettings())
            End Set
        End Property
        Private m_bChanged As Boolean
        Private m_szStored As String

        ''' <summary>The settings a keyboard's record keeps of the key, as one text.</summary>
        Private Function StoredSettings() As String
            ' ChrW(31) sits between the fields so neighbouring values cannot run together; without
            ' it, "1" then "23" would read the same as "12" then "3". The colour is compared by
            ' its ARGB number. Fields outside this list, such as ItemData, Price, BottomLeftText
            ' and the page, column and row, do not make a key changed, which is why MovePage and
            ' the merge set Changed themselves.
            Return String.Join(ChrW(31), KeyText, ButtonColour.ToArgb(), TextColour, KeyType, KeyOffset, KeysRight, KeysDown, ImagePosition, SecurityGroupsFlag, SecurityEnabled,
                               ImageFileName, FontName, FontSize, FontStyle, ButtonGroup, UseItemDescription, TextAlignment, Modifier, PromptGroup)
        End Function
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
        ''' <summary>
        ''' KeyStockKeys reads this as the PLU or adjustment number for those key types. PressKey
        ''' reads it as the pad code of a numeric key.
        ''' </summary>
        Public Property KeyOffset As Long
        ''' <summary>
        ''' Cells the key spans to the right, and below through KeysDown. PlaceKey raises anything
        ''' below 1 to 1. KeyAtCell uses both spans to find the key over a cell, and KeyRect uses
        ''' them to size the key.
        ''' </summary>
        Public Property KeysRight As Integer = 1
        Public Property KeyText As String = String.Empty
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
        ''' <summary>The badge a key shows (a count of rewards, web orders ...) and what kind it is.</summary>
        Friend m_iNotificationQty As Integer
        Friend m_szNotificationType As String = String.Empty

        ''' <summary>A key of the given colour at a column and row of a page of keyboard lKeyboardNo.</summary>
        Public Sub New(Optional ByVal objColour As Color = Nothing, Optional ByVal iCol As Integer = 1, Optional ByVal iRow As Integer = 1,
                       Optional ByVal iPageNo As Integer = 1, Optional ByVal lKeyboardNo As Long = 1,
                       Optional ByVal eType As eKeyBoardType = CType(0, eKeyBoardType))
            ' An omitted colour arrives as Color.Empty, the Nothing of a structure, and DrawKey
            ' then paints the keyboard's DefaultButtonColor instead.
            ButtonColour = objColour
            Col = iCol
            Row = iRow
            PageNo = iPageNo
            KeyboardNo = lKeyboardNo
            KeyBoardType = eType
        End Sub

        Public Property Col As Integer
        Public Property Row As Integer

        ''' <summary>The key's place on its page, "column,row" (its key in the page's keys).</summary>
        Public ReadOnly Property Key As String
            Get
                ' The column comes first, so column 3, row 2 gives "3,2". This must match the text
                ' PlaceKey files the key under.
                Return CellKey(Col, Row)
            End Get
        End Property

        Public Property PageNo As Integer
        Public Property KeyboardNo As Long
        Public Property KeyBoardType As eKeyBoardType
        Public Property KeysDown As Integer = 1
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
            ' Nothing becomes empty text, so the Length checks here, in HandHeldIncludeKey and in
            ' ResetKey never meet Nothing. The application path is kept so that ResetKey can call
            ' back with an empty name.
            m_szAppPath = If(szAppPath, String.Empty)
            m_szImageFileName = If(szFileName, String.Empty)
            ' For an application path P and the name f.png, the picture is read from
            ' P\Images\Keyboard\f.png. An empty name leaves the key with no picture.
            ButtonImage = If(m_szImageFileName.Length = 0, Nothing, cImageCache.ImageFromFile(IO.Path.Combine(m_szAppPath, "Images", "Keyboard", m_szImageFileName), True))
        End Sub

        ''' <summary>
        ''' True when a clerk of security level lLevel may use the key: SecurityGroupsFlag lists the
        ''' permitted levels two digits each ("0312" is levels 3 and 12).
        ''' </summary>
        Public Function SecurityPermitted(ByVal lLevel As Long) As Boolean
            ' The level is padded to two digits, so level 3 becomes "03". The flag is read in
            ' two-character steps from the start, and a last odd digit is never compared. An empty
            ' flag runs no step and gives False. A level of three or more digits never equals a
            ' two-character slice. SecurityEnabled is not consulted here.
            Dim szLevel As String = CStr(lLevel).PadLeft(2, "0"c)
            For iPos As Integer = 0 To SecurityGroupsFlag.Length - 2 Step 2
                If SecurityGroupsFlag.Substring(iPos, 2) = szLevel Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' True when the key is kept on a hand-held's repacked layout: a key that is shown and does
        ''' something; page keys only with bIncludePageKeys, since the hand-held pages itself.
        ''' </summary>
        Public Function HandHeldIncludeKey(ByVal bIncludePageKeys As Boolean) As Boolean
            If KeyHidden Then Return False
            ' A blank key, with no text, no picture and type 0 (UNASSIGNED), is left off.
            If KeyText.Length = 0 AndAlso ImageFileName.Length = 0 AndAlso KeyType = 0 Then Return False
            If Not bIncludePageKeys Then
                Select Case KeyType
                    ' Every name here except ePageDownDummyKey is the value 15, so in effect two
                    ' values drop out: 15 and 114.
                    Case enumKeyTypes.ePageKey, enumKeyTypes.PageKeys, enumKeyTypes.NextPageKey, enumKeyTypes.TYPE_NEXT_PAGE,
                         enumKeyTypes.eNextPage, enumKeyTypes.typPageKeys, enumKeyTypes.ePageDownDummyKey
                        Return False
                End Select
            End If
            Return True
        End Function

        ''' <summary>
        ''' Makes the key a blank key again: no type, action, text, picture, security or badge; with
        ''' bResetSize it goes back to one cell too. Colours and font stay.
        ''' </summary>
        Public Sub ResetKey(ByVal bResetSize As Boolean)
            KeyType = 0
            KeyOffset = 0
            KeyText = String.Empty
            ' Passing the kept application path with an empty name also sets ButtonImage to
            ' Nothing.
            SetImageFileName(m_szAppPath, String.Empty)
            ItemData = Nothing
            FuncData = Nothing
            ' A group of 0 takes the key out of any count-down group, because KeyStockKeys adds a
            ' group only when it is above 0. KeyDisabled stays as it is until RefreshDisabled
            ' runs.
            ButtonGroup = 0
            SecurityEnabled = False
            SecurityGroupsFlag = String.Empty
            UseItemDescription = False
            StickyKey = False
            RepeatKey = False
            ButtonState = Theme.States.cNormal
            m_iNotificationQty = 0
            m_szNotificationType = String.Empty
            If bResetSize Then
                KeysRight = 1
                KeysDown = 1
            End If
            ' Setting True drops the snapshot, so the key counts as changed whatever its saved
            ' settings were.
            Changed = True
        End Sub

        ''' <summary>A copy of the key for another page: the same settings, not yet stored.</summary>
        Friend Function CopyKey(ByVal iPage As Integer) As cButton
            ' MemberwiseClone copies the fields one level deep. Reference values such as
            ' ButtonImage, ItemData and TopRightImages are shared by the copy and the original.
            Dim objCopy As cButton = CType(Me.MemberwiseClone(), cButton)
            objCopy.PageNo = iPage
            ' A DatabaseID of 0 keeps the copy out of DeletedKeys, because MarkDeleted records
            ' only IDs above 0.
            objCopy.DatabaseID = 0
            objCopy.Changed = True
            Return objCopy
        End Function
    End Class

    ''' <summary>
    ''' For a press, the start and end column and row are the key's one cell. For a program-mode
    ''' release they bound the rectangle from the cell pressed to the cell released.
    ''' </summary>
    Public Class cKeyboardEventArgs
        Inherits EventArgs
        Public Property Key As cButton
        Public Property StartRow As Integer
        Public Property EndRow As Integer
        Public Property StartCol As Integer
        Public Property EndCol As Integer
    End Class

    ''' <summary>The stock count shown on the keys of one PLU or count-down group.</summary>
    Public Class cStockQty
        Public m_bEnabled As Boolean
        Public m_dQty As Double
    End Class

    Public Event OnButtonUp(ByVal sender As Object, ByVal e As cKeyboardEventArgs)
    Public Event OnDrop(ByVal sender As Object, ByVal e As cKeyboardEventArgs)
    Public Event OnRepeatKey(ByVal sender As Object, ByVal e As cKeyboardEventArgs)

    Public Property AddedToHistory As Boolean
    Public Property BeepDisabled As Boolean
    Public Property DecimalPlaces As Integer
    Public Property DefaultButtonColor As Color = Color.LightGray
    Public Property DefaultFontColor As Color = Color.Black
    Public Property DefaultFontName As String
    Public Property DefaultFontSize As Single
    Public Property DefaultFontStyle As FontStyle
    Public Property EnableDragAwayKey As String = String.Empty
    ''' <summary>
    ''' Above 0, a key whose shown stock count is under this number flashes red each half second.
    ''' The flash timer is switched only in OnVisibleChanged, so the value has to be set before the
    ''' control's visibility changes.
    ''' </summary>
    Public Property FlashWhenStockQtyBelow As Integer
    Public Property HeaderBackColour As Color = Color.Silver
    Public Property HeaderBitMapImage As Object
    Public Property HeaderFontName As String
    Public Property HeaderFontSize As Single
    Public Property HeaderFontStyle As FontStyle
    Public Property HeaderSize As Integer = 30
    Public Property HeaderTextColour As Color = Color.Black
    Public Property HeaderTheme As fsButton.Themes
    Public Property HilightEnabled As Boolean = True
    Public Property HomeButtonLocation As Object
    Public Property IgnoreSetStickeyKey As Boolean
    Public Property ImageScaleFormat As eImageScaleMode
    Public Property IsDefaultLevel As Boolean
    Public Property KeyboardGroupsKeyboard As Boolean
    Public Property KeyboardTheme As fsButton.Themes
    ''' <summary>
    ''' Pixels left empty on each side of every key and header key; KeyRect takes twice this off
    ''' each width and height.
    ''' </summary>
    Public Property KeyGap As Integer = 2
    ''' <summary>
    ''' The grid of the key area. Every use clamps a value below 1 to 1, so 0 never divides.
    ''' </summary>
    Public Property KeysAccross As Integer = 4
    Public Property KeysDown As Integer = 4
    Public Property MouseEventsDisabled As Boolean
    Public Property OutlineStickeyKeys As Boolean
    Public Property PaneText1 As String = String.Empty
    Public Property PaneText2 As String = String.Empty
    Public Property Password As Boolean
    Public Property PriceLevel As Integer
    Public Property QuickService As Boolean
    Public Property ResetKeyPadAfterSeconds As Integer
    Public Property ScreenMode As eScreenMode
    Public Property ShowInuseKeys As Boolean
    Public Property ShowPageScrollKeys As ePageScrollPos
    Public Property SmallDevice As Boolean
    Public Property TextPane As Boolean
    Public Property TitleBar As Boolean

    ''' <summary>The keys of each page (from 1), each page's keys by "column,row".</summary>
    Private m_objPages As New SortedDictionary(Of Integer, Hashtable)
    Private m_arrHeaderButtons As New List(Of cButton)
    Private m_objHilighted As New List(Of cButton)
    ''' <summary>
    ''' Stored keys removed while programming, filed by their DatabaseID, so a key removed twice is
    ''' held once.
    ''' </summary>
    Private m_objDeletedKeys As New Hashtable
    ''' <summary>
    ''' "type:offset" texts, as StockKey makes them, of the PLUs, adjustments and groups shown as
    ''' unavailable.
    ''' </summary>
    Private m_objDisabled As New HashSet(Of String)
    Private m_objStockQtys As New Dictionary(Of String, cStockQty)
    Private m_iCurrentPage As Integer = 1
    Private m_lKeyboardLevel As Long
    Private m_eKeyBoardType As cButton.eKeyBoardType
    Private m_bProgramMode As Boolean
    Private m_szQtyText As String = String.Empty
    Private m_szTitle As String = String.Empty
    Private m_bSuspendUpdate As Boolean
    Private m_szBackgroundImageFile As String = String.Empty
    Private m_objBackgroundImage As Image
    Private m_objHomeButton As cButton
    ''' <summary>
    ''' The key the mouse went down on. DrawKey draws it as down until the release, the drag-away or
    ''' the next reset.
    ''' </summary>
    Private m_objPressed As cButton
    Private m_objDownPoint As Point
    ''' <summary>
    ''' The cell and click count of the last mouse-down. OnMouseUp uses them to bound a program-mode
    ''' selection and to skip the second press of a double click.
    ''' </summary>
    Private m_iDownCol, m_iDownRow, m_iDownClicks As Integer
    Private m_bFlashOn As Boolean
    Private m_objAnimated As New List(Of Image)
    ''' <summary>
    ''' The first repeat comes 400 ms after a press; the Tick handler then drops the interval to 150
    ''' ms, and OnMouseDown puts it back to 400.
    ''' </summary>
    Private WithEvents m_objRepeatTimer As New Timer With {.Interval = 400}
    Private WithEvents m_objFlashTimer As New Timer With {.Interval = 500}

    Public Sub New()
        ' Double buffering avoids flicker as the whole keyboard is repainted. AllowDrop is needed
        ' for OnDragEnter and OnDragDrop to be raised at all.
        Me.DoubleBuffered = True
        Me.AllowDrop = True
    End Sub

#Region "Properties"
    Public Property CurrentPage As Integer
        Get
            Return m_iCurrentPage
        End Get
        Set(ByVal iPage As Integer)
            ' Only a floor of 1 is applied. A page past the last is accepted and shows no keys,
            ' since OnPaint finds no table for it.
            m_iCurrentPage = Math.Max(1, iPage)
            SafeInvalidate()
        End Set
    End Property

    ''' <summary>The keyboard number shown, set by DrawKeyboard.</summary>
    Public ReadOnly Property KeyboardLevel As Long
        Get
            Return m_lKeyboardLevel
        End Get
    End Property

    ''' <summary>The kind of keyboard loaded, set by ResetBeforeInit.</summary>
    Public ReadOnly Property KeyBoardType As cButton.eKeyBoardType
        Get
            Return m_eKeyBoardType
        End Get
    End Property

    ''' <summary>What has been keyed on a numeric pad; shown in the text pane (as stars with Password).</summary>
    Public Property QtyText As String
        Get
            Return m_szQtyText
        End Get
        Set(ByVal szValue As String)
            m_szQtyText = If(szValue, String.Empty)
            SafeInvalidate()
        End Set
    End Property

    ''' <summary>The keyed number as a whole number (0 when nothing is keyed).</summary>
    Public ReadOnly Property LongValue As Long
        Get
            ' Val reads the leading number, so "12.7" gives 12 and empty text gives 0. Truncate
            ' cuts toward zero.
            Return CLng(Math.Truncate(Val(m_szQtyText)))
        End Get
    End Property

    ''' <summary>The keyed number; without a point in it, the last DecimalPlaces digits are the decimals (150 is 1.50 with 2).</summary>
    Public ReadOnly Property QtyValue As Double
        Get
            ' With DecimalPlaces 2, "150" gives 1.5, while "1.5" is taken as typed. A negative
            ' DecimalPlaces counts as 0.
            If m_szQtyText.Contains(".") Then Return Val(m_szQtyText)
            Return Val(m_szQtyText) / Math.Pow(10, Math.Max(0, DecimalPlaces))
        End Get
    End Property

    Public Property Title As String
        Get
            Return m_szTitle
        End Get
        Set(ByVal szValue As String)
            m_szTitle = If(szValue, String.Empty)
            SafeInvalidate()
        End Set
    End Property

    ''' <summary>While True the keyboard is not redrawn, so that many keys can be set up at once.</summary>
    Public Property SuspendUpdate As Boolean
        Get
            Return m_bSuspendUpdate
        End Get
        Set(ByVal bValue As Boolean)
            m_bSuspendUpdate = bValue
            ' Only clearing the flag redraws; setting it asks for nothing.
            If Not bValue Then SafeInvalidate()
        End Set
    End Property

    ''' <summary>The picture behind the keys, drawn as ImageScaleFormat says; empty for none.</summary>
    Public Property BackgroundImageFile As String
        Get
            Return m_szBackgroundImageFile
        End Get
        Set(ByVal szValue As String)
            m_szBackgroundImageFile = If(szValue, String.Empty)
            m_objBackgroundImage = cImageCache.ImageFromFile(m_szBackgroundImageFile, True)
            SafeInvalidate()
        End Set
    End Property

    ''' <summary>The number of pages (the highest page that has been set up).</summary>
    Public ReadOnly Property Pages As Integer
        Get
            ' This is the highest page number, not the count of pages, and an empty page counts.
            ' PageKeys makes an empty table for any page it is asked about, so after AdvancePage
            ' in program mode, or ResetAllSizes on a new page, Pages grows even with no keys
            ' there.
            If m_objPages.Count = 0 Then Return 0
            Return m_objPages.Keys.Max()
        End Get
    End Property

    ''' <summary>The number of keys on every page.</summary>
    Public ReadOnly Property Keys As Integer
        Get
            ' This counts every key held, hidden and blank ones included.
            Return AllKeys().Count
        End Get
    End Property

    ''' <summary>The page after the one shown (the first after the last).</summary>
    Public ReadOnly Property NextPage As Integer
        Get
            ' With 3 pages, page 1 gives 2 and page 3 gives 1. With no pages the shown page is
            ' always at or past the last, so 1 comes back.
            Return If(m_iCurrentPage >= Pages, 1, m_iCurrentPage + 1)
        End Get
    End Property

    ''' <summary>The page before the one shown (the last before the first).</summary>
    Public ReadOnly Property PrevPage As Integer
        Get
            ' With 3 pages, page 1 gives 3. With no pages the Max keeps the answer at 1.
            Return If(m_iCurrentPage <= 1, Math.Max(1, Pages), m_iCurrentPage - 1)
        End Get
    End Property

    Public ReadOnly Property KeyWidth As Integer
        Get
            ' Integer division; HeaderKeyRects uses this for its width unit. KeyRect works in
            ' doubles instead, so the keys themselves do not drift.
            Return KeyArea.Width \ Math.Max(1, KeysAccross)
        End Get
    End Property

    Public ReadOnly Property KeyHeight As Integer
        Get
            Return KeyArea.Height \ Math.Max(1, KeysDown)
        End Get
    End Property

    ''' <summary>Keys removed while programming that were stored (they have a database ID), to be deleted on saving.</summary>
    Public ReadOnly Property DeletedKeys As Hashtable
        Get
            Return m_objDeletedKeys
        End Get
    End Property

    Public ReadOnly Property HeaderButtonCount As Integer
        Get
            Return m_arrHeaderButtons.Count
        End Get
    End Property
#End Region

#Region "Keys"
    Friend Shared Function CellKey(ByVal iCol As Integer, ByVal iRow As Integer) As String
        Return iCol & "," & iRow
    End Function

    ''' <summary>
    ''' Asking for a page that does not exist creates it empty, which raises Pages; GetKeys and
    ''' HasGotPage read without creating.
    ''' </summary>
    Private Function PageKeys(ByVal iPage As Integer) As Hashtable
        Dim objKeys As Hashtable = Nothing
        If Not m_objPages.TryGetValue(iPage, objKeys) Then
            objKeys = New Hashtable
            m_objPages(iPage) = objKeys
        End If
        Return objKeys
    End Function

    ''' <summary>
    ''' A fresh list, so callers may change keys while they walk it. The order is by page number,
    ''' then whatever order each hashtable gives, so FindKey's "first" is first by page only.
    ''' </summary>
    Private Function AllKeys() As List(Of cButton)
        Dim arrKeys As New List(Of cButton)
        For Each objPage As Hashtable In m_objPages.Values
            For Each objKey As cButton In objPage.Values
                arrKeys.Add(objKey)
            Next
        Next
        Return arrKeys
    End Function

    ''' <summary>Puts a key on page iPage at its own column and row, in place of any key there.</summary>
    Private Function PlaceKey(ByVal iPage As Integer, ByVal objKey As cButton) As cButton
        ' A key already filed under the same top-left cell is replaced. Keys that cover the cell
        ' from another anchor are not checked.
        objKey.PageNo = iPage
        If objKey.KeysRight < 1 Then objKey.KeysRight = 1
        If objKey.KeysDown < 1 Then objKey.KeysDown = 1
        PageKeys(iPage)(CellKey(objKey.Col, objKey.Row)) = objKey
        ' The disabled state comes from the current set, so a key added after AddDisabledKey is
        ' disabled at once.
        objKey.KeyDisabled = IsDisabled(objKey)
        Return objKey
    End Function

    ''' <summary>
    ''' Adds a key from a keyboard record (colours as ARGB numbers) and gives it back; a key with
    ''' no page, column or row is not added and Nothing comes back.
    ''' </summary>
    Public Function Init(ByVal szAppPath As String, ByVal lKeyboardNo As Long, ByVal iPage As Integer, ByVal iCol As Integer, ByVal iRow As Integer,
                         ByVal lTextColour As Long, ByVal lKeyColour As Long, ByVal eKeyType As cButton.enumKeyTypes, ByVal szKeyText As String,
                         ByVal lKeyOffset As Long, ByVal iKeysRight As Integer, ByVal iKeysDown As Integer, ByVal bSecurityEnabled As Boolean,
                         ByVal szSecurityGroups As String, ByVal eImagePos As Theme.ImagePosition, ByVal szImageFileName As String,
                         ByVal szFontName As String, ByVal sFontSize As Single, ByVal eFontStyle As FontStyle, ByVal bUseItemDescription As Boolean,
                         ByVal lButtonGroup As Long, ByVal szItemData As Object,
                         Optional ByVal eKeyBoardType As cButton.eKeyBoardType = cButton.eKeyBoardType.NotSpecified,
                         Optional ByVal szBottomLeftText As String = "", Optional ByVal eTextAlignment As Theme.TextAlignment = Theme.TextAlignment.Center,
                         Optional ByVal iModifier As Integer = 0, Optional ByVal iPromptGroup As Integer = 0) As cButton
        ' The record's colours are ARGB numbers that must fit an Integer: CInt throws an
        ' OverflowException past Integer.MaxValue, so opaque colours come as the negative numbers
        ' Color.ToArgb gives.
        If iPage < 1 OrElse iCol < 1 OrElse iRow < 1 Then Return Nothing
        Dim objKey As New cButton(Color.FromArgb(CInt(lKeyColour)), iCol, iRow, iPage, lKeyboardNo, eKeyBoardType)
        objKey.TextColour = Color.FromArgb(CInt(lTextColour))
        objKey.KeyType = eKeyType
        objKey.KeyText = If(szKeyText, String.Empty)
        objKey.KeyOffset = lKeyOffset
        objKey.KeysRight = iKeysRight
        objKey.KeysDown = iKeysDown
        objKey.SecurityEnabled = bSecurityEnabled
        objKey.SecurityGroupsFlag = If(szSecurityGroups, String.Empty)
        objKey.ImagePosition = eImagePos
        objKey.SetImageFileName(szAppPath, szImageFileName)
        ' An empty font name or a size of 0 or less falls back to the keyboard's defaults.
        objKey.FontName = If(String.IsNullOrEmpty(szFontName), DefaultFontName, szFontName)
        objKey.FontSize = If(sFontSize > 0, sFontSize, DefaultFontSize)
        objKey.FontStyle = eFontStyle
        objKey.UseItemDescription = bUseItemDescription
        objKey.ButtonGroup = lButtonGroup
        objKey.ItemData = szItemData
        objKey.BottomLeftText = If(szBottomLeftText, String.Empty)
        objKey.TextAlignment = eTextAlignment
        objKey.Modifier = iModifier
        objKey.PromptGroup = iPromptGroup
        Return PlaceKey(iPage, objKey)
    End Function

    ''' <summary>Adds a key read from a keyboard table while programming; it keeps its record's ID.</summary>
    Public Function InitFromDatabase(ByVal szAppPath As String, ByVal lDatabaseID As Long, ByVal lKeyboardNo As Long, ByVal iPage As Integer,
                                     ByVal iCol As Integer, ByVal iRow As Integer, ByVal lTextColour As Integer, ByVal lKeyColour As Integer,
                                     ByVal eKeyType As cButton.enumKeyTypes, ByVal szKeyText As String, ByVal lKeyOffset As Long,
                                     ByVal iKeysRight As Integer, ByVal iKeysDown As Integer, ByVal bSecurityEnabled As Boolean,
                                     ByVal szSecurityGroups As String, ByVal eImagePos As Theme.ImagePosition, ByVal szImageFileName As String,
                                     ByVal szFontName As String, ByVal sFontSize As Single, ByVal eFontStyle As FontStyle, ByVal lButtonGroup As Long,
                                     ByVal bUseItemDescription As Boolean, ByVal eTextAlignment As Theme.TextAlignment,
                                     ByVal eKeyBoardType As cButton.eKeyBoardType, ByVal iModifier As Integer, ByVal iPromptGroup As Integer) As cButton
        ' Init's arguments run in its own order, with the item description flag before the button
        ' group. The item data is Nothing and the bottom text is empty.
        Dim objKey As cButton = Init(szAppPath, lKeyboardNo, iPage, iCol, iRow, lTextColour, lKeyColour, eKeyType, szKeyText, lKeyOffset,
                                     iKeysRight, iKeysDown, bSecurityEnabled, szSecurityGroups, eImagePos, szImageFileName, szFontName, sFontSize,
                                     eFontStyle, bUseItemDescription, lButtonGroup, Nothing, eKeyBoardType, String.Empty, eTextAlignment, iModifier, iPromptGroup)
        If objKey IsNot Nothing Then
            objKey.DatabaseID = lDatabaseID
            ' Clearing Changed only after Init has set everything takes the snapshot of the key as
            ' read, so only later edits mark it.
            objKey.Changed = False
        End If
        Return objKey
    End Function

    ''' <summary>Puts a key made by the caller on page iPage, at the key's own column and row.</summary>
    Public Sub InitFromButton(ByVal szAppPath As String, ByVal lKeyboardNo As Long, ByVal iPage As Integer, ByVal objKey As cButton)
        If objKey Is Nothing Then Exit Sub
        objKey.KeyboardNo = lKeyboardNo
        ' Unset font and text colour fields are filled from the defaults. The key's own column and
        ' row decide its cell, and a page below 1 becomes 1.
        If objKey.FontName Is Nothing Then objKey.FontName = DefaultFontName
        If objKey.FontSize Is Nothing Then objKey.FontSize = DefaultFontSize
        If objKey.TextColour Is Nothing Then objKey.TextColour = DefaultFontColor
        PlaceKey(Math.Max(1, iPage), objKey)
        SafeInvalidate()
    End Sub

    ''' <summary>
    ''' Adds a key in the first free cell (page by page, row by row); a full keyboard gets a new
    ''' page. The key is given back.
    ''' </summary>
    Public Function AddKeyAtBlankPosition(ByVal lKeyboardNo As Long, ByVal szAppPath As String, ByVal objTextColour As Color, ByVal objKeyColour As Color,
                                          ByVal szFontName As String, ByVal sFontSize As Single, ByVal eKeyType As cButton.enumKeyTypes,
                                          ByVal szKeyText As String, ByVal lKeyOffset As Long, ByVal iModifier As Integer, ByVal iPromptGroup As Integer) As cButton
        ' Pages are scanned from 1 upwards, row by row and then column by column. KeyAtCell
        ' respects spans, so a cell covered by a big key is skipped. A page that does not exist
        ' has a free (1,1), so the loop always ends: on a full 4 by 4 page 1, the key goes to page
        ' 2 at (1,1) as one cell.
        Dim iPage As Integer = 1
        Do
            For iRow As Integer = 1 To Math.Max(1, KeysDown)
                For iCol As Integer = 1 To Math.Max(1, KeysAccross)
                    If KeyAtCell(iPage, iCol, iRow) Is Nothing Then
                        Return Init(szAppPath, lKeyboardNo, iPage, iCol, iRow, objTextColour.ToArgb(), objKeyColour.ToArgb(), eKeyType, szKeyText,
                                    lKeyOffset, 1, 1, False, String.Empty, Theme.ImagePosition.Center, String.Empty, szFontName, sFontSize,
                                    DefaultFontStyle, False, 0, Nothing, m_eKeyBoardType, String.Empty, Theme.TextAlignment.Center, iModifier, iPromptGroup)
                    End If
                Next
            Next
            iPage += 1
        Loop
    End Function

    ''' <summary>The key covering a cell of a page (a big key covers several), or Nothing.</summary>
    Private Function KeyAtCell(ByVal iPage As Integer, ByVal iCol As Integer, ByVal iRow As Integer) As cButton
        Dim objKeys As Hashtable = Nothing
        If Not m_objPages.TryGetValue(iPage, objKeys) Then Return Nothing
        For Each objKey As cButton In objKeys.Values
            ' The page's keys are searched one by one. A key at (2,1) two cells wide answers for
            ' (2,1) and (3,1). Where spans overlap, whichever key the hashtable gives first wins.
            If iCol >= objKey.Col AndAlso iCol < objKey.Col + objKey.KeysRight AndAlso iRow >= objKey.Row AndAlso iRow < objKey.Row + objKey.KeysDown Then Return objKey
        Next
        Return Nothing
    End Function

    ''' <summary>The key at column iCol, row iRow of page iPage, or Nothing.</summary>
    Public Function ButtonObject(ByVal iCol As Integer, ByVal iRow As Integer, ByVal iPage As Integer) As cButton
        Return KeyAtCell(iPage, iCol, iRow)
    End Function

    ''' <summary>Sets the text, type and action of the key at a cell (made there if there is none) and redraws it.</summary>
    Public Sub UpdateButton(ByVal iCol As Integer, ByVal iRow As Integer, ByVal iPage As Integer, ByVal szKeyText As String,
                            ByVal eKeyType As cButton.enumKeyTypes, ByVal lKeyOffset As Long)
        Dim objKey As cButton = KeyAtCell(iPage, iCol, iRow)
        If objKey Is Nothing Then
            ' An empty cell gets a new one-cell key in the default colours and font of the
            ' keyboard shown.
            objKey = PlaceKey(iPage, New cButton(DefaultButtonColor, iCol, iRow, iPage, m_lKeyboardLevel, m_eKeyBoardType) With {
                              .TextColour = DefaultFontColor, .FontName = DefaultFontName, .FontSize = DefaultFontSize, .FontStyle = DefaultFontStyle})
        End If
        objKey.KeyText = If(szKeyText, String.Empty)
        objKey.KeyType = eKeyType
        objKey.KeyOffset = lKeyOffset
        SafeInvalidate()
    End Sub

    ''' <summary>The keys of a page by "column,row", or Nothing for a page that has none.</summary>
    Public Function GetKeys(ByVal iPage As Integer) As Hashtable
        Dim objKeys As Hashtable = Nothing
        ' This is the page's own table, not a copy, so changes made through it change the
        ' keyboard.
        m_objPages.TryGetValue(iPage, objKeys)
        Return objKeys
    End Function

    ''' <summary>Every key of a type on every page, by "page,column,row".</summary>
    Public Function GetKeysForType(ByVal eKeyType As cButton.enumKeyTypes) As Hashtable
        Dim objKeys As New Hashtable
        For Each objKey As cButton In AllKeys()
            ' Filed under "page,column,row", so a key on page 2 at column 3, row 1 is "2,3,1".
            If objKey.KeyType = eKeyType Then objKeys(objKey.PageNo & "," & CellKey(objKey.Col, objKey.Row)) = objKey
        Next
        Return objKeys
    End Function

    ''' <summary>The first key of a type and action on any page, or Nothing.</summary>
    Public Function FindKey(ByVal eKeyType As cButton.enumKeyTypes, ByVal lKeyOffset As Long) As cButton
        Return AllKeys().Find(Function(objKey) objKey.KeyType = eKeyType AndAlso objKey.KeyOffset = lKeyOffset)
    End Function

    ''' <summary>Shows szText on every key of that type and action.</summary>
    Public Sub SetKeyText(ByVal eKeyType As cButton.enumKeyTypes, ByVal lKeyOffset As Long, ByVal szText As String)
        For Each objKey As cButton In AllKeys()
            If objKey.KeyType = eKeyType AndAlso objKey.KeyOffset = lKeyOffset Then objKey.KeyText = If(szText, String.Empty)
        Next
        SafeInvalidate()
    End Sub

    Public Function HasGotPage(ByVal iPage As Integer) As Boolean
        Dim objKeys As Hashtable = Nothing
        ' A page made empty by PageKeys counts as absent.
        Return m_objPages.TryGetValue(iPage, objKeys) AndAlso objKeys.Count > 0
    End Function

    Public Sub ClearAllKeys()
        ' The page entries stay, so Pages does not change. ClearAllPages drops them too, but
        ' leaves the selection alone. Neither touches DeletedKeys.
        For Each objKeys As Hashtable In m_objPages.Values
            objKeys.Clear()
        Next
        m_objHilighted.Clear()
        SafeInvalidate()
    End Sub

    Public Sub ClearAllPages()
        m_objPages.Clear()
        m_iCurrentPage = 1
        SafeInvalidate()
    End Sub

    ''' <summary>Empties the keyboard before another keyboard's keys are added.</summary>
    Public Sub ResetBeforeInit(ByVal eKeyBoardType As cButton.eKeyBoardType)
        ' No redraw is asked for here. The disabled set, the stock counts and the header keys
        ' carry over, so keys added afterwards pick up the disabled state through PlaceKey.
        m_eKeyBoardType = eKeyBoardType
        CloseAllVideo()
        m_objPages.Clear()
        m_objHilighted.Clear()
        m_objDeletedKeys.Clear()
        m_objPressed = Nothing
        m_iCurrentPage = 1
        m_szQtyText = String.Empty
    End Sub

    ''' <summary>
    ''' Shows keyboard lLevel (-1: the one shown; 0, as the messages keyboard, is a level too) at page iPage (below 1: the first); with
    ''' bProgramMode a press selects keys for programming instead of using them.
    ''' </summary>
    Public Sub DrawKeyboard(Optional ByVal bProgramMode As Boolean = False, Optional ByVal lLevel As Long = -1, Optional ByVal iPage As Integer = 1)
        m_bProgramMode = bProgramMode
        ' -1 keeps the level shown; 0 is taken as a level like any other.
        If lLevel >= 0 Then m_lKeyboardLevel = lLevel
        m_iCurrentPage = If(iPage < 1, 1, iPage)
        ' Outside programming, a page past the last goes back to 1. In program mode it is kept, so
        ' a new blank page can be shown and filled. With no pages there is no reset.
        If Not bProgramMode AndAlso Pages > 0 AndAlso m_iCurrentPage > Pages Then m_iCurrentPage = 1
        m_bSuspendUpdate = False
        SafeInvalidate()
    End Sub

    Public Sub SafeInvalidate()
        ' Every redraw request in the class goes through here, so while SuspendUpdate is set none
        ' is made.
        If Not m_bSuspendUpdate Then cBufferedControl.InvalidateSafely(Me)
    End Sub

    ''' <summary>Drops the pictures the keyboard keeps for drawing; they are read again when next drawn.</summary>
    Public Sub CleanMemory()
        CloseAllVideo()
        m_objBackgroundImage = Nothing
        If m_szBackgroundImageFile.Length > 0 Then m_objBackgroundImage = cImageCache.ImageFromFile(m_szBackgroundImageFile, True)
    End Sub

    ''' <summary>Stops every moving (animated) key picture.</summary>
    Public Sub CloseAllVideo()
        ' StopAnimate is given the same handler that Animate was given in DrawKey. Clearing the
        ' list lets DrawKey register each moving picture again the next time it is drawn.
        For Each objImage As Image In m_objAnimated
            ImageAnimator.StopAnimate(objImage, AddressOf OnFrameChanged)
        Next
        m_objAnimated.Clear()
    End Sub

    ''' <summary>
    ''' ImageAnimator calls this as frames change. The redraw lets DrawKey's UpdateFrames show the
    ''' next frame.
    ''' </summary>
    Private Sub OnFrameChanged(ByVal sender As Object, ByVal e As EventArgs)
        SafeInvalidate()
    End Sub
#End Region

#Region "Pages"
    ''' <summary>Moves on a page; when programming, a page past the last is a new blank page.</summary>
    Public Sub AdvancePage()
        ' Programming always moves on, and PageKeys creates the page, which raises Pages.
        ' Otherwise the last page stays put, without wrapping as NextPage does: with 3 pages, page
        ' 3 stays 3. The selection is cleared because it belongs to the page that was shown.
        If m_bProgramMode OrElse m_iCurrentPage < Pages Then
            m_iCurrentPage += 1
            PageKeys(m_iCurrentPage)
        End If
        m_objHilighted.Clear()
        SafeInvalidate()
    End Sub

    Public Sub BackPage()
        If m_iCurrentPage > 1 Then m_iCurrentPage -= 1
        m_objHilighted.Clear()
        SafeInvalidate()
    End Sub

    ''' <summary>Inserts a page after the one shown, blank or a copy of it, and shows it.</summary>
    Public Sub InsertPage(ByVal szAppPath As String, ByVal bCopyKeys As Boolean)
        ' Later pages move up one, highest first, so that no page is written over before it has
        ' moved. On page 2 of 4, page 4 goes to 5 and page 3 to 4, and the new page becomes 3.
        For iPage As Integer = Pages To m_iCurrentPage + 1 Step -1
            MovePage(iPage, iPage + 1)
        Next
        Dim objNew As New Hashtable
        If bCopyKeys AndAlso m_objPages.ContainsKey(m_iCurrentPage) Then
            For Each objEntry As DictionaryEntry In m_objPages(m_iCurrentPage)
                ' Each copy gets the new page number and no database ID, so it is saved as a new
                ' key.
                objNew(objEntry.Key) = CType(objEntry.Value, cButton).CopyKey(m_iCurrentPage + 1)
            Next
        End If
        m_iCurrentPage += 1
        m_objPages(m_iCurrentPage) = objNew
        m_objHilighted.Clear()
        SafeInvalidate()
    End Sub

    ''' <summary>Removes the page shown; its stored keys go to DeletedKeys and the later pages move back.</summary>
    Public Sub RemoveCurrentPage()
        ' Stored keys of the page go to DeletedKeys; keys never stored are simply dropped.
        If m_objPages.ContainsKey(m_iCurrentPage) Then
            For Each objKey As cButton In m_objPages(m_iCurrentPage).Values
                MarkDeleted(objKey)
            Next
            m_objPages.Remove(m_iCurrentPage)
        End If
        ' The last page is read after the removal. On page 2 of 4, pages 3 and 4 move to 2 and 3.
        ' Removing page 4 of 4 leaves nothing to move, and the clamp below shows page 3.
        Dim iLast As Integer = Pages
        For iPage As Integer = m_iCurrentPage + 1 To iLast
            MovePage(iPage, iPage - 1)
        Next
        m_iCurrentPage = Math.Max(1, Math.Min(m_iCurrentPage, Pages))
        m_objHilighted.Clear()
        SafeInvalidate()
    End Sub

    ''' <summary>Moves a page's keys to another page number; the moved keys are to be saved again.</summary>
    Private Sub MovePage(ByVal iFrom As Integer, ByVal iTo As Integer)
        Dim objKeys As Hashtable = Nothing
        ' A page at iTo is replaced. Every moved key is marked changed, because the page number is
        ' not part of the settings snapshot.
        If Not m_objPages.TryGetValue(iFrom, objKeys) Then Exit Sub
        m_objPages.Remove(iFrom)
        For Each objKey As cButton In objKeys.Values
            objKey.PageNo = iTo
            objKey.Changed = True
        Next
        m_objPages(iTo) = objKeys
    End Sub

    Private Sub MarkDeleted(ByVal objKey As cButton)
        ' A DatabaseID of Nothing or 0 (a new or copied key) is not recorded. Filing by ID holds a
        ' key once however often it is removed.
        If objKey.DatabaseID IsNot Nothing AndAlso Val(objKey.DatabaseID) > 0 Then m_objDeletedKeys(objKey.DatabaseID) = objKey
    End Sub
#End Region

#Region "Highlights and programming"
    Public Function GetHilightedKeys() As ArrayList
        ' A copy in the order the keys were selected, so the caller's changes to the list do not
        ' touch the selection.
        Return New ArrayList(m_objHilighted)
    End Function

    Public Sub KeyHilighted(ByVal objKey As cButton, ByVal bHilight As Boolean)
        If objKey Is Nothing Then Exit Sub
        ' Removing before adding keeps a key in the list only once, and a key selected again moves
        ' to the end.
        m_objHilighted.Remove(objKey)
        If bHilight Then m_objHilighted.Add(objKey)
        SafeInvalidate()
    End Sub

    Public Sub UnHilightAllKeys()
        m_objHilighted.Clear()
        SafeInvalidate()
    End Sub

    ''' <summary>Unselects every key once a programmed keyboard has been saved.</summary>
    Public Sub ClearHilights()
        UnHilightAllKeys()
    End Sub

    ''' <summary>Makes every selected key a blank key again.</summary>
    Public Sub ResetHilightedKeys()
        ' The size is kept (False), the colours go back to the keyboard defaults and the font
        ' stays.
        For Each objKey As cButton In m_objHilighted
            objKey.ResetKey(False)
            objKey.ButtonColour = DefaultButtonColor
            objKey.TextColour = DefaultFontColor
        Next
        SafeInvalidate()
    End Sub

    ''' <summary>Every key of the page shown back to one cell.</summary>
    Public Sub ResetAllSizes()
        ' PageKeys creates the page if it is missing. The cells given up are not filled with blank
        ' keys, as SplitSelectedButton fills them.
        For Each objKey As cButton In PageKeys(m_iCurrentPage).Values
            If objKey.KeysRight <> 1 OrElse objKey.KeysDown <> 1 Then
                objKey.KeysRight = 1
                objKey.KeysDown = 1
                objKey.Changed = True
            End If
        Next
        SafeInvalidate()
    End Sub

    ''' <summary>
    ''' Makes the selected keys one key covering all their cells: the top left one grows and the
    ''' others are removed. False when fewer than two keys are selected.
    ''' </summary>
    Public Function MergeSelectedButtons() As Boolean
        If m_objHilighted.Count < 2 Then Return False
        ' The selection's bounding box, with the right and bottom edges exclusive. Selecting
        ' one-cell keys at (1,1) and (2,2) gives columns 1 to 3 and rows 1 to 3, so the merged key
        ' is 2 by 2.
        Dim iLeft As Integer = m_objHilighted.Min(Function(k) k.Col)
        Dim iTop As Integer = m_objHilighted.Min(Function(k) k.Row)
        Dim iRight As Integer = m_objHilighted.Max(Function(k) k.Col + k.KeysRight)
        Dim iBottom As Integer = m_objHilighted.Max(Function(k) k.Row + k.KeysDown)
        Dim objKeys As Hashtable = PageKeys(m_iCurrentPage)
        ' The top-left key is the selected one with the lowest row, then the lowest column. It
        ' need not sit at the box's corner: with (2,1) and (1,2) selected, (2,1) moves to (1,1).
        Dim objTopLeft As cButton = m_objHilighted.OrderBy(Function(k) k.Row).ThenBy(Function(k) k.Col).First()
        ' The loop walks a copy, because removing from a hashtable while enumerating it throws.
        ' Every key anchored inside the box is removed, selected or not. Keys anchored outside but
        ' reaching in are left alone.
        For Each objKey As cButton In objKeys.Values.Cast(Of cButton).ToList()
            If objKey IsNot objTopLeft AndAlso objKey.Col >= iLeft AndAlso objKey.Col < iRight AndAlso objKey.Row >= iTop AndAlso objKey.Row < iBottom Then
                objKeys.Remove(CellKey(objKey.Col, objKey.Row))
                MarkDeleted(objKey)
            End If
        Next
        ' The old anchor entry is removed before the key is filed again under the box's corner;
        ' otherwise it would stay in the table twice.
        objKeys.Remove(CellKey(objTopLeft.Col, objTopLeft.Row))
        objTopLeft.Col = iLeft
        objTopLeft.Row = iTop
        objTopLeft.KeysRight = iRight - iLeft
        objTopLeft.KeysDown = iBottom - iTop
        objTopLeft.SingleKey = False
        objTopLeft.Changed = True
        objKeys(CellKey(iLeft, iTop)) = objTopLeft
        m_objHilighted.Clear()
        m_objHilighted.Add(objTopLeft)
        SafeInvalidate()
        Return True
    End Function

    ''' <summary>Makes the selected big key one cell again, with blank keys in the cells it gave up.</summary>
    Public Function SplitSelectedButton() As Boolean
        If m_objHilighted.Count <> 1 Then Return False
        Dim objKey As cButton = m_objHilighted(0)
        If objKey.KeysRight <= 1 AndAlso objKey.KeysDown <= 1 Then Return False
        ' Every cell the key covered, except its own anchor, gets a new one-cell key; a 2 by 2 key
        ' at (1,1) gives new keys at (2,1), (1,2) and (2,2). PlaceKey replaces any key already
        ' anchored in those cells.
        For iRow As Integer = objKey.Row To objKey.Row + objKey.KeysDown - 1
            For iCol As Integer = objKey.Col To objKey.Col + objKey.KeysRight - 1
                If iRow <> objKey.Row OrElse iCol <> objKey.Col Then
                    PlaceKey(m_iCurrentPage, New cButton(DefaultButtonColor, iCol, iRow, m_iCurrentPage, objKey.KeyboardNo, objKey.KeyBoardType) With {
                             .TextColour = DefaultFontColor, .FontName = DefaultFontName, .FontSize = DefaultFontSize, .FontStyle = DefaultFontStyle,
                             .SingleKey = True, .Changed = True})
                End If
            Next
        Next
        objKey.KeysRight = 1
        objKey.KeysDown = 1
        objKey.SingleKey = True
        objKey.Changed = True
        SafeInvalidate()
        Return True
    End Function
#End Region

#Region "Header buttons"
    Public Sub AddHeaderButton(ByVal objKey As cButton)
        ' Header keys are laid out from the right edge leftwards in the order added;
        ' HeaderKeyRects places them.
        m_arrHeaderButtons.Add(objKey)
        SafeInvalidate()
    End Sub

    Public Sub ClearHeaderButtons()
        m_arrHeaderButtons.Clear()
        SafeInvalidate()
    End Sub

    ''' <summary>
    ''' With bWant, a Home key in the title bar (at HomeButtonLocation's side) as wide as iKeysRight
    ''' header keys, whose press is function lFunctionNo; without it, no Home key.
    ''' </summary>
    Public Sub SetWantHomeButton(ByVal szAppPath As String, ByVal lFunctionNo As Long, ByVal iKeysRight As Integer, ByVal bWant As Boolean)
        If bWant Then
            ' The Home key has column, row and page 0, so it sits in no page table and is found
            ' only through the header. CInt throws an OverflowException for a function number past
            ' Integer.MaxValue.
            m_objHomeButton = New cButton(DefaultButtonColor, 0, 0, 0, m_lKeyboardLevel, m_eKeyBoardType) With {
                .KeyText = "Home", .KeyType = cButton.enumKeyTypes.eFunction, .KeyOffset = CInt(lFunctionNo), .KeysRight = Math.Max(1, iKeysRight),
                .TextColour = DefaultFontColor, .FontName = DefaultFontName, .FontSize = DefaultFontSize, .FontStyle = DefaultFontStyle}
            m_objHomeButton.SetImageFileName(szAppPath, String.Empty)
        Else
            m_objHomeButton = Nothing
        End If
        SafeInvalidate()
    End Sub

    Public Sub ClearPaneText()
        PaneText1 = String.Empty
        PaneText2 = String.Empty
        SafeInvalidate()
    End Sub
#End Region

#Region "Key states"
    Public Sub SetButtonState(ByVal objKey As cButton, ByVal eState As Theme.States)
        If objKey Is Nothing Then Exit Sub
        objKey.ButtonState = eState
        SafeInvalidate()
    End Sub

    ''' <summary>Sets a sticky key's state (down or off).</summary>
    Public Sub StickyKeyStatus(ByVal objKey As cButton, ByVal eState As Theme.States)
        SetButtonState(objKey, eState)
    End Sub

    Public Sub ToggleStickyKey(ByVal objKey As cButton)
        If objKey Is Nothing Then Exit Sub
        ' A sticky key goes off, and a key in any other state goes sticky.
        SetButtonState(objKey, If(objKey.ButtonState = Theme.States.Sticky, Theme.States.eOff, Theme.States.Sticky))
    End Sub

    ''' <summary>Puts a sticky key down and every other sticky key up (unless IgnoreSetStickeyKey).</summary>
    Public Sub SetStickyKey(ByVal objKey As cButton)
        If IgnoreSetStickeyKey OrElse objKey Is Nothing Then Exit Sub
        For Each objOther As cButton In AllKeys()
            ' The others are switched without their own redraws; SetButtonState then asks for one
            ' redraw for all.
            If objOther.StickyKey AndAlso objOther IsNot objKey Then objOther.ButtonState = Theme.States.eOff
        Next
        SetButtonState(objKey, Theme.States.Sticky)
    End Sub

    ''' <summary>The badge count on the keys of a type and action (and FuncData, when given), with what kind of count it is.</summary>
    Public Sub SetNotificationQty(ByVal eKeyType As cButton.enumKeyTypes, ByVal lKeyOffset As Long, ByVal iQty As Integer, ByVal szKeyType As String,
                                  Optional ByVal lFuncData As Long = -1)
        For Each objKey As cButton In AllKeys()
            ' A FuncData of -1 matches every key of the type and action. A count of 0 hides the
            ' badge, because DrawKey draws one only above 0.
            If objKey.KeyType = eKeyType AndAlso objKey.KeyOffset = lKeyOffset AndAlso (lFuncData = -1 OrElse Val(objKey.FuncData) = lFuncData) Then
                objKey.m_iNotificationQty = iQty
                objKey.m_szNotificationType = If(szKeyType, String.Empty)
            End If
        Next
        SafeInvalidate()
    End Sub

    ''' <summary>The badge count on every key that shows that kind of count.</summary>
    Public Sub SetNotificationQty(ByVal szKeyType As String, ByVal iQty As Integer)
        For Each objKey As cButton In AllKeys()
            ' The comparison ignores case. A key with no kind of count never matches a non-empty
            ' kind.
            If String.Equals(objKey.m_szNotificationType, szKeyType, StringComparison.OrdinalIgnoreCase) Then objKey.m_iNotificationQty = iQty
        Next
        SafeInvalidate()
    End Sub
#End Region

#Region "Stock"
    Private Shared Function StockKey(ByVal eType As eNumCountDownType, ByVal lOffset As Long) As String
        ' For example, PLU 1234 gives "0:1234".
        Return CInt(eType) & ":" & lOffset
    End Function

    ''' <summary>The count-down kind a key belongs to and its number in it: a PLU key by its PLU, an adjustment by its number, any other key by its count-down group.</summary>
    Private Shared Function KeyStockKeys(ByVal objKey As cButton) As String()
        ' A key can belong to two entries. A PLU key with offset 7 in group 5 gives "0:7" and
        ' "1:5", and it is disabled, or shows stock, through either one. Every name in each Case
        ' is one value: 1 for the PLU names, 63 for the adjustment names.
        Dim arrKeys As New List(Of String)
        Select Case objKey.KeyType
            Case cButton.enumKeyTypes.ePlu, cButton.enumKeyTypes.ePluKey, cButton.enumKeyTypes.TYPE_PLU, cButton.enumKeyTypes.KeyBoardButtonPLU,
                 cButton.enumKeyTypes.eCmdStockItem, cButton.enumKeyTypes.kPriceLookup
                arrKeys.Add(StockKey(eNumCountDownType.ePLU, objKey.KeyOffset))
            Case cButton.enumKeyTypes.ADJUSTMENTS, cButton.enumKeyTypes.eAdjustments, cButton.enumKeyTypes.Adjustment
                arrKeys.Add(StockKey(eNumCountDownType.eADJUSTMENT, objKey.KeyOffset))
        End Select
        If objKey.ButtonGroup IsNot Nothing AndAlso Val(objKey.ButtonGroup) > 0 Then arrKeys.Add(StockKey(eNumCountDownType.eCDGROUP, CLng(Val(objKey.ButtonGroup))))
        Return arrKeys.ToArray()
    End Function

    Private Function IsDisabled(ByVal objKey As cButton) As Boolean
        Return KeyStockKeys(objKey).Any(Function(szKey) m_objDisabled.Contains(szKey))
    End Function

    ''' <summary>Shows the keys of a PLU, adjustment or count-down group as not available; True when a key on this keyboard changed.</summary>
    Public Function AddDisabledKey(ByVal eType As eNumCountDownType, ByVal lOffset As Long, ByVal bRedraw As Boolean) As Boolean
        ' The set ignores a second add of the same entry. True comes back only when a key's
        ' disabled state actually flipped.
        m_objDisabled.Add(StockKey(eType, lOffset))
        Return RefreshDisabled(bRedraw)
    End Function

    Public Function RemoveDisabledKey(ByVal eType As eNumCountDownType, ByVal lOffset As Long, ByVal bRedraw As Boolean) As Boolean
        m_objDisabled.Remove(StockKey(eType, lOffset))
        Return RefreshDisabled(bRedraw)
    End Function

    ''' <summary>Every key available again; True when a key changed, so the caller redraws.</summary>
    Public Function ClearDisabledKeys() As Boolean
        ' With no redraw here, the caller redraws when True comes back.
        m_objDisabled.Clear()
        Return RefreshDisabled(False)
    End Function

    ''' <summary>
    ''' Every key on every page is checked again on each call.
    ''' </summary>
    Private Function RefreshDisabled(ByVal bRedraw As Boolean) As Boolean
        Dim bChanged As Boolean = False
        For Each objKey As cButton In AllKeys()
            Dim bDisabled As Boolean = IsDisabled(objKey)
            If objKey.KeyDisabled <> bDisabled Then
                objKey.KeyDisabled = bDisabled
                bChanged = True
            End If
        Next
        If bChanged AndAlso bRedraw Then SafeInvalidate()
        Return bChanged
    End Function

    ''' <summary>The stock count shown for a PLU, adjustment or group; with bAdd one is made when there is none.</summary>
    Public Function GetStockRec(ByVal lOffset As Long, Optional ByVal bAdd As Boolean = False, Optional ByVal eType As eNumCountDownType = eNumCountDownType.ePLU) As cStockQty
        Dim objQty As cStockQty = Nothing
        ' With bAdd clear, a missing record gives Nothing. A new record starts hidden until its
        ' m_bEnabled is set. The same text key as KeyStockKeys is used, so the record reaches
        ' every key of that PLU, adjustment or group.
        If Not m_objStockQtys.TryGetValue(StockKey(eType, lOffset), objQty) AndAlso bAdd Then
            objQty = New cStockQty
            m_objStockQtys(StockKey(eType, lOffset)) = objQty
        End If
        ' A redraw is asked for even when nothing was found or added.
        SafeInvalidate()
        Return objQty
    End Function

    Public Sub ClearStockQtys()
        m_objStockQtys.Clear()
        SafeInvalidate()
    End Sub

    Private Function KeyStock(ByVal objKey As cButton) As cStockQty
        For Each szKey As String In KeyStockKeys(objKey)
            Dim objQty As cStockQty = Nothing
            ' The PLU or adjustment record is tried before the group, so its count wins when both
            ' are shown.
            If m_objStockQtys.TryGetValue(szKey, objQty) AndAlso objQty.m_bEnabled Then Return objQty
        Next
        Return Nothing
    End Function
#End Region

#Region "Drawing"
    Private ReadOnly Property HeaderHeight As Integer
        Get
            ' A header appears when there is a title, a text pane, header keys or a Home key, and
            ' it is HeaderSize high, with a negative size counting as 0.
            Return If(TitleBar OrElse TextPane OrElse m_arrHeaderButtons.Count > 0 OrElse m_objHomeButton IsNot Nothing, Math.Max(0, HeaderSize), 0)
        End Get
    End Property

    Private ReadOnly Property ShowScrollStrip As Boolean
        Get
            Select Case ShowPageScrollKeys
                Case ePageScrollPos.Bottom, ePageScrollPos.posBottom, ePageScrollPos.eShowAtBottom, ePageScrollPos.LeftRight, ePageScrollPos.Top,
                     ePageScrollPos.TopRight, ePageScrollPos.Middle, ePageScrollPos.eRight
                    Return Pages > 1
            End Select
            Return False
        End Get
    End Property

    Private ReadOnly Property ScrollStrip As Rectangle
        Get
            If Not ShowScrollStrip Then Return Rectangle.Empty
            ' Integer division runs left to right: a height of 500 with 4 rows gives 500 \ 5 \ 2 =
            ' 50. The strip is never under 20 pixels high.
            Dim iHeight As Integer = Math.Max(20, Me.ClientSize.Height \ (Math.Max(1, KeysDown) + 1) \ 2)
            Return New Rectangle(0, Me.ClientSize.Height - iHeight, Me.ClientSize.Width, iHeight)
        End Get
    End Property

    Private ReadOnly Property KeyArea As Rectangle
        Get
            Dim iTop As Integer = HeaderHeight
            ' The keys fill the space between the header and the strip, and that space is never
            ' under one pixel high.
            Return New Rectangle(0, iTop, Me.ClientSize.Width, Math.Max(1, Me.ClientSize.Height - iTop - ScrollStrip.Height))
        End Get
    End Property

    ''' <summary>
    ''' In doubles, so rounding happens per key. On a 400 wide area with 4 across and KeyGap 2, a
    ''' key at column 2 two cells wide starts at 102 and is 196 wide.
    ''' </summary>
    Private Function KeyRect(ByVal objKey As cButton) As Rectangle
        Dim objArea As Rectangle = KeyArea
        Dim dWidth As Double = objArea.Width / Math.Max(1, KeysAccross)
        Dim dHeight As Double = objArea.Height / Math.Max(1, KeysDown)
        Dim iLeft As Integer = CInt((objKey.Col - 1) * dWidth)
        Dim iTop As Integer = objArea.Top + CInt((objKey.Row - 1) * dHeight)
        Return New Rectangle(iLeft + KeyGap, iTop + KeyGap, Math.Max(1, CInt(objKey.KeysRight * dWidth) - 2 * KeyGap), Math.Max(1, CInt(objKey.KeysDown * dHeight) - 2 * KeyGap))
    End Function

    ''' <summary>The header keys from the right (the Home key on the side HomeButtonLocation names), with their rectangles.</summary>
    Private Function HeaderKeyRects() As List(Of KeyValuePair(Of cButton, Rectangle))
        Dim arrRects As New List(Of KeyValuePair(Of cButton, Rectangle))
        Dim iHeight As Integer = HeaderHeight
        If iHeight = 0 Then Return arrRects
        ' Each header key is half a key wide per cell it spans. At 800 wide with keys 200 wide,
        ' two one-cell header keys take 700 and 600. A two-cell Home key not on the near side then
        ' takes 400 to 600.
        Dim iUnit As Integer = Math.Max(1, KeyWidth \ 2)
        Dim iRight As Integer = Me.ClientSize.Width
        For Each objKey As cButton In m_arrHeaderButtons
            Dim iWidth As Integer = iUnit * Math.Max(1, objKey.KeysRight)
            iRight -= iWidth
            arrRects.Add(New KeyValuePair(Of cButton, Rectangle)(objKey, New Rectangle(iRight + KeyGap, KeyGap, iWidth - 2 * KeyGap, iHeight - 2 * KeyGap)))
        Next
        If m_objHomeButton IsNot Nothing Then
            Dim iWidth As Integer = iUnit * m_objHomeButton.KeysRight
            ' Only a HomeButtonLocation equal to StringAlignment.Near puts the Home key at the
            ' left edge; any other value places it left of the last header key.
            Dim bNear As Boolean = HomeButtonLocation IsNot Nothing AndAlso CInt(HomeButtonLocation) = CInt(StringAlignment.Near)
            Dim iLeft As Integer = If(bNear, 0, iRight - iWidth)
            arrRects.Add(New KeyValuePair(Of cButton, Rectangle)(m_objHomeButton, New Rectangle(iLeft + KeyGap, KeyGap, iWidth - 2 * KeyGap, iHeight - 2 * KeyGap)))
        End If
        Return arrRects
    End Function

    Private Function KeyFont(ByVal objKey As cButton) As Font
        Dim szName As String = If(objKey.FontName Is Nothing, DefaultFontName, CStr(objKey.FontName))
        Dim sSize As Single = If(objKey.FontSize Is Nothing, DefaultFontSize, CSng(objKey.FontSize))
        Dim eStyle As FontStyle = If(objKey.FontStyle Is Nothing, DefaultFontStyle, CType(CInt(objKey.FontStyle), FontStyle))
        ' A size of 0 or less falls back to the control's own font size.
        Return cFonts.SharedFont(szName, If(sSize > 0, sSize, Me.Font.Size), eStyle)
    End Function

    Private Shared Function ToColour(ByVal objValue As Object, ByVal objDefault As Color) As Color
        ' Init stores a Color and a record may give an ARGB number. Anything else, Nothing
        ' included, falls back to the default.
        If TypeOf objValue Is Color Then Return CType(objValue, Color)
        If objValue Is Nothing OrElse Not IsNumeric(objValue) Then Return objDefault
        Return Color.FromArgb(CInt(objValue))
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' SuspendUpdate also skips painting, so a paint that comes while it is set shows only what
        ' the base class draws.
        If m_bSuspendUpdate Then Exit Sub
        Dim g As Graphics = e.Graphics
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        ' The background is drawn first, then the header, the keys and the strip, each over the
        ' last. Hidden keys are skipped.
        DrawBackground(g)
        If HeaderHeight > 0 Then DrawHeader(g)
        Dim objKeys As Hashtable = GetKeys(m_iCurrentPage)
        If objKeys IsNot Nothing Then
            For Each objKey As cButton In objKeys.Values
                If Not objKey.KeyHidden Then DrawKey(g, objKey, KeyRect(objKey))
            Next
        End If
        If ShowScrollStrip Then
            Dim objStrip As Rectangle = ScrollStrip
            Using objFormat As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center},
                  objBrush As New SolidBrush(DefaultButtonColor), objText As New SolidBrush(DefaultFontColor)
                For iHalf As Integer = 0 To 1
                    ' The left half is the previous page and the right half the next, as
                    ' OnMouseDown reads them. The page text is then drawn across the whole strip,
                    ' between the two.
                    Dim objRect As New Rectangle(objStrip.Left + iHalf * objStrip.Width \ 2 + KeyGap, objStrip.Top + KeyGap, objStrip.Width \ 2 - 2 * KeyGap, objStrip.Height - 2 * KeyGap)
                    FillRoundedRectangle(objBrush, 4, objRect, g)
                    g.DrawString(If(iHalf = 0, "<", ">"), Me.Font, objText, objRect, objFormat)
                Next
                g.DrawString(m_iCurrentPage & " / " & Pages, Me.Font, objText, objStrip, objFormat)
            End Using
        End If
    End Sub

    Private Sub DrawBackground(ByVal g As Graphics)
        If m_objBackgroundImage Is Nothing Then Exit Sub
        Dim objArea As Rectangle = KeyArea
        Select Case ImageScaleFormat
            Case eImageScaleMode.eScaleToAspectRatio, eImageScaleMode.eBestFit, eImageScaleMode.ScaleWithNoBorder
                DrawImageScale(m_objBackgroundImage, objArea, g)
            Case eImageScaleMode.eCentre, eImageScaleMode.eImageScale_None, eImageScaleMode.eNone, eImageScaleMode.Normal
                ' A picture larger than the area gets negative offsets, so it is centred and its
                ' edges fall outside the area.
                g.DrawImageUnscaled(m_objBackgroundImage, objArea.Left + (objArea.Width - m_objBackgroundImage.Width) \ 2, objArea.Top + (objArea.Height - m_objBackgroundImage.Height) \ 2)
            Case Else
                g.DrawImage(m_objBackgroundImage, objArea)
        End Select
    End Sub

    Private Sub DrawHeader(ByVal g As Graphics)
        Dim objHeader As New Rectangle(0, 0, Me.ClientSize.Width, HeaderHeight)
        Using objBrush As New SolidBrush(HeaderBackColour), objText As New SolidBrush(HeaderTextColour),
              objFormat As New StringFormat With {.LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}
            g.FillRectangle(objBrush, objHeader)
            Dim objFont As Font = cFonts.SharedFont(HeaderFontName, If(HeaderFontSize > 0, HeaderFontSize, Me.Font.Size), HeaderFontStyle)
            Dim iLeft As Integer = 2
            Dim objImage As Image = TryCast(HeaderBitMapImage, Image)
            If objImage IsNot Nothing Then
                DrawImageScale(objImage, New Rectangle(iLeft, 2, objHeader.Height - 4, objHeader.Height - 4), g)
                iLeft += objHeader.Height
            End If
            If TitleBar Then g.DrawString(m_szTitle, objFont, objText, New RectangleF(iLeft, 0, objHeader.Width - iLeft, objHeader.Height), objFormat)
            If TextPane Then
                ' While something is keyed, the pane shows it ("1234" becomes "****" with
                ' Password); otherwise it shows the two pane texts joined. The title and the pane
                ' share the header's width, the pane aligned to the right.
                Dim szPane As String = If(m_szQtyText.Length > 0, If(Password, New String("*"c, m_szQtyText.Length), m_szQtyText), (PaneText1 & " " & PaneText2).Trim())
                objFormat.Alignment = StringAlignment.Far
                g.DrawString(szPane, objFont, objText, New RectangleF(iLeft, 0, objHeader.Width - iLeft - 4, objHeader.Height), objFormat)
            End If
        End Using
        ' Header keys are drawn after the text, so they cover it where they overlap.
        For Each objPair As KeyValuePair(Of cButton, Rectangle) In HeaderKeyRects()
            DrawKey(g, objPair.Key, objPair.Value)
        Next
    End Sub

    Private Sub DrawKey(ByVal g As Graphics, ByVal objKey As cButton, ByVal objRect As Rectangle)
        Dim objColour As Color = objKey.ButtonColour
        If objColour.IsEmpty Then objColour = DefaultButtonColor
        ' A key shows as down while it is pressed, when its state is pressed or down, or when it
        ' is sticky without OutlineStickeyKeys.
        Dim bDown As Boolean = objKey Is m_objPressed OrElse objKey.ButtonState = Theme.States.ButtonPressed OrElse objKey.ButtonState = Theme.States.eDown OrElse
                               (objKey.ButtonState = Theme.States.Sticky AndAlso Not OutlineStickeyKeys)
        ' Each mix starts from the colour before it, so a pressed, disabled key flashing for low
        ' stock carries all three.
        If bDown Then objColour = OpacityMix(objColour, Color.Black, 30)
        If objKey.KeyDisabled Then objColour = OpacityMix(objColour, Color.Gray, 60)
        Dim objStock As cStockQty = KeyStock(objKey)
        If objStock IsNot Nothing AndAlso FlashWhenStockQtyBelow > 0 AndAlso objStock.m_dQty < FlashWhenStockQtyBelow AndAlso m_bFlashOn Then
            objColour = OpacityMix(objColour, Color.Red, 50)
        End If
        Using objBrush As New SolidBrush(objColour)
            FillRoundedRectangle(objBrush, 5, objRect, g)
        End Using
        ' A selected key is outlined in the system highlight colour. A sticky key with
        ' OutlineStickeyKeys is outlined in its own colour inverted, so it stays visible on any
        ' colour.
        If m_objHilighted.Contains(objKey) OrElse (objKey.ButtonState = Theme.States.Sticky AndAlso OutlineStickeyKeys) Then
            Using objPen As New Pen(If(m_objHilighted.Contains(objKey), SystemColors.Highlight, InvertColor(objColour)), 3)
                g.DrawRectangle(objPen, objRect)
            End Using
        End If
        Dim objTextRect As Rectangle = objRect
        Dim objImage As Image = TryCast(objKey.ButtonImage, Image)
        If objImage IsNot Nothing Then
            ' Each moving picture is registered once; CloseAllVideo clears the list and stops
            ' them.
            If ImageAnimator.CanAnimate(objImage) AndAlso Not m_objAnimated.Contains(objImage) Then
                m_objAnimated.Add(objImage)
                ImageAnimator.Animate(objImage, AddressOf OnFrameChanged)
            End If
            ImageAnimator.UpdateFrames(objImage)
            Dim objImageRect As Rectangle = objRect
            ' A key without text gives its picture the whole key. With text, the background names
            ' put the picture under it, the above names give the picture the top two thirds, and
            ' every other name gives it a square on the left of at most a third of the width.
            If objKey.KeyText.Length > 0 Then
                Select Case objKey.ImagePosition
                    Case Theme.ImagePosition.FULL_BUTTON, Theme.ImagePosition.FullButton, Theme.ImagePosition.Background, Theme.ImagePosition.BkGround,
                         Theme.ImagePosition.eBackground, Theme.ImagePosition.ImagePositionFullButton
                    Case Theme.ImagePosition.TOP_OF_TEXT, Theme.ImagePosition.Top, Theme.ImagePosition.ImageAbove, Theme.ImagePosition.eImageAbove,
                         Theme.ImagePosition.Above, Theme.ImagePosition.ImageUpTextDown, Theme.ImagePosition.ImageCentreTextBottom, Theme.ImagePosition.TopOfText
                        objImageRect.Height = objRect.Height * 2 \ 3
                        objTextRect = New Rectangle(objRect.Left, objImageRect.Bottom, objRect.Width, objRect.Height - objImageRect.Height)
                    Case Else
                        objImageRect.Width = Math.Min(objRect.Width \ 3, objRect.Height)
                        objTextRect = New Rectangle(objImageRect.Right, objRect.Top, objRect.Width - objImageRect.Width, objRect.Height)
                End Select
            End If
            DrawImageScale(objImage, objImageRect, g)
        End If
        Using objText As New SolidBrush(If(objKey.KeyDisabled, Color.DimGray, ToColour(objKey.TextColour, DefaultFontColor))),
              objFormat As New StringFormat With {.LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisWord}
            ' A TextAlignment of Nothing turns into -1 and so falls to centred.
            Select Case If(objKey.TextAlignment Is Nothing, -1, CInt(objKey.TextAlignment))
                Case Theme.TextAlignment.LEFT, Theme.TextAlignment.TextIsLeft, Theme.TextAlignment.eTextTopLeft, Theme.TextAlignment.eTextCenterLeft
                    objFormat.Alignment = StringAlignment.Near
                Case Theme.TextAlignment.RIGHT
                    objFormat.Alignment = StringAlignment.Far
                Case Else
                    objFormat.Alignment = StringAlignment.Center
            End Select
            g.DrawString(objKey.KeyText, KeyFont(objKey), objText, objTextRect, objFormat)
            Dim objSmall As Font = cFonts.SharedFont(Me.Font.Name, Math.Max(6, Me.Font.Size - 1), FontStyle.Bold)
            If objStock IsNot Nothing Then
                objFormat.Alignment = StringAlignment.Near : objFormat.LineAlignment = StringAlignment.Near
                ' The count uses at most two decimals: 12.5 shows "12.5" and 3 shows "3".
                g.DrawString(objStock.m_dQty.ToString("0.##"), objSmall, objText, objRect, objFormat)
            End If
            Dim szBottomLeft As String = If(objKey.BottomLeftText Is Nothing, String.Empty, CStr(objKey.BottomLeftText))
            If szBottomLeft.Length > 0 Then
                objFormat.Alignment = StringAlignment.Near : objFormat.LineAlignment = StringAlignment.Far
                g.DrawString(szBottomLeft, objSmall, objText, objRect, objFormat)
            End If
        End Using
        If objKey.m_iNotificationQty > 0 Then
            ' The badge is a quarter of the key's shorter side, at least 14: a 120 by 80 key gets
            ' 20.
            Dim iSize As Integer = Math.Max(14, Math.Min(objRect.Width, objRect.Height) \ 4)
            Dim objBadge As New Rectangle(objRect.Right - iSize - 1, objRect.Top + 1, iSize, iSize)
            g.FillEllipse(Brushes.Red, objBadge)
            Using objFormat As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                g.DrawString(CStr(objKey.m_iNotificationQty), cFonts.SharedFont(Me.Font.Name, Math.Max(6, iSize / 2.5F), FontStyle.Bold), Brushes.White, objBadge, objFormat)
            End Using
        End If
    End Sub

    Private Sub m_objFlashTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_objFlashTimer.Tick
        m_bFlashOn = Not m_bFlashOn
        SafeInvalidate()
    End Sub

    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        MyBase.OnVisibleChanged(e)
        ' The flash timer runs only while the control is visible and a threshold is set.
        m_objFlashTimer.Enabled = Me.Visible AndAlso FlashWhenStockQtyBelow > 0
    End Sub
#End Region

#Region "Mouse and drag and drop"
    ''' <summary>The key under a point (a header key first), with its page cell for programming.</summary>
    Private Function HitKey(ByVal objPoint As Point, ByRef iCol As Integer, ByRef iRow As Integer) As cButton
        ' The column and row come back even for an empty cell, so programming can make a key
        ' there. They stay 0 for a header key or a point outside the key area.
        iCol = 0 : iRow = 0
        For Each objPair As KeyValuePair(Of cButton, Rectangle) In HeaderKeyRects()
            If objPair.Value.Contains(objPoint) Then Return objPair.Key
        Next
        Dim objArea As Rectangle = KeyArea
        If Not objArea.Contains(objPoint) Then Return Nothing
        ' At 400 wide with 4 across, x = 250 gives Floor(250 / 100) + 1 = column 3.
        iCol = CInt(Math.Floor((objPoint.X - objArea.Left) / (objArea.Width / Math.Max(1, KeysAccross)))) + 1
        iRow = CInt(Math.Floor((objPoint.Y - objArea.Top) / (objArea.Height / Math.Max(1, KeysDown)))) + 1
        Dim objKey As cButton = KeyAtCell(m_iCurrentPage, iCol, iRow)
        ' Hidden keys can be hit only while programming.
        If objKey IsNot Nothing AndAlso objKey.KeyHidden AndAlso Not m_bProgramMode Then Return Nothing
        Return objKey
    End Function

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        m_objDownPoint = e.Location
        m_iDownClicks = e.Clicks
        Dim objStrip As Rectangle = ScrollStrip
        If objStrip.Contains(e.Location) Then
            ' A strip press only changes the page and does not press a key. It goes through
            ' CurrentPage, which asks for the redraw.
            CurrentPage = If(e.X < objStrip.Width \ 2, PrevPage, NextPage)
            m_objHilighted.Clear()
            Exit Sub
        End If
        ' The down cell is recorded before the checks below, so program mode still has it on
        ' release.
        Dim objKey As cButton = HitKey(e.Location, m_iDownCol, m_iDownRow)
        ' While mouse events are disabled, only a key with DontDisableKeyboard can be pressed.
        If MouseEventsDisabled AndAlso Not (objKey IsNot Nothing AndAlso objKey.DontDisableKeyboard) Then Exit Sub
        If m_bProgramMode Then Exit Sub
        If objKey Is Nothing OrElse objKey.KeyDisabled Then Exit Sub
        m_objPressed = objKey
        If objKey.RepeatKey Then
            m_objRepeatTimer.Interval = 400
            m_objRepeatTimer.Start()
        End If
        SafeInvalidate()
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        If e.Button <> MouseButtons.Left OrElse m_objPressed Is Nothing OrElse EnableDragAwayKey.Length = 0 Then Exit Sub
        ' The drag starts once the mouse has moved 10 pixels counted across plus down; 6 right and
        ' 5 down is 11 and starts it. The press is cancelled first, so the release raises nothing.
        If Math.Abs(e.X - m_objDownPoint.X) + Math.Abs(e.Y - m_objDownPoint.Y) < 10 Then Exit Sub
        Dim objKey As cButton = m_objPressed
        m_objPressed = Nothing
        m_objRepeatTimer.Stop()
        SafeInvalidate()
        ' The drag carries the tag, the key's type, its item data, text, action, column, row and page, each ended by character 3.
        Dim szData As String = String.Join(ChrW(3), EnableDragAwayKey, CInt(objKey.KeyType), If(objKey.ItemData, String.Empty), objKey.KeyText,
                                           objKey.KeyOffset, objKey.Col, objKey.Row, objKey.PageNo) & ChrW(3)
        DoDragDrop(New DataObject(DataFormats.Text, szData), DragDropEffects.Copy Or DragDropEffects.Move)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        m_objRepeatTimer.Stop()
        Dim iCol, iRow As Integer
        Dim objKey As cButton = HitKey(e.Location, iCol, iRow)
        If m_bProgramMode Then
            ' Both the down cell and the release cell must lie in the key area.
            If m_iDownCol < 1 OrElse iCol < 1 Then Exit Sub
            ' The second press of a double click (which opens the key's editor) leaves the selection as it is.
            If m_iDownClicks < 2 Then ProgramSelect(m_iDownCol, m_iDownRow, iCol, iRow)
            ' The event carries the key at the down cell and the rectangle between the two cells.
            RaiseEvent OnButtonUp(Me, New cKeyboardEventArgs With {.Key = KeyAtCell(m_iCurrentPage, m_iDownCol, m_iDownRow),
                                  .StartCol = Math.Min(m_iDownCol, iCol), .EndCol = Math.Max(m_iDownCol, iCol),
                                  .StartRow = Math.Min(m_iDownRow, iRow), .EndRow = Math.Max(m_iDownRow, iRow)})
            Exit Sub
        End If
        Dim objPressed As cButton = m_objPressed
        m_objPressed = Nothing
        SafeInvalidate()
        ' A key is used only when it is released over the key it went down on; sliding off cancels
        ' the press.
        If objPressed Is Nothing OrElse objKey IsNot objPressed Then Exit Sub
        PressKey(objPressed, iCol, iRow)
    End Sub

    ''' <summary>
    ''' Characters typed on a keyboard or read by a device, taken as on the number pad: digits are
    ''' keyed, Back Space takes the last one off, Escape clears and Enter presses the pad's OK key.
    ''' </summary>
    Public Sub HandleChar(ByVal szData As String)
        For Each chKey As Char In If(szData, String.Empty)
            Select Case chKey
                ' Each character goes through QtyText, so each one asks for a redraw; characters
                ' not listed are ignored.
                Case "0"c To "9"c
                    QtyText = m_szQtyText & chKey
                Case ChrW(8)
                    If m_szQtyText.Length > 0 Then QtyText = m_szQtyText.Substring(0, m_szQtyText.Length - 1)
                Case ChrW(27)
                    QtyText = String.Empty
                Case ChrW(13)
                    ' Enter looks for the numeric key with offset 1 and presses it as a touch
                    ' would. Nothing happens when the keyboard has none.
                    Dim objOK As cButton = AllKeys().Find(Function(k) (k.KeyType = cButton.enumKeyTypes.eNumeric OrElse k.KeyType = cButton.enumKeyTypes.ktNumeric) AndAlso k.KeyOffset = 1)
                    If objOK IsNot Nothing Then PressKey(objOK, objOK.Col, objOK.Row)
            End Select
        Next
    End Sub

    ''' <summary>What a key does when pressed: numeric keys build QtyText, sticky keys toggle, then OnButtonUp.</summary>
    Private Sub PressKey(ByVal objKey As cButton, ByVal iCol As Integer, ByVal iRow As Integer)
        If Not BeepDisabled Then Sounds.KeyClick()
        ' eNumeric (108) and ktNumeric (22) are two separate values, and both act as pad keys.
        If objKey.KeyType = cButton.enumKeyTypes.eNumeric OrElse objKey.KeyType = cButton.enumKeyTypes.ktNumeric Then
            ' Numeric keys: offset digit + 2 for 0 to 9, 12 clears, 51 is "00" and 1 is OK.
            Select Case objKey.KeyOffset
                ' Offset 7 adds "5". The OK key, offset 1, adds nothing but still raises
                ' OnButtonUp below.
                Case 2 To 11
                    QtyText = m_szQtyText & CStr(objKey.KeyOffset - 2)
                Case 51
                    QtyText = m_szQtyText & "00"
                Case 12
                    QtyText = String.Empty
            End Select
        End If
        ' The sticky state is switched before the event, so handlers see the new state.
        If objKey.StickyKey Then ToggleStickyKey(objKey)
        RaiseEvent OnButtonUp(Me, New cKeyboardEventArgs With {.Key = objKey, .StartCol = iCol, .EndCol = iCol, .StartRow = iRow, .EndRow = iRow})
    End Sub

    ''' <summary>
    ''' Programming: a press on one cell selects its key or takes it off the selection (a blank
    ''' key is made in an empty cell); a drag selects the keys over the cells it covers.
    ''' </summary>
    Private Sub ProgramSelect(ByVal iCol1 As Integer, ByVal iRow1 As Integer, ByVal iCol2 As Integer, ByVal iRow2 As Integer)
        If Not HilightEnabled Then Exit Sub
        Dim bSingle As Boolean = iCol1 = iCol2 AndAlso iRow1 = iRow2
        ' A drag replaces the selection, while a single press toggles one key in it.
        If Not bSingle Then m_objHilighted.Clear()
        For iRow As Integer = Math.Min(iRow1, iRow2) To Math.Max(iRow1, iRow2)
            For iCol As Integer = Math.Min(iCol1, iCol2) To Math.Max(iCol1, iCol2)
                Dim objKey As cButton = KeyAtCell(m_iCurrentPage, iCol, iRow)
                If objKey Is Nothing Then
                    objKey = PlaceKey(m_iCurrentPage, New cButton(DefaultButtonColor, iCol, iRow, m_iCurrentPage, m_lKeyboardLevel, m_eKeyBoardType) With {
                                      .TextColour = DefaultFontColor, .FontName = DefaultFontName, .FontSize = DefaultFontSize, .FontStyle = DefaultFontStyle,
                                      .SingleKey = True})
                End If
                ' A big key covering several cells of the range is met more than once, and the
                ' Contains check adds it only once.
                If bSingle AndAlso m_objHilighted.Contains(objKey) Then
                    m_objHilighted.Remove(objKey)
                ElseIf Not m_objHilighted.Contains(objKey) Then
                    m_objHilighted.Add(objKey)
                End If
            Next
        Next
        SafeInvalidate()
    End Sub

    Private Sub m_objRepeatTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_objRepeatTimer.Tick
        m_objRepeatTimer.Interval = 150
        ' Repeats stop once the press is released or cancelled. OnButtonUp still comes at the
        ' release.
        If m_objPressed Is Nothing Then
            m_objRepeatTimer.Stop()
        Else
            RaiseEvent OnRepeatKey(Me, New cKeyboardEventArgs With {.Key = m_objPressed, .StartCol = m_objPressed.Col, .EndCol = m_objPressed.Col,
                                   .StartRow = m_objPressed.Row, .EndRow = m_objPressed.Row})
        End If
    End Sub

    Protected Overrides Sub OnDragEnter(ByVal e As DragEventArgs)
        MyBase.OnDragEnter(e)
        ' Outside programming, or without text, the effect stays None and the drop is refused.
        If m_bProgramMode AndAlso e.Data.GetDataPresent(DataFormats.Text) Then e.Effect = DragDropEffects.Move
    End Sub

    ''' <summary>
    ''' Programming: items dragged from a list (each field ended by character 3, each item by
    ''' character 4: "1", key type, description, action number, item data) become the keys from
    ''' the cell dropped on onwards, and OnDrop is raised for each.
    ''' </summary>
    Protected Overrides Sub OnDragDrop(ByVal e As DragEventArgs)
        MyBase.OnDragDrop(e)
        If Not m_bProgramMode OrElse Not e.Data.GetDataPresent(DataFormats.Text) Then Exit Sub
        Dim iCol, iRow As Integer
        ' DragEventArgs gives screen coordinates, hence PointToClient. Only the cell is wanted
        ' from HitKey.
        HitKey(PointToClient(New Point(e.X, e.Y)), iCol, iRow)
        If iCol < 1 Then Exit Sub
        For Each szItem As String In CStr(e.Data.GetData(DataFormats.Text)).Split(ChrW(4))
            Dim arrFields() As String = szItem.Split(ChrW(3))
            ' Items with fewer than five fields are skipped, such as an empty piece after a final
            ' separator. The first field is not read.
            If arrFields.Length < 5 Then Continue For
            Dim objKey As cButton = KeyAtCell(m_iCurrentPage, iCol, iRow)
            If objKey Is Nothing Then
                objKey = PlaceKey(m_iCurrentPage, New cButton(DefaultButtonColor, iCol, iRow, m_iCurrentPage, m_lKeyboardLevel, m_eKeyBoardType) With {
                                  .TextColour = DefaultFontColor, .FontName = DefaultFontName, .FontSize = DefaultFontSize, .FontStyle = DefaultFontStyle})
            End If
            objKey.KeyType = CType(CInt(Val(arrFields(1))), cButton.enumKeyTypes)
            objKey.KeyText = arrFields(2)
            objKey.KeyOffset = CInt(Val(arrFields(3)))
            objKey.ItemData = arrFields(4)
            objKey.Changed = True
            RaiseEvent OnDrop(Me, New cKeyboardEventArgs With {.Key = objKey, .StartCol = iCol, .EndCol = iCol, .StartRow = iRow, .EndRow = iRow})
            ' The next item goes to the next cell after this key's span, wrapping to the next row.
            ' Items past the last row are dropped: dropping three items at column 4 of 4 fills
            ' (4,r), (1,r+1) and (2,r+1).
            iCol += objKey.KeysRight
            If iCol > KeysAccross Then
                iCol = 1
                iRow += 1
                If iRow > KeysDown Then Exit For
            End If
        Next
        SafeInvalidate()
    End Sub
#End Region
End Class
