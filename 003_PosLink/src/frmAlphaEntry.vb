' Popup that collects an alphanumeric entry, either typed on the on-screen KeyPadControl1 keypad
' or supplied by card readers, wedges and a PED port through a cKeyboardInput instance. A
' constructor or an Init method chooses the keypad layout, theme and mouse rotation from the
' per-ECR record and global options. When a swipe type is set and device comms exist, the
' constructor opens the keyboard instance and, in some comms modes, a PED port. Keys and wedge
' data feed the keypad, while card data is classified by cMagCardConfig and handed to
' GetSwipeTypeError. Enter/OK or Cancel sets ReturnString before CloseForm releases the devices.
Imports CustomControl
Imports CustomControl.Keypad
Imports EposDatabase
Public Class frmAlphaEntry
    Inherits frmPopupBase
    ''' <summary>
    ''' Set only through the MaxEntryLength property. SetMaxEntryLength and the constructors change
    ''' the keypad's limit without touching this field, so the getter can disagree with the keypad.
    ''' </summary>
    Private m_iMaxStringLen As Integer
    ''' <summary>
    ''' Starts at 0 and is passed to GetSwipeTypeError with each card read. Nothing else in this
    ''' form assigns it.
    ''' </summary>
    Private m_lLoyaltySchemeNo As Long = 0
    ''' <summary>
    ''' Defaults to 1. The quantity dialog is only pre-filled when this is above 1.
    ''' </summary>
    Private m_dQty As Double = 1
    Private m_szKeyPadHiddenText As String = String.Empty
    Private m_bShowFullKeyboard As Boolean
    ''' <summary>
    ''' A non-empty value hides the keypad and shows the text as the prompt with an exit button.
    ''' Setting it back to empty restores the keypad, clears the prompt and removes the exit button.
    ''' Assigning the value already held does nothing, so setting empty on a fresh form leaves the
    ''' constructor's visible keypad as it is.
    ''' </summary>
    Public Property KeyPadHiddenText As String
        Get
            Return m_szKeyPadHiddenText
        End Get
        Set(ByVal Value As String)
            If Value <> m_szKeyPadHiddenText Then
                m_szKeyPadHiddenText = Value
                If m_szKeyPadHiddenText.Length = 0 Then
                    SetVisibleKeyoard(True)
                    Me.Prompt = String.Empty
                    Me.WantExitButton = False
                Else
                    SetVisibleKeyoard(False)
                    Me.Prompt = m_szKeyPadHiddenText
                    Me.WantExitButton = True
                End If
            End If
        End Set
    End Property
    Public ReadOnly Property LoyaltySchemeNo As Long
        Get
            Return m_lLoyaltySchemeNo
        End Get
    End Property
    Public Property Quantity As Double
        Get
            Return (m_dQty)
        End Get
        Set(ByVal Value As Double)
            m_dQty = Value
        End Set
    End Property
    Public Property DecimalPlaces As Integer
        Get
            Return KeyPadControl1.DecimalPlaces
        End Get
        Set(ByVal value As Integer)
            KeyPadControl1.DecimalPlaces = value
        End Set
    End Property
    Public Sub SetValue(szVal As String)
        KeyPadControl1.Value = szVal
    End Sub
    ''' <summary>
    ''' Rebuilds the keypad as the alpha layout with backspace after construction. Theme is the
    ''' ECR's own button theme when its UseOwnECRColours flag is set, otherwise the global default.
    ''' With no ECR record, the default theme is used and bRotateMouse stays False.
    ''' </summary>
    Public Sub InitWithBkSpace()
        Dim bRotateMouse As Boolean = False
        Dim theme As fsButton.Themes

        If gblOptions.cThisECR IsNot Nothing Then
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.UseOwnECRColours) Then
                theme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                theme = cGlobalOptions.GetOption.DefaultTheme
            End If
            ' bRotateMouse is only True when the ECR record has the ECRFacingDiffWayToPC flag, and
            ' it is passed straight to the keypad init.
            bRotateMouse = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.ECRFacingDiffWayToPC)
        Else
            theme = cGlobalOptions.GetOption.DefaultTheme
        End If

        KeyPadControl1.InitStandardAlphaLayoutWithBKSpace(lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, bRotateMouse, theme, cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle)
    End Sub
    ''' <summary>
    ''' Same theme and rotation choice as InitWithBkSpace, but the layout also gets a space bar.
    ''' </summary>
    Public Sub InitWithBkSpaceAndSpaceBar()
        Dim bRotateMouse As Boolean = False
        Dim theme As fsButton.Themes

        If gblOptions.cThisECR IsNot Nothing Then
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.UseOwnECRColours) Then
                theme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                theme = cGlobalOptions.GetOption.DefaultTheme
            End If
            bRotateMouse = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.ECRFacingDiffWayToPC)
        Else
            theme = cGlobalOptions.GetOption.DefaultTheme
        End If

        KeyPadControl1.InitStandardAlphaLayoutWithBKSpaceAndSpaceBar(lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, bRotateMouse, theme, cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle)
    End Sub
    ''' <summary>
    ''' Same theme and rotation choice as InitWithBkSpace, but builds the full keyboard layout.
    ''' </summary>
    Public Sub InitFullKeyboard()
        Dim bRotateMouse As Boolean = False
        Dim theme As fsButton.Themes

        If gblOptions.cThisECR IsNot Nothing Then
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.UseOwnECRColours) Then
                theme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                theme = cGlobalOptions.GetOption.DefaultTheme
            End If
            bRotateMouse = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.ECRFacingDiffWayToPC)
        Else
            theme = cGlobalOptions.GetOption.DefaultTheme
        End If

        KeyPadControl1.InitFullKeyboard(lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, bRotateMouse, theme, cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle)
    End Sub
    ''' <summary>
    ''' Places one key and returns it. If the requested row lies beyond the keypad's current Rows,
    ''' Rows is raised to that row first. For example, Rows 4 with row 6 makes Rows 6, while row 3
    ''' leaves Rows at 4.
    ''' </summary>
    Public Function InitKey(ByVal column As Integer, ByVal row As Integer, ByVal color As Color, ByVal visible As Boolean, ByVal buttonType As Keypadkey.enumButtonType, ByVal text As String, ByVal image As Image, ByVal imagePosition As CustomControl.Theme.ImagePosition, ByVal repeat As Boolean, ByVal keyWidth As Integer, szAbcKeyText As String, objItemData As Object, iButtonNo As Integer) As Keypadkey
        If KeyPadControl1.Rows < row Then
            'We need to increase the keypad number of rows cos key being put on is outside known range
            KeyPadControl1.Rows = row
        End If
        Return (KeyPadControl1.InitKey(column, row, color, visible, buttonType, text, image, imagePosition, repeat, keyWidth, szAbcKeyText, objItemData, iButtonNo))
    End Function
    ''' <summary>
    ''' Created with the form but only opened by cKeyboardInput.OpenInstance in a constructor.
    ''' WithEvents wires the OnKeyPress, OnPacketRecieved and OnUnhandledData handlers below.
    ''' </summary>
    Private WithEvents m_objKeyboardInstance As New cKeyboardInput.cKeyboardInstance
    ''' <summary>
    ''' Stays Nothing unless the parameterised constructor finds the instance's MSR comms mode
    ''' matches. CloseForm closes it and clears it again.
    ''' </summary>
    Private WithEvents m_objVerifoneMSR As cMagSwipeVerifonePort = Nothing
    ''' <summary>
    ''' Reading Text returns ReturnString rather than the caption, so it yields the entered value.
    ''' Writing sets the base Text and also preloads the keypad value, skipping that step for
    ''' Nothing or before the keypad exists.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return ReturnString
        End Get
        Set(ByVal Value As String)
            MyBase.Text = Value
            If Value IsNot Nothing AndAlso KeyPadControl1 IsNot Nothing Then
                KeyPadControl1.Value = Value
            End If
        End Set
    End Property
    '*-----------------------------------------------------------------------------------------
    Public Property MaxValue() As Int64
        Get
            Return (KeyPadControl1.MaxValue)
        End Get
        Set(ByVal Value As Int64)
            KeyPadControl1.MaxValue = Value
        End Set
    End Property
    '*-----------------------------------------------------------
    Public Property PasswordStyle() As Boolean
        Get
            Return (KeyPadControl1.Password)
        End Get
        Set(ByVal Value As Boolean)
            KeyPadControl1.Password = Value
        End Set
    End Property
    Private Sub KeyPadControl1_OnButton(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton
        'Some button pressed
        ResetActivity()
    End Sub
    Private Sub KeyPadControl1_OnButtonCancel(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonCancel
        ' Cancel reports "0" rather than an empty string.
        ReturnString = "0"
        CloseForm(DialogResult.Cancel)
    End Sub
    Private Sub KeyPadControl1_OnButtonEnter(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonEnter
        ' Enter takes whatever the keypad currently holds, with no length or content check here.
        ReturnString = KeyPadControl1.Value
        CloseForm(DialogResult.OK)
    End Sub

    ''' <summary>
    ''' The form's own OK and Cancel buttons return the same results as the keypad's Enter and
    ''' Cancel keys.
    ''' </summary>
    Private Sub frmTableEntry_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        ReturnString = "0"
        CloseForm(DialogResult.Cancel)
    End Sub
    Private Sub frmTableEntry_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        ReturnString = KeyPadControl1.Value
        CloseForm(DialogResult.OK)
    End Sub
    ''' <summary>
    ''' Parameterless constructor. It reads global options directly, without the OptionsInitalized
    ''' check the other constructor makes, and never opens the PED port.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        m_bShowFullKeyboard = False
        ' Add any initialization after the InitializeComponent() call.
        Dim theme As fsButton.Themes
        Dim bRotateMouse As Boolean = False
        SetVisibleKeyoard(True)

        If gblOptions.cThisECR IsNot Nothing Then
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.UseOwnECRColours) Then
                theme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                theme = cGlobalOptions.GetOption.DefaultTheme
            End If
            bRotateMouse = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.ECRFacingDiffWayToPC)
        Else
            theme = cGlobalOptions.GetOption.DefaultTheme
        End If

        ' m_bShowFullKeyboard was set False above, so this builds the standard alpha layout with
        ' ESC-as-backspace off.
        If Not m_bShowFullKeyboard Then
            KeyPadControl1.InitStandardAlphaLayout(lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, bRotateMouse, theme, cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle, False)
        Else
            KeyPadControl1.InitFullKeyboard(lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, bRotateMouse, theme, cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle)
        End If

        ' Only opens the keyboard instance if the base swipe type, which this constructor does not
        ' set, is not None.
        If (MyBase.m_eSwipeType <> cMagCardConfig.eNumCardTypes.None) AndAlso cKeyboardInput.HasAnyDeviceComms Then
            cKeyboardInput.OpenInstance(gblOptions.cThisECR, Me, m_objKeyboardInstance, True)
        End If
    End Sub
    ''' <summary>
    ''' Messages go first to the keyboard instance while it is open, so device input can be claimed
    ''' there. Only unclaimed messages reach the base form, and exceptions from that base handling
    ''' are caught and discarded.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Dim bHandled As Boolean = False
        If (Not m_objKeyboardInstance Is Nothing) AndAlso m_objKeyboardInstance.InstanceOpened Then
            bHandled = m_objKeyboardInstance.WndProc(m)
        End If
        If Not bHandled Then
            Try
                MyBase.WndProc(m)
            Catch ex As Exception
            End Try
        End If
    End Sub
    Private Sub SetVisibleKeyoard(ByVal bVisible As Boolean)
        KeyPadControl1.Visible = bVisible
    End Sub
    ''' <summary>
    ''' Changes only the keypad's limit, not m_iMaxStringLen.
    ''' </summary>
    Public Sub SetMaxEntryLength(ByVal iMaxLen As Integer)
        KeyPadControl1.MaxEntryLength = iMaxLen
    End Sub

    ''' <summary>
    ''' Main constructor. Without initialised global options it sets AutoCloseTimeOut to 0 and falls
    ''' back to light grey buttons, black text and cFonts defaults. Layout precedence is the GiveX
    ''' card type first, then full keyboard, then space bar, then the plain alpha layout.
    ''' </summary>
    Public Sub New(ByVal szTitle As String, ByVal SwipeType As cMagCardConfig.eNumCardTypes, ByVal iMaxEntryLength As Integer, ByVal bShowQtyButton As Boolean, ByVal bAddSpace As Boolean, Optional ByVal bESCIsBackSpace As Boolean = False, Optional ByVal bShowFullKeyboard As Boolean = False)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_bShowFullKeyboard = bShowFullKeyboard
        If cGlobalOptions.OptionsInitalized Then
            AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        Else
            AutoCloseTimeOut = 0
        End If

        SetVisibleKeyoard(True)
        Me.Title = szTitle
        ' Must be stored before the swipe check at the end, which reads it through MyBase.
        m_eSwipeType = SwipeType
        Dim theme As fsButton.Themes
        Dim bRotateMouse As Boolean = False

        If gblOptions.cThisECR IsNot Nothing Then
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.UseOwnECRColours) Then
                theme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                theme = cGlobalOptions.GetOption.DefaultTheme
            End If
            bRotateMouse = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.ECRFacingDiffWayToPC)
        Else
            If cGlobalOptions.OptionsInitalized Then
                theme = cGlobalOptions.GetOption.DefaultTheme
            End If
        End If

        If cGlobalOptions.OptionsInitalized Then
            ' A GiveX swipe type overrides bShowFullKeyboard and bAddSpace.
            If SwipeType = cMagCardConfig.eNumCardTypes.GiveX Then
                'GiveX has a random alphanmeric code
                KeyPadControl1.InitStandardAlphaLayoutForGivex(lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, bRotateMouse, theme, cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle)
            Else
                If m_bShowFullKeyboard Then
                    KeyPadControl1.InitFullKeyboard(lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, bRotateMouse, theme, cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle)
                ElseIf bAddSpace Then
                    KeyPadControl1.InitStandardAlphaLayoutWithBKSpaceAndSpaceBar(lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, bRotateMouse, theme, cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle)
                Else
                    ' bESCIsBackSpace reaches the keypad only on this branch; the fallback branch
                    ' without options always passes False.
                    KeyPadControl1.InitStandardAlphaLayout(lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, bRotateMouse, theme, cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle, bESCIsBackSpace)
                End If
            End If
        Else
            If m_bShowFullKeyboard Then
                KeyPadControl1.InitFullKeyboard(lblDisplay, Color.LightGray, Color.Black, bRotateMouse, theme, cFonts.DefaultFontName(), cFonts.DefaultFontSize, FontStyle.Regular)
            ElseIf bAddSpace Then
                KeyPadControl1.InitStandardAlphaLayoutWithBKSpaceAndSpaceBar(lblDisplay, Color.LightGray, Color.Black, bRotateMouse, theme, cFonts.DefaultFontName(), cFonts.DefaultFontSize, FontStyle.Regular)
            Else
                KeyPadControl1.InitStandardAlphaLayout(lblDisplay, Color.LightGray, Color.Black, bRotateMouse, theme, cFonts.DefaultFontName(), cFonts.DefaultFontSize, FontStyle.Regular, False)
            End If
        End If
        ' The limit is applied after whichever layout init ran.
        SetMaxEntryLength(iMaxEntryLength)
        SetVisibleKeyoard(True)

        If (MyBase.m_eSwipeType <> cMagCardConfig.eNumCardTypes.None) AndAlso cKeyboardInput.HasAnyDeviceComms Then
            cKeyboardInput.OpenInstance(gblOptions.cThisECR, Me, m_objKeyboardInstance, True)
            ' The PED port is opened with the title, the base swipe text, a fixed thank-you line
            ' and the app path. Its events then drive the handlers near the end of the class.
            If m_objKeyboardInstance.MSRCommsMode = cExternalDevicesRec.eCommsMode.Verifone Then
                m_objVerifoneMSR = New cMagSwipeVerifonePort
                m_objVerifoneMSR.OpenPort(szTitle, m_szSwipeText, _
                                          "Thank You", gblOptions.szAppPath)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Setter stores the value and pushes it to the keypad, keeping the field and the keypad in
    ''' step.
    ''' </summary>
    Public Property MaxEntryLength() As Integer
        Get
            Return m_iMaxStringLen
        End Get
        Set(ByVal Value As Integer)
            m_iMaxStringLen = Value
            SetMaxEntryLength(m_iMaxStringLen)
        End Set
    End Property
    ''' <summary>
    ''' Every form keypress is marked handled and resets the inactivity timer. The keypress is then
    ''' forwarded to the keyboard instance through AddData instead of being typed here.
    ''' </summary>
    Private Sub m_Keyhandler_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        e.Handled = True
        ResetActivity()

        If (Not m_objKeyboardInstance Is Nothing) Then
            m_objKeyboardInstance.AddData(e)
        End If
    End Sub
    ''' <summary>
    ''' A right click pastes clipboard text. If the keyboard instance is open, the text goes through
    ''' ProcessString like device input; otherwise it replaces the keypad value. Empty or missing
    ''' clipboard text does nothing.
    ''' </summary>
    Private Sub frmEntry_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If e.Button = MouseButtons.Right Then
            Dim szSomeText As String = Clipboard.GetText
            If Not szSomeText Is Nothing AndAlso szSomeText.Length > 0 Then
                If (Not m_objKeyboardInstance Is Nothing) Then
                    If m_objKeyboardInstance.InstanceOpened Then
                        m_objKeyboardInstance.ProcessString(szSomeText)
                    Else
                        If Not KeyPadControl1 Is Nothing Then
                            KeyPadControl1.Value = szSomeText
                        End If
                    End If
                Else
                    If Not KeyPadControl1 Is Nothing Then
                        KeyPadControl1.Value = szSomeText
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Characters the keyboard instance passes back as keypresses are typed into the keypad, and
    ''' each one counts as activity.
    ''' </summary>
    Private Sub m_Keyhandler_OnKeyPress(ByVal sender As Object, ByVal e As cKeyboardWedge.WedgeKeyPressEventArgs) Handles m_objKeyboardInstance.OnKeyPress
        Me.ResetActivity()
        KeyPadControl1.HandleChar(e.GetChar)
    End Sub
    ''' <summary>
    ''' Records the packet's reader type as the entry method and resets m_eSwipeTypeUsed to None.
    ''' Packets are only processed when a swipe type is expected and the packet is not a barcode.
    ''' ReturnString is then reset to "0" and tracks 1 to 3 are classified with no forced card type.
    ''' The result, the expected swipe type, the packet and the keypad all go to GetSwipeTypeError.
    ''' </summary>
    Private Sub m_Keyhandler_OnPacketRecieved(ByVal sender As Object, ByVal e As cKeyboardWedge.PacketRecievedEventArgs) Handles m_objKeyboardInstance.OnPacketRecieved
        ResetActivity()
        Dim szErrorMessage As String
        Dim objClerk As cClerk
        Dim szClerkNo As String = String.Empty

        m_eSwipeTypeUsed = cKeyboardWedge.ReaderTypes.None
        m_eEntryMethod = e.SwipeType
        If MyBase.m_eSwipeType <> cMagCardConfig.eNumCardTypes.None AndAlso e.SwipeType <> cKeyboardWedge.ReaderTypes.BarCode Then
            ReturnString = "0"
            szErrorMessage = String.Empty

            objClerk = New cClerk

            Dim objCardConfig As New cMagCardConfig
            Dim objCheckCardReturn As cMagCardConfig.cGetCardTypeResult

            objCheckCardReturn = objCardConfig.GetCardType(gblOptions.szAppPath, e.SwipeType, e.TrackData(1), _
                                                           e.TrackData(2), e.TrackData(3), gblOptions.cThisECR, cMagCardConfig.eNumCardTypes.None)
            GetSwipeTypeError(MyBase.m_eSwipeType, szErrorMessage, objCheckCardReturn.m_eCardType, objCardConfig, Me.m_lLoyaltySchemeNo, e, szClerkNo, KeyPadControl1)
        End If
    End Sub
    ''' <summary>
    ''' Stops this popup's timer while the child entry dialog is open, so it cannot auto-close
    ''' underneath it. Quantity changes only on OK, to the child's ReturnValue.
    ''' </summary>
    Private Sub KeyPadControl1_OnButtonQuantity(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonQuantity
        Dim objQty As New frmEntry("Enter Quantity", cMagCardConfig.eNumCardTypes.None, 2, False, False, String.Empty)

        If Quantity > 1 Then
            objQty.Text = Quantity.ToString
        End If
        Me.TimerEnabled = False
        objQty.ShowDialog()
        Me.TimerEnabled = True

        If objQty.DialogResult = DialogResult.OK Then
            Quantity = objQty.ReturnValue
        End If
        objQty.Dispose()
        objQty = Nothing
    End Sub
    ''' <summary>
    ''' Releases devices before the base close. The PED port is closed and cleared, and the keyboard
    ''' instance is closed whenever a swipe type is set, the same condition under which the
    ''' constructors may have opened it.
    ''' </summary>
    Public Overrides Sub CloseForm(ByVal objResult As DialogResult)

        If (Not m_objVerifoneMSR Is Nothing) Then
            m_objVerifoneMSR.ClosePort()
            m_objVerifoneMSR = Nothing
        End If
        If (MyBase.m_eSwipeType <> cMagCardConfig.eNumCardTypes.None) Then
            cKeyboardInput.CloseInstance(m_objKeyboardInstance)
        End If

        MyBase.CloseForm(objResult)
    End Sub
    ''' <summary>
    ''' Data the keyboard instance could not interpret is passed to the keypad as typed input.
    ''' </summary>
    Private Sub m_Keyhandler_OnUnhandledData(ByVal sender As Object, ByVal e As cKeyboardWedge.UnHandledDataEventArgs) Handles m_objKeyboardInstance.OnUnhandledData
        Me.KeyPadControl1.HandleChar(e.UnhandledData)
    End Sub
    ''' <summary>
    ''' Card data from the PED port is wrapped in a PacketRecievedEventArgs carrying the card string
    ''' with empty other fields. The tracks are then read back from that wrapper, so PED swipes
    ''' follow the same classify-and-dispatch steps as wedge packets.
    ''' </summary>
    Private Sub m_objVerifoneMSR_OnCardDataRecieved(ByVal sender As Object, ByVal e As cMagSwipeVerifonePort.MagSwipeEventArgs) Handles m_objVerifoneMSR.OnCardDataRecieved
        ResetActivity()
        Dim szErrorMessage As String
        Dim szClerkNo As String = String.Empty
        Dim objCardConfig As cMagCardConfig

        m_eSwipeTypeUsed = cKeyboardWedge.ReaderTypes.None
        m_eEntryMethod = cKeyboardWedge.ReaderTypes.Verifone
        If MyBase.m_eSwipeType <> cMagCardConfig.eNumCardTypes.None Then
            Dim objPacket As New cKeyboardWedge.PacketRecievedEventArgs( _
                cKeyboardWedge.ReaderTypes.Verifone, _
                "", e.CardString, "")
            'building of card string
            ReturnString = "0"
            szErrorMessage = String.Empty

            objCardConfig = New cMagCardConfig

            Dim objCheckCardReturn As cMagCardConfig.cGetCardTypeResult

            objCheckCardReturn = objCardConfig.GetCardType(gblOptions.szAppPath, objPacket.SwipeType, objPacket.TrackData(1), _
                objPacket.TrackData(2), objPacket.TrackData(3), gblOptions.cThisECR, cMagCardConfig.eNumCardTypes.None)
            GetSwipeTypeError(MyBase.m_eSwipeType, szErrorMessage, objCheckCardReturn.m_eCardType, objCardConfig, Me.m_lLoyaltySchemeNo, objPacket, szClerkNo, KeyPadControl1)
        End If
    End Sub
    ''' <summary>
    ''' A cancel on the PED closes the popup as cancelled with "0", the same as the keypad's Cancel.
    ''' </summary>
    Private Sub m_objVerifoneMSR_OnPedCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_objVerifoneMSR.OnPedCancelPressed
        ReturnString = "0"
        CloseForm(DialogResult.Cancel)
    End Sub
    ''' <summary>
    ''' A PED timeout is treated exactly like a PED cancel.
    ''' </summary>
    Private Sub m_objVerifoneMSR_OnPedTimeout(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_objVerifoneMSR.OnPedTimeout
        ReturnString = "0"
        CloseForm(DialogResult.Cancel)
    End Sub
    ''' <summary>
    ''' Progress text from the PED replaces the popup title while the card is being read.
    ''' </summary>
    Private Sub m_objVerifoneMSR_OnProgressMessageRecieved(ByVal sender As Object, ByVal e As cMagSwipeVerifonePort.ProgressMessageEventArgs) Handles m_objVerifoneMSR.OnProgressMessageRecieved
        Me.Title = e.MessageString
    End Sub
    '*-----------------------------------------------------------------------------------
    Private Sub InputKeyboard1_OnButtonEnter(ByVal sender As Object, ByVal e As CustomControl.OnScreenKeyboard.OnButtonEventArgs)
        ' Returns the display label's text, not KeyPadControl1.Value.
        ReturnString = lblDisplay.Text
        CloseForm(DialogResult.OK)
    End Sub
End Class
