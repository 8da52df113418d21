' Applies colours, fonts, themes and timeouts from the global options to the engine's on-screen
' controls: the base form, keypads, menu pads, status bars and table plan. Each SafeInit routine
' first checks whether a cross-thread call is needed. If so, it re-enters itself through a
' delegate passed to the control's Invoke; otherwise it writes the properties directly.
' InitLayoutFonts runs these routines in a fixed sequence after an optional rear display setting.
' The same partial class also holds a call that sends the router address to the NoIP interface,
' and a check that combines the Windows Update service state with registry policy values.
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports System.Xml.Serialization
Imports System.Net.Mail

Imports PosLink.mainModule

Imports CustomControl.cImageCache

Partial Public Class cEposEngine
    Inherits cEngineBase

    ''' <summary>
    ''' Copies seven status colours, two inactivity timeouts and the default font name, size and
    ''' style onto the table plan. When called from a non-UI thread it re-enters itself via Invoke,
    ''' so every property write happens on the control's own thread. A null table plan makes the
    ''' call a no-op.
    ''' </summary>
    Public Sub SafeInitTablePlanLayoutFonts()
        Dim objTablePlan As CustomControl.TablePlan 'convenience
        ' Reads the field once, so the null test and the property writes below all use the same
        ' reference.
        objTablePlan = m_objTablePlan

        If objTablePlan IsNot Nothing Then
            If objTablePlan.InvokeRequired Then
                Dim d As New DelegateSafeInitTablePlanLayoutFonts(AddressOf Me.SafeInitTablePlanLayoutFonts)
                Try
                    ' Control.Invoke is synchronous, so the caller only continues once the
                    ' settings have been applied. A failure is handed to DoAssert instead of
                    ' propagating.
                    objTablePlan.Invoke(d)
                Catch ex As Exception
                    DoAssert(ex)
                End Try
            Else
                objTablePlan.Status_NotOpenColour = EposDatabase.cGlobalOptions.GetOption.m_TableStatus1Colour
                objTablePlan.Status_StoredColour = EposDatabase.cGlobalOptions.GetOption.m_TableStatus2Colour
                objTablePlan.Status_StoredWithItemsColour = EposDatabase.cGlobalOptions.GetOption.m_TableStatus5Colour
                objTablePlan.Status_BillPrintedColour = EposDatabase.cGlobalOptions.GetOption.m_TableStatus3Colour
                objTablePlan.Status_InUseColour = EposDatabase.cGlobalOptions.GetOption.m_TableStatus4Colour
                objTablePlan.Status_FlashColour = EposDatabase.cGlobalOptions.GetOption.m_TableStatusFlashColour
                objTablePlan.Status_HoldingColour = EposDatabase.cGlobalOptions.GetOption.m_TableStatusHoldColour
                objTablePlan.InactivityMainTimeout = EposDatabase.cGlobalOptions.GetOption.m_TableInactivityMain
                objTablePlan.InactivityBillTimeout = EposDatabase.cGlobalOptions.GetOption.m_TableInactivityBill
                objTablePlan.TableFontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
                objTablePlan.TableFontSize = GetDefaultFontSize()
                objTablePlan.TableFontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the keypad gap, default button colour and theme, then restyles every button returned by
    ''' GetKeys(1) and repaints. A null keypad makes the call a no-op, and a cross-thread call is
    ''' marshalled through Invoke.
    ''' </summary>
    Public Sub SafeInitKeypadLayoutFonts()
        If m_ObjKeyPad Is Nothing Then
            Exit Sub
        End If

        If m_ObjKeyPad.InvokeRequired Then
            Dim d As New DelegateSafeInitKeypadLayoutFonts(AddressOf Me.SafeInitKeypadLayoutFonts)
            Try
                m_ObjKeyPad.Invoke(d)
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else
            m_ObjKeyPad.KeyGap = KeyGap
            m_ObjKeyPad.DefaultButtonColor = EposDatabase.cGlobalOptions.GetOption.m_ButtonColour
            m_ObjKeyPad.KeyboardTheme = mainModule.gblOptions.cThisECR.ButtonTheme

            Dim objKeys As Hashtable = m_ObjKeyPad.GetKeys(1)
            If objKeys IsNot Nothing Then
                ' The try wraps the whole loop, so an exception on one key skips the remaining
                ' keys, but SafeInvalidate below still runs.
                Try
                    Dim de As IDictionaryEnumerator = objKeys.GetEnumerator()
                    Dim objKey As CustomControl.KeyboardControl.cButton
                    While de.MoveNext()
                        Dim e As System.Collections.DictionaryEntry = CType(de.Current, System.Collections.DictionaryEntry)
                        objKey = CType(e.Value, CustomControl.KeyboardControl.cButton)
                        If objKey IsNot Nothing Then
                            ' Keys whose KeyOffset is 12 or 1 keep their own button colour; for
                            ' example, offset 12 makes the test false and the colour is left
                            ' alone. Text colour and font are still applied to those keys.
                            If objKey.KeyOffset <> 12 And objKey.KeyOffset <> 1 Then
                                objKey.ButtonColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonColour
                            End If
                            objKey.TextColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour
                            objKey.FontSize = GetDefaultFontSize()
                            objKey.FontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
                            objKey.FontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
                        End If
                    End While
                Catch ex As Exception
                    DoAssert(ex)
                End Try
            End If
            ' Repaints once after all key changes, rather than once per key.
            m_ObjKeyPad.SafeInvalidate()
        End If
    End Sub

    ''' <summary>
    ''' Sets the menu pad theme, font and text colour at pad level, then pushes only the theme
    ''' colour and theme onto each key. Per-key fonts are not touched here.
    ''' </summary>
    Private Sub SafeInitMenuPadLayoutFonts()
        If m_objMenuPad Is Nothing Then
            Exit Sub
        End If

        If m_objMenuPad.InvokeRequired Then
            Dim d As New DelegateSafeInitMenuPadLayoutFonts(AddressOf Me.SafeInitMenuPadLayoutFonts)
            Try
                m_objMenuPad.Invoke(d)
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else
            m_objMenuPad.ButtonTheme = gblOptions.cThisECR.ButtonTheme
            m_objMenuPad.FontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
            m_objMenuPad.FontSize = GetDefaultFontSize()
            m_objMenuPad.FontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
            m_objMenuPad.ForeColor = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour

            ' Suspends drawing while keys are restyled. The catch inside the try makes sure a
            ' failing key cannot skip the matching ResumeUpdate.
            m_objMenuPad.SuspendUpdate()

            If m_objMenuPad.GetKeys IsNot Nothing Then
                Dim objKey As CustomControl.Keypad.Keypadkey
                Try
                    Dim de As IDictionaryEnumerator = m_objMenuPad.GetKeys.GetEnumerator()

                    While de.MoveNext()
                        Dim e As System.Collections.DictionaryEntry = CType(de.Current, System.Collections.DictionaryEntry)
                        objKey = CType(e.Value, CustomControl.Keypad.Keypadkey)
                        If objKey IsNot Nothing Then
                            objKey.fsThemeColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonColour
                            objKey.fsTheme = gblOptions.cThisECR.ButtonTheme
                        End If
                    End While
                Catch ex As Exception
                    DoAssert(ex)
                End Try
            End If
            m_objMenuPad.ResumeUpdate()
        End If
    End Sub

    ''' <summary>
    ''' Configures the menu keyboard's title bar, theme, default font, header appearance and key
    ''' gap. It adds a help header button if none exist yet, then restyles every key with the global
    ''' button and text colours and font.
    ''' </summary>
    Private Sub SafeInitNewMenuPadLayoutFonts()

        If m_objNewMenu Is Nothing Then
            Exit Sub
        End If

        If m_objNewMenu.InvokeRequired Then
            Dim d As New DelegateSafeInitNewMenuPadLayoutFonts(AddressOf Me.SafeInitNewMenuPadLayoutFonts)
            Try
                m_objNewMenu.Invoke(d)
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else
            m_objNewMenu.TitleBar = True
            m_objNewMenu.KeyboardTheme = gblOptions.cThisECR.ButtonTheme
            m_objNewMenu.DefaultFontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
            m_objNewMenu.DefaultFontSize = GetDefaultFontSize()
            m_objNewMenu.DefaultFontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
            m_objNewMenu.DefaultFontColor = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour
            m_objNewMenu.KeyGap = KeyGap
            m_objNewMenu.HeaderBackColour = Color.Transparent
            m_objNewMenu.HeaderTextColour = EposDatabase.cGlobalOptions.GetOption.m_HeaderTextColour
            m_objNewMenu.HeaderTheme = EposDatabase.cGlobalOptions.GetOption.DefaultTheme
            m_objNewMenu.HeaderFontName = EposDatabase.cGlobalOptions.GetOption.HeaderFontName
            m_objNewMenu.HeaderFontStyle = EposDatabase.cGlobalOptions.GetOption.m_HeaderFontStyle
            m_objNewMenu.HeaderFontSize = GetHeaderFontSize
            ' Takes the header size from the main keypad, so this routine expects m_ObjKeyPad to
            ' be set when it runs.
            m_objNewMenu.HeaderSize = m_ObjKeyPad.HeaderSize

            ' The help button is only created while the header has no buttons, so repeated calls
            ' to this routine do not add duplicates.
            If m_objNewMenu.HeaderButtonCount = 0 Then
                Dim help As New CustomControl.KeyboardControl.cButton(EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, 2000, 2000, 1, 1, CustomControl.KeyboardControl.cButton.eKeyBoardType.eStandard)
                help.TextColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour
                help.ButtonColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonColour
                help.TextColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour
                help.FontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
                help.FontSize = GetDefaultFontSize()
                help.FontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
                Try
                    ' If the icon cannot be loaded, the error is ignored and the button is still
                    ' added without an image.
                    help.ButtonImage = CustomControl.cImageCache.LoadResource(My.Resources.help_icon)
                Catch ex As Exception

                End Try
                help.ImagePosition = CustomControl.Theme.ImagePosition.ImageCenter
                help.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eWideText
                help.KeyOffset = 10
                help.KeyText = EposDatabase.cUsrTxt.Txt("Help")
                help.KeysRight = 3
                m_objNewMenu.AddHeaderButton(help)
            End If

            ' Unlike the keypad routine, every key here gets the global button colour, with no
            ' KeyOffset exceptions. There is no try, so an exception from a key reaches the
            ' caller.
            Dim objKeys As Hashtable = m_objNewMenu.GetKeys(1)
            If objKeys IsNot Nothing AndAlso objKeys.Count > 0 Then
                Dim de As IDictionaryEnumerator = objKeys.GetEnumerator()
                While de.MoveNext()
                    Dim e As System.Collections.DictionaryEntry = CType(de.Current, System.Collections.DictionaryEntry)
                    Dim objKey As CustomControl.KeyboardControl.cButton = CType(e.Value, CustomControl.KeyboardControl.cButton)

                    objKey.ButtonColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonColour
                    objKey.TextColour = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour
                    objKey.FontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
                    objKey.FontSize = GetDefaultFontSize()
                    objKey.FontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
                End While
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the header background and text colours to the top status bar. The beep setting is
    ''' only changed when an ECR record is loaded; otherwise it keeps its previous value.
    ''' </summary>
    Public Sub SafeInitStatusBarTopLayoutFonts()
        If m_objStatusBarTop Is Nothing Then
            Exit Sub
        End If

        If m_objStatusBarTop.InvokeRequired Then
            Dim d As New DelegateSafeInitStatusBarTopLayoutFonts(AddressOf Me.SafeInitStatusBarTopLayoutFonts)
            Try
                m_objStatusBarTop.Invoke(d)
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else
            m_objStatusBarTop.BackPaneColor1 = EposDatabase.cGlobalOptions.GetOption.m_HeaderBackGround1
            m_objStatusBarTop.ForeColor = EposDatabase.cGlobalOptions.GetOption.m_HeaderTextColour

            If gblOptions.cThisECR IsNot Nothing Then
                m_objStatusBarTop.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.eDisableButtonBeep)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Mirrors the top status bar routine for the bottom bar, using the same header colours and
    ''' beep flag.
    ''' </summary>
    Public Sub SafeInitStatusBarBottomLayoutFonts()
        If m_objStatusBarBottom Is Nothing Then
            Exit Sub
        End If

        If m_objStatusBarBottom.InvokeRequired Then
            Dim d As New DelegateSafeInitStatusBarBottomLayoutFonts(AddressOf Me.SafeInitStatusBarBottomLayoutFonts)
            Try
                m_objStatusBarBottom.Invoke(d)
            Catch ex As Exception
                DoAssert(ex)
            End Try
        Else
            m_objStatusBarBottom.BackPaneColor1 = EposDatabase.cGlobalOptions.GetOption.m_HeaderBackGround1
            m_objStatusBarBottom.ForeColor = EposDatabase.cGlobalOptions.GetOption.m_HeaderTextColour

            If gblOptions.cThisECR IsNot Nothing Then
                m_objStatusBarBottom.BeepDisabled = gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.eDisableButtonBeep)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies the configured screen background colour to the base form. The thread check uses the
    ''' engine's own InvokeRequired, but the delegate is marshalled through the base form's Invoke.
    ''' </summary>
    Public Sub SafeInitBaseFormLayoutFonts()
        If m_ObjBaseForm IsNot Nothing Then
            If Me.InvokeRequired Then
                Dim d As New DelegateSafeInitBaseFormLayoutFonts(AddressOf Me.SafeInitBaseFormLayoutFonts)
                Try
                    m_ObjBaseForm.Invoke(d)
                Catch ex As Exception
                    DoAssert(ex)
                End Try
            Else
                ' Transparent means no background is configured, so the form keeps its current
                ' colour. An error while assigning the colour is ignored.
                If EposDatabase.cGlobalOptions.GetOption.m_ScreenBackgroundColour <> Color.Transparent Then
                    Try
                        m_ObjBaseForm.BackColor = EposDatabase.cGlobalOptions.GetOption.m_ScreenBackgroundColour
                    Catch ex As Exception

                    End Try
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the layout of every screen element in one pass. Each SafeInit call performs its
    ''' own thread check, so this sequence can be started from any thread. It ends by updating the
    ''' IRC location.
    ''' </summary>
    Private Sub InitLayoutFonts()
        Dim objRearDisplaySettings As EposDatabase.cGlobalSettings.cRearDisplaySettings

        ' Small devices skip the rear display setting. On other devices it is only applied when a
        ' rear form exists.
        If m_eDeviceMode <> enumDeviceMode.eSmallDevice Then
            If m_objRearForm IsNot Nothing Then
                objRearDisplaySettings = CType(m_rstGlobalSettings.GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.eRearDisplaySettings), EposDatabase.cGlobalSettings.cRearDisplaySettings)
                m_objRearForm.PictureDelay = objRearDisplaySettings.RearScreenPictureDelay
            End If
        End If

        SafeInitBaseFormLayoutFonts()
        SafeInitKeypadLayoutFonts()
        SafeInitMenuPadLayoutFonts()
        SafeInitNewMenuPadLayoutFonts()
        SafeInitJournalLayoutFonts()
        SafeInitMainKeyboardLayoutFonts()
        SafeInitFunctionBarLayoutFonts()
        SafeInitQuickServiceKeyboardLayoutFonts()
        SafeInitStatusBarTopLayoutFonts()
        SafeInitStatusBarBottomLayoutFonts()
        SafeInitTablePlanKeyLayoutFonts()
        SafeInitTablePlanLayoutFonts()
        UpdateIRCLocation()
    End Sub

    ''' <summary>
    ''' Sends the given router address, together with the stored NoIP interface type, user name,
    ''' password and domain, through m_objNOIPLastResponse.MakeCall.
    ''' </summary>
    Private Sub DoNOIPUpdate(ByVal szRouterIP As String)
        Dim objNOIPService As EposDatabase.cInterfaces.cNoIPInterface
        Dim rstInterface As EposDatabase.cInterfaces

        ' A null or empty router address, or a missing response object, ends the call without
        ' doing anything.
        If (szRouterIP IsNot Nothing) AndAlso (szRouterIP.Length > 0) Then
            If m_objNOIPLastResponse Is Nothing Then
                Exit Sub
            End If
            ' The interface settings are reloaded on every call, so changes to the stored
            ' credentials are picked up without a restart.
            rstInterface = New EposDatabase.cInterfaces
            objNOIPService = CType(rstInterface.GetInterFace(EposDatabase.cInterfaces.eInterfaceType.eNoIPInterface), EposDatabase.cInterfaces.cNoIPInterface)
            If objNOIPService IsNot Nothing Then
                m_objNOIPLastResponse.MakeCall(objNOIPService.InterfaceType, szRouterIP, objNOIPService.UserName, objNOIPService.Password, objNOIPService.Domain)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reports eEnabled only when the wuauserv service is running, NoAutoUpdate is not 1 and
    ''' AUOptions is not 1. Every other case gives eDisabled, so the initial eUnknown is overwritten
    ''' on every path.
    ''' </summary>
    Private Function GetWindowsUpdateStatus() As SoapApis.EposFileImportService.enumWindowsUpdateStatus
        Dim eStatus As SoapApis.EposFileImportService.enumWindowsUpdateStatus = SoapApis.EposFileImportService.enumWindowsUpdateStatus.eUnknown
        Dim objService As New EposDatabase.cWindowsService("wuauserv", "", "", "")

        If objService.ServiceState() = System.ServiceProcess.ServiceControllerStatus.Running Then
            Dim objRegistry As New EposDatabase.cRegestry
            If objRegistry.GetLocalMachineIntVal("SOFTWARE\Microsoft\Windows\CurrentVersion\WindowsUpdate\Auto Update", "NoAutoUpdate") <> 1 Then
                ' For example, a running service with NoAutoUpdate = 0 and AUOptions = 1 fails
                ' this test and yields eDisabled.
                If objRegistry.GetLocalMachineIntVal("SOFTWARE\Microsoft\Windows\CurrentVersion\WindowsUpdate\Auto Update", "AUOptions") <> 1 Then
                    eStatus = SoapApis.EposFileImportService.enumWindowsUpdateStatus.eEnabled
                Else
                    eStatus = SoapApis.EposFileImportService.enumWindowsUpdateStatus.eDisabled
                End If
            Else
                eStatus = SoapApis.EposFileImportService.enumWindowsUpdateStatus.eDisabled
            End If
        Else
            eStatus = SoapApis.EposFileImportService.enumWindowsUpdateStatus.eDisabled
        End If

        Return eStatus
    End Function
End Class
