' Builds the operator's main keyboard from cached keyboard records, lays out a keyboard group's
' PLUs as their own paged keyboard, and attaches a LogicGroup loyalty member to a sale.
' InitKeyboard runs in a fixed order: it suspends updates on the main keyboard (and the
' quick-service keyboard when present) and decides whether a rebuild is needed. On a rebuild it
' applies the head record's settings, creates a button for each detail record, adds a fallback key
' when none was made, sets reward notification counts, draws the keyboard and then resumes
' updates. MainDefaultKeyboardLevel supplies the level used when none is given, and
' InitGroupsKeyboard falls back to InitKeyboard for a missing group. EnterLogicGroupDetails
' prompts for a card when none is passed and adds the member to the transaction.
Option Explicit On

Imports PosLink
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Threading
Imports System.Drawing.Text
Imports EposWebComms

Imports EposDatabase
Imports EposComms

Imports PosLink.EngineEnums
Imports System.Drawing.Drawing2D
Imports System.Xml.Serialization
Imports System.ComponentModel

Imports System.Web
Imports WebSocketSharp

Namespace Global.PosLink
Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Variables"

    ''' <summary>
    ''' The ButtonPanel of the main operator keyboard
    ''' </summary>

#End Region

#Region "Constants"

#End Region

#Region "Buttons"

#End Region

#Region "Variables"

#End Region

    ''' <summary>
    ''' Returns True only when at least one button was counted from the detail records, so a
    ''' keyboard that ends up with just the fallback key still returns False. When the keyboard
    ''' already shows lLevel (and iPageNo, if one is given) and no refresh is forced, nothing is
    ''' rebuilt and the result is False because no buttons were counted. bAddToHistoryList records
    ''' the keyboard being left, not the new one, and bSpeak matters only in kiosk mode.
    ''' </summary>
    Private Function InitKeyboard(ByVal lLevel As Long, ByVal bForceRefresh As Boolean, ByVal bAddToHistoryList As Boolean, ByVal bSpeak As Boolean, ByRef objTrans As EposDatabase.cTransaction, ByVal iPageNo As Integer) As Boolean

        ' Cleared on every call, whether or not the keyboard is rebuilt.
        m_lLoadedReservationKeyboard = 0

        Dim lButtonCount As Long
        Dim rsSec As cKeyboardHeadRec
        Dim bRecreate As Boolean = True
        Dim rstc As cKeyboardDetCache
        Dim rsc As New cQuickServiceKeyboardDet
        Dim rsck As New cKeyboardDet
        Dim rsDefLevel As cMainDefaultKeyboardLevelResult
        Dim eKeyType As cKeyboardHeadRec.eKeyBoardType
        Dim eButtonKeyType As CustomControl.KeyboardControl.cButton.eKeyBoardType
        Dim rsFunc As New cFunctions
        Dim rsFuncRec As cFunctionsRec
        Dim arrLoyaltyEnabledButtons As New ArrayList
        Dim rsPlu As New cPlu

        ' Both keyboards stop repainting while buttons are replaced; the method has no early exit,
        ' so the resume at the end always runs unless an exception escapes.
        If m_ObjQuickServiceKeyboard IsNot Nothing Then
            m_ObjQuickServiceKeyboard.SuspendUpdate = True
            m_ObjQuickServiceKeyboard.KeyGap = KeyGap
        End If
        m_objMainKeyboard.SuspendUpdate = True
        m_objMainKeyboard.OutlineStickeyKeys = False
        m_objMainKeyboard.KeyGap = KeyGap
        ' Looked up with clerk security on. The result fills in a missing level, sets
        ' IsDefaultLevel and later decides whether the keyboard history is cleared.
        rsDefLevel = MainDefaultKeyboardLevel(True, objTrans)
        If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.QuickService Then
            eKeyType = cKeyboardHeadRec.eKeyBoardType.QSKeyboard
        Else
            eKeyType = cKeyboardHeadRec.eKeyBoardType.MainKeyboard
        End If
        ' For example, with a default level of 5, lLevel 0 becomes 5 and IsDefaultLevel is True;
        ' lLevel 7 keeps 7 and IsDefaultLevel is False.
        If lLevel < 1 Then lLevel = rsDefLevel.m_lKeyboardNo
        If lLevel = rsDefLevel.m_lKeyboardNo Then
            m_objMainKeyboard.IsDefaultLevel = True
        Else
            m_objMainKeyboard.IsDefaultLevel = False
        End If

        ' One-shot flag: it forces a single full rebuild and is consumed here, so the next call
        ' behaves normally.
        If ReInitKeybaord Then
            bForceRefresh = True
            ReInitKeybaord = False
        End If

        If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.QuickService Then
            'quick service manager mode
            If m_ObjQuickServiceKeyboard IsNot Nothing Then m_ObjQuickServiceKeyboard.ClearPaneText()
        End If
        ' These resets run before the rebuild decision, on every call. This is why
        ' InitGroupsKeyboard sets KeyboardGroupsKeyboard again after calling this method.
        m_objMainKeyboard.KeyboardGroupsKeyboard = False
        m_objMainKeyboard.ClearPaneText()
        m_objMainKeyboard.BackgroundImageFile = String.Empty
        m_objMainKeyboard.ImageScaleFormat = CustomControl.KeyboardControl.eImageScaleMode.Normal
        ' The rebuild is skipped when the same level is showing and either no page is asked for
        ' (iPageNo of 0 or less) or the asked page is current. For example, with level 12 page 2
        ' showing, asking for level 12 page 0 or page 2 skips the rebuild, while page 3 rebuilds.
        If bForceRefresh = False Then
            If m_objMainKeyboard.KeyboardLevel = lLevel Then
                If iPageNo > 0 Then
                    If m_objMainKeyboard.CurrentPage = iPageNo Then
                        bRecreate = False
                    End If
                Else
                    bRecreate = False
                End If

            End If
        End If

        If bRecreate = True Then

            ' History is taken before ResetBeforeInit, so it stores the level and page of the
            ' keyboard being replaced.
            m_objMainKeyboard.AddedToHistory = bAddToHistoryList
            If m_objMainKeyboard.AddedToHistory Then
                AddKeyboardHistoryRec(m_objMainKeyboard.KeyboardLevel, m_objMainKeyboard.CurrentPage)
            End If
            m_objMainKeyboard.ResetBeforeInit(CustomControl.KeyboardControl.cButton.eKeyBoardType.MainKeyboard)

            If gblOptions.cThisECR.TimedKeyboard Then
                m_objMainKeyboard.HeaderBitMapImage = m_objTimedKeyboardBMP
            End If
            ' The head record is cached per keyboard type, so quick-service and main keyboards
            ' with the same number stay separate. A missing head only sets the default theme.
            If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.QuickService Then
                rsSec = m_rstMainKeyboardHead.FindCache(cKeyboardHeadRec.eKeyBoardType.QSKeyboard, lLevel)
            Else
                rsSec = m_rstMainKeyboardHead.FindCache(cKeyboardHeadRec.eKeyBoardType.MainKeyboard, lLevel)
            End If

            If rsSec IsNot Nothing Then

                ' A nonzero head price level later overrides the transaction's price level for
                ' displayed PLU prices.
                m_objMainKeyboard.PriceLevel = rsSec.m_iPriceLevel
                ' Screen mode applies only outside quick service, and controls are shown, hidden
                ' and resized only when the mode actually changes. Kiosk header buttons are reset
                ' on every non-quick-service rebuild that has a head record.
                If gblOptions.cThisECR.PosMode <> cECRRec.eNumPosMode.QuickService Then
                    If CInt(m_objMainKeyboard.ScreenMode) <> CInt(rsSec.ScreenMode) Then
                        m_objMainKeyboard.ScreenMode = rsSec.ScreenMode

                        ' Full hides the function bar, journal and numeric keyboard; Touchscreen
                        ' hides only the function bar; Standard shows all three. Any other mode
                        ' leaves their visibility as it was.
                        Select Case m_objMainKeyboard.ScreenMode
                            Case CustomControl.KeyboardControl.eScreenMode.Full
                                FunctionBar.Visible = False
                                JournalControl.Visible = False
                                NumericKeyboard.Visible = False
                            Case CustomControl.KeyboardControl.eScreenMode.Touchscreen
                                FunctionBar.Visible = False
                                JournalControl.Visible = True
                                NumericKeyboard.Visible = True
                            Case CustomControl.KeyboardControl.eScreenMode.Standard
                                FunctionBar.Visible = True
                                JournalControl.Visible = True
                                NumericKeyboard.Visible = True
                        End Select
                        m_objMainKeyboard.ScreenMode = rsSec.ScreenMode
                        SafeSizeControls()
                    End If
                    InitKioskHeaderButtons()
                End If
                ' A terminal-wide theme flag takes precedence over the theme stored on the
                ' keyboard.
                If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.UseThisEcrButtonTheme) Then
                    m_objMainKeyboard.KeyboardTheme = gblOptions.cThisECR.ThisEcrButtonTheme

                Else
                    m_objMainKeyboard.KeyboardTheme = CType(rsSec.m_Theme, CustomControl.fsButton.Themes)
                End If
                ' In kiosk mode the kiosk text is both spoken and used as the title; otherwise the
                ' description is the title. Both pass through ProgTxt.
                If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.Kiosk Then
                    If bSpeak Then Speekit(rsSec.KioskText)
                    m_objMainKeyboard.Title = cUsrTxt.ProgTxt(rsSec.KioskText)
                Else
                    m_objMainKeyboard.Title = cUsrTxt.ProgTxt(rsSec.Description)
                End If
                ' The path is the image folder plus "Keyboard\" plus the file name. An empty name
                ' leaves the background that was cleared earlier in the call.
                If rsSec.BackGroundImage.Length > 0 Then
                    m_objMainKeyboard.BackgroundImageFile = gblOptions.szImageFolders & "Keyboard\" & rsSec.BackGroundImage
                End If
                m_objMainKeyboard.ImageScaleFormat = rsSec.m_eImageScale
                If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.QuickService Then
                    If m_ObjQuickServiceKeyboard IsNot Nothing Then m_ObjQuickServiceKeyboard.Title = cUsrTxt.ProgTxt(rsSec.Description)
                End If
            Else
                m_objMainKeyboard.KeyboardTheme = cGlobalOptions.GetOption.DefaultTheme
            End If

            ' The detail cache and the button keyboard type follow the POS mode. rsck is still
            ' used for emulated keys in either mode.
            If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.QuickService Then
                rstc = rsc.FindCache(lLevel)
                eButtonKeyType = CustomControl.KeyboardControl.cButton.eKeyBoardType.QuickServiceKeyboard
            Else
                rstc = rsck.FindCache(lLevel)
                eButtonKeyType = CustomControl.KeyboardControl.cButton.eKeyBoardType.MainKeyboard
            End If

            ' With no detail cache no buttons are counted, which leads to the fallback key below.
            If rstc IsNot Nothing Then

                '------------------------------------------------------
                Dim iCurPriceLevel As Integer = ThisPriceLevel(objTrans, gblOptions.cThisECR)
                ' Displayed PLU prices use the transaction or terminal price level unless the head
                ' record set a nonzero one.
                If m_objMainKeyboard IsNot Nothing AndAlso m_objMainKeyboard.PriceLevel > 0 Then
                    iCurPriceLevel = m_objMainKeyboard.PriceLevel
                End If

                ' Small devices use one of two layouts. The quarter-screen layout keeps each
                ' record's position mapped through the Sector helpers; the other layout packs the
                ' included keys into consecutive cells.
                If m_eDeviceMode = mainModule.enumDeviceMode.eSmallDevice Then
                    If gblOptions.cThisECR.HandHeldQtrScreen Then
                        ' Records are taken in the dictionary's own order, and each created button
                        ' is counted.
                        For Each kvp As KeyValuePair(Of String, cKeyboardDetRec) In rstc.m_CollPages

                            Dim rsCs As cKeyboardDetRec = kvp.Value
                            Dim objButton As CustomControl.KeyboardControl.cButton = m_objMainKeyboard.Init(gblOptions.szAppPath,
                                   rsCs.m_KeyboardNo, rsCs.Sector(10, 6), rsCs.SectorCol(6), rsCs.SectorRow(10), rsCs.m_TextColour, rsCs.m_KeyColour, rsCs.m_KeyType, rsCs.KeyText,
                                   rsCs.m_KeyOffset, rsCs.m_KeysRight, rsCs.m_KeysDown, rsCs.m_SecurityEnabled, rsCs.m_SecurityGroups, rsCs.m_BtnImagePos,
                                   rsCs.m_szImageFileName, rsCs.m_FontFamily, rsCs.m_FontSize, rsCs.m_FontStyle, rsCs.m_UseItemDescription, rsCs.CountDownGroup,
                                   rsCs.ItemData, eButtonKeyType, String.Empty, rsCs.m_eTextAlignment, rsCs.m_iModifier, rsCs.m_iPromptGroup)

                            If objButton IsNot Nothing Then

                                lButtonCount += 1
                                ' Key type 23 buttons also pass through InitEmulatedKey with the
                                ' record's own column, row and page.
                                If rsCs.m_KeyType = 23 Then
                                    rsck.InitEmulatedKey(gblOptions.szAppPath, objButton, rsCs.m_KeyCol, rsCs.m_KeyRow, rsCs.m_PageNo, False, eKeyType)
                                End If
                            Else
                                ' No button was made, so nothing is counted; Sleep(0) only yields
                                ' the thread.
                                System.Threading.Thread.Sleep(0)
                            End If

                        Next
                    Else

                        ' The keys are sorted as strings, so the packing order is textual rather
                        ' than numeric.
                        Dim arrKeyNo As ArrayList
                        arrKeyNo = New ArrayList(rstc.m_CollPages.Keys)
                        arrKeyNo.Sort()

                        ' Packing starts at page 1, column 1, row 1. Each key is one cell with the
                        ' default font name at size 7 regular, and a record is offered only if it
                        ' passes its own HandHeldIncludeKey check.
                        Dim iCol As Integer = 1
                        Dim iRow As Integer = 1
                        Dim iPage As Integer = 1
                        Dim iKeysTested As Integer = 1
                        Dim strFontName As String = CustomControl.cFonts.DefaultFontName
                        For Each strKey As String In arrKeyNo


                            Dim rsCs As cKeyboardDetRec = rstc.m_CollPages(strKey)
                            If rsCs.HandHeldIncludeKey(False, False) Then
                                Dim objButton As CustomControl.KeyboardControl.cButton = m_objMainKeyboard.Init(gblOptions.szAppPath,
                                   rsCs.m_KeyboardNo, iPage, iCol, iRow, rsCs.m_TextColour, rsCs.m_KeyColour, rsCs.m_KeyType, rsCs.KeyText,
                                   rsCs.m_KeyOffset, 1, 1, rsCs.m_SecurityEnabled, rsCs.m_SecurityGroups, rsCs.m_BtnImagePos, rsCs.m_szImageFileName,
                                   strFontName, 7, FontStyle.Regular,
                                    rsCs.m_UseItemDescription, rsCs.CountDownGroup,
                                   rsCs.ItemData, eButtonKeyType, String.Empty, rsCs.m_eTextAlignment, rsCs.m_iModifier, rsCs.m_iPromptGroup)

                                If objButton IsNot Nothing Then
                                    If rsCs.m_KeyType = 23 Then
                                        rsck.InitEmulatedKey(gblOptions.szAppPath, objButton, rsCs.m_KeyCol, rsCs.m_KeyRow, rsCs.m_PageNo, False, eKeyType)
                                    End If

                                    If objButton IsNot Nothing Then
                                        ' The cursor advances and the button counts only when the
                                        ' created button passes HandHeldIncludeKey.
                                        If objButton.HandHeldIncludeKey(False) Then
                                            lButtonCount += 1
                                            ' With KeysAccross 4 and KeysDown 3, the key after
                                            ' column 4 row 3 moves to column 1 row 4. Since row 4
                                            ' exceeds 3, it becomes row 1 of the next page.
                                            iCol = iCol + 1
                                            If iCol > m_objMainKeyboard.KeysAccross Then
                                                iRow = iRow + 1
                                                iCol = 1
                                            End If
                                            If iRow > m_objMainKeyboard.KeysDown Then
                                                iCol = 1
                                                iRow = 1
                                                iPage = iPage + 1
                                                iKeysTested = 0
                                            End If
                                            iKeysTested = iKeysTested + 1

                                        End If
                                    End If
                                Else
                                    System.Threading.Thread.Sleep(0)
                                End If
                            Else
                                System.Threading.Thread.Sleep(0)
                            End If
                        Next
                    End If
                    ' Page scroll keys appear at the bottom only when the packed keys run past one
                    ' page.
                    If m_objMainKeyboard.Pages > 1 Then
                        m_objMainKeyboard.ShowPageScrollKeys = CustomControl.KeyboardControl.ePageScrollPos.Bottom
                    Else
                        m_objMainKeyboard.ShowPageScrollKeys = CustomControl.KeyboardControl.ePageScrollPos.NeverShow
                    End If

                Else
                    If rstc IsNot Nothing AndAlso rstc.m_CollPages IsNot Nothing Then
                        ' The loop enumerates a copy, so a change to the cached collection during
                        ' button creation cannot invalidate the enumeration.
                        Dim collPages As New Dictionary(Of String, cKeyboardDetRec)(rstc.m_CollPages)
                        For Each rsCs As cKeyboardDetRec In collPages.Values
                            Dim objButton As CustomControl.KeyboardControl.cButton = m_objMainKeyboard.Init(gblOptions.szAppPath,
                               rsCs.m_KeyboardNo, rsCs.m_PageNo, rsCs.m_KeyCol, rsCs.m_KeyRow, rsCs.m_TextColour, rsCs.m_KeyColour, rsCs.m_KeyType, rsCs.KeyText,
                               rsCs.m_KeyOffset, rsCs.m_KeysRight, rsCs.m_KeysDown, rsCs.m_SecurityEnabled, rsCs.m_SecurityGroups, rsCs.m_BtnImagePos,
                               rsCs.m_szImageFileName, rsCs.m_FontFamily, rsCs.m_FontSize, rsCs.m_FontStyle, rsCs.m_UseItemDescription, rsCs.CountDownGroup,
                               rsCs.ItemData, eButtonKeyType, String.Empty, rsCs.m_eTextAlignment, rsCs.m_iModifier, rsCs.m_iPromptGroup)
                            If objButton IsNot Nothing Then
                                ' Only this full-layout path translates the created button's text
                                ' through ProgTxt.
                                objButton.KeyText = cUsrTxt.ProgTxt(objButton.KeyText)
                                lButtonCount += 1
                                If rsCs.m_KeyType = 23 Then
                                    rsck.InitEmulatedKey(gblOptions.szAppPath, objButton, rsCs.m_KeyCol, rsCs.m_KeyRow, rsCs.m_PageNo, False, eKeyType)
                                End If
                                If objButton IsNot Nothing Then
                                    Select Case objButton.KeyType
                                        '---------------
                                        Case CustomControl.KeyboardControl.cButton.enumKeyTypes.kFunction
                                            ' The function record is found by the button's key
                                            ' offset. A PLU shift function whose first value is
                                            ' above 0 highlights while held, and it is drawn
                                            ' pressed when the transaction's active PLU shift came
                                            ' from this same function number.
                                            rsFuncRec = rsFunc.FindCache(objButton.KeyOffset)
                                            If rsFuncRec IsNot Nothing Then
                                                Select Case rsFuncRec.m_eFunctionType
                                                    Case cFunctions.FunctionKey.fPLUShift
                                                        If rsFuncRec.m_dDoubleVal1 > 0 Then
                                                            objButton.HiglightIfDown = True
                                                            If objTrans IsNot Nothing AndAlso objTrans.PluShift > 0 AndAlso objTrans.PluShiftFunctionNo = rsFuncRec.m_lFunctionNo Then
                                                                objButton.ButtonState = CustomControl.Theme.States.ButtonPressed
                                                            End If
                                                        End If
                                                    Case cFunctions.FunctionKey.fRewards
                                                        ' Reward keys are collected with their loyalty flags
                                                        ' so their notification counts can be set after all
                                                        ' buttons exist; FuncData carries the loyalty card
                                                        ' type.
                                                        Dim cLoyaltyBtn As New cRewardKeyButton
                                                        cLoyaltyBtn.m_objButton = objButton
                                                        cLoyaltyBtn.m_objFunctionRec = rsFuncRec
                                                        cLoyaltyBtn.m_objFlags = New FunctionFlags.cLoyaltyRewards(rsFuncRec)
                                                        objButton.FuncData = cLoyaltyBtn.m_objFlags.m_eLoyaltyCardType
                                                        arrLoyaltyEnabledButtons.Add(cLoyaltyBtn)
                                                End Select
                                            End If
                                        Case CustomControl.KeyboardControl.cButton.enumKeyTypes.kPriceLookup
                                            ' Price lookup keys show the price at the level worked
                                            ' out above.
                                            InitKeyboardDisplayPrice(rsPlu, objButton, iCurPriceLevel, objTrans)

                                    End Select
                                    '--------------------
                                End If

                            End If
                        Next
                    End If
                End If
            End If
            ' When no button was counted, one 1x1 key is placed at page 1, column 1, row 1 with
            ' the default colours and font and the text "Exit Mode". Its key type and offset are
            ' both 13. lButtonCount is not raised, so the method still returns False.
            If lButtonCount < 1 Then
                Dim rsCs As New cKeyboardDetRec
                rsCs.m_KeyColour = CInt(cGlobalOptions.GetOption.m_ButtonColour.ToArgb)
                rsCs.m_TextColour = CInt(cGlobalOptions.GetOption.m_ButtonTextColour.ToArgb)
                rsCs.m_KeysDown = 1
                rsCs.m_KeysRight = 1
                rsCs.m_PageNo = 1
                rsCs.m_KeyCol = 1
                rsCs.m_KeyRow = 1
                rsCs.m_FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
                rsCs.m_FontFamily = cGlobalOptions.GetOption.DefaultFontName
                rsCs.m_FontSize = GetDefaultFontSize()
                rsCs.m_KeyType = 13
                rsCs.m_KeyOffset = 13
                rsCs.m_KeyboardNo = lLevel
                rsCs.KeyText = cUsrTxt.Txt("Exit Mode")
                m_objMainKeyboard.Init(gblOptions.szAppPath,
                       rsCs.m_KeyboardNo, rsCs.m_PageNo, rsCs.m_KeyCol, rsCs.m_KeyRow, rsCs.m_TextColour, rsCs.m_KeyColour, rsCs.m_KeyType, rsCs.KeyText,
                       rsCs.m_KeyOffset, rsCs.m_KeysRight, rsCs.m_KeysDown, rsCs.m_SecurityEnabled, rsCs.m_SecurityGroups, rsCs.m_BtnImagePos,
                       rsCs.m_szImageFileName, rsCs.m_FontFamily, rsCs.m_FontSize, rsCs.m_FontStyle, rsCs.m_UseItemDescription, rsCs.CountDownGroup,
                       rsCs.ItemData, 0, String.Empty, CustomControl.Theme.TextAlignment.Left, rsCs.m_iModifier, rsCs.m_iPromptGroup)
            End If

            ' The distinct loyalty card types are gathered first, then each reward button of each
            ' type gets the allowed quantity from GetAllowedAdjustments. For example, two buttons
            ' of type A and one of type B give the types {A, B}, and all three buttons receive a
            ' count.
            If arrLoyaltyEnabledButtons.Count > 0 Then
                Dim hshLoyaltyTypes As New Hashtable
                For Each objLoyaltyButtonInfo As cRewardKeyButton In arrLoyaltyEnabledButtons
                    If Not hshLoyaltyTypes.ContainsKey(objLoyaltyButtonInfo.m_objFlags.m_eLoyaltyCardType) Then
                        hshLoyaltyTypes.Add(objLoyaltyButtonInfo.m_objFlags.m_eLoyaltyCardType, Nothing)
                    End If
                Next
                Dim arrLoyaltyTypes As IDictionaryEnumerator
                arrLoyaltyTypes = hshLoyaltyTypes.GetEnumerator
                ' Hashtable enumeration order is unspecified, so the order in which types are
                ' processed is not fixed.
                Do While arrLoyaltyTypes.MoveNext
                    Dim LoyaltyTypeKey As DictionaryEntry = arrLoyaltyTypes.Current
                    Dim eLoyaltyType As FunctionFlags.cLoyaltyRewards.eLoyaltyType = LoyaltyTypeKey.Key
                    For Each objLoyaltyButtonInfo As cRewardKeyButton In arrLoyaltyEnabledButtons
                        If objLoyaltyButtonInfo.m_objFlags.m_eLoyaltyCardType = eLoyaltyType Then
                            Dim objAllowedAdjust As cGetAllowedAdjustmentsResult = GetAllowedAdjustments(objTrans, False, eLoyaltyType)
                            SetNotificationQty(objLoyaltyButtonInfo.m_objButton.KeyType, objLoyaltyButtonInfo.m_objButton.KeyOffset, objAllowedAdjust.m_iQty, "REWARD", eLoyaltyType)
                        End If
                    Next

                Loop
            End If
            ' A page of 0 or less is drawn as page 1, and it counts as page 1 for the history
            ' check below.
            If iPageNo < 1 Then
                iPageNo = 1
            End If
            If m_collKeyboardHistory IsNot Nothing AndAlso rsDefLevel IsNot Nothing Then
                ' Arriving at page 1 of the default level clears the history, so returning home
                ' starts navigation afresh.
                If m_collKeyboardHistory.Count > 0 And lLevel = rsDefLevel.m_lKeyboardNo And iPageNo = 1 Then
                    ClearKeyboardHistory()
                End If
            End If
            m_objMainKeyboard.DrawKeyboard(False, lLevel, iPageNo)
        End If
        '-----------------------------------------------------------------
        rsc = Nothing
        ' Only the lookup helpers are released; the buttons stay with m_objMainKeyboard.
        rsck = Nothing
        m_objMainKeyboard.SuspendUpdate = False
        If m_ObjQuickServiceKeyboard IsNot Nothing Then
            m_ObjQuickServiceKeyboard.SuspendUpdate = False
        End If


        ' The result follows only the counted buttons, never the fallback key.
        If lButtonCount > 0 Then
            InitKeyboard = True
        Else
            InitKeyboard = False
        End If
    End Function


    ''' <summary>
    ''' The order of checks matters. A transaction that already holds a LogicGroupDetails line is
    ''' rejected before the missing-transaction check, the card is prompted for before the service
    ''' check, and only a successful member lookup adds the customer and returns ResultOK.
    ''' </summary>
    Private Function EnterLogicGroupDetails(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, ByVal szCardNo As String, ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen, ByRef objRearDisplay As EposDatabase.cRearDisplay, ByRef objCCTVDevice As cCCTVDevice, ByRef objSalesBroadcast As cSalesBroadcast) As KEYRETURN_STRUCT
        Dim res As New KEYRETURN_STRUCT
        ' Treating Nothing as empty keeps the Length checks below from failing.
        If szCardNo Is Nothing Then szCardNo = String.Empty

        Dim objExistingClubcardDetail As EposDatabase.cTransItem = Nothing
        ' The message names the card already on the transaction through that line's description.
        If objTrans IsNot Nothing Then objExistingClubcardDetail = objTrans.GetLineItem(EposDatabase.cTransItem.eLineTypes.LogicGroupDetails)
        If objExistingClubcardDetail IsNot Nothing Then
            res.iRetCode = eNumRetCode.ResultError
            res.szText = cUsrTxt.Txt("Already Using Card #1", objExistingClubcardDetail.Description)
            Return res
        End If
        If objTrans Is Nothing Then
            res.bResetFunctionBarPage = False
            res.iRetCode = EngineEnums.eNumRetCode.ResultError
            res.szText = cUsrTxt.NoTransaction
            Return res
        End If
        ' The LogicGroup class is set up before the prompt and before m_objLogicGroupLoyalty is
        ' tested.
        InitLogicGroupClass()
        If szCardNo.Length < 1 Then
            ' A cancelled dialog leaves the card number empty, which leads to the error result
            ' below with no text.
            Dim frmEnterCardNo As New frmEntry(EposDatabase.cUsrTxt.Txt("Enter Card Number"), cMagCardConfig.eNumCardTypes.eProxCard, 0, False, EposDatabase.cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eClubcardObfuscatetHotline), String.Empty)
            frmEnterCardNo.ShowDialog(m_ObjBaseForm)
            If frmEnterCardNo.DialogResult = System.Windows.Forms.DialogResult.OK Then
                szCardNo = frmEnterCardNo.ReturnString
            Else
                szCardNo = String.Empty
            End If
            ' The dialog is disposed only after its ReturnString has been read.
            frmEnterCardNo.Dispose()
            frmEnterCardNo = Nothing
        End If
        ' This check comes after the prompt, so an operator can type a card number and still get
        ' this error.
        If m_objLogicGroupLoyalty Is Nothing Then
            res.bResetFunctionBarPage = False
            res.iRetCode = eNumRetCode.ResultError
            res.szText = cUsrTxt.Txt("LogicGroup Service Not Initialized")
            Return res
        End If
        If szCardNo.Length > 0 Then
            Dim resConfig As cLogicGroupLoyalty.cGetMemberV1Result = m_objLogicGroupLoyalty.GetMember(szCardNo)
            ' The error title carries the service's error code, and the body carries its message.
            If resConfig.m_bError = True Then
                res.iRetCode = eNumRetCode.ResultError
                res.szMsgBoxTitleText = cUsrTxt.Txt("Logic Group Error") & " " & resConfig.ErrorCode
                res.szText = resConfig.m_szError
                Return res
            End If
            Dim sAccountName As String = resConfig.Name
            Dim Points As Decimal
            Dim LastVisit As Integer
            Dim Budget As Decimal
            Dim Sales As Decimal


            res.iRetCode = EngineEnums.eNumRetCode.ResultOK
            ' The transaction receives the card number, the member's name, string data and
            ' transaction number, and the keypad-entry flag.
            objTrans.AddLogicGroupCustomer(objJournal, CurrencySymbolFormatted, szCardNo, sAccountName, Points, LastVisit, Budget, Sales, gblOptions.cThisECR, objCurrentClerk, objRearForm, objRearDisplay, objSalesBroadcast, objCCTVDevice, resConfig.StringData(), resConfig.TransNo, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eLogicGroupKeypadEntryV1))
        Else
            ' With no card number the result is an error with no message, and the function bar
            ' page is kept.
            res.bResetFunctionBarPage = False
            res.iRetCode = EngineEnums.eNumRetCode.ResultError
        End If
        Return res
    End Function


    ''' <summary>
    ''' Speaks a kiosk keyboard's text to the customer. Empty text says nothing.
    ''' </summary>
    Private Sub Speekit(ByVal szText As String)
        If szText Is Nothing OrElse szText.Length = 0 Then Exit Sub
        ' The speech object is created on first use and reused by later calls.
        If m_objSpeech Is Nothing Then m_objSpeech = New Speech.cSpeech
        m_objSpeech.Speak(szText)
    End Sub

    ''' <summary>
    ''' The keyboard a sale starts on: its seating area's keyboard, else, with bUseClerkSecurity,
    ''' the signed-on clerk's keyboard for this terminal, else the terminal's default keyboard. The
    ''' function bar is hidden when that keyboard shows on its own.
    ''' </summary>
    Public Function MainDefaultKeyboardLevel(ByVal bUseClerkSecurity As Boolean, ByRef objTrans As cTransaction) As cMainDefaultKeyboardLevelResult
        Dim objResult As New cMainDefaultKeyboardLevelResult

        If objTrans IsNot Nothing AndAlso objTrans.SeatingArea > 0 Then
            Dim objSeatAreaRec As cSeatingAreasRec = New EposDatabase.cSeatingAreas().FindCache(objTrans.SeatingArea)
            If objSeatAreaRec IsNot Nothing AndAlso objSeatAreaRec.MainKeyboardNo > 0 Then objResult.m_lKeyboardNo = objSeatAreaRec.MainKeyboardNo
        End If

        If objResult.m_lKeyboardNo < 1 AndAlso bUseClerkSecurity AndAlso gblOptions.objClerkSecurity IsNot Nothing Then
            objResult.m_lKeyboardNo = gblOptions.objClerkSecurity.KeyboardLevel(gblOptions.cThisECR)
        End If

        If objResult.m_lKeyboardNo < 1 Then objResult.m_lKeyboardNo = gblOptions.cThisECR.DefaultKeyboardLevel

        ' The head is always looked up as a main keyboard, even in quick-service mode. When no
        ' head exists, the hide flag keeps its default value.
        Dim objHeadRec As cKeyboardHeadRec = m_rstMainKeyboardHead.FindCache(cKeyboardHeadRec.eKeyBoardType.MainKeyboard, objResult.m_lKeyboardNo)
        If objHeadRec IsNot Nothing Then
            objResult.m_bHideFunctionBar = (objHeadRec.ScreenMode = CustomControl.KeyboardControl.eScreenMode.Full OrElse objHeadRec.ScreenMode = CustomControl.KeyboardControl.eScreenMode.eDisplayMainKeyboardOnly)
        End If

        Return objResult
    End Function

    ''' <summary>
    ''' Shows a keyboard group on the main keyboard as keyboard 50000 plus the group number: a key for
    ''' each PLU of the group (those whose KeybGroup is the group number), in PLU order, in the group's
    ''' colours, theme and font, left to right and top to bottom, a page at a time. Group 0 (no group)
    ''' is keyboard 50000 as the keyboard setup holds it.
    ''' </summary>
    Private Function InitGroupsKeyboard(ByVal objKeyboardGroupsRec As cKeyboardGroupsRec, ByVal bForceRefresh As Boolean, ByRef objTrans As cTransaction) As Boolean
        ' Without a main keyboard nothing can be built, so the result is False.
        If m_objMainKeyboard Is Nothing Then Return False

        If objKeyboardGroupsRec Is Nothing Then
            ' InitKeyboard clears KeyboardGroupsKeyboard, so the flag is set only after it
            ' returns.
            Dim bResult As Boolean = InitKeyboard(50000, bForceRefresh, True, False, objTrans, 1)
            m_objMainKeyboard.KeyboardGroupsKeyboard = True
            Return bResult
        End If

        Dim lKeyboardNo As Long = 50000 + objKeyboardGroupsRec.m_lGroupNo
        ' When the same group keyboard is already showing and no refresh is forced, it is left as
        ' it is.
        If bForceRefresh = False AndAlso m_objMainKeyboard.KeyboardGroupsKeyboard AndAlso m_objMainKeyboard.KeyboardLevel = lKeyboardNo Then Return True

        m_objMainKeyboard.SuspendUpdate = True
        ' Unlike InitKeyboard, this always records the keyboard being left in the history.
        AddKeyboardHistoryRec(m_objMainKeyboard.KeyboardLevel, m_objMainKeyboard.CurrentPage)
        m_objMainKeyboard.ResetBeforeInit(CustomControl.KeyboardControl.cButton.eKeyBoardType.MainKeyboard)
        m_objMainKeyboard.ClearPaneText()
        m_objMainKeyboard.KeyboardTheme = objKeyboardGroupsRec.m_eKeybTheme
        m_objMainKeyboard.Title = cUsrTxt.ProgTxt(objKeyboardGroupsRec.Description)
        m_objMainKeyboard.KeyboardGroupsKeyboard = True

        Dim arrKeys As New ArrayList
        Dim objPlu As New cPlu
        ' The group number is the query parameter, disabled PLUs are left out and rows come in PLU
        ' number order. Each row becomes a PLU key whose offset is the PLU number and whose text
        ' is its description.
        If objPlu.Open("SELECT * FROM PLUS WHERE KeybGroup=@p0 AND PluDisabled=0 ORDER BY PLUNo", True, objKeyboardGroupsRec.m_lGroupNo) Then
            Do While Not objPlu.EOF
                Dim objPluRec As New cPluRec
                objPluRec.InitFromDatabase(objPlu)
                Dim objNewKey As New cKeyboardDetRec
                objNewKey.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.ePlu
                objNewKey.m_KeyOffset = objPluRec.m_lPluNo
                objNewKey.KeyText = objPluRec.Description
                arrKeys.Add(objNewKey)
                objPlu.MoveNext()
            Loop
        End If
        ' The query is closed whether or not it opened.
        objPlu.Close()

        ' Past one page, the last cell of each page and the cell after the last PLU take a key to the
        ' next page (from the last page, the first).
        Dim iCells As Integer = m_objMainKeyboard.KeysAccross * m_objMainKeyboard.KeysDown
        ' With 12 cells and 20 PLUs, a page key is inserted at index 11, making 21 items. The next
        ' position, 23, is past the end, so one more page key is appended. Page 1 then holds 11
        ' PLUs and a page key, and page 2 holds 9 PLUs and a page key.
        If arrKeys.Count > iCells Then
            Dim iPos As Integer = iCells - 1
            Do While iPos < arrKeys.Count
                arrKeys.Insert(iPos, GroupsPageKey())
                iPos += iCells
            Loop
            arrKeys.Add(GroupsPageKey())
        End If

        Dim iCol As Integer = 1
        Dim iRow As Integer = 1
        Dim iPage As Integer = 1
        ' Every key takes the group's colours and font, fills one cell with no security, and wraps
        ' to the next row and then the next page.
        For Each objNewKey As cKeyboardDetRec In arrKeys
            objNewKey.m_KeyColour = objKeyboardGroupsRec.m_ButtonColour.ToArgb
            objNewKey.m_TextColour = objKeyboardGroupsRec.m_ButtonTextColour.ToArgb
            m_objMainKeyboard.Init(gblOptions.szAppPath, lKeyboardNo, iPage, iCol, iRow, objNewKey.m_TextColour, objNewKey.m_KeyColour, objNewKey.m_KeyType, cUsrTxt.ProgTxt(objNewKey.KeyText),
                                   objNewKey.m_KeyOffset, 1, 1, False, String.Empty, objNewKey.m_BtnImagePos, objNewKey.m_szImageFileName, objKeyboardGroupsRec.m_szKeybFontName,
                                   objKeyboardGroupsRec.m_sKeybFontSize, objKeyboardGroupsRec.m_eKeybFontStyle, False, 0, Nothing, CustomControl.KeyboardControl.cButton.eKeyBoardType.MainKeyboard)
            iCol += 1
            If iCol > m_objMainKeyboard.KeysAccross Then
                iCol = 1
                iRow += 1
            End If
            If iRow > m_objMainKeyboard.KeysDown Then
                iRow = 1
                iPage += 1
            End If
        Next

        ' The group keyboard always opens at page 1.
        m_objMainKeyboard.DrawKeyboard(False, lKeyboardNo, 1)
        m_objMainKeyboard.SuspendUpdate = False
        ' The result depends on whether the keyboard reports any page, so a group with no PLUs may
        ' still return True or False depending on that count.
        Return m_objMainKeyboard.Pages > 0
    End Function

    ''' <summary>A key of a keyboard group's keyboard to its next page: a page key with the right arrow.</summary>
    Private Function GroupsPageKey() As cKeyboardDetRec
        Dim objKey As New cKeyboardDetRec
        objKey.m_KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.PageKeys
        objKey.m_KeyOffset = cFunctions.ePageKeys.eDown
        objKey.m_szImageFileName = "RightArrow.bmp"
        objKey.m_BtnImagePos = CustomControl.Theme.ImagePosition.BkGround
        Return objKey
    End Function

    ''' <summary>
    ''' A kiosk customer gets a home key on the main keyboard's header to go back to the first
    ''' keyboard; the function bar has no header keys.
    ''' </summary>
    Private Sub InitKioskHeaderButtons()
        If m_objMainKeyboard IsNot Nothing Then
            ' Existing header buttons are cleared first because this runs on every
            ' non-quick-service rebuild, so the home key is not added twice.
            m_objMainKeyboard.ClearHeaderButtons()
            m_objMainKeyboard.SetWantHomeButton(gblOptions.szAppPath, 53, cGlobalFlags.KeyboardCols, True)
        End If
        If m_objFunctionBar IsNot Nothing Then m_objFunctionBar.ClearHeaderButtons()
    End Sub
End Class
End Namespace
