' Builds the condiment selection keyboard for the current transaction, and turns employee reward
' adjustments into keyboard key records. InitCondimentKeyboard first lays out the main keyboard
' for small-format static PCs and decides whether a rebuild is needed. On a rebuild it reads the
' cached keyboard head record for price level, screen mode, background image, theme and title. It
' then creates buttons from cached key detail records in one of three layouts and draws the
' keyboard. Every step works on the shared m_objMainKeyboard, whose SuspendUpdate flag is held
' True for the whole call. A rebuild reads objTrans.ActiveCondiment, so objTrans must be set
' whenever the keyboard is rebuilt.
Imports EposComms.CommsClient
Imports EposComms.EposEventSender
Imports System.Xml.Serialization
Imports EposComms.EposEventReceiver
Imports SoapApis
Imports EposWebComms

Partial Public Class cEposEngine
    Inherits cEngineBase
    '*****************************
    'Keyboard Support Controls.
    '*****************************

    'Function Button control.
#Region "Process Control"
#End Region
    ''' <summary>
    ''' Returns True only when the standard, non-small-device layout places at least one visible PLU
    ''' button. A small-device layout, a skipped rebuild, or a keyboard holding only non-PLU keys
    ''' all return False, because the PLU counter is raised only in the standard loop.
    ''' </summary>
    Public Function InitCondimentKeyboard(ByRef objJournal As CustomControl.CustomJournal, ByVal objcond As EposDatabase.cCondiment, Optional ByVal iPage As Integer = 1, Optional ByVal bForceRefresh As Boolean = False, Optional ByVal bSetEditPlu As Boolean = False, Optional ByRef objCurrentClerk As EposDatabase.cClerkRec = Nothing, Optional ByRef objTrans As EposDatabase.cTransaction = Nothing) As Boolean
        Dim eOldMode As EngineEnums.eMode = Me.CurrentMode
        ' Puts the engine into condiment mode before any layout work. Nothing in this method sets
        ' the mode back on return.
        CurrentMode = EngineEnums.eMode.eCondmentMode
        ' Batches all keyboard changes until SuspendUpdate is cleared near the end. There is no
        ' early Return, so every normal path reaches that reset.
        m_objMainKeyboard.SuspendUpdate = True
        Me.m_objMainKeyboard.KeyGap = KeyGap
        '*********************************
        If gblOptions.cThisECR.PosMode = EposDatabase.cECRRec.eNumPosMode.ePcSmallFormatStatic Then
            Dim cMainKeyboardLocation As Point
            Dim cFunctionBarSize As Size
            Dim cMainKeyboardSize As Size
            Dim bJournalOnRight As Boolean = False
            Dim iJournalWidth As Integer = 0
            Dim iJournalHeight As Integer = 0
            ' The journal side comes only from a clerk with a positive ID. Without one, the
            ' journal is treated as being on the left.
            If Not objCurrentClerk Is Nothing Then
                If objCurrentClerk.ClerkID > 0 Then
                    bJournalOnRight = objCurrentClerk.m_bJournalOnRight
                End If
            End If
            If Not objJournal Is Nothing Then
                iJournalWidth = objJournal.Width
                iJournalHeight = objJournal.Height
            End If
            Dim iStatusHeight As Integer = StatusBarHeight
            ' Space is reserved for two status bars. For example, a status height of 30 takes 60
            ' off the client height for both the function bar and the keyboard.
            Dim iGutteredStatusHeight As Integer = iStatusHeight + iStatusHeight
            cFunctionBarSize = New Size(m_objFunctionBar.Width, ClientRectamgleHeight - iGutteredStatusHeight)
            ' Default width is the client width minus the journal and function bar widths. For
            ' example, 1024 - 300 - 120 gives a keyboard 604 wide.
            cMainKeyboardSize = New Size(ClientRectamgleWidth - iJournalWidth - m_objFunctionBar.Width, ClientRectamgleHeight - iGutteredStatusHeight)
            ' Small devices place the keyboard right of the function bar and give it the full
            ' remaining width. The journal height is taken off the keyboard height instead of the
            ' journal width off its width.
            If m_eDeviceMode = enumDeviceMode.eSmallDevice Then
                cMainKeyboardLocation = New Point(cFunctionBarSize.Width, m_objStatusBarTop.Top + iStatusHeight)
                cMainKeyboardSize = New Size(ClientRectamgleWidth - cFunctionBarSize.Width, ClientRectamgleHeight - iStatusHeight - iStatusHeight - iJournalHeight)
            Else
                ' A right-hand journal puts the keyboard straight after the function bar with the
                ' home button at the near edge. Otherwise the keyboard starts after the journal
                ' width and the home button goes to the far edge.
                If bJournalOnRight Then
                    cMainKeyboardLocation = New Point(cFunctionBarSize.Width, m_objStatusBarTop.Top + iStatusHeight)
                    Me.FunctionBar.HomeButtonLocation = StringAlignment.Near
                Else
                    cMainKeyboardLocation = New Point(iJournalWidth, m_objStatusBarTop.Top + iStatusHeight)
                    Me.FunctionBar.HomeButtonLocation = StringAlignment.Far
                End If
            End If
            m_objMainKeyboard.Location = cMainKeyboardLocation
            m_objMainKeyboard.Size = cMainKeyboardSize
            ' Grid size depends on the device. Full devices use the global column count by 10
            ' rows. Quarter-screen handhelds use 3 by 5, and other handhelds use 5 by 6.
            If Not m_eDeviceMode = enumDeviceMode.eSmallDevice Then
                m_objMainKeyboard.KeysAccross = EposDatabase.cGlobalFlags.KeyboardCols
                m_objMainKeyboard.KeysDown = 10
            Else
                If gblOptions.cThisECR.HandHeldQtrScreen Then
                    m_objMainKeyboard.KeysAccross = 3
                    m_objMainKeyboard.KeysDown = 5
                Else
                    m_objMainKeyboard.KeysAccross = 5
                    m_objMainKeyboard.KeysDown = 6
                End If
            End If
            m_objMainKeyboard.TitleBar = True
            ' In static mode the quick service keyboard is hidden so the condiment keyboard and
            ' function bar take its place.
            m_ObjQuickServiceKeyboard.Visible = False
            m_objFunctionBar.Visible = True
        End If
        '*********************************
        m_objMainKeyboard.KeyboardGroupsKeyboard = False
        Dim bFoundButtonsForKeyboard As Boolean = False
        Dim bInitKeyboard As Boolean = True
        ' A rebuild is skipped only outside static mode, when not forced, and when the keyboard
        ' already shows this condiment list number. A skipped rebuild leaves all counters at zero,
        ' so the method returns False.
        If gblOptions.cThisECR.PosMode <> EposDatabase.cECRRec.eNumPosMode.ePcSmallFormatStatic Then
            If bForceRefresh = False Then
                If Me.m_objMainKeyboard.KeyboardLevel = objcond.ListNo Then
                    bInitKeyboard = False
                End If
            End If
        End If
        Dim iTotalHashEntries As Integer = 0
        Dim objKeyBoardHead As EposDatabase.cKeyboardHeadRec
        Dim bOnlyHashButtonsAvailable As Boolean = False
        Dim iNoHashButtonsOnKeyboard As Integer = 0
        If bInitKeyboard = True Then
            Dim objFunction As New EposDatabase.cFunctions
            ' Clears the previous buttons and marks new ones as condiment buttons. Image settings
            ' are then reset so nothing carries over from the last keyboard.
            m_objMainKeyboard.ResetBeforeInit(CustomControl.KeyboardControl.cButton.eKeyBoardType.eButtonCondiment)
            m_objMainKeyboard.OutlineStickeyKeys = True
            Dim objFunctionRec As EposDatabase.cFunctionsRec
            Dim objKeyboardButton As CustomControl.KeyboardControl.cButton
            m_objMainKeyboard.BackgroundImageFile = String.Empty
            m_objMainKeyboard.ImageScaleFormat = CustomControl.KeyboardControl.eImageScaleMode.eNone
            Dim objKeyDets As New EposDatabase.cKeyboardDet
            Dim szKeyboardTitle As String = EposDatabase.cUsrTxt.Txt("Keyboard") & " " & objcond.ListNo
            Dim objPlu As New EposDatabase.cPlu
            ' The price level defaults to the one for the transaction and this ECR. A head record
            ' with a positive price level overrides it, and that level is used for hiding and
            ' pricing PLU keys.
            Dim iPriceLevel As Integer = ThisPriceLevel(objTrans, gblOptions.cThisECR)
            ' Looks up the head record from cache by condiment keyboard type and list number. When
            ' none exists, the default theme is used and the title stays "Keyboard" plus the list
            ' number.
            objKeyBoardHead = m_rstMainKeyboardHead.FindCache(EposDatabase.cKeyboardHeadRec.eKeyBoardType.eKeyBoardCondiment, objcond.ListNo)
            If Not objKeyBoardHead Is Nothing Then
                Me.m_objMainKeyboard.PriceLevel = objKeyBoardHead.m_iPriceLevel
                If Me.m_objMainKeyboard.PriceLevel > 0 Then
                    iPriceLevel = m_objMainKeyboard.PriceLevel
                End If
                If gblOptions.cThisECR.PosMode <> EposDatabase.cECRRec.eNumPosMode.ePcSmallFormatStatic Then
                    ' The screen mode is switched only outside static mode, and only when it
                    ' differs from the keyboard's current one. Control visibility is set for the
                    ' new mode, then header buttons and control sizes are redone. The mode without
                    ' keyboard and journal changes no visibility.
                    If Not Me.m_objMainKeyboard.ScreenMode = objKeyBoardHead.ScreenMode Then
                        m_objMainKeyboard.ScreenMode = objKeyBoardHead.ScreenMode
                        Select Case m_objMainKeyboard.ScreenMode
                            Case CustomControl.KeyboardControl.eScreenMode.eDisplayAll
                                FunctionBar.Visible = True
                                JournalControl.Visible = True
                                NumericKeyboard.Visible = True
                            Case CustomControl.KeyboardControl.eScreenMode.eDisplayAllWoJournal
                                FunctionBar.Visible = False
                                JournalControl.Visible = True
                                NumericKeyboard.Visible = True
                            Case CustomControl.KeyboardControl.eScreenMode.eDisplayMainKeyboardOnly
                                FunctionBar.Visible = False
                                JournalControl.Visible = False
                                NumericKeyboard.Visible = False
                            Case CustomControl.KeyboardControl.eScreenMode.eDisplayAllWoKeyboardAndJournal
                        End Select
                        InitKioskHeaderButtons()
                        SafeSizeControls()
                    End If
                End If
                ' In keyboard-only and no-journal modes, header buttons are cleared and the home
                ' button is reset. The only-hash flag is set unless the head is until-clear with
                ' MaxItems of at least 1. For example, until-clear with MaxItems 0 sets it, and a
                ' head that is not until-clear always sets it.
                Select Case m_objMainKeyboard.ScreenMode
                    Case CustomControl.KeyboardControl.eScreenMode.eDisplayMainKeyboardOnly
                        Me.m_objMainKeyboard.ClearHeaderButtons()
                        Me.m_objMainKeyboard.SetWantHomeButton(gblOptions.szAppPath, 0, 0, False)
                        If objKeyBoardHead.m_UntilClear Then
                            If objKeyBoardHead.m_MaxItems < 1 Then
                                bOnlyHashButtonsAvailable = True
                            End If
                        Else : bOnlyHashButtonsAvailable = True
                        End If
                    Case CustomControl.KeyboardControl.eScreenMode.eDisplayAllWoJournal
                        Me.m_objMainKeyboard.ClearHeaderButtons()
                        Me.m_objMainKeyboard.SetWantHomeButton(gblOptions.szAppPath, 0, 0, False)
                        If objKeyBoardHead.m_UntilClear Then
                            If objKeyBoardHead.m_MaxItems < 1 Then
                                bOnlyHashButtonsAvailable = True
                            End If
                        Else : bOnlyHashButtonsAvailable = True
                        End If
                    Case CustomControl.KeyboardControl.eScreenMode.eDisplayAll
                        'Nothing
                    Case CustomControl.KeyboardControl.eScreenMode.eDisplayAllWoKeyboardAndJournal
                End Select
                ' The background path is the image folder, then "Keyboard\", then the head's file
                ' name. It is applied only when that name is not empty.
                If objKeyBoardHead.BackGroundImage.Length > 0 Then
                    'ECR specific image requests.
                    m_objMainKeyboard.BackgroundImageFile = gblOptions.szImageFolders & "Keyboard\" & objKeyBoardHead.BackGroundImage
                End If
                m_objMainKeyboard.ImageScaleFormat = objKeyBoardHead.m_eImageScale
                ' The ECR theme flag takes priority over the theme stored on the keyboard head.
                If gblOptions.cThisECR.GetFlag2(EposDatabase.cECRRec.eFlags2.UseEcrTheme) = True Then
                    m_objMainKeyboard.KeyboardTheme = gblOptions.cThisECR.ThisEcrButtonTheme
                Else
                    m_objMainKeyboard.KeyboardTheme = objKeyBoardHead.m_Theme
                End If
                szKeyboardTitle = (objKeyBoardHead.Description)
            Else

                m_objMainKeyboard.KeyboardTheme = EposDatabase.cGlobalOptions.GetOption.DefaultTheme
            End If
            ' Adds progress for multi-item condiments. For example, 1 item sold of 3 gives the
            ' title "Title (2 of 3)". A single-item condiment keeps the plain title.
            If objTrans.ActiveCondiment.TotalItems > 1 Then
                szKeyboardTitle = String.Concat(szKeyboardTitle, " (", objTrans.ActiveCondiment.ItemsSold + 1, " ", EposDatabase.cUsrTxt.Txt("of"), " ", objTrans.ActiveCondiment.TotalItems, ")")
            End If
            m_objMainKeyboard.Title = szKeyboardTitle
            ' Minimum and maximum are joined with a space, and zero values are left out. For
            ' example, min 1 and max 3 give "Min:1 Max:3", while min 0 and max 2 give "Max:2".
            Dim szPane1Text As String = String.Empty
            If objcond.MinItems > 0 Then
                If szPane1Text.Length > 0 Then
                    szPane1Text = szPane1Text & " "
                End If
                szPane1Text = szPane1Text & EposDatabase.cUsrTxt.Txt("Min") & ":" & objcond.MinItems
            End If
            If objcond.MaxItems > 0 Then
                If szPane1Text.Length > 0 Then
                    szPane1Text = szPane1Text & " "
                End If
                szPane1Text = szPane1Text & EposDatabase.cUsrTxt.Txt("Max") & ":" & objcond.MaxItems
            End If
            ' A sold count of exactly 1 uses the singular word. Zero and every other count use the
            ' plural.
            If objcond.SoldCount = 1 Then
                m_objMainKeyboard.PaneText2 = objcond.SoldCount & " " & EposDatabase.cUsrTxt.Txt("Item")
            Else
                m_objMainKeyboard.PaneText2 = objcond.SoldCount & " " & EposDatabase.cUsrTxt.Txt("Items")
            End If
            'Replaced warning for mobile phone design.
            If m_eDeviceMode <> enumDeviceMode.eSmallDevice Then
                ' Small devices never receive the min/max pane text.
                m_objMainKeyboard.PaneText1 = szPane1Text
            End If
            ' Key details are cached per list number. With no cache entry no buttons are created,
            ' the keyboard is drawn empty, and the method returns False.
            Dim objKeyDetCache As EposDatabase.cKeyboardDetCache = objKeyDets.FindCache(objcond.ListNo)
            ' Every button in every layout is created with the condiment button type.
            Dim eDefaultKeyboardButtonType As CustomControl.KeyboardControl.cButton.eKeyBoardType = CustomControl.KeyboardControl.cButton.eKeyBoardType.eButtonCondiment
            If Not objKeyDetCache Is Nothing Then
                If m_eDeviceMode = enumDeviceMode.eSmallDevice Then
                    Dim iNoButtonsAdded As Integer = 0
                    ' Quarter-screen handhelds take each key's page, column and row from its
                    ' Sector, SectorCol and SectorRow helpers, called with 10 and 6. Unlike the
                    ' other layouts, these buttons get empty item data. Keys of type Nothing are
                    ' skipped.
                    If gblOptions.cThisECR.HandHeldQtrScreen Then
                        For Each objDetRec As EposDatabase.cKeyboardDetRec In objKeyDetCache.m_CollPages.Values
                            If Not objDetRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.KeyBoardButtonNothing Then
                                objKeyboardButton = m_objMainKeyboard.Init(gblOptions.szAppPath, objDetRec.m_KeyboardNo, objDetRec.Sector(10, 6), objDetRec.SectorCol(6), objDetRec.SectorRow(10), objDetRec.m_TextColour, objDetRec.m_KeyColour, objDetRec.m_KeyType, objDetRec.KeyText, objDetRec.m_KeyOffset, objDetRec.m_KeysRight, objDetRec.m_KeysDown, objDetRec.m_SecurityEnabled, objDetRec.m_SecurityGroups, objDetRec.m_BtnImagePos, objDetRec.m_szImageFileName, objDetRec.m_FontFamily, objDetRec.m_FontSize, objDetRec.m_FontStyle, objDetRec.m_UseItemDescription, objDetRec.CountDownGroup, String.Empty, eDefaultKeyboardButtonType, String.Empty, objDetRec.m_eTextAlignment, objDetRec.m_iModifier, objDetRec.m_iPromptGroup)
                                If Not objKeyboardButton Is Nothing Then
                                    ' PLU keys are sticky, so a condiment choice stays marked
                                    ' after it is pressed.
                                    If objKeyboardButton.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.KeyBoardButtonPLU Then
                                        objKeyboardButton.StickyKey = True
                                    End If
                                    iNoButtonsAdded += 1
                                    If objDetRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.KeyBoardPromptButton Then
                                        ' Prompt keys are set up as emulated keys from their
                                        ' stored column, row and page.
                                        objKeyDets.InitEmulatedKey(gblOptions.szAppPath, objKeyboardButton, objDetRec.m_KeyCol, objDetRec.m_KeyRow, objDetRec.m_PageNo, False, EposDatabase.cKeyboardHeadRec.eKeyBoardType.eKeyBoardCondiment)
                                    End If
                                End If
                            End If
                        Next
                    Else
                        ' Other handhelds ignore the stored positions. Keys the record allows on a
                        ' handheld are packed in sorted key-string order, each one cell wide in
                        ' the default font at size 7.
                        Dim objList As List(Of String) = New List(Of String)(objKeyDetCache.m_CollPages.Keys)
                        objList.Sort()
                        Dim iRowNo As Integer = 1
                        Dim iColNo As Integer = 1
                        Dim iPageNo As Integer = 1
                        Dim iKeyNo As Integer = 1
                        Dim szFontFamilyName As String = CustomControl.cFonts.DefaultFontName
                        For Each szKey As String In objList
                            Dim objKeyDetail As EposDatabase.cKeyboardDetRec = objKeyDetCache.m_CollPages.Item(szKey)
                            If objKeyDetail.HandHeldIncludeKey(False, False) Then
                                objKeyboardButton = m_objMainKeyboard.Init(gblOptions.szAppPath, objKeyDetail.m_KeyboardNo, iPageNo, iColNo,
                                   iRowNo, objKeyDetail.m_TextColour, objKeyDetail.m_KeyColour,
                                   objKeyDetail.m_KeyType, objKeyDetail.KeyText,
                                   objKeyDetail.m_KeyOffset, 1, 1, objKeyDetail.m_SecurityEnabled,
                                   objKeyDetail.m_SecurityGroups, objKeyDetail.m_BtnImagePos,
                                   objKeyDetail.m_szImageFileName,
                                   szFontFamilyName, 7, FontStyle.Regular, objKeyDetail.m_UseItemDescription,
                                   objKeyDetail.CountDownGroup, objKeyDetail.ItemData, eDefaultKeyboardButtonType, String.Empty, objKeyDetail.m_eTextAlignment, objKeyDetail.m_iModifier, objKeyDetail.m_iPromptGroup)
                                If Not objKeyboardButton Is Nothing Then
                                    If objKeyboardButton.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.KeyBoardButtonPLU Then
                                        objKeyboardButton.StickyKey = True
                                    End If
                                    iNoButtonsAdded += 1
                                    If objKeyDetail.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.KeyBoardPromptButton Then
                                        objKeyDets.InitEmulatedKey(gblOptions.szAppPath, objKeyboardButton, objKeyDetail.m_KeyCol, objKeyDetail.m_KeyRow, objKeyDetail.m_PageNo, False, EposDatabase.cKeyboardHeadRec.eKeyBoardType.eKeyBoardCondiment)
                                    End If
                                    ' Fills across, then down, then onto a new page. With 5 across
                                    ' and 6 down, the 30th button makes the column 6, so the row
                                    ' moves to 7 and then to page 2, row 1, column 1.
                                    iColNo += 1
                                    If iColNo > m_objMainKeyboard.KeysAccross Then
                                        iRowNo += 1
                                        iColNo = 1
                                    End If
                                    If iRowNo > m_objMainKeyboard.KeysDown Then
                                        iColNo = 1
                                        iRowNo = 1
                                        iPageNo += 1
                                        iKeyNo = 0
                                    End If
                                    iKeyNo += 1
                                End If
                            End If
                        Next
                    End If
                    ' Page scroll keys appear in the middle only when the packed buttons fill more
                    ' than one page.
                    If Me.m_objMainKeyboard.Pages > 1 Then
                        Me.m_objMainKeyboard.ShowPageScrollKeys = CustomControl.KeyboardControl.ePageScrollPos.Middle
                    Else
                        Me.m_objMainKeyboard.ShowPageScrollKeys = CustomControl.KeyboardControl.ePageScrollPos.None
                    End If
                Else
                    ' Full devices place each key at its stored page, column and row with its
                    ' stored span, font and item data. Keys of type Nothing are skipped.
                    For Each objDetRec As EposDatabase.cKeyboardDetRec In objKeyDetCache.m_CollPages.Values
                        If Not objDetRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.KeyBoardButtonNothing Then
                            objKeyboardButton = m_objMainKeyboard.Init(gblOptions.szAppPath, objDetRec.m_KeyboardNo, objDetRec.m_PageNo, objDetRec.m_KeyCol, objDetRec.m_KeyRow,
                                                                       objDetRec.m_TextColour, objDetRec.m_KeyColour,
                                                                       objDetRec.m_KeyType, objDetRec.KeyText,
                                                                       objDetRec.m_KeyOffset, objDetRec.m_KeysRight,
                                                                       objDetRec.m_KeysDown,
                                                                       objDetRec.m_SecurityEnabled,
                                                                       objDetRec.m_SecurityGroups,
                                                                       objDetRec.m_BtnImagePos,
                                                                       objDetRec.m_szImageFileName,
                                                                       objDetRec.m_FontFamily, objDetRec.m_FontSize,
                                                                       objDetRec.m_FontStyle,
                                                                       objDetRec.m_UseItemDescription,
                                                                       objDetRec.CountDownGroup,
                                                                       objDetRec.ItemData, eDefaultKeyboardButtonType, String.Empty, objDetRec.m_eTextAlignment, objDetRec.m_iModifier, objDetRec.m_iPromptGroup)

                            If Not objKeyboardButton Is Nothing Then
                                If objDetRec.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.KeyBoardPromptButton Then
                                    objKeyDets.InitEmulatedKey(gblOptions.szAppPath, objKeyboardButton, objDetRec.m_KeyCol, objDetRec.m_KeyRow, objDetRec.m_PageNo, False, EposDatabase.cKeyboardHeadRec.eKeyBoardType.eKeyBoardCondiment)
                                End If
                                ' Function keys whose function record is a keyboard page select,
                                ' and hash condiment keys with offset 13, both count as hash
                                ' entries. Only PLU keys can be hidden or counted as condiments.
                                Select Case objKeyboardButton.KeyType
                                    Case CustomControl.KeyboardControl.cButton.enumKeyTypes.KeyBoardButtonFunction
                                        objFunctionRec = objFunction.FindCache(objKeyboardButton.KeyOffset)
                                        If Not objFunctionRec Is Nothing Then
                                            If objFunctionRec.m_eFunctionType = EposDatabase.cFunctions.FunctionKey.ePageSelectKeyboard Then
                                                iTotalHashEntries = iTotalHashEntries + 1
                                            End If
                                        End If
                                    Case CustomControl.KeyboardControl.cButton.enumKeyTypes.HashCondiments
                                        If objKeyboardButton.KeyOffset = 13 Then
                                            iTotalHashEntries = iTotalHashEntries + 1
                                        End If
                                    Case CustomControl.KeyboardControl.cButton.enumKeyTypes.KeyBoardButtonPLU
                                        ' The PLU number is the key offset plus the transaction's
                                        ' PLU shift, or plus 0 when there is no transaction.
                                        Dim lShift As Long = 0
                                        If Not objTrans Is Nothing Then
                                            lShift = objTrans.PluShift
                                        End If
                                        ' With this global flag set, a PLU is hidden when it may
                                        ' not be sold at zero price and its price at this level
                                        ' and modifier is 0. A PLU missing from the cache stays
                                        ' visible.
                                        If EposDatabase.cGlobalFlags.GetOption(EposDatabase.cGlobalFlags.eFlagOptions.ehideZeroPricedItemsOnFunctionKeyErrorCorrectOrVoidCondiment) Then
                                            Dim objPluRecCheckVoided As EposDatabase.cPluRec = objPlu.FindCache(objKeyboardButton.KeyOffset + lShift)
                                            If Not objPluRecCheckVoided Is Nothing Then
                                                If objPluRecCheckVoided.m_bAllowZeroPriceSale = False Then
                                                    If GetPluValue(objTrans, iPriceLevel, objPluRecCheckVoided, objKeyboardButton.Modifier).m_dPrice = 0 Then

                                                        objKeyboardButton.KeyHidden = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                        ' A visible PLU becomes sticky, shows its price at the
                                        ' chosen level, and is counted. That count alone decides
                                        ' the final return value.
                                        If objKeyboardButton.KeyHidden = False Then
                                            objKeyboardButton.StickyKey = True
                                            InitKeyboardDisplayPrice(objPlu, objKeyboardButton, iPriceLevel, objTrans)
                                            iNoHashButtonsOnKeyboard = iNoHashButtonsOnKeyboard + 1 'used to detect if there are any condiments on the keyboard.
                                        End If
                                End Select
                                ' Any created button of any type sets this flag, but the check
                                ' after drawing clears it again when no visible PLU was counted.
                                bFoundButtonsForKeyboard = True
                            End If
                        End If
                    Next
                End If
            End If
            ' A special home button is added when the head left only hash buttons available and no
            ' hash entry was counted. Hash entries are counted only in the full-device layout.
            If bOnlyHashButtonsAvailable = True AndAlso iTotalHashEntries = 0 Then
                Me.MainKeyboard.SetWantHomeButton(gblOptions.szAppPath, 53, 1, True)

            End If
            objKeyDets = Nothing
            ' The keyboard is drawn for this list number and opened at the requested page, which
            ' defaults to 1.
            Me.m_objMainKeyboard.DrawKeyboard(False, objcond.ListNo, iPage)
            ' The keyboard is handed to the condiment only when the active condiment has a main
            ' PLU key.
            If Not objTrans.ActiveCondiment.MainPluKey = String.Empty Then
                objcond.SetKeyboard(Me.m_objMainKeyboard)
            End If
        End If
        m_objMainKeyboard.SuspendUpdate = False
        ' Zero visible PLU buttons forces False even when other keys were created.
        If iNoHashButtonsOnKeyboard = 0 Then
            bFoundButtonsForKeyboard = False
        End If
        Return bFoundButtonsForKeyboard
    End Function
    ''' <summary>
    ''' Appends one adjustment key record to arrAllowedAdjustments for each qualifying reward on the
    ''' transaction's employee reward adjustment line. A reward qualifies with a positive allowed
    ''' quantity, a non-empty ID, and an adjustment number found in the adjustment cache. A null
    ''' transaction, a missing line, or a null or empty reward list adds nothing, and the caller
    ''' must pass a list that exists.
    ''' </summary>
    Private Sub GetEmployeeAdjustments(ByRef objTrans As EposDatabase.cTransaction, ByRef arrAllowedAdjustments As ArrayList)
        If Not objTrans Is Nothing Then
            Dim objAdjustments As New EposDatabase.cAdjustments
            Dim objAdjustmentItemLineItem As EposDatabase.cTransItem = objTrans.GetLineItem(EposDatabase.cTransItem.eLineTypes.eEmployeeRewardAdjustment)
            If Not IsNothing(objAdjustmentItemLineItem) Then
                Dim arrRewards() As EposDatabase.cTransactionItems.cLoyaltyInfo.cCounterResult = objAdjustmentItemLineItem.GetLoyaltyRewards
                If Not IsNothing(arrRewards) Then
                    If arrRewards.Length > 0 Then
                        Dim iUBound As Integer = arrRewards.Length - 1
                        For iLoop As Integer = 0 To iUBound
                            Dim objReward As EposDatabase.cTransactionItems.cLoyaltyInfo.cCounterResult = arrRewards(iLoop)
                            If objReward.m_lQtyAllowed > 0 AndAlso objReward.ID.Length > 0 Then
                                'Already running this reward.
                                Dim lQtyOfRewardInLineItem As Int64 = objReward.m_lQtyAllowed
                                Dim lCardPointsOnLineItems As Integer = 0
                                ' Sums the card points used by loyalty reward lines that are not
                                ' error corrected and carry this reward's employee reward ID.
                                Dim arrRewardLineItems As ArrayList = objTrans.GetLineItems(EposDatabase.cTransItem.eLineTypes.eLoyalityReward)
                                If Not arrRewardLineItems Is Nothing Then
                                    If arrRewardLineItems.Count > 0 Then
                                        For Each objItem As EposDatabase.cTransItem In arrRewardLineItems
                                            If Not objItem.ErrorCorrected Then
                                                If objItem.EmployeeRewardID = objReward.ID Then
                                                    lCardPointsOnLineItems += objItem.CardPointsUsed
                                                End If
                                            End If
                                        Next
                                    End If
                                End If
                                If objReward.m_lAdjustMentNo > 0 Then
                                    Dim objAdjustmentItem As EposDatabase.cAdjustmentsItem = objAdjustments.FindCache(objReward.m_lAdjustMentNo)
                                    If Not objAdjustmentItem Is Nothing Then
                                        Dim objKeyDetail As New EposDatabase.cKeyboardDetRec
                                        ' The key is given the adjustment's description and the
                                        ' adjustments key type. The reward's index in the array is
                                        ' passed as the position value.
                                        SetKeyDefaults(objKeyDetail, objAdjustmentItem.Description(False), CustomControl.KeyboardControl.cButton.enumKeyTypes.Adjustments, iLoop)
                                        objKeyDetail.m_ID = 7 '=Reward Button.
                                        ' The item data tags the key as an employee reward
                                        ' followed by the reward's long data. For example, long
                                        ' data 42 gives "#EMPREWARD#42".
                                        objKeyDetail.ItemData = "#EMPREWARD#" & objReward.m_lLongData
                                        arrAllowedAdjustments.Add(objKeyDetail)
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        End If
    End Sub
End Class
