' Builds the on-screen function bar and decorates keyboard item keys with text, price and allergen
' icons. InitFunctionBar resolves which bar layout to load from the bar type, POS mode and device
' mode. It redraws only when that resolved type differs from the one already shown or a refresh is
' forced, and it makes sure an Exit Mode key exists where needed. SetKeyboardDisplayPrice walks
' every stock item key on a keyboard; InitKeyboardDisplayPrice handles a single key and then calls
' InitKeyboardAllergenInfo, which picks a dietary source and passes its records to
' GetKeyboardAllergenIcons. The shared members m_eCurrentFunctionBarType and ReInitFunctionBar
' carry redraw state between calls to InitFunctionBar.
Imports PosLink
Imports CustomControl
Imports EposDatabase
Imports EposComms
Imports BioMetricsV2
Namespace Global.PosLink
Partial Public Class cEposEngine
    Inherits cEngineBase





    ''' <summary>
    ''' Builds m_objFunctionBar from cached keyboard detail records. ePushKeyType and lPushKeyOffset
    ''' pick the push key drawn pressed, objTrans supplies the active condiment for the standard
    ''' keyboard, and bNeedExitMode requires an Exit Mode key to be present.
    ''' </summary>
    Private Sub InitFunctionBar(ByVal eBarType As cFunctionBarDet.eFunctionBarTypes, _
                                ByVal bForceRefresh As Boolean, _
                                ByVal ePushKeyType As CustomControl.KeyboardControl.cButton.enumKeyTypes, _
                                ByVal lPushKeyOffset As Long, _
                                ByRef objTrans As cTransaction, _
                                ByVal bNeedExitMode As Boolean)

      Dim rstFunctionBarDet As New cFunctionBarDet
      Dim rstHead As cKeyboardHeadRec
      Dim rstCache As cKeyboardDetCache

      ' Keyboard number handed to DrawKeyboard at the end; it stays 1 unless the ECR's default
      ' page is used below.
      Dim iThisKeyboardNo As Integer = 1

      ' On a POS master an ftOther request is redirected to the small device main bar, so the
      ' ftOther branches below only run on other POS modes.
      If eBarType = cFunctionBarDet.eFunctionBarTypes.ftOther Then
        If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.ePosMaster Then
          eBarType = cFunctionBarDet.eFunctionBarTypes.ftSmallDeviceMainFunctionBar
          iThisKeyboardNo = 1
        End If
      End If


      ' Still ftOther here only when not a POS master, so the ECR's configured default function
      ' bar page is used.
      If eBarType = cFunctionBarDet.eFunctionBarTypes.ftOther Then
        iThisKeyboardNo = gblOptions.cThisECR.DefaultFunctionBarPage
      End If


      ' ReInitFunctionBar is a one-shot request: it forces exactly one redraw and is cleared so
      ' later calls can skip again.
      If ReInitFunctionBar = True Then
        bForceRefresh = True
        ReInitFunctionBar = False
      End If

      ' On small devices ftOther first tries the second function bar F2. If its cache holds keys,
      ' F2 is used with keyboard 1; otherwise the type falls back to ftOther and keeps the page
      ' number chosen above.
      If (m_eDeviceMode = mainModule.enumDeviceMode.eSmallDevice) AndAlso _
         (eBarType = cFunctionBarDet.eFunctionBarTypes.ftOther) Then
        eBarType = cFunctionBarDet.eFunctionBarTypes.ftSmallDeviceSecondFunctionBar_F2

        rstCache = rstFunctionBarDet.FindCache(eBarType)
        Dim bUsingStandardKeyboard As Boolean = True

        If Not rstCache Is Nothing Then
          If rstCache.HasKeys = True Then
            bUsingStandardKeyboard = False
            iThisKeyboardNo = 1
          End If
        End If

        If bUsingStandardKeyboard = True Then
          eBarType = cFunctionBarDet.eFunctionBarTypes.ftOther
        End If

      End If

      Dim bDraw As Boolean = True

      ' The comparison uses the resolved type, so two ftOther calls that both map to F2 draw once
      ' and the second does nothing unless a refresh is forced.
      If False = bForceRefresh AndAlso _
      m_eCurrentFunctionBarType = eBarType Then
        bDraw = False
      End If


      If bDraw Then

        Dim bHandHeldStandardKeyboardChange As Boolean

        Dim arrList As ArrayList

        ' Background and scale are reset before the head lookup so a bar without a head record or
        ' image does not inherit the previous bar's background.
        m_objFunctionBar.BackgroundImageFile = String.Empty
        m_objFunctionBar.ImageScaleFormat = 0


        ' Updates stay suspended while keys are added and are re-enabled only after DrawKeyboard.
        m_objFunctionBar.SuspendUpdate = True

        m_objFunctionBar.KeyGap = KeyGap

        ' Recorded before building so the next call can detect an unchanged request.
        m_eCurrentFunctionBarType = eBarType

        m_objFunctionBar.ResetBeforeInit(CustomControl.KeyboardControl.cButton.eKeyBoardType.eFunctionBar)

        ' The head record is keyed by the function bar keyboard type and the bar type's integer
        ' value; it supplies the theme, background image and scale mode.
        rstHead = m_rstMainKeyboardHead.FindCache(cKeyboardHeadRec.eKeyBoardType.ePOSFunctionBar, _
                                                    CInt(eBarType))
        If rstHead Is Nothing = False Then
          ' The ECR-level button theme flag overrides the head's own theme; without a head record
          ' the global default theme is used instead.
          If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.USE_ECR_BUTTON_THEME) = True Then
            m_objFunctionBar.KeyboardTheme = gblOptions.cThisECR.ThisEcrButtonTheme
          Else
            m_objFunctionBar.KeyboardTheme = CType(rstHead.m_Theme, fsButton.Themes)
          End If

          If rstHead.BackGroundImage.Length > 0 Then
            m_objFunctionBar.BackgroundImageFile = gblOptions.szImageFolders & _
                                                   "Keyboard\" & _
                                                   rstHead.BackGroundImage
          End If
          m_objFunctionBar.ImageScaleFormat = CType(rstHead.m_eImageScale, KeyboardControl.eImageScaleMode)

        Else
          If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.USE_ECR_BUTTON_THEME) = True Then
            m_objFunctionBar.KeyboardTheme = gblOptions.cThisECR.ThisEcrButtonTheme
          Else
            m_objFunctionBar.KeyboardTheme = cGlobalOptions.GetOption.DefaultTheme
          End If


        End If

        ' Uses And, so both conditions are always evaluated. When the standard keyboard is
        ' unlocked, InitStandardBar builds a fresh layout instead of reading the cache.
        If eBarType = cFunctionBarDet.eFunctionBarTypes.ftStandardKeyboard And _
        cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.HANDHELD_UNLOCK_STANDARD_KEYBOARD) Then

          ' the standard keyboard is unlocked in programming so just init it
          ' the layout is not saved
          rstCache = rstFunctionBarDet.InitStandardBar(eBarType, GetDefaultFontSize)

        Else
          rstCache = rstFunctionBarDet.FindCache(eBarType)
        End If

        ' Init the "standard keys" in the function bar
        Dim iExitModeInFunctionBar As Integer = 0

        ' Only the lookup object is released; the cache record fetched through it is still used
        ' below.
        rstFunctionBarDet = Nothing

        If Not rstCache Is Nothing Then

          ' True means keys are placed at their stored page, column and row; false, which happens
          ' only on small devices for bars other than F2, packs the keys into a virtual grid
          ' instead.
          bHandHeldStandardKeyboardChange = True

          If m_eDeviceMode = mainModule.enumDeviceMode.eSmallDevice Then
            ' For handhelds only allow "change keyboard" key on the 2nd function bar
            If Not (eBarType = cFunctionBarDet.eFunctionBarTypes.ftSmallDeviceSecondFunctionBar_F2) Then
              bHandHeldStandardKeyboardChange = False
            End If
          End If

          ' For the standard keyboard every push key's text is first cleared, then set to the
          ' description of the condiment list matching its key offset for the active condiment's
          ' main PLU. Keys without a list stay blank and are turned into eCmdNoKey later. The
          ' cached records themselves are changed.
          If eBarType = cFunctionBarDet.eFunctionBarTypes.ftStandardKeyboard Then
            Dim rstCondiment As cTransItem = Nothing

            If objTrans Is Nothing = False Then
              rstCondiment = objTrans.Item(objTrans.ActiveCondiment.MainPluKey)
            End If
            Dim rstCondimentList As cCondiment = Nothing
            For Each kvp As KeyValuePair(Of String, cKeyboardDetRec) In rstCache.m_CollPages
              Dim rstKBDet As cKeyboardDetRec = kvp.Value

              If rstKBDet.m_KeyType = KeyboardControl.cButton.enumKeyTypes.eCmdPushKey Then
                rstCondimentList = Nothing
                rstKBDet.KeyText = String.Empty
                If Not rstCondiment Is Nothing Then
                  rstCondimentList = rstCondiment.NewCondiments.GetList(rstKBDet.m_KeyOffset)
                End If
                If Not rstCondimentList Is Nothing Then
                  rstKBDet.KeyText = rstCondimentList.ListDescription
                End If
              End If
            Next
          End If

          Dim rstFunctions As New cFunctions

          Dim iThisKeyOffset As Long = 0
          Dim sFontFamily As String

          Dim theButton As KeyboardControl.cButton


          ' Stored-layout path: every record is placed with its own position, span, font and size.
          If bHandHeldStandardKeyboardChange Then

            For Each kvp As KeyValuePair(Of String, cKeyboardDetRec) In rstCache.m_CollPages
              Dim rstElement As cKeyboardDetRec = kvp.Value

              theButton = m_objFunctionBar.Init(gblOptions.szAppPath, _
                                                rstElement.m_KeyboardNo, _
                                                rstElement.m_PageNo, _
                                                rstElement.m_KeyCol, _
                                                rstElement.m_KeyRow, _
                                                rstElement.m_TextColour, _
                                                rstElement.m_KeyColour, _
                                                rstElement.m_KeyType, _
                                                rstElement.KeyText, _
                                                rstElement.m_KeyOffset, _
                                                rstElement.m_KeysRight, _
                                                rstElement.m_KeysDown, _
                                                rstElement.m_SecurityEnabled, _
                                                rstElement.m_SecurityGroups, _
                                                rstElement.m_BtnImagePos, _
                                                rstElement.m_szImageFileName, _
                                                rstElement.m_FontFamily, _
                                                rstElement.m_FontSize, _
                                                rstElement.m_FontStyle, _
                                                rstElement.m_UseItemDescription, _
                                                rstElement.CountDownGroup, _
                                                String.Empty, _
                                              KeyboardControl.cButton.eKeyBoardType.eFunctionBar, _
                                              String.Empty, _
                                              rstElement.m_eTextAlignment, _
                                              rstElement.m_iModifier, _
                                              rstElement.m_iPromptGroup)

              If Not theButton Is Nothing Then

                ' The text is converted by cUsrTxt.ProgTxt before the type checks, so the
                ' empty-text test for push keys sees the converted text.
                theButton.KeyText = cUsrTxt.ProgTxt(theButton.KeyText)

                Select Case theButton.KeyType

                  Case KeyboardControl.cButton.enumKeyTypes.eKeyFunction

                    Dim rstFuncID As cFunctions.cFunctionKeyTypes
                    rstFuncID = rstFunctions.GetFunctionFromOffset(theButton.KeyOffset)

                    ' A function offset that cUsrTxt cannot resolve skips the rest of this key's
                    ' handling; the key stays on the bar but is neither sticky nor counted as Exit
                    ' Mode.
                    If rstFuncID Is Nothing Then
                      Continue For
                    End If

                    ' Exit Mode keys are counted so the defaults added after the loop are not
                    ' duplicated.
                    If rstFuncID.m_eFunction = cFunctions.FunctionKey.kcExitMode Then
                      iExitModeInFunctionBar += 1
                    End If

                    If rstFuncID.m_bIsToggleKey Then
                      theButton.StickyKey = True
                    End If

                  ' Push keys share group 1, and a key with no text becomes eCmdNoKey. Because
                  ' that conversion happens before the pressed-state test, a blank key only starts
                  ' pressed when ePushKeyType is eCmdNoKey.
                  Case KeyboardControl.cButton.enumKeyTypes.eCmdPushKey

                    theButton.PushKeyGroup = 1
                    theButton.PushKey = True
                    If theButton.KeyText = String.Empty Then
                      theButton.KeyType = KeyboardControl.cButton.enumKeyTypes.eCmdNoKey
                    End If

                    ' An lPushKeyOffset of zero or less leaves every push key up; otherwise the
                    ' one key matching both type and offset is drawn down.
                    If lPushKeyOffset > 0 AndAlso _
                      (theButton.KeyType = ePushKeyType And _
                      theButton.KeyOffset = lPushKeyOffset) Then
                      theButton.ButtonState = Theme.States.eDown
                    End If

                End Select

              End If
            Next

          Else

            ' Packed path: record keys are sorted with the default comparer, so for string keys
            ' the order is textual and depends on how those keys are formatted.
            arrList = New ArrayList(rstCache.m_CollPages.Keys)
            arrList.Sort()
            ' Virtual page, column and row all start at 1. Every packed key spans one cell and
            ' uses the default font at size 7 regular.
            Dim iThisRowVirt As Integer = 1
            Dim iThisColVirt As Integer = 1
            Dim iThisPageVirt As Integer = 1
            Dim iButtonCountOnPage As Integer = 1
            sFontFamily = CustomControl.cFonts.DefaultFontName()

            Dim sTransID As String
            For Each sTransID In arrList
              Dim rstElement As cKeyboardDetRec = rstCache.m_CollPages.Item(sTransID)
              ' Records rejected by HandHeldIncludeKey(True) take no grid cell.
              If rstElement.HandHeldIncludeKey(True) Then

                theButton = m_objFunctionBar.Init(gblOptions.szAppPath, _
                                                    rstElement.m_KeyboardNo, _
                                                    iThisPageVirt, _
                                                    iThisColVirt, _
                                                    iThisRowVirt, _
                                                    rstElement.m_TextColour, _
                                                    rstElement.m_KeyColour, _
                                                    rstElement.m_KeyType, _
                                                    rstElement.KeyText, _
                                                    rstElement.m_KeyOffset, _
                                                    1, _
                                                    1, _
                                                    rstElement.m_SecurityEnabled, _
                                                    rstElement.m_SecurityGroups, _
                                                    rstElement.m_BtnImagePos, _
                                                    rstElement.m_szImageFileName, _
                                                    sFontFamily, _
                                                    7, _
                                                    FontStyle.Regular, _
                                                    rstElement.m_UseItemDescription, _
                                                    rstElement.CountDownGroup, _
                                                    String.Empty, _
                                                 KeyboardControl.cButton.eKeyBoardType.eFunctionBar, _
                                                 String.Empty, _
                                                  rstElement.m_eTextAlignment, _
                                                 rstElement.m_iModifier, _
                                               rstElement.m_iPromptGroup)


                ' The grid position advances only when Init returns a button, so failed keys leave
                ' no gap.
                If Not theButton Is Nothing Then
                  Select Case theButton.KeyType
                    Case KeyboardControl.cButton.enumKeyTypes.eKeyFunction

                      Dim rstFuncID As cFunctions.cFunctionKeyTypes
                      rstFuncID = rstFunctions.GetFunctionFromOffset(theButton.KeyOffset)

                      If Not rstFuncID Is Nothing Then

                        If rstFuncID.m_bIsToggleKey Then
                          theButton.StickyKey = True
                        End If

                        If rstFuncID.m_eFunction = cFunctions.FunctionKey.kcExitMode Then
                          iExitModeInFunctionBar += 1
                        End If
                      End If
                    Case KeyboardControl.cButton.enumKeyTypes.eCmdPushKey
                      theButton.PushKeyGroup = 1
                      theButton.PushKey = True
                      If theButton.KeyText = String.Empty Then
                        theButton.KeyType = KeyboardControl.cButton.enumKeyTypes.eCmdNoKey
                      End If
                      If lPushKeyOffset > 0 AndAlso _
                       (theButton.KeyType = ePushKeyType And _
                       theButton.KeyOffset = lPushKeyOffset) Then
                        theButton.ButtonState = Theme.States.eDown
                      End If

                  End Select
                  ' Fill order is across, then down, then to a new page. With KeysAccross 3 and
                  ' KeysDown 2, the seventh key pushes the column to 4, which wraps to row 3; that
                  ' exceeds 2, so the key lands on page 2 at column 1, row 1.
                  iThisColVirt += 1
                  If iThisColVirt > m_objFunctionBar.KeysAccross Then
                    iThisRowVirt += 1
                    iThisColVirt = 1
                  End If

                  If iThisRowVirt > m_objFunctionBar.KeysDown Then
                    iThisColVirt = 1
                    iThisRowVirt = 1
                    iThisPageVirt += 1
                    iButtonCountOnPage = 0
                  End If

                  iButtonCountOnPage += 1
                  iThisKeyOffset += 1
                End If
              End If
            Next
          End If

        End If

        ' An existing Exit Mode key on the drawn bar also counts; the total is only tested against
        ' zero, so counting a key twice is harmless.
        If Not m_objFunctionBar.FindKey(CType(cFunctions.FunctionKey.kcExitMode, KeyboardControl.cButton.enumKeyTypes), cFunctions.FunctionKey.kcExitMode) Is Nothing Then
          iExitModeInFunctionBar += 1
        End If

        ' A bar that ended up with no keys and no Exit Mode key gets one Exit Mode key in the
        ' first blank position, using the global button colours and the default font.
        If (m_objFunctionBar.Keys = 0) AndAlso _
        (iExitModeInFunctionBar = 0) Then

          m_objFunctionBar.AddKeyAtBlankPosition(0, _
                                             gblOptions.szAppPath, _
                                            cGlobalOptions.GetOption.m_ButtonTextColour, _
                                            cGlobalOptions.GetOption.m_ButtonColour, _
                                            cGlobalOptions.GetOption.DefaultFontName(), _
                                            GetDefaultFontSize, _
                                            CType(cFunctions.FunctionKey.kcExitMode, KeyboardControl.cButton.enumKeyTypes), _
                                            "Exit Mode", _
                                            cFunctions.FunctionKey.kcExitMode, _
                                            0, _
                                            0)

          iExitModeInFunctionBar += 1

        End If

        ' Callers that need an Exit Mode key get one only when none exists, so this never adds a
        ' second key after the block above.
        If bNeedExitMode AndAlso _
        iExitModeInFunctionBar = 0 Then
          m_objFunctionBar.AddKeyAtBlankPosition(0, _
                                       gblOptions.szAppPath, _
                                      cGlobalOptions.GetOption.m_ButtonTextColour, _
                                      cGlobalOptions.GetOption.m_ButtonColour, _
                                      cGlobalOptions.GetOption.DefaultFontName(), _
                                      GetDefaultFontSize, _
                                      CType(cFunctions.FunctionKey.kcExitMode, KeyboardControl.cButton.enumKeyTypes), _
                                      "Exit Mode", _
                                      cFunctions.FunctionKey.kcExitMode, _
                                      0, _
                                      0)

          iExitModeInFunctionBar += 1
        End If

        ' Small devices show page scroll keys at the bottom only when the bar has more than one
        ' page; other devices keep whatever setting the bar already has.
        If m_eDeviceMode = mainModule.enumDeviceMode.eSmallDevice Then
          If m_objFunctionBar.Pages > 1 Then
            m_objFunctionBar.ShowPageScrollKeys = KeyboardControl.ePageScrollPos.eShowAtBottom
          Else
            m_objFunctionBar.ShowPageScrollKeys = KeyboardControl.ePageScrollPos.eDontShow
          End If
        End If

        ' An empty string disables drag-away. DrawKeyboard receives the resolved bar type and the
        ' keyboard number chosen at the start.
        m_objFunctionBar.EnableDragAwayKey = String.Empty
        m_objFunctionBar.DrawKeyboard(False, CLng(eBarType), iThisKeyboardNo)

        m_objFunctionBar.SuspendUpdate = False

      End If

    End Sub
    ''' <summary>
    ''' Height of the top status bar, or 0. On a POS master it is reported only in menu, report and
    ''' program modes; elsewhere it is reported only when the bar object exists.
    ''' </summary>
    Private ReadOnly Property StatusBarHeight() As Integer
      Get
        If Not gblOptions.cThisECR Is Nothing Then
          If gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.ePosMaster Then
            ' we may not be able to see the ecr
            Select Case CurrentMode
              Case EngineEnums.eMode.eMenu, _
                   EngineEnums.eMode.eReportMode, _
                   EngineEnums.eMode.eProgramMode
                Return m_objStatusBarTop.Height
              Case Else
                Return 0

            End Select
          Else

            If Not m_objStatusBarTop Is Nothing Then
              Return m_objStatusBarTop.Height
            End If
          End If
        Else
          If Not m_objStatusBarTop Is Nothing Then
            Return m_objStatusBarTop.Height
          End If
        End If

        Return 0
      End Get
    End Property
    ''' <summary>
    ''' Rewrites every stock item key on objKeyboard: its description with modifier prefix and
    ''' suffix, its price, and its hidden state. It does nothing when unattended or when there is no
    ''' keyboard.
    ''' </summary>
    Private Sub SetKeyboardDisplayPrice(ByVal objKeyboard As CustomControl.KeyboardControl, _
                                      ByVal iThisPriceLevel As Integer, _
                                      ByVal iCurrentModifier As Integer, _
                                      ByRef objTrans As cTransaction, _
                                      ByVal bUnattended As Boolean)

      If bUnattended = False AndAlso _
       Not objKeyboard Is Nothing Then
        Dim rstPlu As New cPlu
        Dim rstPluRec As cPluRec

        ' Get the Item Keys from the keyboard
        Dim arrButtons As Hashtable = objKeyboard.GetKeysForType(CustomControl.KeyboardControl.cButton.enumKeyTypes.eCmdStockItem)

        If Not arrButtons Is Nothing Then
          If arrButtons.Count > 0 Then

            Try

              For Each theEntry As DictionaryEntry In arrButtons

                Dim theButton As CustomControl.KeyboardControl.cButton = CType(theEntry.Value, KeyboardControl.cButton)


                ' A key offset of zero or less means no PLU is assigned, and the key is left
                ' untouched.
                If theButton.KeyOffset > 0 Then

                  Dim lPluShift As Long = 0
                  If Not objTrans Is Nothing Then
                    lPluShift = objTrans.PluShift
                  End If

                  ' The PLU number is the key offset plus the transaction's PluShift, or the
                  ' offset alone without a transaction; for example, offset 12 with shift 1000
                  ' looks up PLU 1012.
                  rstPluRec = rstPlu.FindCache(theButton.KeyOffset + lPluShift)
                  If Not rstPluRec Is Nothing Then

                    Dim iUseModifier As Integer
                    ' A modifier set on the button itself overrides the current modifier.
                    If theButton.Modifier > 0 Then
                      iUseModifier = theButton.Modifier
                    Else
                      iUseModifier = iCurrentModifier
                    End If

                    If theButton.UseItemDescription Then

                      Dim szPrefix As String = String.Empty
                      Dim szSuffix As String = String.Empty

                      ' Modifiers above 1 take their prefix and suffix from the modifier table; 0
                      ' and 1 use the PLU's own Modifier1 prefix and suffix. An unknown modifier
                      ' leaves both empty.
                      If iUseModifier > 1 Then
                        Dim rstModifier As cModifiersRec
                        rstModifier = New cModifiers().FindCache(iUseModifier)
                        If Not rstModifier Is Nothing Then
                          szPrefix = rstModifier.ItemPrefix
                          szSuffix = rstModifier.ItemSuffix
                        End If
                      Else
                        szPrefix = rstPluRec.Modifier1Prefix
                        szSuffix = rstPluRec.Modifier1Suffix
                      End If

                      ' Single spaces are added only around non-empty parts; for example, prefix
                      ' "Large" and suffix "" with description "Cola" gives "Large Cola".
                      If szPrefix.Length > 0 And szSuffix.Length = 0 Then
                        theButton.KeyText = szPrefix & " " & rstPluRec.Description
                      ElseIf szPrefix.Length = 0 And szSuffix.Length > 0 Then
                        theButton.KeyText = rstPluRec.Description & " " & szSuffix
                      ElseIf szPrefix.Length > 0 And szSuffix.Length > 0 Then
                        theButton.KeyText = szPrefix & " " & rstPluRec.Description & " " & szSuffix
                      Else
                        theButton.KeyText = rstPluRec.Description
                      End If

                    End If

                    ' The price is always computed because both the price display and the hiding
                    ' rule below depend on it.
                    Dim cPluValueResult As cGetPluValueResult = Me.GetPluValue(objTrans, iThisPriceLevel, rstPluRec, iUseModifier)

                    If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.DISPLAY_PRICE_ON_KEYBOARD) Then

                      ' A zero price clears any previous price text instead of showing 0.
                      If cPluValueResult.m_dPrice <> 0 Then
                        theButton.BottomLeftText = FormatVal(CDbl(cPluValueResult.m_dPrice))
                      Else
                        theButton.BottomLeftText = String.Empty
                      End If

                    End If

                    ' Keys are hidden only while condiments are being added to a main PLU and the
                    ' PLU does not allow zero-price sales; outside those cases the key keeps its
                    ' current hidden state.
                    If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.HIDE_ZERO_PRICE_PLUS_IN_ADD_ORDER) Then
                      If Not objTrans Is Nothing Then
                        If (objTrans.ActiveCondiment.MainPluKey <> String.Empty) Then
                          If rstPluRec.m_bAllowZeroPriceSale = False Then
                            If cPluValueResult.m_dPrice = 0 Then
                              theButton.KeyHidden = True
                            Else
                              theButton.KeyHidden = False
                            End If
                          End If
                        End If
                      End If
                    End If

                  End If

                End If

              Next

            Catch ex As Exception
              ' An exception ends processing of the remaining keys, but the keyboard is still
              ' invalidated after the Try block.
              DoAssert(ex)

            End Try

            objKeyboard.SafeInvalidate()

          End If
        End If

      End If

    End Sub
    ''' <summary>
    ''' Single-key version used while building a keyboard. Only stock item keys are handled, the
    ''' button's own modifier is passed as is, and a zero price leaves BottomLeftText unchanged.
    ''' </summary>
    Private Sub InitKeyboardDisplayPrice(ByRef rstPlu As cPlu, _
                                     ByRef objButton As KeyboardControl.cButton, _
                                     ByVal iThisPriceLevel As Integer, _
                                     ByRef objTrans As cTransaction)
      Dim rstPluRec As cPluRec = Nothing
      If objButton.KeyType = KeyboardControl.cButton.enumKeyTypes.eCmdStockItem Then
        Dim lPluShift As Long = 0
        If Not objTrans Is Nothing Then
          lPluShift = objTrans.PluShift
        End If


        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.DISPLAY_PRICE_ON_KEYBOARD) Then

          If rstPluRec Is Nothing Then
            rstPluRec = rstPlu.FindCache(objButton.KeyOffset + lPluShift)
          End If

          If Not rstPluRec Is Nothing Then

            Dim cPluValueResult As cGetPluValueResult = Me.GetPluValue(objTrans, iThisPriceLevel, rstPluRec, objButton.Modifier)

            If cPluValueResult.m_dPrice <> 0 Then
              objButton.BottomLeftText = FormatVal(CDbl(cPluValueResult.m_dPrice))
            End If

          End If

        End If

        ' Allergen icons are set whether or not price display is enabled.
        InitKeyboardAllergenInfo(objTrans, objButton)

      End If

    End Sub
    ''' <summary>
    ''' Returns the allergen icon set for a key: existing image paths keyed by their own path, plus
    ''' one "DEFAULT" entry holding the alert bitmap when an allergen has no image name or its file
    ''' is missing. When arrRecs is Nothing or empty, an empty table is returned.
    ''' </summary>
    Private Function GetKeyboardAllergenIcons(ByVal arrRecs As System.Collections.SortedList, _
                                              ByVal objTrans As cTransaction, _
                                              ByVal objPLUDietRec As IPluDietReq) As Hashtable


      Dim htImages As New Hashtable

      If Not arrRecs Is Nothing Then
        If arrRecs.Count > 0 Then

          Dim rstAllergens As cDietaryRequirements

          Dim sImageFile As String
          Dim rstAllergenRec As cDietaryRequirementsRec

          rstAllergens = New cDietaryRequirements

          ' In PLU mode each key of arrRecs is taken as an allergen id; otherwise only allergens
          ' both recorded on the transaction and present on the PLU's record are shown.
          If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.DISPLAY_PLU_ALLERGENS_FROM_PLU) Then
            For Each obj As System.Collections.DictionaryEntry In arrRecs
              rstAllergenRec = rstAllergens.FindCache(CLng(obj.Key))
              If Not rstAllergenRec Is Nothing Then
                If rstAllergenRec.ImageFileName.Length > 0 Then
                  ' Only show images
                  sImageFile = mainModule.gblOptions.szAppPath & "Images\Keyboard\" & rstAllergenRec.ImageFileName
                  If EposDatabase.cUtilities.FileExists(sImageFile) Then
                    ' Several allergens sharing one image file produce a single entry.
                    If htImages.ContainsKey(sImageFile) = False Then
                      htImages.Add(sImageFile, sImageFile)
                    End If
                  Else
                    If htImages.ContainsKey("DEFAULT") = False Then
                      Try
                        ' A failed bitmap load is ignored and leaves "DEFAULT" absent, so a later
                        ' allergen in the loop tries the load again.
                        htImages.Add("DEFAULT", cImageCache.LoadResource(My.Resources.AlertBMP))
                      Catch ex As Exception

                      End Try
                    End If
                  End If
                Else
                  If htImages.ContainsKey("DEFAULT") = False Then
                    Try
                      htImages.Add("DEFAULT", cImageCache.LoadResource(My.Resources.AlertBMP))
                    Catch ex As Exception
                    End Try
                  End If
                End If
              End If
            Next
          ElseIf objTrans.Allergens.Count > 0 AndAlso _
                 Not objPLUDietRec Is Nothing Then
            ' The ElseIf reads objTrans.Allergens, so objTrans must not be Nothing when the
            ' PLU-allergen flag is off; InitKeyboardAllergenInfo returns early without a
            ' transaction.
            For Each AllergenType As Long In objTrans.Allergens.Keys
              If objPLUDietRec.HasAllergen(AllergenType) Then
                rstAllergenRec = rstAllergens.FindCache(AllergenType)
                If Not rstAllergenRec Is Nothing Then
                  If rstAllergenRec.ImageFileName.Length > 0 Then
                    Dim sImage As String = mainModule.gblOptions.szAppPath & "Images\Keyboard\" & rstAllergenRec.ImageFileName
                    If EposDatabase.cUtilities.FileExists(sImage) Then
                      If htImages.ContainsKey(sImage) = False Then
                        htImages.Add(sImage, sImage)
                      End If
                    Else
                      If htImages.ContainsKey("DEFAULT") = False Then
                        Try
                          htImages.Add("DEFAULT", cImageCache.LoadResource(My.Resources.AlertBMP))
                        Catch ex As Exception

                        End Try
                      End If
                    End If
                  Else
                    If htImages.ContainsKey("DEFAULT") = False Then
                      Try
                        htImages.Add("DEFAULT", cImageCache.LoadResource(My.Resources.AlertBMP))
                      Catch ex As Exception
                      End Try
                    End If
                  End If
                End If
              End If
            Next
          End If
        End If

      End If

      Return htImages

    End Function

    ''' <summary>
    ''' Chooses cPLUDietReq or cPLUAllergens according to the allergen method option; both expose
    ''' m_arrRecs and are passed as the IPluDietReq argument. The lookup uses the button's key
    ''' offset alone, without PluShift.
    ''' </summary>
    Private Sub InitKeyboardAllergenInfo(ByVal objTrans As cTransaction, _
                                       ByVal objButton As KeyboardControl.cButton)

      If Not objTrans Is Nothing Then
        Dim htImages As Hashtable = Nothing

        If cGlobalOptions.GetOption.m_eAllergenAndDietarySuitabilityMethod = _
           cOptionsRec.eAllergenAndDietarySuitabilityMethod.eRequirements Then
          Dim rstDietReq As cPLUDietReq.cPluDietReqHead
          rstDietReq = New cPLUDietReq().FindCache(objButton.KeyOffset)
          If Not rstDietReq Is Nothing Then
            htImages = GetKeyboardAllergenIcons(rstDietReq.m_arrRecs, objTrans, rstDietReq)
          End If
        Else
          Dim rstDietReq As cPLUAllergens.cPluDietReqHead
          rstDietReq = New cPLUAllergens().FindCache(objButton.KeyOffset)
          If Not rstDietReq Is Nothing Then
            htImages = GetKeyboardAllergenIcons(rstDietReq.m_arrRecs, objTrans, rstDietReq)
          End If

        End If
        ' Assigned even when no record was found, so the button's previous icons are cleared;
        ' without a transaction the images are left as they were.
        objButton.TopRightImages = htImages

      End If

    End Sub


  End Class
End Namespace
