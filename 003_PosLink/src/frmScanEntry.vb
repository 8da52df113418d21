' Shows a popup that waits for a card swipe or barcode scan, and can also let the operator key the
' code in by hand. Input arrives in three ways: window messages and key presses passed to a
' keyboard-wedge instance, a Verifone USB reader when the wedge reports that comms mode, and
' clipboard text pasted with a right click. Swiped data goes through cMagCardConfig.GetCardType
' and then GetSwipeTypeError, and wedge data that is not handled is appended to ReturnString.
' Every close goes through CloseForm, which releases the Verifone port and the keyboard instance
' before the base form closes.
Imports System.Windows.Forms
Imports CustomControl
Imports CustomControl.fsButton
Imports EposDatabase.cMagCardConfig
Imports EposDatabase.cKeyboardWedge
Imports EposDatabase
Public Class frmScanEntry
    Inherits frmPopupBase

    Public Enum eManualEntryType
        eNone = 0
        eNumericCode = 1
        eAlphaCode = 2
        eCloseForm = 3
    End Enum

    Public Enum eMaskOptions
        eNone = 0
        eTime
    End Enum

    Private m_eMaskOptions As eMaskOptions = eMaskOptions.eNone
    Public Property Mask() As eMaskOptions
        Get
            Return m_eMaskOptions
        End Get
        Set(ByVal value As eMaskOptions)
            If (value = m_eMaskOptions) Then Exit Property
            m_eMaskOptions = value
        End Set
    End Property

    ''' <summary>
    ''' Maximum length handed to the manual-entry sub-dialogs. Only the parameterised constructor
    ''' sets it, so with the parameterless constructor it stays 0.
    ''' </summary>
    Private m_iMaxStringLen As Integer
    ''' <summary>
    ''' Passed to GetSwipeTypeError with each swipe and exposed read-only through LoyaltySchemeNo.
    ''' </summary>
    Private m_lLoyaltySchemeNo As Long = 0
    ''' <summary>
    ''' Defaults to 1 and is only read or written through Quantity.
    ''' </summary>
    Private m_dQty As Double = 1

    Private m_szKeyPadHiddenText As String = String.Empty
    Private m_szManualEntryTitle As String = String.Empty
    ''' <summary>
    ''' Chosen in both constructors: the terminal's own theme when its THEME_OVER flag is set,
    ''' otherwise the global default.
    ''' </summary>
    Private m_eButtonTheme As fsButton.Themes
    Private m_eManualEntryType As eManualEntryType
    Private m_bBeepDisabled As Boolean

    ''' <summary>
    ''' Created with New at declaration, so its event handlers are attached even when OpenInstance
    ''' is never called. WndProc and the paste handler check InstanceOpened before they use it.
    ''' </summary>
    Private WithEvents m_objKeyboardInstance As New cKeyboardInput.cKeyboardInstance
    ''' <summary>
    ''' Created only when the opened wedge reports VerifoneUSB as its MSR comms mode. It is Nothing
    ''' otherwise, and CloseForm sets it back to Nothing.
    ''' </summary>
    Private WithEvents m_objVerifoneMSR As cMagSwipeVerifonePort = Nothing


    Public ReadOnly Property LoyaltySchemeNo() As Long
        Get
            Return m_lLoyaltySchemeNo
        End Get
    End Property

    Public Property Quantity() As Double
        Get
            Return m_dQty
        End Get
        Set(ByVal Value As Double)
            m_dQty = Value
        End Set
    End Property

    ''' <summary>
    ''' Relies on an implicit String-to-Long conversion of ReturnString. Text that does not convert,
    ''' such as "AB12" or a number too large for a Long, throws and yields 0. After a cancel,
    ''' ReturnString is "0", which also yields 0.
    ''' </summary>
    Public ReadOnly Property LongValue() As Long
        Get
            Try
                Return Me.ReturnString
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

    Private Sub KeyPadControl1_OnButton(ByVal sender As Object, ByVal e As Keypad.KeypadEventArgs)
        ResetActivity()
    End Sub

    ''' <summary>
    ''' Sets ReturnString to "0" before closing, so a caller reading LongValue after a cancel gets 0
    ''' rather than partial input.
    ''' </summary>
    Private Sub KeyPadControl1_OnButtonCancel(ByVal sender As Object, ByVal e As Keypad.KeypadEventArgs)
        Me.ReturnString = "0"
        Me.CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub KeyPadControl1_OnButtonEnter(ByVal sender As Object, ByVal e As Keypad.KeypadEventArgs)
        Me.CloseForm(Windows.Forms.DialogResult.OK)
    End Sub

    Private Sub frmEntry_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' Clipboard text is fed through ProcessString, so pasted text goes through the same wedge
        ' parsing as typed or swiped data. An empty clipboard, or a keyboard instance that is not
        ' open, leaves the form unchanged.
        If (e.Button = Windows.Forms.MouseButtons.Right) Then
            ' User wants to paste Clipboard
            Dim szString As String = Windows.Forms.Clipboard.GetText()
            If (szString IsNot Nothing AndAlso szString.Length > 0) Then
                If (m_objKeyboardInstance IsNot Nothing AndAlso m_objKeyboardInstance.InstanceOpened) Then
                    m_objKeyboardInstance.ProcessString(szString)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same cancel rule as the keypad: ReturnString becomes "0", then the form closes with Cancel.
    ''' </summary>
    Private Sub frmTableEntry_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        Me.ReturnString = "0"
        Me.CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub frmTableEntry_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        Me.CloseForm(Windows.Forms.DialogResult.OK)
    End Sub

    ''' <summary>
    ''' This constructor never assigns m_eSwipeType. The keyboard instance is therefore opened only
    ''' if that inherited value is already other than NONE, and no Verifone port is ever opened
    ''' here.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
        ' With no terminal record, the default theme is used and m_bBeepDisabled keeps its False
        ' default.
        If (gblOptions.cThisECR IsNot Nothing) Then
            If (gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.THEME_OVER)) Then
                m_eButtonTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                m_eButtonTheme = cGlobalOptions.GetOption.DefaultTheme
            End If
            m_bBeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.DisableBackgroundBeeps)
        Else
            m_eButtonTheme = cGlobalOptions.GetOption.DefaultTheme
        End If

        If (m_eSwipeType <> cMagCardConfig.eNumCardTypes.NONE) Then
            If (cKeyboardInput.HasAnyDeviceComms) Then
                cKeyboardInput.OpenInstance(gblOptions.cThisECR, Me, m_objKeyboardInstance, True)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Gives the keyboard instance the first look at every message. When it reports the message
    ''' handled, the base WndProc is skipped, so the form never sees that message. Exceptions raised
    ''' by the base handling are swallowed.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Dim bHandled As Boolean = False
        If (m_objKeyboardInstance IsNot Nothing AndAlso m_objKeyboardInstance.InstanceOpened) Then
            bHandled = m_objKeyboardInstance.WndProc(m)
        End If

        If False = bHandled Then
            Try
                MyBase.WndProc(m)
            Catch ex As Exception
                ' Ignore the exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The fields are assigned before the default-prompt selection and before OpenInstance. Both of
    ''' those read m_eSwipeType, and the Verifone OpenPort call also reads the resolved Prompt.
    ''' </summary>
    Public Sub New(ByVal szTitle As String, ByVal SwipeType As cMagCardConfig.eNumCardTypes, ByVal bSwipeOnly As Boolean, ByVal iMaxEntryLength As Integer, ByVal szManualEntryTitle As String, ByVal szPrompt As String, ByVal eManualEntry As eManualEntryType)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

        Me.m_szManualEntryTitle = szManualEntryTitle
        Me.m_eManualEntryType = eManualEntry


        Me.m_iMaxStringLen = iMaxEntryLength
        Me.Title = szTitle
        Me.m_eSwipeType = SwipeType
        Me.m_bSwipeOnly = bSwipeOnly
        Me.Prompt = szPrompt

        ' In cloud mode the form grows by 30%. For example, 400x300 becomes 520x390; the Double
        ' results are rounded back to Integer on assignment.
        If (gblOptions.cThisECR IsNot Nothing AndAlso gblOptions.cThisECR.PosMode = cECRRec.eNumPosMode.eCloud) Then
            Dim sizeMultiplier As Double = 1.3
            Dim newWidth As Integer = Me.Width * sizeMultiplier
            Dim newHeight As Integer = Me.Height * sizeMultiplier
            Me.Width = newWidth
            Me.Height = newHeight
        End If

        ' The Add New button appears for any manual-entry type other than eNone. Its caption is
        ' replaced only when a non-empty manual-entry title was supplied.
        If (Me.m_eManualEntryType <> eManualEntryType.eNone) Then
            Me.WantAddNewButton = True
            If (Me.m_szManualEntryTitle.Length > 0) Then
                Me.AddNewButtonText = Me.m_szManualEntryTitle
            End If
        Else
            Me.WantAddNewButton = False
        End If

        ' A default prompt is picked only when the caller passed an empty one. Swipe types not
        ' listed below keep the empty prompt.
        If (Prompt.Length = 0) Then
            Select Case m_eSwipeType
                Case cMagCardConfig.eNumCardTypes.eClerk
                    Prompt = "Swipe Clerk Card"

                Case cMagCardConfig.eNumCardTypes.eGift
                    Prompt = "Swipe Gift Card"

                Case cMagCardConfig.eNumCardTypes.eLoyalty, cMagCardConfig.eNumCardTypes.eMiddlewareLoyalty
                    Prompt = "Swipe Loyalty Card"

                Case cMagCardConfig.eNumCardTypes.eRoom
                    Prompt = "Swipe Room Card"

                Case cMagCardConfig.eNumCardTypes.eCashless
                    Prompt = "Swipe Cashless Card"

                Case cMagCardConfig.eNumCardTypes.eBarcode
                    Prompt = "Scan Barcode"

            End Select
        End If


        If (gblOptions.cThisECR IsNot Nothing) Then
            If (gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.THEME_OVER)) Then
                m_eButtonTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                m_eButtonTheme = cGlobalOptions.GetOption.DefaultTheme
            End If
            m_bBeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.DisableBackgroundBeeps)
        Else
            m_eButtonTheme = cGlobalOptions.GetOption.DefaultTheme
        End If

        ' MSRCommsMode is read from the instance just opened, so this check must follow
        ' OpenInstance. OpenPort receives the title, the resolved prompt and "Thank You".
        If (m_eSwipeType <> cMagCardConfig.eNumCardTypes.NONE) Then
            If (cKeyboardInput.HasAnyDeviceComms) Then
                cKeyboardInput.OpenInstance(gblOptions.cThisECR, Me, m_objKeyboardInstance, True)
                If (m_objKeyboardInstance.MSRCommsMode = cExternalDevicesRec.eCommsMode.VerifoneUSB) Then
                    m_objVerifoneMSR = New cMagSwipeVerifonePort
                    m_objVerifoneMSR.OpenPort(szTitle, Prompt, "Thank You", gblOptions.szAppPath)
                End If
            End If
        End If
    End Sub

    Private Sub m_Keyhandler_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Marking the key handled keeps it out of the form's normal key handling. AddData then
        ' passes the character to the wedge, which assembles the input and raises OnPacketRecieved
        ' or OnUnhandledData.
        e.Handled = True
        ResetActivity()
        If (m_objKeyboardInstance IsNot Nothing) Then
            m_objKeyboardInstance.AddData(e)
        End If
    End Sub

    Private Sub m_objKeyboardInstance_OnKeyPress(ByVal sender As Object, ByVal e As cKeyboardWedge.WedgeKeyPressEventArgs) Handles m_objKeyboardInstance.OnKeyPress
        ResetActivity()
    End Sub

    ''' <summary>
    ''' m_eEntryMethod records the reader type that produced the packet. Packets tagged MANENTRY are
    ''' not classified.
    ''' </summary>
    Public Sub m_Keyhandler_OnPacketRecieved(ByVal sender As Object, ByVal e As cKeyboardWedge.PacketRecievedEventArgs) Handles m_objKeyboardInstance.OnPacketRecieved
        ResetActivity()

        m_eSwipeTypeUsed = ReaderTypes.NONE
        m_eEntryMethod = e.SwipeType
        If (m_eSwipeType <> cMagCardConfig.eNumCardTypes.NONE) Then
            If (e.SwipeType <> cKeyboardWedge.ReaderTypes.MANENTRY) Then
                ' Resets ReturnString before classification, discarding any characters that
                ' OnUnhandledData appended earlier.
                ReturnString = "0"

                Dim szDummy As String = String.Empty
                Dim oCardConfig As New cMagCardConfig
                Dim oResult As cMagCardConfig.cGetCardTypeResult

                Dim szMiddlewareResult As String = String.Empty

                ' Tracks 1 to 3 of the packet are passed to GetCardType. The card type it returns
                ' is then handed, along with the expected swipe type, to GetSwipeTypeError.
                oResult = oCardConfig.GetCardType(gblOptions.szAppPath, e.SwipeType, e.TrackData(1), e.TrackData(2), e.TrackData(3), gblOptions.cThisECR, Nothing)
                GetSwipeTypeError(m_eSwipeType, szMiddlewareResult, oResult.m_eCardType, oCardConfig, m_lLoyaltySchemeNo, e, szDummy, Nothing)

            End If
        End If
    End Sub

    ''' <summary>
    ''' The Verifone port is closed first, then the keyboard instance is released, then the base
    ''' form closes. The instance is released only when m_eSwipeType is not NONE, which is the same
    ''' condition under which the constructors open it.
    ''' </summary>
    Public Overrides Sub CloseForm(ByVal objResult As System.Windows.Forms.DialogResult)

        If (m_objVerifoneMSR IsNot Nothing) Then
            m_objVerifoneMSR.ClosePort()
            m_objVerifoneMSR = Nothing
        End If
        If (m_eSwipeType <> cMagCardConfig.eNumCardTypes.NONE) Then
            cKeyboardInput.CloseInstance(m_objKeyboardInstance)
        End If

        MyBase.CloseForm(objResult)
    End Sub


    Private Sub m_objKeyboardInstance_OnUnhandledData(ByVal sender As Object, ByVal e As cKeyboardWedge.UnHandledDataEventArgs) Handles m_objKeyboardInstance.OnUnhandledData
        ' Wedge data that is not recognised as a swipe is appended, so typed characters build up
        ' in ReturnString one after another.
        ReturnString &= e.UnhandledData
    End Sub

    Private Sub m_objVerifoneMSR_OnCardDataRecieved(ByVal sender As Object, ByVal e As cMagSwipeVerifonePort.MagSwipeEventArgs) Handles m_objVerifoneMSR.OnCardDataRecieved
        ResetActivity()


        m_eSwipeTypeUsed = ReaderTypes.NONE
        m_eEntryMethod = ReaderTypes.MSR

        If (m_eSwipeType <> cMagCardConfig.eNumCardTypes.NONE) Then
            ReturnString = "0"

            Dim szDummy As String = String.Empty
            Dim oCardConfig As New cMagCardConfig
            Dim oResult As cMagCardConfig.cGetCardTypeResult

            Dim szMiddlewareResult As String = String.Empty
            Dim e2 As cKeyboardWedge.PacketRecievedEventArgs

            ' Wraps the Verifone card string in a PacketRecievedEventArgs tagged MSR, with the
            ' other two track arguments empty. This sends it down the same classification path
            ' that wedge swipes use.
            e2 = New cKeyboardWedge.PacketRecievedEventArgs(cKeyboardWedge.ReaderTypes.MSR, String.Empty, e.CardString, String.Empty)
            oResult = oCardConfig.GetCardType(gblOptions.szAppPath, e2.SwipeType, e2.TrackData(1), e2.TrackData(2), e2.TrackData(3), gblOptions.cThisECR, Nothing)
            GetSwipeTypeError(m_eSwipeType, szMiddlewareResult, oResult.m_eCardType, oCardConfig, m_lLoyaltySchemeNo, e2, szDummy, Nothing)

        End If

    End Sub

    ''' <summary>
    ''' A cancel or timeout on the PED ends the dialog the same way as the on-screen cancel.
    ''' </summary>
    Private Sub m_objVerifoneMSR_OnPedCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_objVerifoneMSR.OnPedCancelPressed
        ReturnString = "0"
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub m_objVerifoneMSR_OnPedTimeout(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_objVerifoneMSR.OnPedTimeout
        ReturnString = "0"
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub m_objVerifoneMSR_OnProgressMessageRecieved(ByVal sender As Object, ByVal e As cMagSwipeVerifonePort.ProgressMessageEventArgs) Handles m_objVerifoneMSR.OnProgressMessageRecieved
        ' Progress messages from the reader replace the form's title.
        Title = e.MessageString
    End Sub

    ''' <summary>
    ''' Manual entry reuses m_iMaxStringLen as the length limit of the sub-dialog. When the type is
    ''' eNone, nothing happens.
    ''' </summary>
    Private Sub frmScanEntry_OnAddNewPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnAddNewPressed
        ResetActivity()
        Dim szResult As String = String.Empty
        Select Case m_eManualEntryType

            Case eManualEntryType.eAlphaCode
                Dim oManualAlpha As New frmAlphaEntry(m_szManualEntryTitle, cMagCardConfig.eNumCardTypes.NONE, m_iMaxStringLen, False, False, True, False)
                oManualAlpha.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                oManualAlpha.ShowDialog(Me)
                Me.ResetActivity()
                ' ReturnString is copied before Dispose, and only when the sub-dialog closed with
                ' OK.
                If (oManualAlpha.DialogResult = Windows.Forms.DialogResult.OK) Then
                    szResult = oManualAlpha.ReturnString
                End If
                oManualAlpha.Dispose()
                oManualAlpha = Nothing

                ' An empty or cancelled entry leaves this dialog open for a swipe or another try.
                ' A non-empty entry is marked SCANENTRY and closes the dialog with OK.
                If (szResult.Length > 0) Then
                    ReturnString = szResult
                    m_eSwipeTypeUsed = ReaderTypes.NONE
                    m_eEntryMethod = ReaderTypes.SCANENTRY
                    Me.CloseForm(Windows.Forms.DialogResult.OK)
                End If

            Case eManualEntryType.eNumericCode
                Dim oManualNumeric As New frmEntry(m_szManualEntryTitle, cMagCardConfig.eNumCardTypes.NONE, m_iMaxStringLen, False, False, String.Empty)
                oManualNumeric.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
                oManualNumeric.InitWithBkSpace()
                oManualNumeric.ShowDialog(Me)
                Me.ResetActivity()
                If (oManualNumeric.DialogResult = Windows.Forms.DialogResult.OK) Then
                    szResult = oManualNumeric.ReturnString
                End If
                oManualNumeric.Dispose()
                oManualNumeric = Nothing

                ' Same acceptance rule as the alpha entry: the dialog closes with OK only on a
                ' non-empty result.
                If (szResult.Length > 0) Then
                    ReturnString = szResult
                    m_eSwipeTypeUsed = ReaderTypes.NONE
                    m_eEntryMethod = ReaderTypes.SCANENTRY
                    Me.CloseForm(Windows.Forms.DialogResult.OK)
                End If

            Case eManualEntryType.eCloseForm
                ' Closes with Yes rather than OK, so the caller can tell this choice apart from an
                ' accepted code.
                Me.CloseForm(Windows.Forms.DialogResult.Yes)

        End Select

    End Sub

End Class
