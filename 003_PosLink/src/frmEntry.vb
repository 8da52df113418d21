' Shows a popup keypad that collects a typed value or, when a card type is requested, a magnetic
' card swipe. Each constructor resolves the button theme and beep setting from the terminal record
' or global options and lays out the keypad; when a swipe is wanted and device comms exist, it
' opens a keyboard-input instance, plus a Verifone port for Ethernet MSR comms. Typed keys, wedge
' keystrokes and pasted text are routed into KeyPadControl1. Enter or OK copies the keypad value
' into ReturnString and closes with OK, while the cancel, PED cancel and PED timeout paths set
' ReturnString to "0" and close with Cancel. Swipe data is classified by cMagCardConfig and handed
' to GetSwipeTypeError, and CloseForm releases the devices before the base form closes.
Option Strict Off
Option Explicit On

Imports CustomControl.Keypad
Imports System.Windows.Forms
Imports CustomControl
Imports EposDatabase

Public Class frmEntry
    Inherits frmPopupBase

    ''' <summary>
    ''' Values are assigned straight to KeyPadControl1.Mask, which compiles only because Option
    ''' Strict is off.
    ''' </summary>
    Enum eMaskOptions
        eNone
        eTime
    End Enum
    Private m_eMaskOptions As eMaskOptions = eMaskOptions.eNone
    ''' <summary>
    ''' Only the MaxEntryLength property writes this field; the constructor sends iMaxEntryLength to
    ''' the keypad directly, so the getter shows only values set through the property.
    ''' </summary>
    Private m_iMaxStringLen As Integer
    ''' <summary>
    ''' Read back through LoyaltySchemeNo; in this class it is only handed to GetSwipeTypeError, by
    ''' both swipe handlers.
    ''' </summary>
    Private m_lLoyaltySchemeNo As Long = 0
    ''' <summary>
    ''' Set only by the user-key button, which closes with OK just as Enter does, so callers read
    ''' UserKeyPressed to tell the two apart.
    ''' </summary>
    Private m_bUserKeyPress As Boolean = False
    ''' <summary>
    ''' Starts at 1; the quantity button prefills its child dialog only when this is above 1.
    ''' </summary>
    Private m_dQty As Double = 1
    ''' <summary>
    ''' A non-empty value replaces the keypad with a prompt and an exit button; see the
    ''' KeyPadHiddenText setter.
    ''' </summary>
    Private m_szKeyPadHiddenText As String = String.Empty
    Private m_bShowQtyButton As Boolean
    Private m_bBeepDisabled As Boolean
    Private m_eButtonTheme As CustomControl.fsButton.Themes
    ''' <summary>
    ''' Created with the form but opened only by a constructor when a swipe is wanted; WndProc and
    ''' the paste handler check InstanceOpened before using it.
    ''' </summary>
    Private WithEvents m_objKeyboardInstance As New cKeyboardInput.cKeyboardInstance
    ''' <summary>
    ''' Created only when the keyboard instance reports Ethernet MSR comms; CloseForm closes it and
    ''' sets it back to Nothing.
    ''' </summary>
    Private WithEvents m_objVerifoneMSR As cMagSwipeVerifonePort = Nothing

    Public Property Mask() As eMaskOptions
        Get
            Return m_eMaskOptions
        End Get
        Set(ByVal eVal As eMaskOptions)
            ' The keypad is updated only when the mask actually changes.
            If eVal <> m_eMaskOptions Then
                m_eMaskOptions = eVal
                KeyPadControl1.Mask = m_eMaskOptions
            End If
        End Set
    End Property

    Public Property KeyPadHiddenText() As String
        Get
            Return m_szKeyPadHiddenText
        End Get
        Set(ByVal szVal As String)
            ' VB string comparison treats Nothing as equal to an empty string, so setting Nothing
            ' or "" while the text is already empty does nothing. Empty restores the keypad,
            ' clears the prompt and hides the exit button.
            If szVal <> m_szKeyPadHiddenText Then
                m_szKeyPadHiddenText = szVal
                If m_szKeyPadHiddenText.Length = 0 Then
                    KeyPadControl1.Visible = True
                    Prompt = String.Empty
                    WantExitButton = False
                Else
                    KeyPadControl1.Visible = False
                    Prompt = m_szKeyPadHiddenText
                    WantExitButton = True
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property UserKeyPressed() As Boolean
        Get
            Return m_bUserKeyPress
        End Get
    End Property

    Public ReadOnly Property LoyaltySchemeNo() As Long
        Get
            Return m_lLoyaltySchemeNo
        End Get
    End Property

    Public Property Quantity() As Double
        Get
            Return m_dQty
        End Get
        Set(ByVal dNewVal As Double)
            m_dQty = dNewVal
        End Set
    End Property

    ''' <summary>
    ''' Relies on implicit conversion under Option Strict Off: "12" gives 12, "12.7" rounds to 13,
    ''' and an empty or non-numeric string throws and is caught, giving 0.
    ''' </summary>
    Public ReadOnly Property LongValue() As Long
        Get
            Try
                LongValue = ReturnString
            Catch ex As Exception
                LongValue = 0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' An empty ReturnString skips the conversion and leaves the default 0. Text beyond Integer
    ''' range, such as "3000000000", throws an overflow that is caught, also giving 0.
    ''' </summary>
    Public ReadOnly Property IntValue() As Integer
        Get
            Try
                If ReturnString.Length > 0 Then
                    IntValue = CInt(ReturnString)
                End If
            Catch ex As Exception
                IntValue = 0
            End Try
        End Get
    End Property

    Public Property DecimalPlaces() As Integer
        Get
            Return KeyPadControl1.DecimalPlaces
        End Get
        Set(ByVal Value As Integer)
            KeyPadControl1.DecimalPlaces = Value
        End Set
    End Property

    ''' <summary>
    ''' Both branches make the same InitStandardLayout call, so any change to the flag rebuilds the
    ''' standard layout. That layout includes the quantity button if the constructor asked for it.
    ''' </summary>
    Public Property FreeDecimal() As Boolean
        Get
            Return KeyPadControl1.FreeDecimal
        End Get
        Set(ByVal bVal As Boolean)
            If bVal <> KeyPadControl1.FreeDecimal Then
                KeyPadControl1.FreeDecimal = bVal
                If bVal Then
                    KeyPadControl1.InitStandardLayout(lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, m_bBeepDisabled, _
                                                        m_eButtonTheme, cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle, m_bShowQtyButton, cGlobalOptions.GetOption.m_TextColour)
                Else
                    KeyPadControl1.InitStandardLayout(lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, m_bBeepDisabled, _
                                                 m_eButtonTheme, cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle, m_bShowQtyButton, cGlobalOptions.GetOption.m_TextColour)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Pads the fraction to the keypad's decimal places. With 2 places, "5" becomes "5.00" and
    ''' "5.1" becomes "5.10", while "5.123" is left as it is. An empty string, or 0 decimal places,
    ''' goes to the keypad unchanged.
    ''' </summary>
    Public Sub SetValue(ByVal szVal As String)
        If KeyPadControl1.DecimalPlaces > 0 AndAlso szVal.Length > 0 Then
            'Provide enough decimal places so we don't get that beep
            Dim szDefault As String = String.Empty
            ' PadLeft on an empty string yields a run of zeros as long as DecimalPlaces, for
            ' example "00" for 2 places.
            szDefault = szDefault.PadLeft(KeyPadControl1.DecimalPlaces, "0")
            Dim iPos As Integer = szVal.IndexOf(".")
            If iPos = -1 Then
                szVal &= "." & szDefault
                ' The dot is found again so the next block sees that the fraction just appended is
                ' already full length and leaves it alone.
                iPos = szVal.IndexOf(".")
            End If
            If iPos > -1 Then
                ' Mid is 1-based while IndexOf is 0-based, so iPos + 2 is the first character
                ' after the dot. For "5.1", iPos is 1 and Mid starts at 3, giving "1".
                Dim szRight As String = Mid(szVal, iPos + 2)
                If szRight.Length < KeyPadControl1.DecimalPlaces Then
                    szVal = Mid(szVal, 1, iPos) & "." & szRight.PadRight(KeyPadControl1.DecimalPlaces, "0")
                End If
            End If
        End If
        KeyPadControl1.Value = szVal
    End Sub

    ''' <summary>
    ''' The getter returns ReturnString, not the caption, so reading Text right after setting it
    ''' gives the last confirmed entry rather than the new value. The setter changes both the
    ''' caption and the keypad value.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return ReturnString
        End Get
        Set(ByVal szNewVal As String)
            MyBase.Text = szNewVal
            If szNewVal IsNot Nothing Then
                ' When the keypad does not exist yet, the setter only changes the caption.
                If KeyPadControl1 IsNot Nothing Then
                    KeyPadControl1.Value = szNewVal
                End If
            End If
        End Set
    End Property

    Public Property MaxValue() As Long
        Get
            Return KeyPadControl1.MaxValue
        End Get
        Set(ByVal lVal As Long)
            KeyPadControl1.MaxValue = lVal
        End Set
    End Property

    Public Property PasswordStyle() As Boolean
        Get
            Return KeyPadControl1.Password
        End Get
        Set(ByVal bVal As Boolean)
            KeyPadControl1.Password = bVal
        End Set
    End Property

    ''' <summary>
    ''' Every keypad button counts as activity for the form's inactivity handling, as do the key,
    ''' wedge and swipe handlers below.
    ''' </summary>
    Private Sub KeyPadControl1_OnButton(ByVal sender As Object, ByVal e As KeypadEventArgs) Handles KeyPadControl1.OnButton
        ResetActivity()
    End Sub

    ''' <summary>
    ''' Setting "0" makes LongValue and IntValue read 0 after a cancel instead of any partly typed
    ''' value.
    ''' </summary>
    Private Sub KeyPadControl1_OnButtonCancel(ByVal sender As Object, ByVal e As KeypadEventArgs) Handles KeyPadControl1.OnButtonCancel
        ReturnString = "0"
        CloseForm(DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' ReturnString changes only here, at the other OK paths and at cancel, not while digits are
    ''' being typed.
    ''' </summary>
    Private Sub KeyPadControl1_OnButtonEnter(ByVal sender As Object, ByVal e As KeypadEventArgs) Handles KeyPadControl1.OnButtonEnter
        ReturnString = KeyPadControl1.Value
        CloseForm(DialogResult.OK)
    End Sub

    ' Add this overridden WndProc to the form.
    ' This code exposes the WM_CHAR messages to the form.
    Protected Overrides Sub WndProc(ByRef m As Message)
        ' Once the keyboard instance is open it sees every window message first; any message it
        ' reports as handled never reaches the base WndProc.
        Dim bHandled As Boolean = False
        'Check for data recieved on the com port (ST dongle)
        If m_objKeyboardInstance IsNot Nothing Then
            If m_objKeyboardInstance.InstanceOpened Then
                bHandled = m_objKeyboardInstance.WndProc(m)
            End If
        End If

        If Not bHandled Then
            Try
                MyBase.WndProc(m)
            Catch ex As Exception
                'Do nothing ,things get messy caused by the VIP App also trying to process screen messages
            End Try
        End If
    End Sub

    ''' <summary>
    ''' A right click pastes clipboard text. If the keyboard instance is open, the text goes through
    ''' ProcessString as though the reader had sent it and the keypad is left alone; otherwise the
    ''' text becomes the keypad value. An empty clipboard does nothing.
    ''' </summary>
    Private Sub frmEntry_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim szText As String = Clipboard.GetText
            If szText IsNot Nothing AndAlso szText.Length > 0 Then
                If m_objKeyboardInstance IsNot Nothing Then
                    If m_objKeyboardInstance.InstanceOpened Then
                        m_objKeyboardInstance.ProcessString(szText)
                        Exit Sub
                    End If
                    If KeyPadControl1 IsNot Nothing Then
                        KeyPadControl1.Value = szText
                    End If
                ElseIf KeyPadControl1 IsNot Nothing Then
                    KeyPadControl1.Value = szText
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the keypad Cancel button, so both routes leave ReturnString as "0".
    ''' </summary>
    Private Sub frmTableEntry_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        ReturnString = "0"
        CloseForm(DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' Mirrors the keypad Enter button.
    ''' </summary>
    Private Sub frmTableEntry_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        ReturnString = KeyPadControl1.Value
        CloseForm(DialogResult.OK)
    End Sub

    ''' <summary>
    ''' Unlike the titled constructor, this one sets no title, calls no InitSwipeVars, sets no entry
    ''' length, and always lays out the keypad without a quantity button.
    ''' </summary>
    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        ' The terminal's own theme is used only when its OverrideTheme flag is set; otherwise the
        ' global default applies. The beep flag is read only when a terminal record exists,
        ' otherwise it stays False. Each Init method repeats this block.
        If gblOptions.cThisECR IsNot Nothing Then
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.OverrideTheme) Then
                m_eButtonTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                m_eButtonTheme = cGlobalOptions.GetOption.DefaultTheme
            End If

            m_bBeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.BeepDisabled)
        Else
            m_eButtonTheme = cGlobalOptions.GetOption.DefaultTheme
        End If
        KeyPadControl1.InitStandardLayout(lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, m_bBeepDisabled, _
                                             m_eButtonTheme, cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle, False, cGlobalOptions.GetOption.m_TextColour)
        ' The instance stays closed unless a card type other than eNoCard is wanted and some
        ' device comms exist.
        If m_eSwipeType <> cMagCardConfig.eNumCardTypes.eNoCard AndAlso cKeyboardInput.HasAnyDeviceComms Then
            'Instance gets closed in main form closing
            cKeyboardInput.OpenInstance(gblOptions.cThisECR, Me, m_objKeyboardInstance, True)

            ' With Ethernet MSR comms a Verifone port is opened, passing the title, swipe text and
            ' "Thank You"; its events then drive the swipe, cancel and timeout handlers.
            If m_objKeyboardInstance.MSRCommsMode = cExternalDevicesRec.eCommsMode.eEthernet Then
                'No com devices open, check for verifone MSR
                m_objVerifoneMSR = New cMagSwipeVerifonePort
                m_objVerifoneMSR.OpenPort(Title, m_szSwipeText, "Thank You", gblOptions.szAppPath)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Call after construction. It resolves the theme again and replaces the layout with one
    ''' carrying an extra key labelled szUserKeyTxt; pressing that key closes the form with OK and
    ''' sets UserKeyPressed.
    ''' </summary>
    Public Sub InitWithUserKey(ByVal szUserKeyTxt As String)
        If gblOptions.cThisECR IsNot Nothing Then
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.OverrideTheme) Then
                m_eButtonTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                m_eButtonTheme = cGlobalOptions.GetOption.DefaultTheme
            End If

            m_bBeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.BeepDisabled)
        Else
            m_eButtonTheme = cGlobalOptions.GetOption.DefaultTheme
        End If
        KeyPadControl1.InitUserKeyLayout(lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, m_bBeepDisabled, _
                                             m_eButtonTheme, cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle, szUserKeyTxt, cGlobalOptions.GetOption.m_TextColour)

    End Sub


    ''' <summary>
    ''' Rebuilds the layout with a backspace key and no quantity button; unlike the standard layout,
    ''' no text colour is passed.
    ''' </summary>
    Public Sub InitWithBkSpace()
        If gblOptions.cThisECR IsNot Nothing Then
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.OverrideTheme) Then
                m_eButtonTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                m_eButtonTheme = cGlobalOptions.GetOption.DefaultTheme
            End If

            m_bBeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.BeepDisabled)
        Else
            m_eButtonTheme = cGlobalOptions.GetOption.DefaultTheme
        End If
        KeyPadControl1.InitStandardLayoutWithBkSpace(lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, m_bBeepDisabled, _
                                               m_eButtonTheme, cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle, False)
    End Sub

    ''' <summary>
    ''' Rebuilds the layout for free decimal entry, with no quantity button. Setting FreeDecimal
    ''' afterwards would replace this with the standard layout.
    ''' </summary>
    Public Sub InitWithFreeDecimal()
        If gblOptions.cThisECR IsNot Nothing Then
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.OverrideTheme) Then
                m_eButtonTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                m_eButtonTheme = cGlobalOptions.GetOption.DefaultTheme
            End If

            m_bBeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.BeepDisabled)
        Else
            m_eButtonTheme = cGlobalOptions.GetOption.DefaultTheme
        End If
        KeyPadControl1.InitStandardLayoutWithFreeDecimal(lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, m_bBeepDisabled, _
                                           m_eButtonTheme, cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle, False)
    End Sub


    ''' <summary>
    ''' The longest entry of a number of the kind named (the digits its largest value takes), for
    ''' callers that pass a kind of number as the entry length.
    ''' </summary>
    Public Enum eNumeric
        ''' <summary>
        ''' Digit counts of each type's maximum: Integer 2147483647 has 10 digits, Long
        ''' 9223372036854775807 has 19, and Decimal 79228162514264337593543950335 has 29.
        ''' </summary>
        [Integer] = 10
        [Long] = 19
        [Decimal] = 29
    End Enum

    ''' <summary>
    ''' Stores the swipe settings first, because the layout choice and device opening below depend
    ''' on them. bSwipeOnly hides the keypad entirely; otherwise the standard keypad is built with
    ''' the quantity button and entry length given.
    ''' </summary>
    Public Sub New(ByVal szTitle As String, Optional ByVal SwipeType As cMagCardConfig.eNumCardTypes = cMagCardConfig.eNumCardTypes.eNone, _
                   Optional ByVal iMaxEntryLength As Integer = 0, Optional ByVal bShowQtyButton As Boolean = False, Optional ByVal bSwipeOnly As Boolean = False, Optional ByVal szSwipeText As String = "")

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

        ' Add any initialization after the InitializeComponent() call.
        Title = szTitle
        m_eSwipeType = SwipeType
        m_bSwipeOnly = bSwipeOnly
        m_szSwipeText = szSwipeText
        m_bShowQtyButton = bShowQtyButton

        'Need bigger frame
        If gblOptions.cThisECR IsNot Nothing AndAlso gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.PosMode2 Then
            ' On PosMode2 terminals the frame grows by 1.3, so 400 by 300 becomes 520 by 390.
            ' Option Strict Off lets the Double results be assigned to the Integer variables,
            ' which rounds them.
            Const dScale As Double = 1.3
            Dim iWidth As Integer = Width * dScale
            Dim iHeight As Integer = Height * dScale
            Width = iWidth
            Height = iHeight
        End If

        InitSwipeVars()
        If gblOptions.cThisECR IsNot Nothing Then
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.OverrideTheme) Then
                m_eButtonTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                m_eButtonTheme = cGlobalOptions.GetOption.DefaultTheme
            End If

            m_bBeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.BeepDisabled)
        Else
            m_eButtonTheme = cGlobalOptions.GetOption.DefaultTheme
        End If
        ' In swipe-only mode the swipe text becomes the prompt, and the exit button is the only
        ' way out apart from a swipe or a PED event.
        If m_bSwipeOnly Then
            KeyPadControl1.Visible = False
            lblDisplay.Visible = False
            Prompt = m_szSwipeText
            WantExitButton = True
        Else
            KeyPadControl1.InitStandardLayout(lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, _
                                          cGlobalOptions.GetOption.m_ButtonTextColour, m_bBeepDisabled, m_eButtonTheme, cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle, m_bShowQtyButton, cGlobalOptions.GetOption.m_TextColour)

            KeyPadControl1.MaxEntryLength = iMaxEntryLength
        End If
        If m_eSwipeType <> cMagCardConfig.eNumCardTypes.eNoCard AndAlso cKeyboardInput.HasAnyDeviceComms Then
            'Instance gets closed in main form closing
            cKeyboardInput.OpenInstance(gblOptions.cThisECR, Me, m_objKeyboardInstance, True)

            If m_objKeyboardInstance.MSRCommsMode = cExternalDevicesRec.eCommsMode.eEthernet Then
                'No com devices open, check for verifone MSR
                m_objVerifoneMSR = New cMagSwipeVerifonePort
                m_objVerifoneMSR.OpenPort(Title, m_szSwipeText, "Thank You", gblOptions.szAppPath)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike the other Init methods, this keeps the theme and beep setting already resolved by the
    ''' constructor, and it passes the constructor's quantity-button choice to the IP layout.
    ''' </summary>
    Public Sub InitForIPAddress()
        KeyPadControl1.InitIPLayout(lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, m_bBeepDisabled,
                                      m_eButtonTheme, cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle, m_bShowQtyButton, cGlobalOptions.GetOption.m_TextColour)
    End Sub

    Public Property MaxEntryLength() As Integer
        Get
            Return m_iMaxStringLen
        End Get
        Set(ByVal iVal As Integer)
            m_iMaxStringLen = iVal
            KeyPadControl1.MaxEntryLength = m_iMaxStringLen
        End Set
    End Property


    ''' <summary>
    ''' Every key is marked handled. The keyboard instance gets each key first; a key it does not
    ''' consume reaches the keypad only when no card is wanted and AllowKeyboardEntry is true. When
    ''' a card is wanted, unconsumed keys are dropped.
    ''' </summary>
    Private Sub m_Keyhandler_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        'Pass to key handler to deal with
        e.Handled = True
        ResetActivity()
        If m_objKeyboardInstance IsNot Nothing Then
            If m_objKeyboardInstance.AddData(e) Then
                'Data has been consumed by the keyboard instance
                'but so what, do nothing
            ElseIf m_eSwipeType = cMagCardConfig.eNumCardTypes.eNoCard Then
                If AllowKeyboardEntry Then
                    KeyPadControl1.HandleChar(e.KeyChar)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Characters the wedge passes back as plain typing go to the keypad, just as typed keys would.
    ''' </summary>
    Private Sub m_objKeyboardInstance_OnKeyPress(ByVal sender As Object, ByVal e As cKeyboardWedge.WedgeKeyPressEventArgs) Handles m_objKeyboardInstance.OnKeyPress
        ResetActivity()
        KeyPadControl1.HandleChar(e.GetChar)
    End Sub

    ''' <summary>
    ''' Records how the data arrived, then ignores manual entries. For real swipes, ReturnString is
    ''' reset to "0" first so no earlier entry survives. The card type is worked out from all three
    ''' tracks and the preferred type, and GetSwipeTypeError then handles the result, the loyalty
    ''' number and the keypad.
    ''' </summary>
    Public Sub _
    m_Keyhandler_OnPacketRecieved(ByVal sender As Object, ByVal e As cKeyboardWedge.PacketRecievedEventArgs) Handles m_objKeyboardInstance.OnPacketRecieved
        ResetActivity()
        m_eSwipeTypeUsed = cKeyboardWedge.ReaderTypes.eNone
        m_eEntryMethod = e.SwipeType
        'If wanting a swipe card
        If m_eSwipeType <> cMagCardConfig.eNumCardTypes.eNoCard AndAlso e.SwipeType <> cKeyboardWedge.ReaderTypes.eManual Then
            ReturnString = "0"

            Dim szError As String = String.Empty
            Dim MagTest As New cMagCardConfig
            Dim ResultObject As cMagCardConfig.cGetCardTypeResult
            Dim ActionString As String = String.Empty

            ResultObject = MagTest.GetCardType(gblOptions.szAppPath, e.SwipeType, e.TrackData(1), e.TrackData(2), e.TrackData(3), gblOptions.cThisECR, m_ePreferedCardType)

            GetSwipeTypeError(m_eSwipeType, ActionString, ResultObject.m_eCardType, MagTest, m_lLoyaltySchemeNo, e, szError, KeyPadControl1)
        End If
    End Sub

    ''' <summary>
    ''' Opens a nested entry form with no card reading, passing 2 as its entry length. This form's
    ''' timer is off while the child is shown. Quantity changes only on OK, so a cancel keeps the
    ''' old value.
    ''' </summary>
    Private Sub KeyPadControl1_OnButtonQuantity(ByVal sender As Object, ByVal e As KeypadEventArgs) Handles KeyPadControl1.OnButtonQuantity
        Dim frmTxt As New frmEntry("Enter Quantity", cMagCardConfig.eNumCardTypes.eNoCard, 2, False, False, String.Empty)

        If Quantity > 1 Then
            frmTxt.Text = Quantity.ToString
        End If
        TimerEnabled = False
        frmTxt.ShowDialog()
        TimerEnabled = True
        If frmTxt.DialogResult = DialogResult.OK Then
            Quantity = frmTxt.ReturnValue
        End If
        frmTxt.Dispose()
        frmTxt = Nothing
    End Sub

    ''' <summary>
    ''' The Verifone port is set to Nothing after closing so a second close skips it. The keyboard
    ''' instance is closed under the same card-type test that opened it, but without the device
    ''' comms test.
    ''' </summary>
    Public Overrides Sub CloseForm(ByVal objResult As DialogResult)
        If m_objVerifoneMSR IsNot Nothing Then
            m_objVerifoneMSR.ClosePort()
            m_objVerifoneMSR = Nothing
        End If
        If m_eSwipeType <> cMagCardConfig.eNumCardTypes.eNoCard Then
            cKeyboardInput.CloseInstance(m_objKeyboardInstance)
        End If
        MyBase.CloseForm(objResult)
    End Sub

    ''' <summary>
    ''' Data the wedge could not use as a swipe is typed into the keypad.
    ''' </summary>
    Private Sub m_objKeyboardInstance_OnUnhandledData(ByVal sender As Object, ByVal e As cKeyboardWedge.UnHandledDataEventArgs) Handles m_objKeyboardInstance.OnUnhandledData
        KeyPadControl1.HandleChar(e.UnhandledData)
    End Sub

    ''' <summary>
    ''' Builds a packet with reader type eMsrMid and the card string as the middle of its three
    ''' track arguments, so the same GetCardType and GetSwipeTypeError path as wedge swipes can be
    ''' reused. Here eNoCard is passed as the preferred type instead of m_ePreferedCardType.
    ''' </summary>
    Private Sub m_objVerifoneMSR_OnCardDataRecieved(ByVal sender As Object, ByVal e As cMagSwipeVerifonePort.MagSwipeEventArgs) Handles m_objVerifoneMSR.OnCardDataRecieved
        ResetActivity()
        m_eSwipeTypeUsed = cKeyboardWedge.ReaderTypes.eNone
        m_eEntryMethod = cKeyboardWedge.ReaderTypes.eMsrMid
        'If wanting a swipe card
        If m_eSwipeType <> cMagCardConfig.eNumCardTypes.eNoCard Then
            ReturnString = "0"

            Dim szError As String = String.Empty
            Dim MagTest As New cMagCardConfig
            Dim ResultObject As cMagCardConfig.cGetCardTypeResult
            Dim CPacket As New cKeyboardWedge.PacketRecievedEventArgs(cKeyboardWedge.ReaderTypes.eMsrMid, String.Empty, e.CardString, String.Empty)
            Dim ActionString As String = String.Empty

            ResultObject = MagTest.GetCardType(gblOptions.szAppPath, CPacket.SwipeType, CPacket.TrackData(1), CPacket.TrackData(2), CPacket.TrackData(3), gblOptions.cThisECR, cMagCardConfig.eNumCardTypes.eNoCard)

            GetSwipeTypeError(m_eSwipeType, ActionString, ResultObject.m_eCardType, MagTest, m_lLoyaltySchemeNo, CPacket, szError, KeyPadControl1)
        End If
    End Sub

    ''' <summary>
    ''' Cancelling on the PED closes the form the same way as the Cancel button.
    ''' </summary>
    Private Sub m_objVerifoneMSR_OnPedCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_objVerifoneMSR.OnPedCancelPressed
        ReturnString = "0"
        CloseForm(DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' A PED timeout is treated exactly like a cancel.
    ''' </summary>
    Private Sub m_objVerifoneMSR_OnPedTimeout(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_objVerifoneMSR.OnPedTimeout
        ReturnString = "0"
        CloseForm(DialogResult.Cancel)
    End Sub

    ''' <summary>
    ''' Progress text from the Verifone port replaces the dialog title as it arrives.
    ''' </summary>
    Private Sub m_objVerifoneMSR_OnProgressMessageRecieved(ByVal sender As Object, ByVal e As cMagSwipeVerifonePort.ProgressMessageEventArgs) Handles m_objVerifoneMSR.OnProgressMessageRecieved
        Title = e.MessageString
    End Sub

    ''' <summary>
    ''' Closes with OK but leaves ReturnString untouched, so the value properties still hold
    ''' whatever was stored before.
    ''' </summary>
    Private Sub KeyPadControl1_OnButtonUserKey(ByVal sender As Object, ByVal e As KeypadEventArgs) Handles KeyPadControl1.OnButtonUserKey
        m_bUserKeyPress = True
        CloseForm(DialogResult.OK)
    End Sub

    Private Sub frmEntry_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
End Class
