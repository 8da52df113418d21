' Handles the main menu keypad and a set of engine helpers that sit beside the sale flow. Main
' menu key presses either raise menu events or build up a keyed clerk code in m_ObjKeyPad.QtyText.
' The Logon key hands that code to ClerkLogon_Function, and uses the GetClerkID dialog when
' nothing was keyed. DisplayPromptGroups and DisplayMediaPromptGroups wrap the dialogs in
' CheckUpSelling and CheckMediaPromptGroups, turning the picked entry into a price, modifier, PLU
' or cancel result for their callers. The device initialisers and CheckSalesBroadCastSocket keep
' the shared objects in gblOptions in step with the stored settings, marshalling onto the form's
' thread where needed, while CheckPullProgram restores programming from another terminal after a
' long idle spell.
Option Explicit On
Option Strict On

Imports System.Threading
Imports CustomControl.KeyboardControl
Imports CustomControl
Imports EposDatabase

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Constants"

#End Region
#Region "Variables"

#End Region
#Region "Main Menu Keys"

    ''' <summary>
    ''' Turns one main menu key into a KEYRETURN_STRUCT. Menu choices only raise OnMainMenuSelection
    ''' for the host to act on. Digit keys append to the shared keypad text, and ClearEntry empties
    ''' it. Logon either logs on with the keyed code, logs the current clerk off, or asks for a
    ''' clerk. Most parameters are only passed through to ClerkLogon_Function and LogonLogoff. Keys
    ''' with no case, VoidEntry included, return the default OK result untouched.
    ''' </summary>
    Public Function MainMenuOptions_Keyaction(ByRef objJournal As CustomControl.CustomJournal,
                                          ByRef objTrans As cTransaction,
                                          ByRef objKey As cButton,
                                          ByRef objFromKeyboard As CustomControl.KeyboardControl,
                                          ByVal bFromMacro As Boolean,
                                          ByRef objKeyEventArgs As PosLinkKeyEventArgs,
                                          ByRef objRearForm As CustomControl.frmRearScreen,
                                          ByRef objCurrentClerk As EposDatabase.cClerkRec,
                                          bUnattended As Boolean,
                                          ByVal objRearDisplay As cRearDisplay,
                                          ByRef objSalesBroadcast As cSalesBroadcast,
                                          ByRef objCCTVDevice As cCCTVDevice,
                                          ByVal objThisEcr As EposDatabase.cECRRec) As KEYRETURN_STRUCT

        Dim eMenuOptions As cMainMenuProgOptions.eOptions
        Dim objKeyReturn As New KEYRETURN_STRUCT
        Dim ex As Exception

        ' Default result is OK with empty text and the text shown on OK; the menu event cases
        ' return it as is.
        objKeyReturn.szText = String.Empty
        objKeyReturn.iRetCode = EngineEnums.eNumRetCode.ResultOK
        objKeyReturn.bShowTextIfOKResult = True

        Try
            ' KeyOffset selects the option; if the conversion throws, option 0 is used instead of
            ' letting the key press fail.
            eMenuOptions = CType(objKey.KeyOffset, cMainMenuProgOptions.eOptions)
        Catch ex
            eMenuOptions = CType(0, cMainMenuProgOptions.eOptions)
        End Try

        Select Case eMenuOptions
            ' Each menu option only raises OnMainMenuSelection with the matching engine enum. The
            ' actual change of screen or mode is left to whoever handles that event.
            Case cMainMenuProgOptions.eOptions.BreakInOut
                RaiseEvent OnMainMenuSelection(Me, New MainMenuSelectionEventArgs(EngineEnums.eNumMainMenuOptions.eBreakInOut))
            Case cMainMenuProgOptions.eOptions.ClockOn
                RaiseEvent OnMainMenuSelection(Me, New MainMenuSelectionEventArgs(EngineEnums.eNumMainMenuOptions.eClockOn))
            Case cMainMenuProgOptions.eOptions.RemoteSupport
                RaiseEvent OnMainMenuSelection(Me, New MainMenuSelectionEventArgs(EngineEnums.eNumMainMenuOptions.eRemoteSupport))
            Case cMainMenuProgOptions.eOptions.Exit
                RaiseEvent OnMainMenuSelection(Me, New MainMenuSelectionEventArgs(EngineEnums.eNumMainMenuOptions.eExit))
            Case cMainMenuProgOptions.eOptions.Shutdown
                RaiseEvent OnMainMenuSelection(Me, New MainMenuSelectionEventArgs(EngineEnums.eNumMainMenuOptions.eShutdown))
            Case cMainMenuProgOptions.eOptions.Lock
                RaiseEvent OnMainMenuSelection(Me, New MainMenuSelectionEventArgs(EngineEnums.eNumMainMenuOptions.eLockTerminal))
            Case cMainMenuProgOptions.eOptions.SalesMode
                RaiseEvent OnMainMenuSelection(Me, New MainMenuSelectionEventArgs(EngineEnums.eNumMainMenuOptions.eSalesMode))
            Case cMainMenuProgOptions.eOptions.ReportsMode
                RaiseEvent OnMainMenuSelection(Me, New MainMenuSelectionEventArgs(EngineEnums.eNumMainMenuOptions.eReports))
            Case cMainMenuProgOptions.eOptions.Programming
                RaiseEvent OnMainMenuSelection(Me, New MainMenuSelectionEventArgs(EngineEnums.eNumMainMenuOptions.eProgramming))
            Case cMainMenuProgOptions.eOptions.SupportBox
                RaiseEvent OnMainMenuSelection(Me, New MainMenuSelectionEventArgs(EngineEnums.eNumMainMenuOptions.eSupportBox))
            Case cMainMenuProgOptions.eOptions.AccessTeamviewer
                RaiseEvent OnMainMenuSelection(Me, New MainMenuSelectionEventArgs(EngineEnums.eNumMainMenuOptions.eAccessTeamviewer))
            Case cMainMenuProgOptions.eOptions.VoidEntry
            ' Digit keys build the clerk code one character at a time in m_ObjKeyPad.QtyText,
            ' which the Logon case reads. The function bar page is kept and event dispatch is
            ' skipped, so typing a code changes nothing else on screen.
            Case cMainMenuProgOptions.eOptions.Digit0
                m_ObjKeyPad.QtyText &= "0"

                objKeyReturn.bResetFunctionBarPage = False
                objKeyReturn.bIgnoreEventsDispatch = True
                ' Only the length of the keyed code is passed on to the logon key text, never the
                ' digits themselves. After keying 4, 2, 7 the length passed is 3.
                m_objMainKeyboard.SetKeyText(cButton.enumKeyTypes.OtherFunction, cOtherFunctions.eOtherFunctions.LOGON, cUtilities.PadStars(m_ObjKeyPad.QtyText.Length))
            Case cMainMenuProgOptions.eOptions.Digit1
                m_ObjKeyPad.QtyText &= "1"
                objKeyReturn.bResetFunctionBarPage = False
                objKeyReturn.bIgnoreEventsDispatch = True
                m_objMainKeyboard.SetKeyText(cButton.enumKeyTypes.OtherFunction, cOtherFunctions.eOtherFunctions.LOGON, cUtilities.PadStars(m_ObjKeyPad.QtyText.Length))
            Case cMainMenuProgOptions.eOptions.Digit2
                m_ObjKeyPad.QtyText &= "2"
                objKeyReturn.bResetFunctionBarPage = False
                objKeyReturn.bIgnoreEventsDispatch = True
                m_objMainKeyboard.SetKeyText(cButton.enumKeyTypes.OtherFunction, cOtherFunctions.eOtherFunctions.LOGON, cUtilities.PadStars(m_ObjKeyPad.QtyText.Length))
            Case cMainMenuProgOptions.eOptions.Digit3
                m_ObjKeyPad.QtyText &= "3"
                objKeyReturn.bResetFunctionBarPage = False
                objKeyReturn.bIgnoreEventsDispatch = True
                m_objMainKeyboard.SetKeyText(cButton.enumKeyTypes.OtherFunction, cOtherFunctions.eOtherFunctions.LOGON, cUtilities.PadStars(m_ObjKeyPad.QtyText.Length))
            Case cMainMenuProgOptions.eOptions.Digit4
                m_ObjKeyPad.QtyText &= "4"
                objKeyReturn.bResetFunctionBarPage = False
                objKeyReturn.bIgnoreEventsDispatch = True
                m_objMainKeyboard.SetKeyText(cButton.enumKeyTypes.OtherFunction, cOtherFunctions.eOtherFunctions.LOGON, cUtilities.PadStars(m_ObjKeyPad.QtyText.Length))
            Case cMainMenuProgOptions.eOptions.Digit5
                m_ObjKeyPad.QtyText &= "5"
                objKeyReturn.bResetFunctionBarPage = False
                objKeyReturn.bIgnoreEventsDispatch = True
                m_objMainKeyboard.SetKeyText(cButton.enumKeyTypes.OtherFunction, cOtherFunctions.eOtherFunctions.LOGON, cUtilities.PadStars(m_ObjKeyPad.QtyText.Length))
            Case cMainMenuProgOptions.eOptions.Digit6
                m_ObjKeyPad.QtyText &= "6"
                objKeyReturn.bResetFunctionBarPage = False
                objKeyReturn.bIgnoreEventsDispatch = True
                m_objMainKeyboard.SetKeyText(cButton.enumKeyTypes.OtherFunction, cOtherFunctions.eOtherFunctions.LOGON, cUtilities.PadStars(m_ObjKeyPad.QtyText.Length))
            Case cMainMenuProgOptions.eOptions.Digit7
                m_ObjKeyPad.QtyText &= "7"
                objKeyReturn.bResetFunctionBarPage = False
                objKeyReturn.bIgnoreEventsDispatch = True
                m_objMainKeyboard.SetKeyText(cButton.enumKeyTypes.OtherFunction, cOtherFunctions.eOtherFunctions.LOGON, cUtilities.PadStars(m_ObjKeyPad.QtyText.Length))
            Case cMainMenuProgOptions.eOptions.Digit8
                m_ObjKeyPad.QtyText &= "8"
                objKeyReturn.bResetFunctionBarPage = False
                objKeyReturn.bIgnoreEventsDispatch = True
                m_objMainKeyboard.SetKeyText(cButton.enumKeyTypes.OtherFunction, cOtherFunctions.eOtherFunctions.LOGON, cUtilities.PadStars(m_ObjKeyPad.QtyText.Length))
            Case cMainMenuProgOptions.eOptions.Digit9
                m_ObjKeyPad.QtyText &= "9"
                objKeyReturn.bResetFunctionBarPage = False
                objKeyReturn.bIgnoreEventsDispatch = True
                m_objMainKeyboard.SetKeyText(cButton.enumKeyTypes.OtherFunction, cOtherFunctions.eOtherFunctions.LOGON, cUtilities.PadStars(m_ObjKeyPad.QtyText.Length))

            ' ResetKeypadValue is relied on to clear the keyed code, and the logon key text is
            ' blanked to match. Unlike the digit keys, event dispatch is not suppressed here.
            Case cMainMenuProgOptions.eOptions.ClearEntry
                ResetKeypadValue()
                m_objMainKeyboard.SetKeyText(cButton.enumKeyTypes.OtherFunction, cOtherFunctions.eOtherFunctions.LOGON, String.Empty)

            Case cMainMenuProgOptions.eOptions.Logon
                ' A keyed code wins. It goes to ClerkLogon_Function as code text with clerk ID 0.
                ' The returned struct replaces the defaults set above, so its text and code decide
                ' what the caller shows; only bIgnoreEventsDispatch is forced afterwards.
                If m_ObjKeyPad.QtyText.Length > 0 Then
                    objKeyReturn = ClerkLogon_Function(objJournal, False, objKey, 0, False, objKeyEventArgs, objRearForm, bUnattended, m_ObjKeyPad.QtyText, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, objThisEcr)
                    objKeyReturn.bIgnoreEventsDispatch = True
                Else
                    'No Number Keyed - Handle Logon
                    Dim bLoggedOut As Boolean
                    bLoggedOut = False
                    'Goto logon screen - if already logged on - log off
                    If Not objCurrentClerk Is Nothing AndAlso objCurrentClerk.ClerkID > 0 Then
                        bLoggedOut = True
                    End If

                    If bLoggedOut Then
                        'Logoff
                        LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.Enter, True, False, True, False, False, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "MainMenuOpens_Keyaction", objThisEcr, False)
                    Else
                        Dim lPromptedClerkNo As Long
                        Dim eLogonType As cClerkRec.eLogonType
                        Dim eReturn As DialogResult
                        Dim objClerk As cClerkRec
                        'logon
                        objClerk = GetClerkID(lPromptedClerkNo, eLogonType, eReturn, String.Empty)
                        ' Any dialog result other than OK does nothing further and returns the
                        ' default OK result.
                        If eReturn = DialogResult.OK Then
                            If objClerk IsNot Nothing Then
                                ' A matched clerk logs on by ID with empty code text, the reverse
                                ' of the keyed path above.
                                objKeyReturn = ClerkLogon_Function(objJournal, False, objKey, objClerk.ClerkID, False, objKeyEventArgs, objRearForm, bUnattended, String.Empty, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, objThisEcr)
                                objKeyReturn.bIgnoreEventsDispatch = True
                            Else
                                ' OK with no matching clerk and no number entered goes to
                                ' LogonLogoff, just as the logoff branch does. A number that
                                ' matched no clerk does nothing.
                                If lPromptedClerkNo = 0 Then
                                    LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.Enter, True, False, True, False, False, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "MainMenuOptions_Keyaction2", objThisEcr, False)
                                End If
                            End If
                        End If
                    End If
                End If

            Case Else

        End Select

        Return objKeyReturn

    End Function

#End Region
#Region "Display Up Selling"

    ''' <summary>
    ''' Offers the up-sell prompt group for a PLU and turns the pick into a
    ''' cDisplayPromptGroupsResult. The result starts with the caller's modifier and price, so with
    ''' no pick they come back unchanged. Only a picked Modifier or PriceLevel entry re-prices the
    ''' item through GetPluValue and writes iPriceLevelUsed back to the caller. A picked PLU is
    ''' checked with DoPLUChecks before it is returned; a failed check gives error text and no PLU.
    ''' </summary>
    Private Function DisplayPromptGroups(ByRef objJournal As CustomControl.CustomJournal,
                     dQty As Double,
                     ByRef objTrans As cTransaction,
                     objPluRec As cPluRec,
                     ByRef iPriceLevelUsed As Integer,
                     iModifierNo As Integer,
                     dPluPrice As Double,
                     iUsePromptGroup As Integer,
                     bUnattended As Boolean) As cDisplayPromptGroupsResult

        Dim objPluClass As New cPlu
        Dim objResult As New cDisplayPromptGroupsResult

        ' m_szError stays empty unless one of the checks below fails.
        objResult.m_szError = String.Empty

        objResult.m_iModifierNo = iModifierNo
        objResult.m_dPluPrice = dPluPrice

        ' True is passed for bOfferPromptGroup. The dialog is therefore skipped only when
        ' unattended, when there is no group, or when the group has no buttons.
        objResult.m_objSelItem = CheckUpSelling(objTrans, objPluRec, True, iModifierNo, iUsePromptGroup, bUnattended)

        If Not objResult.m_objSelItem Is Nothing Then

            Select Case objResult.m_objSelItem.m_ePromptType
                Case cPrompGroupsDetail.ePromptType.StockItem
                    ' StockItem and PLU entries are both looked up directly, using m_lOffset as
                    ' the PLU number.
                    objResult.m_objUpselPluRec = objPluClass.FindCache(objResult.m_objSelItem.m_lOffset)
                Case cPrompGroupsDetail.ePromptType.PLU
                    objResult.m_objUpselPluRec = objPluClass.FindCache(objResult.m_objSelItem.m_lOffset)
                Case cPrompGroupsDetail.ePromptType.PricedModifier
                    ' A priced modifier is stored as an offset from the sold PLU's number, so PLU
                    ' 1000 with offset 2 looks up PLU 1002.
                    Dim lPluNo = objPluRec.m_lPluNo + objResult.m_objSelItem.m_lOffset
                    objResult.m_objUpselPluRec = objPluClass.FindCache(lPluNo)
                Case cPrompGroupsDetail.ePromptType.NoPopup
                    ' NoPopup only flags the result; no lookup or price change is made.
                    objResult.m_bIgnorePLU = True
                Case cPrompGroupsDetail.ePromptType.Modifier

                    'MODIFIER 
                    Dim objMod As New cModifiers
                    Dim objModRec As cModifiersRec
                    ' Modifier entries name a modifier number in m_lOffset. A modifier missing
                    ' from the cache leaves the modifier and price as passed in.
                    objModRec = objMod.FindCache(CInt(objResult.m_objSelItem.m_lOffset))
                    If Not objModRec Is Nothing Then
                        objResult.m_iModifierNo = objModRec.ModifierNo
                        ' The item is re-priced at the transaction's current price level with the
                        ' new modifier. The level actually used goes back through the ByRef
                        ' iPriceLevelUsed.
                        Dim GetPluValueResults As cGetPluValueResult = GetPluValue(objTrans, objTrans.PriceLevel, objPluRec, objResult.m_iModifierNo)
                        iPriceLevelUsed = GetPluValueResults.m_iPriceLevelUsed
                        objResult.m_dPluPrice = System.Convert.ToDouble(GetPluValueResults.m_dPrice)

                        ' A zero price is rejected unless the PLU allows zero-price sales. For
                        ' example, a modifier price of 0 on a PLU with m_bAllowZeroPriceSale False
                        ' sets the error text, yet still returns the new modifier and the 0 price,
                        ' so the caller must check m_szError.
                        If objResult.m_dPluPrice = 0 And objPluRec.m_bAllowZeroPriceSale = False Then
                            objResult.m_szError = objPluRec.DescriptionWithNumber & vbNewLine & EposDatabase.cUsrTxt.Txt("Zero Price Not Allowed")
                            ' The transaction's own current modifier is reset only when it is
                            ' above 1; the modifier in the result is not touched.
                            If objTrans.CurrentModifier.ModifierNo > 1 Then
                                objTrans.ResetModifier(objJournal)
                            End If
                        End If

                    End If

                Case cPrompGroupsDetail.ePromptType.PriceLevel
                    ' PriceLevel entries set the level on objTrans itself, not just in the result,
                    ' before re-pricing. The caller's iModifierNo is used for that price.
                    objTrans.SetPriceLevel(m_objStatusBarBottom, True, CInt(objResult.m_objSelItem.m_lOffset), False, mainModule.gblOptions.cThisECR, True)
                    Dim GetPluValueResults As cGetPluValueResult = GetPluValue(objTrans, objTrans.PriceLevel, objPluRec, iModifierNo)
                    iPriceLevelUsed = GetPluValueResults.m_iPriceLevelUsed
                    objResult.m_dPluPrice = System.Convert.ToDouble(GetPluValueResults.m_dPrice)

            End Select

            ' Only StockItem, PLU and PricedModifier picks fill m_objUpselPluRec. A number not
            ' found in the PLU cache leaves it Nothing, which skips the checks and sets no error.
            If Not objResult.m_objUpselPluRec Is Nothing Then
                'Check the stock item that has been upsold ok
                'Externals, stock is active, departments are all active
                Dim keyReturn As New KEYRETURN_STRUCT

                ' DoPLUChecks reports through the local keyReturn. Any non-zero iRetCode drops the
                ' up-sell PLU and copies the check's text into m_szError.
                DoPLUChecks(objResult.m_objUpselPluRec, objTrans, keyReturn, iModifierNo, objJournal)
                If keyReturn.iRetCode <> 0 Then
                    objResult.m_szError = keyReturn.szText
                    objResult.m_objUpselPluRec = Nothing
                End If

            End If

        End If

        Return objResult

    End Function

#End Region
#Region "Handle Media Prompt Groups"

    ''' <summary>
    ''' Offers the media prompt group for a tender and maps the pick to m_bCancel. Only a Cancel
    ''' entry sets it True; Disallow, other types and no pick all leave it False. m_objSelItem is
    ''' returned as well, so the caller can read the picked entry itself.
    ''' </summary>
    Private Function DisplayMediaPromptGroups(ByRef objJournal As CustomControl.CustomJournal,
                     ByRef objTrans As cTransaction,
                     objMediaRec As cMediaRec,
                     bunattended As Boolean) As cDisplayMediaPromptGroupsResult

        Dim objResult As New cDisplayMediaPromptGroupsResult

        objResult.m_szError = String.Empty
        objResult.m_bCancel = False

        objResult.m_objSelItem = CheckMediaPromptGroups(objTrans, objMediaRec, bunattended)
        If Not objResult.m_objSelItem Is Nothing Then
            Select Case objResult.m_objSelItem.m_ePromptType
                Case cMediaPrompGroupsDetail.ePromptType.Disallow
                    objResult.m_bCancel = False
                Case cMediaPrompGroupsDetail.ePromptType.Cancel
                    objResult.m_bCancel = True
            End Select
        End If

        Return objResult
    End Function

#End Region
#Region "Keyboards Enabled/Disabled"

    ''' <summary>
    ''' DisableKeyboards and EnableKeyboards are the public pair around KeyboardsEnabled, whose flag
    ''' means disable despite its name: True blocks mouse events and False lets them through.
    ''' </summary>
    Public Sub DisableKeyboards()

        KeyboardsEnabled(True)

    End Sub

    Private Sub KeyboardsEnabled(ByVal bDisable As Boolean)

        ' Each keyboard and table plan is touched only when it exists, so this may run before they
        ' are created. One created afterwards is not updated by this call.
        If Not MainKeyboard Is Nothing Then MainKeyboard.MouseEventsDisabled = bDisable
        If Not FunctionBar Is Nothing Then FunctionBar.MouseEventsDisabled = bDisable
        If Not NumericKeyboard Is Nothing Then NumericKeyboard.MouseEventsDisabled = bDisable
        If Not QuickServiceKeyboard Is Nothing Then QuickServiceKeyboard.MouseEventsDisabled = bDisable
        If Not m_objTablePlan Is Nothing Then m_objTablePlan.MouseEventsDisabled = bDisable
        If Not m_objTablePlanKey Is Nothing Then m_objTablePlanKey.MouseEventsDisabled = bDisable
    End Sub

    Public Sub EnableKeyboards()

        KeyboardsEnabled(False)

    End Sub

#End Region
#Region "Connect to Broadcast Sales"

    ''' <summary>
    ''' Shared, so it acts on the global broadcast object in gblOptions rather than on an engine
    ''' instance. When broadcasting is allowed, it creates the object once and keeps its terminal in
    ''' step with gblOptions.cThisECR. When it is not allowed, it closes and drops any existing
    ''' object, so the method can be called again after every option change.
    ''' </summary>
    Public Shared Sub CheckSalesBroadCastSocket()

        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.AllowBroadcasting) Then
            If gblOptions.objSalesBroadcast Is Nothing Then
                gblOptions.objSalesBroadcast = New cSalesBroadcast(gblOptions.cThisECR, 9333)
            End If
            ' IsNot compares references, so a reloaded cThisECR object is handed on even when its
            ' contents match the old one.
            If gblOptions.objSalesBroadcast.ThisEcr IsNot gblOptions.cThisECR Then
                gblOptions.objSalesBroadcast.ThisEcr = gblOptions.cThisECR
            End If
        Else
            'make sure terminated
            If Not gblOptions.objSalesBroadcast Is Nothing Then
                ' The socket is closed before the reference is dropped. Setting Nothing lets a
                ' later call with broadcasting allowed create a fresh object.
                gblOptions.objSalesBroadcast.CloseSocket()
                gblOptions.objSalesBroadcast = Nothing
            End If
        End If

    End Sub

#End Region
#Region "Initialise Functions"

    ''' <summary>
    ''' Sets up, reuses or closes the shared CCTV device from its stored device record. A call from
    ''' another thread is re-run on the form's thread through Invoke, and any exception there goes
    ''' to DoAssert instead of being thrown. A Nothing form does nothing.
    ''' </summary>
    Public Sub InitCCTVDevice(ByRef objBaseform As Form)
        'INITIALISE CCTV

        If Not objBaseform Is Nothing Then

            If objBaseform.InvokeRequired Then
                Try
                    Dim InitCCTVMethodDelegate As New DelegateInitCCTVDevice(AddressOf InitCCTVDevice)
                    objBaseform.Invoke(InitCCTVMethodDelegate, New Object() {objBaseform})
                Catch ex As Exception
                    DoAssert(ex)
                End Try
            Else

                Dim objExtDev = New cExternalDevices()
                Dim objCCTVDevice = objExtDev.GetDeviceRec(cExternalDevicesRec.eDeviceType.cctv)
                ' Any comms mode except DeviceDisabled counts as enabled. The existing device
                ' object is reused and Init runs again each time, so changed settings are applied
                ' by calling this again.
                If objCCTVDevice.m_eCommsMode <> cExternalDevicesRec.eCommsMode.DeviceDisabled Then
                    If gblOptions.objCCTVDevice Is Nothing Then
                        gblOptions.objCCTVDevice = New cCCTVDevice
                    End If
                    gblOptions.objCCTVDevice.Init(objCCTVDevice, gblOptions.szAppPath, objBaseform)
                Else
                    ' A device disabled in its record is closed through CloseCCTV.
                    CloseCCTV()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates, re-initialises or removes the shared rear display to match its stored device
    ''' record, on the form's thread. A new display is created only when the record is enabled and
    ''' the device mode is not eSmallDevice; an existing one is re-initialised whatever the device
    ''' mode. Init errors are shown in objLabel for a second and are not thrown.
    ''' </summary>
    Public Sub InitRearDisplay(ByRef objLabel As Label,
             ByRef objBaseForm As Form,
             bFromBoot As Boolean)

        If Not objBaseForm Is Nothing Then

            If objBaseForm.InvokeRequired Then
                Try
                    Dim rearDisplayMethodeDelegate As New DelegateInitRearDisplay(AddressOf InitRearDisplay)
                    objBaseForm.Invoke(rearDisplayMethodeDelegate, New Object() {objLabel, objBaseForm, bFromBoot})
                Catch ex As Exception
                    DoAssert(ex)
                End Try

            Else
                Dim objExtDev = New cExternalDevices()
                Dim objRearDisp = objExtDev.GetDeviceRec(cExternalDevicesRec.eDeviceType.RearDisplay)

                If gblOptions.objRearDisplay Is Nothing Then
                    If objRearDisp.m_eCommsMode <> cExternalDevicesRec.eCommsMode.DeviceDisabled AndAlso m_eDeviceMode <> mainModule.enumDeviceMode.eSmallDevice Then
                        UpdateControlText(objLabel, "Initializing Rear Display")
                        gblOptions.objRearDisplay = New cRearDisplay(gblOptions.szAppPath, objBaseForm)
                        Dim oRes = gblOptions.objRearDisplay.Init(gblOptions.szAppPath, objRearDisp, False)
                        If oRes.m_bError Then
                            ' At boot, an Init error whose text contains "does not exist" turns
                            ' the device off in the database, so later starts skip it until it is
                            ' enabled again. The object in gblOptions is kept after the error.
                            If bFromBoot AndAlso oRes.m_szError.IndexOf("does not exist") > -1 AndAlso Not objRearDisp Is Nothing Then
                                objRearDisp.m_eCommsMode = cExternalDevicesRec.eCommsMode.DeviceDisabled
                                objRearDisp.UpdateDatabase()
                            End If
                            If Not objLabel Is Nothing AndAlso oRes.m_szError.Length > 0 Then
                                UpdateControlText(objLabel, oRes.m_szError)
                                ' The one-second Sleep runs on the form's thread, so the message
                                ' stays readable but the screen does not respond meanwhile.
                                Threading.Thread.Sleep(1000)
                            End If
                        End If
                    End If
                Else
                    ' An existing display whose record is now disabled has its port closed and is
                    ' dropped, so the next call with the device enabled builds a new one.
                    If objRearDisp.m_eCommsMode = cExternalDevicesRec.eCommsMode.DeviceDisabled Then
                        gblOptions.objRearDisplay.ClosePort()
                        gblOptions.objRearDisplay = Nothing
                    Else
                        Dim oRes = gblOptions.objRearDisplay.Init(gblOptions.szAppPath, objRearDisp, False)
                        If oRes.m_bError AndAlso Not objLabel Is Nothing AndAlso oRes.m_szError.Length > 0 Then
                            UpdateControlText(objLabel, oRes.m_szError)
                            Threading.Thread.Sleep(1000)
                        End If
                    End If
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Restores programming from another terminal when this one has been idle longer than
    ''' PullProgramWhenOffLineDays, then stamps the last active time. A master picks an online
    ''' terminal from the IRC cache other than itself, while a client uses the tracked master
    ''' terminal. A setting of 0 or less turns the pull off.
    ''' </summary>
    Public Sub CheckPullProgram()

        ' Off the form's thread, the whole method is re-run through m_ObjBaseForm.Invoke and this
        ' call exits, so SetLastActiveDateTime runs only in the marshalled call. If Invoke throws,
        ' the error goes to DoAssert and the last active time is not updated.
        If InvokeRequired Then
            Try
                Dim CheckPullProgramMethodDelegate As New DelegateCheckPullProgram(AddressOf CheckPullProgram)
                m_ObjBaseForm.Invoke(CheckPullProgramMethodDelegate)
            Catch ex As Exception
                DoAssert(ex)
            End Try
            Exit Sub
        End If

        If cGlobalOptions.GetOption.PullProgramWhenOffLineDays > 0 Then

            Dim ts As TimeSpan = DateTime.Now - LastActiveDateTime

            ' The comparison is strictly greater. With a limit of 3, an idle span of 3.0 days does
            ' not pull, but 3.5 days does.
            If ts.TotalDays > cGlobalOptions.GetOption.PullProgramWhenOffLineDays Then

                cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In Pull Program As OffLine For: " & ts.TotalDays & " Days", cLog.SeverityLevel.Informational)

                Dim objClientEcr As cECRRec = Nothing

                If gblOptions.cThisECR.IsMaster Then
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In Pull Program Find a Terminal", cLog.SeverityLevel.Informational)
                    'Go through till find a terminal that is online when you are a master
                    Dim bNeedToFindPrimary As Boolean = True
                    Dim objIRCFile As New cIRCFile
                    Dim allRecs = objIRCFile.GetAllIRCCache(True)
                    If Not allRecs Is Nothing Then
                        For Each de As DictionaryEntry In allRecs
                            Dim ecr As cECRRec = CType(de.Value, cECRRec)
                            ' A candidate must be online and differ from this terminal in both IP
                            ' address and terminal number. The first match in the cache's
                            ' enumeration order is used; if none is found, objClientEcr stays
                            ' Nothing.
                            If ecr.OnLine AndAlso ecr.IPAddress <> gblOptions.cThisECR.IPAddress AndAlso ecr.EcrNo <> gblOptions.cThisECR.EcrNo Then
                                objClientEcr = ecr
                                Exit For
                            End If
                        Next
                    End If
                Else
                    'Client use master
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In Pull Program Use Master", cLog.SeverityLevel.Informational)
                    ' A client only uses a master whose terminal number is above 0; otherwise
                    ' nothing is pulled and only the log line below is written.
                    If Not cTracking.MasterTerminal Is Nothing AndAlso cTracking.MasterTerminal.EcrNo > 0 Then
                        objClientEcr = cTracking.MasterTerminal
                    End If
                End If

                If Not objClientEcr Is Nothing Then
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In Pull Program Restore From POS: " & objClientEcr.FormattedDescriptionWithIP, cLog.SeverityLevel.Informational)
                    ' The restore form gets the source terminal number both in its constructor and
                    ' in GetPrograms, runs against m_ObjBaseForm, and is disposed once GetPrograms
                    ' returns.
                    Dim frmRestore As New frmGetProgram(Nothing, objClientEcr.EcrNo)
                    frmRestore.GetPrograms(Nothing, objClientEcr.EcrNo, m_ObjBaseForm)
                    frmRestore.Dispose()
                Else
                    cLog.Log(gblOptions.szAppPath, cLog.eLogType.All, "In Pull Program No ECR Found To Pull From", cLog.SeverityLevel.Informational)
                End If
            End If
        End If
        ' Stamped whether or not a pull happened, so the idle span for the next check is measured
        ' from now.
        SetLastActiveDateTime()
    End Sub

    ''' <summary>
    ''' Keeps one shared scales record in gblOptions. It is created on the first call with type
    ''' ScalesPort, and later calls refresh that same object from the stored ScalesPort record
    ''' through CopyFromRec. The reference in gblOptions.objScaleDevice therefore never changes
    ''' after the first call.
    ''' </summary>
    Public Sub InitScaleDevice()

        If gblOptions.objScaleDevice Is Nothing Then
            gblOptions.objScaleDevice = New cExternalDevicesRec
            gblOptions.objScaleDevice.m_eDeviceType = cExternalDevicesRec.eDeviceType.ScalesPort
        End If

        Dim objExtDev As New cExternalDevices()
        gblOptions.objScaleDevice.CopyFromRec(objExtDev.GetDeviceRec(cExternalDevicesRec.eDeviceType.ScalesPort))

    End Sub

#End Region
#Region "Log Debug Info"

    ''' <summary>
    ''' Builds a multi-line snapshot of engine state (time, info, place, terminal, key, mode, key
    ''' handling counters, clerk, security, transaction and journal) and adds it to the custom trace
    ''' of UnhandledExceptionManager. Info, company, location, terminal and key lines are left out
    ''' when missing. Clerk, security, transaction and journal are written as NULL instead, so those
    ''' four lines are always present.
    ''' </summary>
    Public Sub LogDebug(ByRef objJournal As CustomControl.CustomJournal,
                        ByRef objtrans As cTransaction,
                        ByRef objKey As cButton, szAddInfo As String)

        Dim szMessage As String
        ' The time is the short time string followed by seconds and milliseconds padded to 2 and 3
        ' digits. For example, 14:05 then :07 then .042 gives 14:05:07.042 when the short time has
        ' no seconds. DateTime.Now is read three times, so the parts can come from different
        ' instants.
        szMessage = "Time: " & DateTime.Now.ToShortTimeString &
            ":" & DateTime.Now.Second.ToString.PadLeft(2, "0"c) &
            "." & DateTime.Now.Millisecond.ToString.PadLeft(3, "0"c) & vbNewLine

        ' szAddInfo is read with .Length, so it must not be Nothing; pass String.Empty when there
        ' is no extra info.
        If szAddInfo.Length > 0 Then
            szMessage &= ("Info: " & szAddInfo & vbNewLine)
        End If

        If Not m_szCompanyDescription Is Nothing Then
            szMessage &= ("Company: " & m_szCompanyDescription & vbNewLine)
        End If
        If Not m_szLocationDescription Is Nothing Then
            szMessage &= ("Location: " & m_szLocationDescription & vbNewLine)
        End If
        If Not gblOptions.cThisECR Is Nothing Then
            szMessage &= ("Terminal: " & gblOptions.cThisECR.EcrNo & vbNewLine)
        End If
        If Not objKey Is Nothing Then
            szMessage &= ("Key: " & objKey.KeyText & " Type: " & objKey.KeyType & " Offset: " & objKey.KeyOffset & vbNewLine)
        End If

        szMessage &= ("Mode: " & CurrentMode.ToString & vbNewLine)
        szMessage &= ("HandleKeyCount: " & m_lHandleKeyCount & vbNewLine)
        szMessage &= ("ProcessingKeyboardInput: " & ProcessingKeyboardInput & vbNewLine)
        szMessage &= ("ProcessingPaymentCount: " & ProcessingPaymentCount & vbNewLine)

        If Not gblOptions.objCurrentClerk Is Nothing Then
            szMessage &= ("Clerk: " & gblOptions.objCurrentClerk.ClerkNumberAndName & vbNewLine)
        Else
            szMessage &= ("Clerk: NULL" & vbNewLine)
        End If

        If Not gblOptions.objClerkSecurity Is Nothing Then
            szMessage &= ("Clerk Security: " & gblOptions.objClerkSecurity.m_lSecurityLevel & vbNewLine)
        Else
            szMessage &= ("Clerk Security: NULL" & vbNewLine)
        End If

        If Not objtrans Is Nothing Then
            szMessage &= ("Trans: " & objtrans.TransactionGUID & " Offset: " & objtrans.Offset & " Type: " & objtrans.TrackType & vbNewLine)

        Else
            szMessage &= ("Trans: NULL" & vbNewLine)
        End If

        If Not objJournal Is Nothing Then
            szMessage &= ("Journal: OK" & vbNewLine)
        Else
            szMessage &= ("Journal: NULL" & vbNewLine)
        End If
        UnhandledExceptionManager.AddCustomTrace(szMessage)

    End Sub

#End Region



    ''' <summary>
    ''' Asks for a clerk by sign-on code, card or finger, titled szTitle when it is not empty. The
    ''' code entered, the way it was entered and the dialog result come back through the ByRef
    ''' arguments; the clerk is returned only when the dialog ended with OK.
    ''' </summary>
    Private Function GetClerkID(ByRef lClerkNo As Long, ByRef eLogonType As cClerkRec.eLogonType, ByRef eResult As System.Windows.Forms.DialogResult, ByVal szTitle As String) As cClerkRec
        Dim objClerk As cClerkRec = Nothing
        Dim objClerkEntry As New frmClerkEntry

        If szTitle IsNot Nothing AndAlso szTitle.Length > 0 Then objClerkEntry.Title = szTitle
        objClerkEntry.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        objClerkEntry.ShowDialog(m_ObjBaseForm)

        eResult = objClerkEntry.DialogResult
        ' lClerkNo is set from the form whatever the result, and eLogonType is always eClerkNumber
        ' here. Only the returned clerk depends on the result being OK.
        lClerkNo = objClerkEntry.ClerkID
        eLogonType = cClerkRec.eLogonType.eClerkNumber
        If eResult = System.Windows.Forms.DialogResult.OK Then objClerk = objClerkEntry.ClerkEntered

        ' The form is disposed only after all its values have been read.
        objClerkEntry.Dispose()
        Return objClerk
    End Function

    ''' <summary>
    ''' Offers the prompt group of a PLU (or iUsePromptGroup when a key names one) and returns the
    ''' item picked, or Nothing when there is no group, nothing to offer, no one to ask or no pick.
    ''' bOfferPromptGroup False skips the offer.
    ''' </summary>
    Private Function CheckUpSelling(ByRef objTrans As cTransaction, ByVal objPluRec As cPluRec, ByVal bOfferPromptGroup As Boolean, ByVal iModifierNo As Integer,
                                    ByVal iUsePromptGroup As Integer, ByVal bUnattended As Boolean) As cPrompGroupsDetail.cPrompGroupsDetailRec
        ' The dialog is skipped for an unattended terminal, a False bOfferPromptGroup, or a
        ' missing PLU or transaction.
        If bUnattended OrElse bOfferPromptGroup = False OrElse objPluRec Is Nothing OrElse objTrans Is Nothing Then Return Nothing

        Dim lPromptGroup As Long = objPluRec.m_lPromptGroup
        ' A positive iUsePromptGroup overrides the PLU's group: PLU group 4 with iUsePromptGroup 7
        ' shows group 7, and both 0 returns Nothing.
        If iUsePromptGroup > 0 Then lPromptGroup = iUsePromptGroup
        If lPromptGroup < 1 Then Return Nothing

        Dim objPromptRec As cPrompGroupsHead.cPrompGroupsHeadRec = m_rstPromptGroupHead.FindCache(lPromptGroup)
        If objPromptRec Is Nothing Then Return Nothing

        Dim objSelected As cPrompGroupsDetail.cPrompGroupsDetailRec = Nothing
        Dim frmPrompt As New frmPromptGroupMsgBox(objPromptRec, objTrans.ActiveCondiment.MainPluKey, objPluRec, objTrans)
        ' A group with no buttons available for this PLU shows nothing and returns Nothing; the
        ' form is disposed either way.
        If frmPrompt.AvailableButtons > 0 Then
            frmPrompt.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
            frmPrompt.ShowDialog(m_ObjBaseForm)
            If frmPrompt.DialogResult = System.Windows.Forms.DialogResult.OK Then objSelected = frmPrompt.SelectedItem
        End If
        frmPrompt.Dispose()
        Return objSelected
    End Function

    ''' <summary>
    ''' Offers a media's prompt group before it is taken and returns the item picked, or Nothing.
    ''' </summary>
    Private Function CheckMediaPromptGroups(ByRef objTrans As cTransaction, ByVal objMediaRec As cMediaRec, ByVal bUnattended As Boolean) As cMediaPrompGroupsDetail.cMediaPrompGroupsDetailRec
        ' Media groups have no override. Only the media's own m_lPromptGroup is used, and a value
        ' below 1 means there is no group.
        If bUnattended OrElse objMediaRec Is Nothing OrElse objMediaRec.m_lPromptGroup < 1 Then Return Nothing

        Dim objPromptRec As cMediaPrompGroupsHead.cMediaPrompGroupsHeadRec = m_rstMediaPromptGroupHead.FindCache(objMediaRec.m_lPromptGroup)
        If objPromptRec Is Nothing Then Return Nothing

        Dim objSelected As cMediaPrompGroupsDetail.cMediaPrompGroupsDetailRec = Nothing
        Dim frmPrompt As New frmMediaPromptGroupMsgBox(objPromptRec, objMediaRec)
        If frmPrompt.AvailableButtons > 0 Then
            frmPrompt.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
            frmPrompt.ShowDialog(m_ObjBaseForm)
            If frmPrompt.DialogResult = System.Windows.Forms.DialogResult.OK Then objSelected = frmPrompt.SelectedItem
        End If
        frmPrompt.Dispose()
        Return objSelected
    End Function
End Class
