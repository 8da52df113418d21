' Builds the on-screen key layouts for the main menu and for programming mode on the shared
' m_objMainKeyboard control, and rewrites the captions of payment keys. InitMainMenuKeyboard
' places the stored main menu keys first and runs each one through ShowHideMainMenuKey. That call
' also strikes matching entries off a table of required menu options, and whatever is left is then
' added at blank positions. InitProgramKeyboard places the stored program-mode keys, packing them
' into a grid on small devices. It adds an Exit Mode key and a Select Program key when the stored
' layout has none. InitPayKey edits a key record in place, setting a preset or computed tender
' amount as the caption, or blanking the key when its function or media record cannot be found.
Option Strict Off
Option Explicit On

Imports EposDatabase.cStockRec
Imports EposDatabase
Imports System.XML
Imports CustomControl
Imports CustomControl.Theme
Imports System.Threading
Imports CustomControl.KeyboardControl
Imports PosLink.mainModule
Imports EposDatabase.Common

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Module Variables"

#End Region

#Region "Symphony Theme"

#Region "Managers Assistance"

    ''' <summary>
    ''' Initialise the Keyboard
    ''' </summary>
    ''' <param name="lOffset">	The keyboard to draw</param>
    ''' <returns>	TRUE or FALSE</returns>
    ''' <remarks></remarks>
    Private Function InitMainMenuKeyboard(ByVal lOffset As Long, ByVal bForceRefresh As Boolean) As Boolean

        ' KeyOut receives each button created by Init or AddKeyAtBlankPosition, so that visibility
        ' can be applied to that exact button straight away.
        Dim KeyOut As KeyboardControl.cButton

        'Reset the Buttons
        m_objMainKeyboard.ClearAllKeys()

        ' Both keyboards are built on the same m_objMainKeyboard control, so keys and pages are
        ' cleared first; otherwise keys from the previously shown layout would remain alongside
        ' the new ones.
        m_objMainKeyboard.ClearAllPages()

        'Set the default key gap
        m_objMainKeyboard.KeyGap = KeyGap

        'Set the default Title
        m_objMainKeyboard.Title = String.Empty

        ' The background image, scale mode and back colour are reset to fixed values on every
        ' build, before the theme is chosen below.
        m_objMainKeyboard.BackgroundImageFile = String.Empty

        m_objMainKeyboard.ImageScaleFormat = CustomControl.KeyboardControl.eImageScaleMode.ScaleWithNoBorder

        m_objMainKeyboard.BackColor = Color.Transparent

        Dim objMainMenuKeyDet As cMainMenuKeybDet
        Dim objMainKeyboardHead As cKeyboardHeadRec
        ' rst holds the main menu options that must get a key, keyed by the eOptions value with
        ' the caption as the value. Options supplied by stored keys are removed from it, and the
        ' remainder are added as new keys after the stored ones.
        Dim rst As New Collections.Hashtable

        objMainMenuKeyDet = New cMainMenuKeybDet

        ' Hashtable.Add throws on a duplicate key, so the four option values added here must stay
        ' distinct.
        rst.Add(cMainMenuProgOptions.eOptions.Logon, "Logon")
        rst.Add(cMainMenuProgOptions.eOptions.ProgrammingMode, "Program Mode")
        rst.Add(cMainMenuProgOptions.eOptions.SalesMode, "Sales Mode")
        rst.Add(cMainMenuProgOptions.eOptions.ReportMode, "Reports Mode")

        ' The header is looked up by MainMenu type and lOffset. When no header exists (Nothing),
        ' the global default theme is used instead.
        objMainKeyboardHead = m_rstMainKeyboardHead.FindCache(cKeyboardHeadRec.eKeyBoardType.MainMenu, lOffset)


        'Set the theme to this ECR Sub if it has one , otherwise use the default
        If Not objMainKeyboardHead Is Nothing Then
            m_objMainKeyboard.KeyboardTheme = objMainKeyboardHead.m_Theme
        Else
            m_objMainKeyboard.KeyboardTheme = cGlobalOptions.GetOption.DefaultTheme
        End If

        'Load associated buttons from the Database
        Dim objKeyDetCache As cKeyboardDetCache
        Dim lLoadedKeyboard As Boolean = False
        If Not bForceRefresh Then

            If m_objMainKeyboard.KeyboardLevel <> 0 Then
            End If

        End If

        '---------------------------------------------------------------------
        ' Load the kestrok keys from the database associated with this key
        '---------------------------------------------------------------------
        objKeyDetCache = objMainMenuKeyDet.FindCache(lOffset)

        'Create Controls on to the screen for each btn object
        Dim KeyDownType As KeyboardControl.cButton.eKeyBoardType = KeyboardControl.cButton.eKeyBoardType.MainMenu

        '---------------------------------------------------------------------
        ' Add keys that are in the database into the system. 
        '---------------------------------------------------------------------
        Dim rstFunKeysDet As New cFunctions
        Dim objTA_Interface As cInterfaces.cTimeAttendanceInterface
        ' The time and attendance interface is resolved once here and then passed to every
        ' visibility check, so BreakIn and BreakOut keys are judged against the same system.
        objTA_Interface = CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eTimeAttendance, gblOptions.szAppPath), cInterfaces.cTimeAttendanceInterface)
        Dim bBreakInBreakSupported As Boolean = False
        ' bShutDownShown is passed ByRef, and ShowHideMainMenuKey sets it to True whenever it
        ' makes a shut-down key visible.
        Dim bShutDownShown As Boolean = False

        ' Only the PeoplesHR system enables Break Out keys; every other system, including none,
        ' leaves the flag False. Break In keys do not use this flag.
        Select Case objTA_Interface.TimeAttendanceSystem

            Case cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem.ePeoplesHR
                bBreakInBreakSupported = True

            Case Else
                bBreakInBreakSupported = False

        End Select

        Dim item As KeyValuePair(Of String, cKeyboardDetRec)

        Dim objKeyDownObj As cKeyboardDetRec

        ' With no stored detail cache for lOffset, this loop is skipped and all four required
        ' options are added at blank positions below.
        If Not objKeyDetCache Is Nothing Then
            ' Stored keys keep their saved page, column, row and span, so the order of enumeration
            ' does not affect where they are placed.
            For Each item In objKeyDetCache.m_CollPages

                objKeyDownObj = item.Value

                KeyOut = m_objMainKeyboard.Init(gblOptions.szAppPath, objKeyDownObj.m_KeyboardNo, _
                                        objKeyDownObj.m_PageNo, _
                                        objKeyDownObj.m_KeyCol, objKeyDownObj.m_KeyRow, _
                                        objKeyDownObj.m_TextColour, objKeyDownObj.m_KeyColour, _
                                        objKeyDownObj.m_KeyType, objKeyDownObj.KeyText, objKeyDownObj.m_KeyOffset, _
                                        objKeyDownObj.m_KeysRight, objKeyDownObj.m_KeysDown, _
                                        objKeyDownObj.m_SecurityEnabled, _
                                        objKeyDownObj.m_SecurityGroups, objKeyDownObj.m_BtnImagePos, _
                                        objKeyDownObj.m_szImageFileName, objKeyDownObj.m_FontFamily, _
                                        objKeyDownObj.m_FontSize, objKeyDownObj.m_FontStyle, objKeyDownObj.m_UseItemDescription, _
                                        objKeyDownObj.CountDownGroup, objKeyDownObj.ItemData, KeyDownType, String.Empty, objKeyDownObj.m_eTextAlignment, objKeyDownObj.m_iModifier, objKeyDownObj.m_iPromptGroup)

                ' Passing rst here lets the visibility check remove each option that this stored
                ' key already provides, so no duplicate is added later.
                ShowHideMainMenuKey(KeyOut, rst, rstFunKeysDet, objTA_Interface, bBreakInBreakSupported, bShutDownShown)

            Next

        End If

        ' This enumeration starts only after the stored-key loop has finished removing entries,
        ' because changing a Hashtable while enumerating it throws.
        Dim DictHidden As IDictionaryEnumerator = rst.GetEnumerator

        While DictHidden.MoveNext

            Dim entry As DictionaryEntry = CType(DictHidden.Current, DictionaryEntry)

            ' entry.Key becomes the key offset, which ShowHideMainMenuKey reads back as the
            ' option. For example, if ReportMode is still left, a "Reports Mode" key is added, but
            ' it stays visible only when the clerk may use report mode and the product is
            ' stand-alone.
            KeyOut = m_objMainKeyboard.AddKeyAtBlankPosition(lOffset, _
                                                             gblOptions.szAppPath, _
                                                             cGlobalOptions.GetOption.m_ButtonTextColour, _
                                                             cGlobalOptions.GetOption.m_ButtonColour, _
                                                             cGlobalOptions.GetOption.DefaultFontName, _
                                                             GetDefaultFontSize(), _
                                                             KeyboardControl.cButton.enumKeyTypes.cMainMenuOption, _
                                                             CType(entry.Value, String), _
                                                             entry.Key, 0, 0)


            ' Nothing is passed instead of rst so that no entry is removed from the table while it
            ' is being enumerated.
            ShowHideMainMenuKey(KeyOut, Nothing, rstFunKeysDet, objTA_Interface, bBreakInBreakSupported, bShutDownShown)

        End While

        'Display the main menu keyboard
        '
        m_objMainKeyboard.DrawKeyboard(False, lOffset, 1)

        Return lLoadedKeyboard

    End Function

    'This procedure hides and shows keys based on the security and equipment flags 
	'it should be called at the end of any function where keys are added
    Private Sub ShowHideMainMenuKey(ByRef objKey As KeyboardControl.cButton, ByRef arrNeedKeys As Hashtable, ByRef rstFunctions As cFunctions, _
    ByRef objTAInterface As cInterfaces.cTimeAttendanceInterface, ByVal bBreakInBreakOutSupported As Boolean, ByRef bShutDownShown As Boolean)

        ' A Nothing button is ignored, because there is nothing to show or hide.
        If objKey Is Nothing Then
            Exit Sub
        End If

        Dim rstFuncRec As cFunctionsRec
        ' bShow starts False, so any branch below that does not set it leaves the key hidden.
        Dim eOptions As cMainMenuProgOptions.eOptions = 0
        Dim bShow As Boolean = False

        Select Case objKey.KeyType

            ' A Logon key is always shown. Although it has its own key type, it also counts as
            ' providing the Logon menu option.
            Case KeyboardControl.cButton.enumKeyTypes.cLogon
                bShow = True
                eOptions = cMainMenuProgOptions.eOptions.Logon

                If Not arrNeedKeys Is Nothing Then
                    If arrNeedKeys.ContainsKey(eOptions) Then
                        arrNeedKeys.Remove(eOptions)
                    End If
                End If

            Case KeyboardControl.cButton.enumKeyTypes.cMainMenuOption

                ' With Option Strict Off, the key offset is converted to eOptions. If the
                ' conversion throws, the option becomes None, which falls to Case Else and is
                ' shown.
                Try
                    eOptions = objKey.KeyOffset

                Catch ex As Exception
                    eOptions = cMainMenuProgOptions.eOptions.None
                End Try

                ' During the blank-position pass arrNeedKeys is Nothing, so this removal happens
                ' only for stored keys.
                If Not arrNeedKeys Is Nothing Then
                    If arrNeedKeys.ContainsKey(eOptions) Then
                        arrNeedKeys.Remove(eOptions)
                    End If
                End If

                Select Case eOptions
                    Case cMainMenuProgOptions.eOptions.Abort

                        'Show the abort key if the security function is present
                        rstFuncRec = rstFunctions.FindFunctionByType(cFunctions.FunctionKey.eOperatorLogoff)

                        If Not rstFuncRec Is Nothing Then
                            bShow = True
                        End If

                    Case cMainMenuProgOptions.eOptions.LockTerminal

                        ' Lock Terminal needs all four conditions: a stand-alone product, blind
                        ' close mode off, a terminal lock function, and a lock code that is not
                        ' empty. For example, a lock function with an empty code leaves the key
                        ' hidden.
                        If (gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.eStandAlone) Then
                            If Not gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.fBlindCloseMode) Then

                                rstFuncRec = rstFunctions.FindFunctionByType(cFunctions.FunctionKey.eTerminalLock)

                                If Not rstFuncRec Is Nothing Then
                                    'See if a lock code has been identified for this function , if not dont show it.
                                    Dim flgLockFunc As FunctionFlags.cLockTerminal = New FunctionFlags.cLockTerminal(rstFuncRec)

                                    If flgLockFunc.LockCode.Length > 0 Then
                                        bShow = True
                                    End If
                                End If

                            End If
                        End If

                    Case cMainMenuProgOptions.eOptions.BreakIn

                        ' Back office products always show Break In. Other products need the
                        ' one-time-code flag off, network functions off, and a time and attendance
                        ' system other than none.
                        If gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.eBack_Office Then
                            bShow = True
                        Else

                            'Only show if reader connected and one time code has not been used yet.
                            If Not gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.fOneTimeCode) AndAlso _
                            Not gblOptions.cThisECR.GetFlag3(cECRRec.eFlags3.fNetworkFunctions) AndAlso _
                            Not objTAInterface.TimeAttendanceSystem = cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem.eNone Then

                                bShow = True

                            End If
                        End If

                    Case cMainMenuProgOptions.eOptions.BreakOut

                        ' Break Out must first pass the PeoplesHR check from InitMainMenuKeyboard,
                        ' and this applies even to back office products. After that, the same
                        ' tests as Break In are used.
                        If bBreakInBreakOutSupported Then
                            If gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.eBack_Office Then
                                bShow = True
                            Else

                                'Only show if reader connected and one time code has not been used yet.
                                If Not gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.fOneTimeCode) AndAlso _
                                Not gblOptions.cThisECR.GetFlag3(cECRRec.eFlags3.fNetworkFunctions) AndAlso _
                                Not objTAInterface.TimeAttendanceSystem = cInterfaces.cTimeAttendanceInterface.enumTimeAttendanceSystem.eNone Then

                                    bShow = True

                                End If
                            End If
                        End If

                    ' Sales Mode needs clerk security to be loaded, the clerk's sales permission,
                    ' and a stand-alone product. Without clerk security the key stays hidden.
                    Case cMainMenuProgOptions.eOptions.SalesMode
                        If Not gblOptions.objClerkSecurity Is Nothing Then
                            If (gblOptions.objClerkSecurity.m_bAllowedSalesMode) AndAlso _
                               gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.eStandAlone Then
                                bShow = True
                            End If
                        End If

                    ' Report Mode follows the same rule as Sales Mode, but uses the report
                    ' permission.
                    Case cMainMenuProgOptions.eOptions.ReportMode
                        If Not gblOptions.objClerkSecurity Is Nothing Then
                            If (gblOptions.objClerkSecurity.m_bAllowedReportMode) AndAlso _
                               gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.eStandAlone Then
                                bShow = True
                            End If
                        End If

                    ' Back office products show Programming Mode whether or not clerk security is
                    ' loaded. Other products show it only when a loaded clerk has program-mode
                    ' permission.
                    Case cMainMenuProgOptions.eOptions.ProgrammingMode
                        bShow = False

                        If Not gblOptions.objClerkSecurity Is Nothing Then
                            If gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.eBack_Office Then
                                bShow = True
                            Else
                                If (gblOptions.objClerkSecurity.m_bAllowedProgramMode) Then
                                    bShow = True
                                End If
                            End If
                        Else
                            If gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.eBack_Office Then
                                bShow = True
                            End If
                        End If

                    ' When clerk security is loaded, the exit permission alone decides, whatever
                    ' the product. Without clerk security, only back office products show Exit
                    ' Program.
                    Case cMainMenuProgOptions.eOptions.ExitProgram

                        If Not gblOptions.objClerkSecurity Is Nothing Then
                            If (gblOptions.objClerkSecurity.m_bAllowedProgramExit) Then
                                bShow = True
                            End If
                        Else
                            If gblOptions.objLicenceInfo.Product = cLicenceInfo.eProduct.eBack_Office Then
                                bShow = True
                            End If
                        End If

                    ' The shut-down key is shown only from the clerk's setting, and showing it is
                    ' reported back through bShutDownShown.
                    Case cMainMenuProgOptions.eOptions.ShutDownPosLink
                        If Not gblOptions.objClerkSecurity Is Nothing Then
                            If gblOptions.objClerkSecurity.m_bShowShutDownOnMainPage Then
                                bShutDownShown = True
                                bShow = True
                            End If
                        End If

                    Case cMainMenuProgOptions.eOptions.QuantityKey
                        ' The caption is rebuilt from cUtilities.PadStars using the length of the
                        ' keypad's quantity text. For example, a quantity text of "12" passes 2.
                        objKey.KeyText = cUtilities.PadStars(m_ObjKeyPad.QtyText.Length)
                        bShow = True

                    Case Else
                        bShow = True
                End Select

            ' Any key type other than Logon or a main menu option is shown unconditionally.
            Case Else
                bShow = True

        End Select

        ' KeyHidden is written on every path, so a key hidden by an earlier build becomes visible
        ' again once its conditions hold.
        If bShow Then
            objKey.KeyHidden = False
        Else
            objKey.KeyHidden = True
        End If

    End Sub

    ''' <summary>
    ''' Initialise the Program Keyboard
    ''' </summary>
    ''' <returns>	TRUE or FALSE</returns>
    ''' <remarks></remarks>
    Private Function InitProgramKeyboard(ByVal bForceRefresh As Boolean) As Boolean

        ' bAddedKey becomes True once any stored key is created, and it is the function's return
        ' value.
        Dim objProgKey As cProgramKeybDet, KeyOut As KeyboardControl.cButton, bAddedKey As Boolean = False, lCurrentKeyboard As Integer

        'Reset the Buttons
        m_objMainKeyboard.ClearAllKeys()

        m_objMainKeyboard.ClearAllPages()

        'Set the default key gap
        m_objMainKeyboard.KeyGap = KeyGap

        'Set the default Title
        m_objMainKeyboard.Title = String.Empty

        m_objMainKeyboard.BackgroundImageFile = String.Empty

        m_objMainKeyboard.ImageScaleFormat = KeyboardControl.eImageScaleMode.ScaleWithNoBorder

        objProgKey = New cProgramKeybDet

        'Set the theme to this ECR Sub if it has one , otherwise use the default
        If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.fUseThisEcrProgramButtonTheme) Then
            m_objMainKeyboard.KeyboardTheme = gblOptions.cThisECR.ThisEcrButtonTheme
        Else
            Dim rstMyKbdHead As cKeyboardHeadRec
            rstMyKbdHead = m_rstMainKeyboardHead.FindCache(cKeyboardHeadRec.eKeyBoardType.ProgramMode, 1)


            'Set the theme to this ECR Sub if it has one , otherwise use the default
            If Not rstMyKbdHead Is Nothing Then
                m_objMainKeyboard.KeyboardTheme = rstMyKbdHead.m_Theme
            Else
                m_objMainKeyboard.KeyboardTheme = cGlobalOptions.GetOption.DefaultTheme
            End If
        End If


        'Load associated buttons from the Database
        Dim objKeyDetCache As cKeyboardDetCache
        Dim lLoadedKeyboard As Boolean = False
        If Not bForceRefresh Then
            lCurrentKeyboard = m_objMainKeyboard.KeyboardLevel
        End If

        '---------------------------------------------------------------------
        ' Load the kestrok keys from the database associated with this key
        '---------------------------------------------------------------------
        objKeyDetCache = objProgKey.FindCache(1)

        ' iExitModeCount counts the keys that act as Exit Mode, and bExitProgramExists records
        ' whether a Select Program key exists. Together they decide which fallback keys are added
        ' after the loops.
        Dim iExitModeCount As Integer = 0
        Dim bExitProgramExists As Boolean = False

        Dim rstFunKeysDet As New cFunctions
        Dim rstFunKeysDetRec As cFunctionsRec
        Dim KeyDownType As KeyboardControl.cButton.eKeyBoardType = KeyboardControl.cButton.eKeyBoardType.ProgramMode

        '---------------------------------------------------------------------
        ' Add keys that are in the database into the system. 
        '---------------------------------------------------------------------
        Dim item As KeyValuePair(Of String, cKeyboardDetRec)
        Dim objKeyDownObj As cKeyboardDetRec

        If Not objKeyDetCache Is Nothing Then

            ' Small devices ignore the stored positions. Keys are sorted and packed left to right,
            ' then top to bottom, each one key wide and high, using the default font at size 7 and
            ' no item data.
            If m_eDeviceMode = enumDeviceMode.eSmallDevice Then

                Dim arrMyWork As New ArrayList(objKeyDetCache.m_CollPages.Keys)

                ' The keys are sorted as strings, not numbers, so for example "10" comes before
                ' "2".
                arrMyWork.Sort()

                Dim iCurrentKeyCol As Integer = 1, iCurrentKeyRow As Integer = 1
                Dim iPageNo As Integer = 1
                Dim iOnscreenKeyCount As Integer = 1
                Dim iOnScreenValidKeys As Integer = 0
                Dim strFontName As String = cFonts.DefaultFontName
                Dim strKeyOffset As String
                For Each strKeyOffset In arrMyWork

                    objKeyDownObj = objKeyDetCache.m_CollPages.Item(strKeyOffset)

                    ' Keys rejected by HandHeldIncludeKey take no grid slot.
                    If objKeyDownObj.HandHeldIncludeKey(False, True) Then

                        'Add the key to the board
                        KeyOut = m_objMainKeyboard.Init(gblOptions.szAppPath, objKeyDownObj.m_KeyboardNo, _
                                        iPageNo, _
                                        iCurrentKeyCol, iCurrentKeyRow, _
                                        objKeyDownObj.m_TextColour, objKeyDownObj.m_KeyColour, _
                                        objKeyDownObj.m_KeyType, objKeyDownObj.KeyText, objKeyDownObj.m_KeyOffset, _
                                        1, 1, _
                                        objKeyDownObj.m_SecurityEnabled, _
                                        objKeyDownObj.m_SecurityGroups, objKeyDownObj.m_BtnImagePos, _
                                        objKeyDownObj.m_szImageFileName, strFontName, _
                                        7, objKeyDownObj.m_FontStyle, objKeyDownObj.m_UseItemDescription, _
                                        objKeyDownObj.CountDownGroup, String.Empty, KeyDownType, String.Empty, objKeyDownObj.m_eTextAlignment, objKeyDownObj.m_iModifier, objKeyDownObj.m_iPromptGroup)

                        ' The grid position advances only after a key was actually created, so a
                        ' failed Init leaves its slot for the next key.
                        If Not KeyOut Is Nothing Then
                            iOnScreenValidKeys += 1

                            ' Wrap example: with 4 keys across and 3 down, the 4th key moves the
                            ' column to 5, which wraps to row 2, column 1. The 12th key moves the
                            ' row to 4, which starts page 2 at row 1, column 1.
                            iCurrentKeyCol += 1

                            If iCurrentKeyCol > m_objMainKeyboard.KeysAccross Then
                                iCurrentKeyRow += 1
                                iCurrentKeyCol = 1
                            End If

                            If iCurrentKeyRow > m_objMainKeyboard.KeysDown Then
                                iCurrentKeyCol = 1
                                iCurrentKeyRow = 1
                                iPageNo += 1
                                iOnscreenKeyCount = 0
                            End If

                            iOnscreenKeyCount += 1

                            bAddedKey = True

                            Select Case KeyOut.KeyType

                                Case cButton.enumKeyTypes.cFunction

                                    ' A function key counts as an exit key when its function
                                    ' record is of type eKeyboard.
                                    rstFunKeysDetRec = rstFunKeysDet.FindCache(KeyOut.KeyOffset)

                                    If Not rstFunKeysDetRec Is Nothing Then
                                        If rstFunKeysDetRec.m_eFunctionType = cFunctions.FunctionKey.eKeyboard Then
                                            iExitModeCount = iExitModeCount + 1
                                        End If
                                    End If

                                Case KeyboardControl.cButton.enumKeyTypes.cFunction_Default

                                    ' A default function with offset 13 matches the fallback Exit
                                    ' Mode key created after the loops.
                                    If KeyOut.KeyOffset = 13 Then
                                        iExitModeCount = iExitModeCount + 1
                                    End If

                                Case KeyboardControl.cButton.enumKeyTypes.cProgramMode

                                    ' On small devices every key is forced to a 1 by 1 span, so
                                    ' any ProgramMode key with offset 0 counts as Select Program.
                                    If KeyOut.KeyOffset = 0 Then
                                        bExitProgramExists = True
                                    End If
                            End Select
                        End If
                    End If

                Next strKeyOffset

                ' Page scroll keys are placed top right only when the packing spilled onto a
                ' second page.
                If m_objMainKeyboard.Pages > 1 Then
                    m_objMainKeyboard.ShowPageScrollKeys = ePageScrollPos.TopRight
                Else
                    m_objMainKeyboard.ShowPageScrollKeys = ePageScrollPos.None
                End If

            Else

                ' On other devices, the stored page, position, span, font and item data are used
                ' unchanged.
                For Each item In objKeyDetCache.m_CollPages
                    objKeyDownObj = item.Value

                    KeyOut = m_objMainKeyboard.Init(gblOptions.szAppPath, objKeyDownObj.m_KeyboardNo, _
                                            objKeyDownObj.m_PageNo, _
                                            objKeyDownObj.m_KeyCol, objKeyDownObj.m_KeyRow, _
                                            objKeyDownObj.m_TextColour, objKeyDownObj.m_KeyColour, _
                                            objKeyDownObj.m_KeyType, objKeyDownObj.KeyText, objKeyDownObj.m_KeyOffset, _
                                            objKeyDownObj.m_KeysRight, objKeyDownObj.m_KeysDown, _
                                            objKeyDownObj.m_SecurityEnabled, _
                                            objKeyDownObj.m_SecurityGroups, objKeyDownObj.m_BtnImagePos, _
                                            objKeyDownObj.m_szImageFileName, objKeyDownObj.m_FontFamily, _
                                            objKeyDownObj.m_FontSize, objKeyDownObj.m_FontStyle, objKeyDownObj.m_UseItemDescription, _
                                            objKeyDownObj.CountDownGroup, objKeyDownObj.ItemData, KeyDownType, String.Empty, objKeyDownObj.m_eTextAlignment, objKeyDownObj.m_iModifier, objKeyDownObj.m_iPromptGroup)

                    If Not KeyOut Is Nothing Then
                        bAddedKey = True

                        Select Case KeyOut.KeyType

                            Case KeyboardControl.cButton.enumKeyTypes.cFunction

                                rstFunKeysDetRec = rstFunKeysDet.FindCache(KeyOut.KeyOffset)

                                If Not rstFunKeysDetRec Is Nothing Then
                                    If rstFunKeysDetRec.m_eFunctionType = cFunctions.FunctionKey.eKeyboard Then
                                        iExitModeCount = iExitModeCount + 1
                                    End If
                                End If

                            Case KeyboardControl.cButton.enumKeyTypes.cFunction_Default

                                If KeyOut.KeyOffset = 13 Then
                                    iExitModeCount = iExitModeCount + 1
                                End If

                            Case KeyboardControl.cButton.enumKeyTypes.cProgramMode

                                If KeyOut.KeyOffset = 0 Then
                                    ' A ProgramMode key with a zero span does not count as Select
                                    ' Program, so the fallback Select Program key is still added.
                                    If KeyOut.KeysDown > 0 AndAlso KeyOut.KeysRight > 0 Then
                                        bExitProgramExists = True
                                    End If
                                End If
                        End Select
                    End If
                Next

            End If

        End If

        ' With no exit key found, an Exit Mode key is placed at keyboard 1, page 1, column 1, row
        ' 1. It uses the global colours and default font and has offset 13, the same value
        ' detected above.
        If iExitModeCount = 0 Then

            KeyOut = m_objMainKeyboard.Init(gblOptions.szAppPath, 1, 1, _
                                                1, 1, _
                                                cGlobalOptions.GetOption.m_ButtonTextColour.ToArgb, cGlobalOptions.GetOption.m_ButtonColour.ToArgb, _
                                                KeyboardControl.cButton.enumKeyTypes.cFunction_Default, "Exit Mode", 13, _
                                                1, 1, False, "", _
                                                Theme.ImagePosition.fsCentre, "", cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize(), FontStyle.Regular, False, 0, _
                                                String.Empty, 0, String.Empty, 0, 0, 0)
        End If

        ' With no Select Program key found, one with offset 0 is placed at the first blank
        ' position of keyboard 1. The button returned is not used.
        If bExitProgramExists = False Then

            m_objMainKeyboard.AddKeyAtBlankPosition(1, gblOptions.szAppPath, cGlobalOptions.GetOption.m_ButtonTextColour _
                                                    , cGlobalOptions.GetOption.m_ButtonColour _
                                                    , cGlobalOptions.GetOption.DefaultFontName _
                                                    , GetDefaultFontSize(), cButton.enumKeyTypes.cProgramMode, "Select Program", 0, 0, 0)
        End If

        m_objMainKeyboard.DrawKeyboard(False, 1, 1)

        ' The result reflects only stored keys, not the fallback keys. It is False when there is
        ' no cache or every Init returned Nothing.
        Return bAddedKey

    End Function

    ''' <summary>
    ''' Edits the key record in place before it is drawn. Non-function keys are left untouched.
    ''' bIsRefund and dToPay are used only by intelligent media keys, to work out the amount
    ''' tendered.
    ''' </summary>
    Private Sub InitPayKey(ByVal bIsRefund As Boolean, ByVal objKeyDetRec As cKeyboardDetRec, ByVal dToPay As Double)
        Dim sIntelligentPresetCurrencySymbol As String

        If objKeyDetRec.m_KeyType = KeyboardControl.cButton.enumKeyTypes.cFunction Then

            Dim rstFunctionRec As cFunctionsRec
            Dim rstFunc As New cFunctions

            rstFunctionRec = rstFunc.FindCache(objKeyDetRec.m_KeyOffset)

            ' Each of these strings is built from an empty character array, so it starts as an
            ' empty string.
            Dim szPresetAmount As String = New String("".ToCharArray)
            Dim szIntelligentMedia As String = New String("".ToCharArray)
            Dim rstMedia As cMedia
            Dim rstMediaRec As cMediaRec

            rstMedia = New cMedia
            sIntelligentPresetCurrencySymbol = New String("".ToCharArray)
            rstMediaRec = Nothing

            If Not rstFunctionRec Is Nothing Then

                Select Case rstFunctionRec.m_eFunctionType

                    Case cFunctions.FunctionKey.ePresetMedia

                        Dim objPresetTender As New FunctionFlags.cPresetTender(rstFunctionRec)

                        ' A preset media key takes its media record from the preset tender's media
                        ' number.
                        rstMediaRec = rstMedia.FindCache(objPresetTender.m_lMediaNo)

                        If Not rstMediaRec Is Nothing Then

                            ' The use-description flag takes precedence over the show-amount flag,
                            ' so when it is set the function description becomes the caption.
                            If objPresetTender.GetFlag(FunctionFlags.cPresetTender.Flags.fUseDescription) Then
                                objKeyDetRec.KeyText = rstFunctionRec.m_szDescription
                            Else
                                If objPresetTender.GetFlag(FunctionFlags.cPresetTender.Flags.fShowAmount) Then

                                    ' The media's own currency symbol is used first. When it is
                                    ' empty, the engine's formatted currency symbol is used
                                    ' instead.
                                    sIntelligentPresetCurrencySymbol = rstMediaRec.CurrencySymbol
                                    If sIntelligentPresetCurrencySymbol.Length < 1 Then
                                        sIntelligentPresetCurrencySymbol = Me.CurrencySymbolFormatted
                                    End If

                                    ' The caption becomes the formatted preset amount only when a
                                    ' symbol exists, the current text is longer than one
                                    ' character, and the text does not already start with that
                                    ' symbol. For example, with symbol "$", "Cash" is replaced,
                                    ' while "$5.00" and "X" are kept.
                                    If sIntelligentPresetCurrencySymbol.Length > 0 AndAlso objKeyDetRec.KeyText.Length > 1 AndAlso Mid(objKeyDetRec.KeyText, 1, 1) <> sIntelligentPresetCurrencySymbol Then
                                        objKeyDetRec.KeyText = FormatVal(sIntelligentPresetCurrencySymbol, objPresetTender.m_dPresetAmount)
                                    End If
                                End If
                            End If

                        Else
                            ' media link not found so don't show the key
                            objKeyDetRec.KeyText = String.Empty
                            objKeyDetRec.m_KeyType = 0
                        End If

                    Case cFunctions.FunctionKey.eMediaIntelligent

                        Dim objIntelligentMedia As New FunctionFlags.cIntelligentMedia(rstFunctionRec)

                        rstMediaRec = rstMedia.FindCache(objIntelligentMedia.m_lMediaNo)

                        If Not rstMediaRec Is Nothing Then

                            ' When the currency-symbol flag is off, an empty symbol is passed to
                            ' FormatVal, so the amount is shown without one.
                            If objIntelligentMedia.GetFlag(FunctionFlags.cIntelligentMedia.Flags.fUseCurrencySymbol) Then
                                sIntelligentPresetCurrencySymbol = rstMediaRec.CurrencySymbol

                                If sIntelligentPresetCurrencySymbol.Length < 1 Then
                                    sIntelligentPresetCurrencySymbol = Me.CurrencySymbolFormatted
                                End If
                            Else
                                sIntelligentPresetCurrencySymbol = String.Empty
                            End If

                            ' Each intelligent type asks the media record for a tender amount
                            ' based on dToPay and the refund flag. Next note uses
                            ' TenderAmountExact with 0 as its second argument, and an unlisted
                            ' type leaves the caption unchanged.
                            Select Case objIntelligentMedia.m_eType

                                Case FunctionFlags.cIntelligentMedia.eIntelligentTypes.eNextNote

                                    objKeyDetRec.KeyText = FormatVal(sIntelligentPresetCurrencySymbol, rstMediaRec.TenderAmountExact(dToPay, 0, bIsRefund))

                                Case FunctionFlags.cIntelligentMedia.eIntelligentTypes.eNext100

                                    objKeyDetRec.KeyText = FormatVal(sIntelligentPresetCurrencySymbol, rstMediaRec.TenderAmountNext100(dToPay, bIsRefund))

                                Case FunctionFlags.cIntelligentMedia.eIntelligentTypes.eNext10

                                    objKeyDetRec.KeyText = FormatVal(sIntelligentPresetCurrencySymbol, rstMediaRec.TenderAmountNext10(dToPay, bIsRefund))

                                Case FunctionFlags.cIntelligentMedia.eIntelligentTypes.eNext500

                                    objKeyDetRec.KeyText = FormatVal(sIntelligentPresetCurrencySymbol, rstMediaRec.TenderAmountNext500(dToPay, bIsRefund))

                                Case FunctionFlags.cIntelligentMedia.eIntelligentTypes.eNext1000

                                    objKeyDetRec.KeyText = FormatVal(sIntelligentPresetCurrencySymbol, rstMediaRec.TenderAmountNext1000(dToPay, bIsRefund))

                                Case Else

                            End Select

                        Else
                            ' media link not found so don't show the key
                            objKeyDetRec.KeyText = String.Empty
                            objKeyDetRec.m_KeyType = 0
                        End If

                End Select

            Else

                'Function Link Not found do NOT show the key 
                objKeyDetRec.KeyText = String.Empty
                objKeyDetRec.m_KeyType = 0

            End If
        End If

    End Sub

#End Region

#End Region

End Class
