' Provides a base popup form for the terminal. It draws its own frame, two title lines, a prompt,
' top-right text such as a countdown, and any text or colour blocks a caller adds, and it lays out
' up to five standard buttons along its bottom edge. Callers set properties and then call one of
' the ShowDialog overloads. These pick a look-and-feel path and may start a background thread that
' animates the window through the Invoke-marshalling Safe helpers. A one-second Windows Forms
' timer counts idle seconds, which input on the form's controls resets; once the count passes
' AutoCloseTimeOut, the form raises OnAutoDialogClose and closes itself. Card and barcode reads go
' through GetSwipeTypeError, which on success stores the value in ReturnString, records the reader
' type and closes with OK, and the Return* properties then parse that string for the caller.
Imports CustomControl
Imports EposComms
Imports EposDatabase
Imports EposDatabase.cMagCardConfig

Public Class frmPopupBase

    ''' <summary>
    ''' True only after SetAutoCloseTimeOut receives a positive time. In that mode each tick shows
    ''' the seconds left in the top-right text, and clicks on the form's own surface no longer reset
    ''' the idle count. The time-out also closes the form with OK through CloseNonDialog, where it
    ''' would otherwise close with Cancel.
    ''' </summary>
    Private m_bShowCountDown As Boolean = False
    ''' <summary>
    ''' One queued drawing item for PaintIt. It is either a text string drawn with the prompt font,
    ''' or a filled rectangle whose ARGB colour is kept in m_szText as a decimal string and parsed
    ''' back on every paint. Only AddText and AddColour create instances.
    ''' </summary>
    Private Class cText
        Public Enum eNumobjectType
            eTEXT
            eColour
        End Enum
        Public m_eType As eNumobjectType
        Public m_szText As String
        Public m_eAlignMent As StringAlignment
        Public m_objRect As New Rectangle
        ''' <summary>
        ''' Copies position and size into m_objRect, which is both where PaintIt draws a text item
        ''' and the area it fills for a colour item.
        ''' </summary>
        Public Sub New(ByVal eType As eNumobjectType, ByVal x As Integer, ByVal y As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer, ByVal szText As String, ByVal eAlign As StringAlignment)
            m_eType = eType
            m_szText = szText
            m_eAlignMent = eAlign
            m_objRect.X = x
            m_objRect.Y = y
            m_objRect.Width = iWidth
            m_objRect.Height = iHeight
        End Sub
    End Class
    ''' <summary>
    ''' Positions of the five bottom buttons, numbered from 1, so an m_eSelected still at its
    ''' default of 0 means no button has been recorded.
    ''' </summary>
    Enum eButtonSelected
        eButton1 = 1
        eButton2 = 2
        eButton3 = 3
        eButton4 = 4
        eButton5 = 5
    End Enum
    ''' <summary>
    ''' Chooses how the default look-and-feel branch of ShowDialog brings the window on screen. The
    ''' constructor always sets eNormal, and each of the other modes starts a helper thread before
    ''' the modal call.
    ''' </summary>
    Enum eSlideMode As Byte
        eNormal = 0
        eFadeInOut = 1
        eSlideLeftToMiddle = 2
        eOpenFromCentre = 3
    End Enum
    ' The engine passes a member of each of the next four enums where SafeShowMsgBox takes its
    ' time-out in seconds; each member is 0, so such a box stays open until a button is pressed.
    Enum ePopupPosition
        eCenter = 0
    End Enum
    Enum eButtonEnableFlags
        eButton2 = 0
    End Enum
    Enum ePWDIconType
        eStockNet = 0
    End Enum
    Enum enumDialogButtons
        eCancel = 0
    End Enum

    ''' <summary>
    ''' Stored by SetAutoCloseTimeOut on every call, even with zero seconds. The tick handler copies
    ''' it into m_eSelected when the time-out fires, so a caller reading m_eSelected after an
    ''' automatic close learns which choice the time-out stands for.
    ''' </summary>
    Public m_eDefaultButton As eButtonSelected
    Public m_eSelected As eButtonSelected

    ''' <summary>
    ''' Created on the first PlayAlert call and reused afterwards, so StopSound on a form that never
    ''' played anything does nothing.
    ''' </summary>
    Private m_objPlaySound As cPlaySound
    ''' <summary>
    ''' Set True by the tick handler just before it closes the form on time-out, so callers can tell
    ''' an automatic close from a button press. Nothing in this class sets it back to False.
    ''' </summary>
    Private m_bFromAutoCloseTimeOut As Boolean
    Private myAnimator As FormAnimator = Nothing
    Private m_bAllowKeyboardEntry As Boolean = False

    ''' <summary>
    ''' m_eSwipeType names the card type the caller expects. InitSwipeVars derives m_szSwipeText and
    ''' m_ePreferedCardType from it and clears m_bSwipeOnly when it is eNone.
    ''' </summary>
    Public m_eSwipeType As eNumCardTypes = eNumCardTypes.eUnKnown
    Public m_ePreferedCardType As eNumCardTypes = eNumCardTypes.eUnKnown
    Public m_szSwipeText As String = String.Empty
    Public m_bSwipeOnly As Boolean = False
    ''' <summary>
    ''' Tells the tick handler to close a timed-out form with CloseNonDialog, which always calls
    ''' Close. A form shown without ShowDialog does not close just from having its DialogResult set.
    ''' </summary>
    Private m_bNonDialog As Boolean

    ''' <summary>
    ''' Host and port polled by DoIPCheck. The check only runs while both are set, so an empty host
    ''' or a port of 0 turns it off.
    ''' </summary>
    Private m_szCloseOnIP As String = String.Empty
    Private m_iCloseOnPort As Integer = 0
    ''' <summary>
    ''' Returned by EntryMethodUsed. It is Public and is not assigned inside this class, whereas
    ''' m_eSwipeTypeUsed below is set by GetSwipeTypeError on each successful read.
    ''' </summary>
    Public m_eEntryMethod As cKeyboardWedge.ReaderTypes = cKeyboardWedge.ReaderTypes.eUnknown

    ''' <summary>
    ''' Milliseconds slept between the fade steps in FadeIntoView and in the closing fade. At 15 ms,
    ''' a fade of about eleven 0.1 steps takes roughly 165 ms after FadeIntoView's initial 100 ms
    ''' pause.
    ''' </summary>
    Private m_iDelaySpeed As Integer = 15

    ''' <summary>
    ''' The value the popup hands back. The Return* properties parse it on every read, and
    ''' ReturnTime may rewrite it by padding.
    ''' </summary>
    Private m_szReturnString As String = String.Empty

    ''' <summary>
    ''' Which of the five bottom buttons are shown. DisplayButtons reads these flags to place the
    ''' visible buttons from right to left, so by default only OK and Cancel appear.
    ''' </summary>
    Private m_bWantExitButton As Boolean = True
    Private m_bWantPrintButton As Boolean = False
    Private m_bWantOKButton As Boolean = True
    Private m_bWantAddNewButton As Boolean = False
    Private m_bWantDeleteButton As Boolean = False

    ''' <summary>
    ''' Items added by AddText and AddColour, painted in insertion order after the titles. Nothing
    ''' removes them, so they stay for the life of the form.
    ''' </summary>
    Private m_arrText As New ArrayList()

    Public m_eSwipeTypeUsed As cKeyboardWedge.ReaderTypes = cKeyboardWedge.ReaderTypes.eUnknown

    ''' <summary>
    ''' The full size saved by the eOpenFromCentre path before the form is shrunk to 0 x 0;
    ''' OpenFromCentre grows the form back to it.
    ''' </summary>
    Private m_iDialogHeight As Integer = 0
    Private m_iDialogWidth As Integer = 0

    ''' <summary>
    ''' None of these events close the form; their handlers must call CloseForm or CloseNonDialog
    ''' themselves. OnAutoDialogClose is raised just before a time-out close, and also when a
    ''' time-out finds a result already set.
    ''' </summary>
    Public Event OnOKPressed(ByVal sender As Object, ByVal e As EventArgs)
    Public Event OnCancelPressed(ByVal sender As Object, ByVal e As EventArgs)
    Public Event OnPrintButtonPressed(ByVal sender As Object, ByVal e As EventArgs)
    Public Event OnDeleteButtonPressed(ByVal sender As Object, ByVal e As EventArgs)
    Public Event OnAddNewPressed(ByVal sender As Object, ByVal e As EventArgs)
    Public Event OnAutoDialogClose(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Copied from the terminal's disable-all-beeps flag in the constructor, then pushed to every
    ''' themed child control by SetControlFonts and the Check* helpers.
    ''' </summary>
    Private m_bBeepDisabled As Boolean = False
    Private m_BackGroundColour1 As Color
    Private m_BackGroundColour2 As Color
    Private m_ButtonTextColour As Color

    ''' <summary>
    ''' Default font and theme values. The constructor fills them from global options, and they are
    ''' applied to the child controls when the form loads.
    ''' </summary>
    Private m_szDefaultFontName As String = String.Empty
    Private m_iDefaultFontSize As Single = 10
    Private m_eDefaultFontStyle As FontStyle = FontStyle.Regular
    Private m_eDefaultTheme As CustomControl.fsButton.Themes
    Private m_TextColour As Color

    ''' <summary>
    ''' Key spacing given to top-level Keypad controls. The terminal's own KeyGap replaces the
    ''' global value when it is above zero.
    ''' </summary>
    Private m_KeyGap As Integer = 0

    ''' <summary>
    ''' Space in pixels that PositionListView keeps between the list view and the button row.
    ''' </summary>
    Private m_iButtonGap As Byte = 10
    ''' <summary>
    ''' Width reserved at the right of the title band for the top-right text, such as the countdown.
    ''' </summary>
    Private m_iTopRightTextWidth As Integer = 60

    ''' <summary>
    ''' Three string formats, all set at the end of the constructor: m_sf centres the prompt,
    ''' m_sfPrompt draws titles left-aligned, and m_sfTopRightPrompt draws the top-right text
    ''' right-aligned. All three centre text vertically and end it with an ellipsis when it does not
    ''' fit.
    ''' </summary>
    Private m_sf As New StringFormat() '2005
    Private m_sfPrompt As New StringFormat()
    Private m_sfTopRightPrompt As New StringFormat()

    ''' <summary>
    ''' One brush for prompt and title text, and one for title text under the eWindows10 theme. The
    ''' constructor recolours them from the global text and button-text colours when options are
    ''' available.
    ''' </summary>
    Private m_objPromptBrush As New SolidBrush(Color.White)
    Private m_objButtonColorBrush As New SolidBrush(Color.White) '2005
    Private m_iPromptFontSize As Integer = 14
    ''' <summary>
    ''' Built in the constructor from the default font at m_iPromptFontSize points. While it is
    ''' Nothing, PaintIt skips the prompt, the queued text items and, outside the eWindows10 theme,
    ''' the titles.
    ''' </summary>
    Private m_PromptFont As Font = Nothing


    ''' <summary>
    ''' Client-sized bitmap used when ManualDoubleBuffering is on. It is created on the first paint
    ''' and reused afterwards, and while it exists OnPaintBackground does nothing.
    ''' </summary>
    Private m_bmpOffscreen As Bitmap = Nothing
    ''' <summary>
    ''' When set, PaintIt copies its contents as the backdrop before drawing anything else. Every
    ''' move of the form disposes it and sets it back to Nothing.
    ''' </summary>
    Private m_objBackSkin As Bitmap = Nothing
    Private m_bCursorVisible As Boolean = False
    Private m_bManualDoubleBuffering As Boolean = False

    ''' <summary>
    ''' Last size the Resize handler acted on. Field initialisers run before InitializeComponent, so
    ''' this starts as the form's size before the designer settings are applied, and a later real
    ''' resize will differ from it and relay everything.
    ''' </summary>
    Private m_objSize As Size = Me.Size

    Private m_iTitleHeight As Integer = 30
    Private m_szPrompt As String = String.Empty
    Private m_szTitle As String = String.Empty
    Private m_szTitle2 As String = String.Empty
    Private m_szTopRightText As String = String.Empty
    Private m_objButtonColour As Color = Color.LightGray

    Private m_bMouseDown As Boolean
    Private m_objStartPointMouse As Point

    ''' <summary>
    ''' Like m_objSize, these four rectangles are computed from the form's size before
    ''' InitializeComponent runs, so the Load and Resize handlers and the TitleHeight setter
    ''' recompute their widths and positions. With the default title height of 30, the second title
    ''' line starts at Y 32, right under the first.
    ''' </summary>
    Private m_objTitleRect As New Rectangle(5, 2, Me.Width - m_iTopRightTextWidth, m_iTitleHeight)
    Private m_objTitle2Rect As New Rectangle(5, m_iTitleHeight + 2, Me.Width - m_iTopRightTextWidth, m_iTitleHeight)
    Private m_objTopRightRect As New Rectangle(Me.Width - (m_iTopRightTextWidth + 6), 2, m_iTopRightTextWidth, m_iTitleHeight)
    ''' <summary>
    ''' The prompt area keeps 5 px at each side and gives up 110 px of height to the title band and
    ''' the button row. For a 400 x 300 form, Load makes it 390 x 190 at (5, 30).
    ''' </summary>
    Private m_objPromptRect As New Rectangle(5, 30, Me.Width - 10, Me.Height - 110)

    ''' <summary>
    ''' Lets the user drag the form by pressing in the title band. Both eVisaDialog paths turn it
    ''' off, because they show a Form_Container built from this form instead of this form.
    ''' </summary>
    Private m_bAllowMoveDialog As Boolean = True
    Private m_objImage As Image = Nothing
    ''' <summary>
    ''' Draws the frame and background inside PaintIt. The Resize handler resets it and passes it
    ''' the new title rectangle.
    ''' </summary>
    Private m_objBaseDraw As New cBaseDraw()
    ''' <summary>
    ''' Passed to DrawBase on each paint. When False, CloseForm also calls Close after setting
    ''' DialogResult.
    ''' </summary>
    Private m_bDrawRounded As Boolean = True

    ''' <summary>
    ''' Untranslated button captions. The setters and the constructor pass them through cUsrTxt.Txt
    ''' before putting them on the buttons.
    ''' </summary>
    Private m_szPrintButtonText As String = "Print"
    Private m_szDeleteButtonText As String = "Delete"
    Private m_szAddNewButtonText As String = "Add New"

    ''' <summary>
    ''' m_lCurrentTimeOut counts idle seconds and is zeroed by ResetActivity; the form times out
    ''' once it exceeds m_lAutoCloseTimeOut. m_bTimeoutSet records that the AutoCloseTimeOut setter
    ''' was used. While m_bTimerEnabled is False, each tick zeroes the count.
    ''' </summary>
    Private m_lCurrentTimeOut As Integer = 0
    Private m_lAutoCloseTimeOut As Integer = 0
    Private m_bTimeoutSet As Boolean = False
    Private m_bRunning As Boolean = True
    Private m_bTimerEnabled As Boolean = True

    ''' <summary>
    ''' A Windows Forms timer, so its Tick event runs on the UI thread and may touch controls
    ''' directly. StartTimer creates it and StopTimer stops and disposes it.
    ''' </summary>
    Private WithEvents m_objTickThread As System.Windows.Forms.Timer = Nothing
    ''' <summary>
    ''' Background thread running DoIPCheck. Once created it is never replaced, so
    ''' AutoCloseOnConnect starts at most one per form. m_bIPCheckRunning is the flag its loop
    ''' checks, and StopTimer clears it.
    ''' </summary>
    Private WithEvents m_objConnectThread As Threading.Thread = Nothing
    Private m_bIPCheckRunning As Boolean = False

    ''' <summary>
    ''' When False, PaintIt skips the top-right text and the TopRightText setter no longer
    ''' invalidates its area.
    ''' </summary>
    Private m_bTopRightTextVisible As Boolean = True
    'SuspendPaint stops the painting of the base dialog while files are drawing - fixes the flicker
    Private m_bSuspendPaint As Boolean = False

    ''' <summary>
    ''' True while the user drags the form by its title band. The MouseMove and MouseUp handlers
    ''' keep it in step with m_bMouseDown.
    ''' </summary>
    Private m_bIsMoving As Boolean = False

    ''' <summary>
    ''' Built around this form for the eVisaDialog look and feel. It exists only while that modal
    ''' call is running.
    ''' </summary>
    Private m_oVistaDlg As Form_Container = Nothing

    ''' <summary>
    ''' Shared across all popups, so each button image is loaded from resources once per process and
    ''' then reused. A failed load leaves the image Nothing, and that button has no image.
    ''' </summary>
    Private Shared m_objAddNewImage As Bitmap = Nothing
    Private Shared m_objPrintImage As Bitmap = Nothing
    Private Shared m_objOKImage As Bitmap = Nothing
    Private Shared m_objCancelImage As Bitmap = Nothing
    Private Shared m_objDeleteImage As Bitmap = Nothing

    Private m_eSlideMode As eSlideMode

    Public Property AllowKeyboardEntry() As Boolean
        Get
            Return m_bAllowKeyboardEntry
        End Get
        Set(value As Boolean)
            m_bAllowKeyboardEntry = value
        End Set
    End Property

    Public Property NonDialog() As Boolean
        Get
            Return m_bNonDialog
        End Get
        Set(ByVal value As Boolean)
            m_bNonDialog = value
        End Set
    End Property

    ''' <summary>
    ''' Stops any sound this form is already playing before starting the new one, so a form plays at
    ''' most one alert at a time.
    ''' </summary>
    Public Sub PlayAlert(ByVal szFileName As String, ByVal bRepeat As Boolean, ByVal iRepeatTimes As Integer)
        If m_objPlaySound Is Nothing Then
            m_objPlaySound = New cPlaySound
        End If
        m_objPlaySound.StopSound()
        m_objPlaySound.StartSound(szFileName, bRepeat, iRepeatTimes)
    End Sub

    ''' <summary>
    ''' Turns on countdown mode and starts the timer when given a positive time. Passing the time
    ''' already set neither restarts the timer nor resets the count. Passing zero or less changes
    ''' nothing except the default button, which is stored on every call. Unlike the
    ''' AutoCloseTimeOut setter, it does not set m_bTimeoutSet. For 20 seconds, the top-right text
    ''' shows 20 at once and then counts down on each tick.
    ''' </summary>
    Public Sub SetAutoCloseTimeOut(ByVal lSeconds As Integer, ByVal eDefaultButton As eButtonSelected)
        If lSeconds > 0 Then
            m_bShowCountDown = True
            If m_lAutoCloseTimeOut <> lSeconds Then
                m_lAutoCloseTimeOut = lSeconds
                If m_lAutoCloseTimeOut > 0 Then
                    ' Shows the full time straight away, before the first tick replaces it with
                    ' the seconds remaining.
                    Me.TopRightText = CStr(m_lAutoCloseTimeOut)
                    StartTimer()
                Else
                    StopTimer()
                End If
            End If
        End If
        m_eDefaultButton = eDefaultButton
    End Sub

    Public ReadOnly Property EntryMethodUsed() As cKeyboardWedge.ReaderTypes
        Get
            Return m_eEntryMethod
        End Get
    End Property

    Public ReadOnly Property SwipeTypeUsed() As cKeyboardWedge.ReaderTypes
        Get
            Return m_eSwipeTypeUsed
        End Get
    End Property
    Private Delegate Sub DelegateShowError(ByVal szTitle As String, ByVal szError As String)
    ''' <summary>
    ''' Safe to call from any thread. Off the UI thread it calls itself again through Invoke, which
    ''' blocks the caller until the box closes, and any exception from that marshal is swallowed. On
    ''' the UI thread it shows an OK-only message box owned by this form that closes itself after 20
    ''' seconds.
    ''' </summary>
    Public Sub ShowError(ByVal szTitle As String, ByVal szError As String)
        If Me.InvokeRequired Then
            Dim d As New DelegateShowError(AddressOf ShowError)
            Try
                Me.Invoke(d, New Object() {szTitle, szError})
            Catch ex As Exception
            End Try
        Else
            Dim frm As New frmMsgBox(szTitle, szError)
            frm.initOK()
            frm.SetAutoCloseTimeOut(20, eButtonSelected.eButton1)
            ' While this modal box is open, this form is disabled. SafeCanFocus then returns False
            ' and the tick handler keeps zeroing the idle count, so the parent cannot time out
            ' underneath the error.
            frm.ShowDialog(Me)
            frm.Dispose()

        End If
    End Sub

    ''' <summary>
    ''' Reads and writes the theme held by m_objBaseDraw. PaintIt picks the title brush from it, and
    ''' the eWindows10 path of ShowDialog(owner) sets it.
    ''' </summary>
    Public Property FormTheme() As cBaseDraw.eTheme
        Get
            If m_objBaseDraw IsNot Nothing Then
                Return m_objBaseDraw.Theme
            Else
                Return cBaseDraw.eTheme.eVista
            End If
        End Get
        Set(ByVal eTheme As cBaseDraw.eTheme)
            If m_objBaseDraw IsNot Nothing Then
                m_objBaseDraw.Theme = eTheme
            End If
        End Set
    End Property
    ''' <summary>
    ''' When True, DoOnPaintEvent draws into an offscreen bitmap and copies it to the screen in one
    ''' call. The constructor turns off the built-in OptimizedDoubleBuffer style, so this is the
    ''' form's only buffering.
    ''' </summary>
    Public Property ManualDoubleBuffering() As Boolean
        Get
            Return m_bManualDoubleBuffering
        End Get
        Set(ByVal bValue As Boolean)
            m_bManualDoubleBuffering = bValue
        End Set
    End Property


    ''' <summary>
    ''' Shows a topmost OK-only box that closes itself after 30 seconds. Unlike ShowError, it does
    ''' not marshal to the UI thread and gives the box no owner.
    ''' </summary>
    Public Overloads Sub ShowMessage(ByVal szTitle As String, ByVal szPrompt As String)
        Dim frm As New frmMsgBox(szTitle, szPrompt)
        frm.initOK()
        frm.SetAutoCloseTimeOut(30, eButtonSelected.eButton1)
        frm.TopMost = True
        frm.ShowDialog()
        frm.Dispose()
    End Sub
    ''' <summary>
    ''' Only a real change repaints, and then only the top-right rectangle. Because Update is False,
    ''' the area is redrawn at the next paint message, not at once.
    ''' </summary>
    Public Property TopRightText() As String
        Get
            Return m_szTopRightText
        End Get
        Set(ByVal value As String)
            If m_szTopRightText <> value Then
                m_szTopRightText = value
                If m_bTopRightTextVisible Then
                    SafeInvalidateRect(m_objTopRightRect, False)
                End If
            End If
        End Set
    End Property
    Public Sub StopSound()
        If m_objPlaySound IsNot Nothing Then
            m_objPlaySound.StopSound()
        End If
    End Sub

    ''' <summary>
    ''' Reads m_eSwipeType, m_szSwipeText and m_bSwipeOnly, so set those first. A caller-supplied
    ''' m_szSwipeText is kept as it is. Only when it is empty is the preferred card type copied from
    ''' the expected type and a default prompt chosen. A type without a case here, such as
    ''' eLoyaltyCard or eUnKnown, leaves the prompt empty.
    ''' </summary>
    Public Sub InitSwipeVars()
        If m_szSwipeText Is Nothing Then
            m_szSwipeText = String.Empty
        End If

        If m_bSwipeOnly Then
            ' Swipe-only mode is cleared when no card type is expected.
            If m_eSwipeType = eNumCardTypes.eNone Then m_bSwipeOnly = False
        End If
        If m_szSwipeText.Length = 0 Then
            m_ePreferedCardType = m_eSwipeType
            Select Case m_eSwipeType
                Case cMagCardConfig.eNumCardTypes.eVoucherCode2
                    m_szSwipeText = "Scan Voucher Code"
                Case cMagCardConfig.eNumCardTypes.eVoucherCode3
                    m_szSwipeText = "Scan Voucher Code"
                Case cMagCardConfig.eNumCardTypes.eVoucherCode4
                    m_szSwipeText = "Scan Voucher Code"
                Case cMagCardConfig.eNumCardTypes.eVoucherCode5
                    m_szSwipeText = "Scan Voucher Code"
                Case cMagCardConfig.eNumCardTypes.eVoucherCode6
                    m_szSwipeText = "Scan Voucher Code"
                Case cMagCardConfig.eNumCardTypes.eVoucherCode7
                    m_szSwipeText = "Scan Voucher Code"
                Case cMagCardConfig.eNumCardTypes.eBooking4Aday
                    m_szSwipeText = "Scan Booking Ref"
                Case cMagCardConfig.eNumCardTypes.eYoYo
                    m_szSwipeText = "Scan YOYO Code"
                Case cMagCardConfig.eNumCardTypes.eVoucherCode
                    m_szSwipeText = "Scan Voucher Code"
                Case cMagCardConfig.eNumCardTypes.eGiftCardBarcode
                    m_szSwipeText = "Scan Gift Card"
                Case cMagCardConfig.eNumCardTypes.e5Loyalty
                    m_szSwipeText = "Scan Loyalty Card"
                Case cMagCardConfig.eNumCardTypes.eEmployeeBarcode
                    m_szSwipeText = "Scan Employee Code"
                Case cMagCardConfig.eNumCardTypes.eBarcode
                    m_szSwipeText = "Scan Barcode"
                Case cMagCardConfig.eNumCardTypes.eGiftCard
                    m_szSwipeText = "Swipe Gift Card"
                Case cMagCardConfig.eNumCardTypes.eRoomCard
                    m_szSwipeText = "Swipe Room Card"
                Case cMagCardConfig.eNumCardTypes.eToggleCard
                    m_szSwipeText = "Swipe Toggle Card"
                Case cMagCardConfig.eNumCardTypes.eClerkCard
                    m_szSwipeText = "Swipe Clerk Card"
                Case cMagCardConfig.eNumCardTypes.eCashlessCard
                    m_szSwipeText = "Swipe Cashless Card"
                Case cMagCardConfig.eNumCardTypes.eLogicGroupCard
                    m_szSwipeText = "Swipe LogicGroup Card"
                Case cMagCardConfig.eNumCardTypes.eComoLoyaltyCard
                    m_szSwipeText = "Swipe Como Loyalty Card"
                Case cMagCardConfig.eNumCardTypes.eDidixCard
                    m_szSwipeText = "Swipe Didix Card"
                Case cMagCardConfig.eNumCardTypes.eExternalLoyaltyCard
                    m_szSwipeText = "Swipe Loyalty Card"
                Case cMagCardConfig.eNumCardTypes.eGivex
                    m_szSwipeText = "Swipe Givex Card"
                Case cMagCardConfig.eNumCardTypes.eGivexLoyalty
                    m_szSwipeText = "Swipe Givex Loyalty Card"
                Case cMagCardConfig.eNumCardTypes.eLedgerSettlementCard
                    m_szSwipeText = "Swipe Ledger Settlement Card"
                Case cMagCardConfig.eNumCardTypes.eGaltatiaVoucher
                    m_szSwipeText = "Swipe Galtatia Voucher"
                Case cMagCardConfig.eNumCardTypes.eTrackPickupCard
                    m_szSwipeText = "Swipe Track Pickup Card"
                ' ePayByCard shares the loyalty prompt, and GetSwipeTypeError likewise accepts an
                ' eLoyaltyCard read for it.
                Case cMagCardConfig.eNumCardTypes.ePayByCard
                    m_szSwipeText = "Swipe Loyalty Card"
                Case cMagCardConfig.eNumCardTypes.eEagleEye
                    m_szSwipeText = "Scan EagleEye Stamp Card"
                Case cMagCardConfig.eNumCardTypes.eAreemoCode
                    m_szSwipeText = "Scan Atreemo Loyalty Card"
                Case cMagCardConfig.eNumCardTypes.eVivaCode
                    m_szSwipeText = "Scan Viva Ticket"
                Case cMagCardConfig.eNumCardTypes.ePlaytechNeonCode
                    m_szSwipeText = "Swipe Playtech Neon Card"
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Checks one card read against the expected type eNumSwipeType and, if it fits, finishes the
    ''' dialog. The first Select picks the value: for most expected types, a read whose detected
    ''' type eCardType matches or is eUnKnown takes objMagRules.OffsetString, and any other detected
    ''' type sets a translated error. The second stage acts on that value. Any error from the first
    ''' stage is shown in a 30-second box while the idle timer is paused. lLoyaltySchemeNo is
    ''' written only for loyalty cards read as ePayByCard, and objKeyPadControl may be Nothing.
    ''' </summary>
    Public Sub GetSwipeTypeError(ByVal eNumSwipeType As eNumCardTypes, _
                                  ByRef szOffset As String, _
                                  ByVal eCardType As eNumCardTypes, _
                                  ByVal objMagRules As cMagCardConfig, _
                                  ByRef lLoyaltySchemeNo As Long, _
                                  ByVal e As cKeyboardWedge.PacketRecievedEventArgs, _
                                  ByRef szError As String, ByRef objKeyPadControl As Keypad)
        Dim cTemp As cClerkRec = Nothing
        Dim cClk As New cClerk
        ' Number of active mag-card rules for the expected type. Only the gift-card case uses it:
        ' an eUnKnown read is accepted there only when no rule is active, so with one active
        ' gift-card rule an unrecognised card is rejected.
        Dim iRuleCount As Integer = cMagCardConfig.ActiveRuleCount(eNumSwipeType)

        ' Cleared first, so an empty szError after the Select means the read was accepted or not
        ' checked.
        szError = String.Empty
        Select Case eNumSwipeType
            Case eNumCardTypes.eClerkCard
                Select Case eCardType
                    Case eNumCardTypes.eUnKnown
                        szOffset = objMagRules.OffsetString ' Allow Staff Barcode
                    Case eNumCardTypes.eClerkCard
                        szOffset = objMagRules.OffsetString
                    Case Else
                        szError = cUsrTxt.Txt("Card Is Not A Clerk Card")
                End Select
            ' eLogicGroupCard and eAreemoCode take the offset string whatever type the read was
            ' detected as.
            Case eNumCardTypes.eLogicGroupCard
                szOffset = objMagRules.OffsetString
            Case eNumCardTypes.eEagleEye
                Select Case eCardType
                    Case eNumCardTypes.eUnKnown
                        szOffset = objMagRules.OffsetString
                    Case eNumCardTypes.eEagleEye
                        szOffset = objMagRules.OffsetString
                    Case Else
                        szError = cUsrTxt.Txt("Card Is Not An EagleEye Stamp Card")
                End Select
            Case eNumCardTypes.eAreemoCode
                szOffset = objMagRules.OffsetString
            Case eNumCardTypes.ePlaytechNeonCode
                Select Case eCardType
                    Case eNumCardTypes.eUnKnown
                        szOffset = objMagRules.OffsetString
                    Case eNumCardTypes.ePlaytechNeonCode
                        szOffset = objMagRules.OffsetString
                    Case Else
                        szError = cUsrTxt.Txt("Card Is Not Playtech Neon")
                End Select
            Case eNumCardTypes.ePayByCard
                Select Case eCardType
                    Case eNumCardTypes.ePayByCard
                        szOffset = objMagRules.OffsetString
                    ' A loyalty card is accepted for ePayByCard. Its number may be stripped of
                    ' leading zeros by GetCardNo; with eRemoveZeros on, an offset of "000451" is
                    ' returned as "451". The scheme number comes from cUtilities.StringToLong
                    ' applied to the second offset string.
                    Case eNumCardTypes.eLoyaltyCard
                        szOffset = objMagRules.OffsetString
                        szOffset = Me.GetCardNo(szOffset)
                        lLoyaltySchemeNo = cUtilities.StringToLong(objMagRules.Offset2String)
                    Case eNumCardTypes.eUnKnown
                        szOffset = objMagRules.OffsetString
                    Case Else
                        szError = cUsrTxt.Txt("Card Is Not A Loyalty Card")
                End Select
            Case eNumCardTypes.eGiftCard
                Select Case eCardType
                    Case eNumCardTypes.eUnKnown
                        If iRuleCount = 0 Then
                            szOffset = objMagRules.OffsetString
                        Else
                            szError = cUsrTxt.Txt("Card Is Not A") & " " & cGlobalOptions.GetOption.GiftCardDescription
                        End If
                    Case eNumCardTypes.eGiftCard
                        szOffset = objMagRules.OffsetString
                    Case Else
                        szError = cUsrTxt.Txt("Card Is Not A") & " " & cGlobalOptions.GetOption.GiftCardDescription
                End Select
            Case eNumCardTypes.eToggleCard
                Select Case eCardType
                    Case eNumCardTypes.eUnKnown
                        szOffset = objMagRules.OffsetString
                    Case eNumCardTypes.eToggleCard
                        szOffset = objMagRules.OffsetString
                    Case Else
                        szError = cUsrTxt.Txt("Card Is Not A") & " " & cGlobalOptions.GetOption.GiftCardDescription
                End Select
            Case eNumCardTypes.eGaltatiaVoucher
                Select Case eCardType
                    Case eNumCardTypes.eUnKnown
                        szOffset = objMagRules.OffsetString
                    Case eNumCardTypes.eGaltatiaVoucher
                        szOffset = objMagRules.OffsetString
                    Case Else
                        szError = cUsrTxt.Txt("Not A Galtatia Clubcard Voucher")
                End Select
            Case eNumCardTypes.eTrackPickupCard
                Select Case eCardType
                    Case eNumCardTypes.eUnKnown
                        szOffset = objMagRules.OffsetString
                    Case eNumCardTypes.eTrackPickupCard
                        szOffset = objMagRules.OffsetString
                    Case Else
                        szError = cUsrTxt.Txt("Card Is Not A Track Pickup Card")
                End Select
            Case eNumCardTypes.eDidixCard
                Select Case eCardType
                    Case eNumCardTypes.eUnKnown
                        szOffset = objMagRules.OffsetString
                    Case eNumCardTypes.eDidixCard
                        szOffset = objMagRules.OffsetString
                    Case Else
                        szError = cUsrTxt.Txt("Card Is Not A") & " " & cGlobalOptions.GetOption.GiftCardDescription
                End Select
            Case eNumCardTypes.eLedgerSettlementCard
                Select Case eCardType
                    Case eNumCardTypes.eUnKnown
                        szOffset = objMagRules.OffsetString
                    Case eNumCardTypes.eLedgerSettlementCard
                        szOffset = objMagRules.OffsetString
                    Case Else
                        szError = cUsrTxt.Txt("Card Is Not A Ledger Settlement")
                End Select
            Case eNumCardTypes.eExternalLoyaltyCard
                Select Case eCardType
                    Case eNumCardTypes.eUnKnown
                        szOffset = objMagRules.OffsetString
                    Case eNumCardTypes.eExternalLoyaltyCard
                        szOffset = objMagRules.OffsetString
                    Case Else
                        szError = cUsrTxt.Txt("Card Is Not A External Loyalty Card")
                End Select
            Case eNumCardTypes.eGivex
                Select Case eCardType
                    Case eNumCardTypes.eUnKnown
                        szOffset = objMagRules.OffsetString
                    Case eNumCardTypes.eGivex
                        szOffset = objMagRules.OffsetString
                    Case Else
                        szError = cUsrTxt.Txt("Card Is Not A Givex Gift Card")
                End Select
            Case eNumCardTypes.eComoLoyaltyCard
                Select Case eCardType
                    Case eNumCardTypes.eUnKnown
                        szOffset = objMagRules.OffsetString
                    Case eNumCardTypes.eComoLoyaltyCard
                        szOffset = objMagRules.OffsetString
                    Case Else
                        szError = cUsrTxt.Txt("Card Is Not A Como Loyalty Card")
                End Select
            ' eGivexLoyalty ignores the offset rules and takes track 2 of the read as it is. An
            ' unrecognised read is accepted only when track 2 holds data.
            Case eNumCardTypes.eGivexLoyalty
                Select Case eCardType
                    Case eNumCardTypes.eUnKnown
                        If e.TrackData(2).Length > 0 Then
                            szOffset = e.TrackData(2)
                        Else
                            szError = cUsrTxt.Txt("Card Is Not A Givex Loyalty Card")
                        End If
                    Case eNumCardTypes.eGivexLoyalty
                        szOffset = e.TrackData(2)
                    Case Else
                        szError = cUsrTxt.Txt("Card Is Not A Givex Loyalty Card")
                End Select
            Case eNumCardTypes.eRoomCard
                Select Case eCardType
                    Case eNumCardTypes.eUnKnown
                        szOffset = objMagRules.OffsetString
                    Case eNumCardTypes.eRoomCard
                        szOffset = objMagRules.OffsetString
                    Case Else
                        szError = cUsrTxt.Txt("Card Is Not A Rooms Card")
                End Select
            Case eNumCardTypes.eCashlessCard
                Select Case eCardType
                    Case eNumCardTypes.eUnKnown
                        szOffset = objMagRules.OffsetString
                    Case eNumCardTypes.eCashlessCard
                        szOffset = objMagRules.OffsetString
                    Case Else
                        szError = cUsrTxt.Txt("Card Is Not A CashLess Card")
                End Select
            Case eNumCardTypes.eVivaCode
                Select Case eCardType
                    Case eNumCardTypes.eUnKnown
                        szOffset = objMagRules.OffsetString
                    Case eNumCardTypes.eVivaCode
                        szOffset = objMagRules.OffsetString
                    Case Else
                        szError = cUsrTxt.Txt("Card Is Not A Viva Ticket")
                End Select
            Case eNumCardTypes.e5Loyalty
                Select Case eCardType
                    Case eNumCardTypes.eUnKnown
                        szOffset = objMagRules.OffsetString
                    Case eNumCardTypes.e5Loyalty
                        szOffset = objMagRules.OffsetString
                    Case Else
                        szError = cUsrTxt.Txt("Card Is Not 5Loyalty")
                End Select
            ' These expected types fall through without a check, leaving szOffset as the caller
            ' passed it. When that value is non-empty, the second stage does nothing for any of
            ' them, so the form stays open. Only eBarcode with an empty szOffset goes on to read
            ' the tracks.
            Case eNumCardTypes.eLoyaltyCard
            Case eNumCardTypes.eBooking4Aday
            Case eNumCardTypes.eVoucherCode
            Case eNumCardTypes.eVoucherLCCT01
            Case eNumCardTypes.eEmpCard
            Case eNumCardTypes.ePostOffice
            Case eNumCardTypes.eVoucherVerifone
            Case eNumCardTypes.eYoYo
            Case eNumCardTypes.eStarChef
            Case eNumCardTypes.eUnKnown
            Case eNumCardTypes.eBarcode
            Case eNumCardTypes.eVoucherABCT08
            Case eNumCardTypes.eVoucherArgos
        End Select
        ' Stage two runs only for a read that was accepted. A non-empty value finishes the dialog
        ' for the types that have case bodies below; an empty value is used only by eBarcode,
        ' which falls back to the raw tracks.
        If szError.Length = 0 Then
            If szOffset.Length > 0 Then
                ' The first group of cases has no body, so a value for those types leaves the form
                ' open for the caller to deal with.
                Select Case eNumSwipeType
                    Case eNumCardTypes.eLoyaltyCard 'If any of the swipe types have a value then we are in the original mode
                    Case eNumCardTypes.eBooking4Aday
                    Case eNumCardTypes.eVoucherCode
                    Case eNumCardTypes.eVoucherLCCT01
                    Case eNumCardTypes.eEmpCard
                    Case eNumCardTypes.ePostOffice
                    Case eNumCardTypes.eVoucherVerifone
                    Case eNumCardTypes.eYoYo
                    Case eNumCardTypes.eStarChef
                        'Do Nothing
                    Case eNumCardTypes.eClerkCard
                        ' A clerk is looked up by swipe code for mag-stripe and RFID reads and by
                        ' Dallas code for Dallas-key reads. Any other reader type leaves cTemp as
                        ' Nothing and falls into the not-found branch.
                        Select Case e.SwipeType
                            Case cKeyboardWedge.ReaderTypes.eMagStripe
                                cTemp = cClk.FindClerkBySwipeCardCode(szOffset)
                            Case cKeyboardWedge.ReaderTypes.eDallasKey
                                cTemp = cClk.FindClerkByDallasCode(szOffset)
                            Case cKeyboardWedge.ReaderTypes.eRIFIDCard
                                cTemp = cClk.FindClerkBySwipeCardCode(szOffset)
                        End Select
                        If cTemp IsNot Nothing Then
                            If objKeyPadControl IsNot Nothing Then
                                objKeyPadControl.Value = szOffset
                            End If
                            ' For clerk cards the result is the clerk's ID, not the card data, so
                            ' ReturnInt or ReturnLong gives the caller the clerk number directly.
                            Me.ReturnString = CStr(cTemp.ClerkID)
                            m_eSwipeTypeUsed = e.SwipeType
                            Me.CloseForm(DialogResult.OK)
                        Else
                            ' The message names what was read; a mag-stripe read of 1234, for
                            ' example, gives "Card 1234 Not Found". Each word is translated
                            ' separately and the value read is placed between them.
                            Select Case e.SwipeType
                                Case cKeyboardWedge.ReaderTypes.eMagStripe
                                    szError = cUsrTxt.Txt("Card") & " " & szOffset & " " & cUsrTxt.Txt("Not Found")
                                Case cKeyboardWedge.ReaderTypes.eDallasKey
                                    szError = cUsrTxt.Txt("Dallas Code") & " " & szOffset & " " & cUsrTxt.Txt("Not Found")
                                Case cKeyboardWedge.ReaderTypes.eRIFIDCard
                                    szError = cUsrTxt.Txt("Card") & " " & szOffset & " " & cUsrTxt.Txt("Not Found")
                                Case Else
                                    szError = cUsrTxt.Txt("Unknown Type") & " " & e.SwipeType.ToString
                            End Select
                            Dim frm As New frmMsgBox(cUsrTxt.Txt("Error"), szError)
                            frm.initOK()
                            ' Pausing the timer zeroes the idle count, and turning it back on
                            ' zeroes it again, so the full time-out starts afresh once this box is
                            ' closed. This box has no time-out of its own.
                            Me.TimerEnabled = False
                            frm.ShowDialog()
                            Me.TimerEnabled = True
                            frm.Dispose()
                        End If
                    ' Every remaining accepted type finishes the same way. It shows the value on
                    ' the keypad if one was passed, returns the value as read, records which
                    ' reader produced it and closes with OK.
                    Case eNumCardTypes.eEagleEye
                        If objKeyPadControl IsNot Nothing Then
                            objKeyPadControl.Value = szOffset
                        End If
                        Me.ReturnString = szOffset
                        m_eSwipeTypeUsed = e.SwipeType
                        Me.CloseForm(DialogResult.OK)
                    Case eNumCardTypes.eAreemoCode
                        If objKeyPadControl IsNot Nothing Then
                            objKeyPadControl.Value = szOffset
                        End If
                        Me.ReturnString = szOffset
                        m_eSwipeTypeUsed = e.SwipeType
                        Me.CloseForm(DialogResult.OK)
                    Case eNumCardTypes.e5Loyalty
                        If objKeyPadControl IsNot Nothing Then
                            objKeyPadControl.Value = szOffset
                        End If
                        Me.ReturnString = szOffset
                        m_eSwipeTypeUsed = e.SwipeType
                        Me.CloseForm(DialogResult.OK)
                    Case eNumCardTypes.eLogicGroupCard
                        If objKeyPadControl IsNot Nothing Then
                            objKeyPadControl.Value = szOffset
                        End If
                        Me.ReturnString = szOffset
                        m_eSwipeTypeUsed = e.SwipeType
                        Me.CloseForm(DialogResult.OK)
                    Case eNumCardTypes.eGiftCard
                        If objKeyPadControl IsNot Nothing Then
                            objKeyPadControl.Value = szOffset
                        End If
                        Me.ReturnString = szOffset
                        m_eSwipeTypeUsed = e.SwipeType
                        Me.CloseForm(DialogResult.OK)
                    Case eNumCardTypes.eCashlessCard
                        If objKeyPadControl IsNot Nothing Then
                            objKeyPadControl.Value = szOffset
                        End If
                        Me.ReturnString = szOffset
                        m_eSwipeTypeUsed = e.SwipeType
                        Me.CloseForm(DialogResult.OK)
                    Case eNumCardTypes.eGivex
                        If objKeyPadControl IsNot Nothing Then
                            objKeyPadControl.Value = szOffset
                        End If
                        Me.ReturnString = szOffset
                        m_eSwipeTypeUsed = e.SwipeType
                        Me.CloseForm(DialogResult.OK)
                    Case eNumCardTypes.eGivexLoyalty
                        If objKeyPadControl IsNot Nothing Then
                            objKeyPadControl.Value = szOffset
                        End If
                        Me.ReturnString = szOffset
                        m_eSwipeTypeUsed = e.SwipeType
                        Me.CloseForm(DialogResult.OK)
                    Case eNumCardTypes.eComoLoyaltyCard
                        If objKeyPadControl IsNot Nothing Then
                            objKeyPadControl.Value = szOffset
                        End If
                        Me.ReturnString = szOffset
                        m_eSwipeTypeUsed = e.SwipeType
                        Me.CloseForm(DialogResult.OK)
                    Case eNumCardTypes.eRoomCard
                        If objKeyPadControl IsNot Nothing Then objKeyPadControl.Value = szOffset
                        Me.ReturnString = szOffset
                        m_eSwipeTypeUsed = e.SwipeType
                        Me.CloseForm(DialogResult.OK)
                    Case eNumCardTypes.eToggleCard
                        If objKeyPadControl IsNot Nothing Then objKeyPadControl.Value = szOffset
                        Me.ReturnString = szOffset
                        m_eSwipeTypeUsed = e.SwipeType
                        Me.CloseForm(DialogResult.OK)
                    Case eNumCardTypes.eDidixCard
                        If objKeyPadControl IsNot Nothing Then objKeyPadControl.Value = szOffset
                        Me.ReturnString = szOffset
                        m_eSwipeTypeUsed = e.SwipeType
                        Me.CloseForm(DialogResult.OK)
                    Case eNumCardTypes.eTrackPickupCard
                        If objKeyPadControl IsNot Nothing Then
                            objKeyPadControl.Value = szOffset
                        End If
                        Me.ReturnString = szOffset
                        m_eSwipeTypeUsed = e.SwipeType
                        Me.CloseForm(DialogResult.OK)
                    Case eNumCardTypes.eGaltatiaVoucher
                        If objKeyPadControl IsNot Nothing Then
                            objKeyPadControl.Value = szOffset
                        End If
                        Me.ReturnString = szOffset
                        m_eSwipeTypeUsed = e.SwipeType
                        Me.CloseForm(DialogResult.OK)
                    Case eNumCardTypes.eLedgerSettlementCard
                        If objKeyPadControl IsNot Nothing Then
                            objKeyPadControl.Value = szOffset
                        End If
                        Me.ReturnString = szOffset
                        m_eSwipeTypeUsed = e.SwipeType
                        Me.CloseForm(DialogResult.OK)
                    Case eNumCardTypes.ePayByCard
                        If objKeyPadControl IsNot Nothing Then
                            objKeyPadControl.Value = szOffset
                        End If
                        Me.ReturnString = szOffset
                        m_eSwipeTypeUsed = e.SwipeType
                        Me.CloseForm(DialogResult.OK)
                    Case eNumCardTypes.eExternalLoyaltyCard
                        If objKeyPadControl IsNot Nothing Then
                            objKeyPadControl.Value = szOffset
                        End If
                        Me.ReturnString = szOffset
                        m_eSwipeTypeUsed = e.SwipeType
                        Me.CloseForm(DialogResult.OK)
                    Case eNumCardTypes.eVivaCode
                        If objKeyPadControl IsNot Nothing Then
                            objKeyPadControl.Value = szOffset
                        End If
                        Me.ReturnString = szOffset
                        m_eSwipeTypeUsed = e.SwipeType
                        Me.CloseForm(DialogResult.OK)
                    Case eNumCardTypes.ePlaytechNeonCode
                        If objKeyPadControl IsNot Nothing Then
                            objKeyPadControl.Value = szOffset
                        End If
                        Me.ReturnString = szOffset
                        m_eSwipeTypeUsed = e.SwipeType
                        Me.CloseForm(DialogResult.OK)
                End Select
            ElseIf eNumSwipeType = eNumCardTypes.eBarcode Then
                Dim bFound As Boolean = False
                ' Takes the first non-empty track out of 1, 2 and 3. With track 1 empty and track
                ' 2 holding "ABC", the result is "ABC" and track 3 is never read. If all three are
                ' empty the form stays open and no error is shown.
                For iIndex As Integer = 1 To 3
                    Select Case iIndex
                        Case 1
                            If e.TrackData(iIndex).Length > 0 Then
                                If objKeyPadControl IsNot Nothing Then
                                    objKeyPadControl.Value = e.TrackData(iIndex)
                                End If
                                Me.ReturnString = e.TrackData(iIndex)
                                bFound = True
                            End If
                        Case 2
                            If e.TrackData(iIndex).Length > 0 Then
                                If objKeyPadControl IsNot Nothing Then
                                    objKeyPadControl.Value = e.TrackData(iIndex)
                                End If
                                Me.ReturnString = e.TrackData(iIndex)
                                bFound = True
                            End If
                        Case 3
                            If e.TrackData(iIndex).Length > 0 Then
                                If objKeyPadControl IsNot Nothing Then
                                    objKeyPadControl.Value = e.TrackData(iIndex)
                                End If
                                Me.ReturnString = e.TrackData(iIndex)
                                bFound = True
                            End If
                    End Select
                    If bFound = True Then
                        Exit For
                    End If
                Next
                If bFound Then
                    m_eSwipeTypeUsed = e.SwipeType
                    Me.CloseForm(DialogResult.OK)
                End If
            End If
        Else
            ' Errors from the first stage end up here. Unlike the clerk not-found box, this one
            ' closes itself after 30 seconds, and this form's idle count starts again from zero
            ' once it closes.
            Dim frm As New frmMsgBox(cUsrTxt.Txt("Error"), szError)
            frm.initOK()
            Me.TimerEnabled = False
            frm.AutoCloseTimeOut = 30
            frm.ShowDialog()
            Me.TimerEnabled = True
            frm.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' With the global eRemoveZeros flag on, returns the card number without its leading zeros:
    ''' "000123" gives "123", "1020" stays "1020", and "0000" gives an empty string. With the flag
    ''' off the input comes back unchanged, except that Nothing becomes an empty string.
    ''' </summary>
    Public Function GetCardNo(ByVal szCardNo As String) As String
        If szCardNo Is Nothing Then szCardNo = String.Empty
        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eRemoveZeros) Then
            Dim szNewCardStr As String = String.Empty
            Dim bLeadingZero As Boolean = True
            If szCardNo.Length > 0 Then
                Dim ch As Char
                For Each ch In szCardNo
                    ' Once a non-zero character has been seen the flag stays off, so zeros later
                    ' in the number are kept.
                    If ch <> "0" Then
                        bLeadingZero = False
                    End If
                    If bLeadingZero = False Then
                        szNewCardStr = szNewCardStr & ch
                    End If
                Next
            End If
            Return szNewCardStr
        Else
            Return szCardNo
        End If

    End Function

    ''' <summary>
    ''' Compares the lowercased name of the current process with a fixed name. When the result is
    ''' True, the constructor skips reading global and terminal options and falls back to fixed
    ''' colours.
    ''' </summary>
    Public Function IsInDesign() As Boolean
        Dim objProcess As System.Diagnostics.Process = System.Diagnostics.Process.GetCurrentProcess
        Dim bInDesign As Boolean = False
        If objProcess.ProcessName.ToLower = "devenv" Then
            bInDesign = True
        End If
        objProcess.Dispose()
        Return bInDesign
    End Function

    Private Sub FadeIn(ByVal o As Form, Optional ByVal interval As Integer = 10)
        While (o.Opacity < 1.0)
            Threading.Thread.Sleep(interval)
            o.Opacity += 0.05
        End While
        o.Opacity = 1
    End Sub
    Private Sub FadeOut(ByVal o As Form, Optional ByVal interval As Integer = 10)
        While o.Opacity > 0.0
            Threading.Thread.Sleep(interval)
            o.Opacity -= 0.05
        End While
        o.Opacity = 0
    End Sub
    Private Delegate Sub DelegateShowWaitCursor(ByVal bShowCursor As Boolean)
    ''' <summary>
    ''' Windows counts Cursor.Show and Hide calls, so m_bCursorVisible keeps them paired and no
    ''' second Show is issued. The cursor is hidden again only when the terminal's eShowMouseCursor
    ''' flag is not set.
    ''' </summary>
    Public Sub ShowWaitCursor(ByVal bShowCursor As Boolean)
        If Me.InvokeRequired Then
            Dim d As New DelegateShowWaitCursor(AddressOf ShowWaitCursor)
            Try
                Me.Invoke(d, New Object() {bShowCursor})
            Catch ex As Exception

            End Try
        Else
            If bShowCursor Then
                If m_bCursorVisible = False Then
                    System.Windows.Forms.Cursor.Show()
                    m_bCursorVisible = True
                End If
                Me.Cursor = Cursors.WaitCursor
            Else
                Me.Cursor = Cursors.Default
                Dim bFlag As Boolean = False
                ' With no current terminal record the flag reads as False, so the cursor is hidden
                ' again.
                If gblOptions.cThisECR IsNot Nothing Then
                    bFlag = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eShowMouseCursor)
                End If
                If bFlag = False AndAlso m_bCursorVisible = True Then
                    System.Windows.Forms.Cursor.Hide()
                    m_bCursorVisible = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' DisplayButtons gives every button the same Top as btnOK, so its Top stands for the whole
    ''' button row.
    ''' </summary>
    Public ReadOnly Property ButtonTop() As Single
        Get
            Return btnOK.Top
        End Get
    End Property

    ''' <summary>
    ''' Queues a text item drawn at a fixed rectangle in form coordinates, with the given horizontal
    ''' alignment and always centred vertically. It returns False and queues nothing for Nothing or
    ''' an empty string. The form is not invalidated here, so an item added after the form is shown
    ''' appears only at the next repaint.
    ''' </summary>
    Public Function AddText(ByVal x As Integer, ByVal y As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer, ByVal szText As String, Optional ByVal eAlign As StringAlignment = StringAlignment.Near) As Boolean
        If szText IsNot Nothing Then
            If szText.Length > 0 Then
                Dim m_Ctext As New cText(cText.eNumobjectType.eTEXT, x, y, iWidth, iHeight, szText, eAlign)
                m_arrText.Add(m_Ctext)
                Return True
            End If
            Return False
        End If
        Return False
    End Function

    ''' <summary>
    ''' Queues a filled rectangle. The colour is stored as its ARGB integer written in decimal, so
    ''' opaque red is stored as "-65536" because the alpha byte sets the sign bit. PaintIt skips any
    ''' item whose value is 0, which means fully transparent black is never drawn.
    ''' </summary>
    Public Sub AddColour(ByVal x As Integer, ByVal y As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer, ByVal objColour As Color, ByVal eAlign As StringAlignment)
        Dim m_Ctext As New cText(cText.eNumobjectType.eColour, x, y, iWidth, iHeight, objColour.ToArgb.ToString, eAlign)
        m_arrText.Add(m_Ctext)
    End Sub

    Private Delegate Sub DelegateInvalidate()
    ''' <summary>
    ''' Like the other Safe helpers below, it calls itself again through Invoke when reached from a
    ''' thread other than the UI thread. That blocks the caller until the UI thread has run it. Any
    ''' exception, from Invoke or from the invalidation, is swallowed.
    ''' </summary>
    Private Sub SafeInvalidate()
        If Me.InvokeRequired Then
            Dim d As New DelegateInvalidate(AddressOf SafeInvalidate)
            Try
                Me.Invoke(d)
            Catch ex As Exception
            End Try
        Else
            Try
                Me.Invalidate()
            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' While True, DoOnPaintEvent draws nothing. Turning it off again invalidates the whole form,
    ''' so everything that was skipped is redrawn in one pass.
    ''' </summary>
    Public Property SuspendPaint() As Boolean
        Get
            Return m_bSuspendPaint
        End Get
        Set(ByVal bValue As Boolean)
            If bValue <> m_bSuspendPaint Then
                m_bSuspendPaint = bValue
                If m_bSuspendPaint = False Then
                    SafeInvalidate()
                End If
            End If
        End Set
    End Property
    Public Property IsMoving() As Boolean
        Get
            Return Me.m_bIsMoving
        End Get
        Set(ByVal value As Boolean)
            If value <> m_bIsMoving Then
                m_bIsMoving = value
            End If
        End Set
    End Property
    Public Property TopRightTextVisible() As Boolean
        Get
            Return m_bTopRightTextVisible
        End Get
        Set(ByVal bVisible As Boolean)
            m_bTopRightTextVisible = bVisible
        End Set
    End Property

    ''' <summary>
    ''' Any change zeroes the idle count, so pausing and resuming around a child dialog gives the
    ''' full time-out afresh. While False, each tick zeroes the count instead of advancing it.
    ''' </summary>
    Public Property TimerEnabled() As Boolean
        Get
            Return m_bTimerEnabled
        End Get
        Set(ByVal bEnabled As Boolean)
            If m_bTimerEnabled <> bEnabled Then
                m_bTimerEnabled = bEnabled
                ResetActivity()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Seconds of idleness before the form closes itself, or 0 for none. A new positive value
    ''' creates the timer if none is running, while 0 or less stops the timer and clears the
    ''' top-right text. Setting the same value again neither starts nor stops anything.
    ''' </summary>
    Public Property AutoCloseTimeOut() As Integer
        Get
            Return m_lAutoCloseTimeOut
        End Get
        Set(ByVal lSeconds As Integer)
            m_bTimeoutSet = True
            If m_lAutoCloseTimeOut <> lSeconds Then
                m_lAutoCloseTimeOut = lSeconds
                If m_lAutoCloseTimeOut > 0 Then
                    StartTimer()
                Else
                    StopTimer()
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stores the untranslated caption and shows its translation. The comparison uses the
    ''' untranslated text, so setting the same key twice does nothing.
    ''' </summary>
    Public Property PrintButtonText() As String
        Get
            Return m_szPrintButtonText
        End Get
        Set(ByVal szText As String)
            If m_szPrintButtonText <> szText Then
                m_szPrintButtonText = szText
                Me.btnPrint.Text = cUsrTxt.Txt(m_szPrintButtonText)
            End If
        End Set
    End Property
    Public Property DeleteButtonText() As String
        Get
            Return m_szDeleteButtonText
        End Get
        Set(ByVal szText As String)
            If m_szDeleteButtonText <> szText Then
                m_szDeleteButtonText = szText
                Me.btnDelete.Text = cUsrTxt.Txt(m_szDeleteButtonText)
            End If
        End Set
    End Property

    Public Property AddNewButtonText() As String
        Get
            Return m_szAddNewButtonText
        End Get
        Set(ByVal szText As String)
            If m_szAddNewButtonText <> szText Then
                m_szAddNewButtonText = szText
                Me.btnAddNew.Text = cUsrTxt.Txt(m_szAddNewButtonText)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Places a control in the middle of the client area: for a 400 x 300 client and a 100 x 50
    ''' control the location is (150, 125). CInt rounds half values to the even number, so an odd
    ''' client width of 401 still gives X 150.
    ''' </summary>
    Public Sub CentreControl(ByVal objControl As Control)
        Dim v1, v2 As Int32

        v2 = Me.ClientRectangle.Height
        v1 = Me.ClientRectangle.Width
        ' the base is half the width of the screen
        ' the iMax is position is the base - half the width of the image.
        ' this will centre vertically and horizontally.
        Dim objPoint As New Point(CInt(v1 / 2 - objControl.Width / 2), CInt(v2 / 2 - objControl.Height / 2))
        objControl.Location = objPoint
    End Sub
    ''' <summary>
    ''' Passed to DrawBase on every paint. It also decides whether CloseForm calls Close.
    ''' </summary>
    Public Property DrawRounded() As Boolean
        Get
            Return m_bDrawRounded
        End Get
        Set(ByVal bDraw As Boolean)
            m_bDrawRounded = bDraw
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the three title-band rectangles from the new height. The second title line starts 2
    ''' px below the first, so a height of 40 puts it at Y 42. This setter neither repaints nor
    ''' tells m_objBaseDraw; the Resize handler does the latter.
    ''' </summary>
    Public Property TitleHeight() As Integer
        Get
            Return m_iTitleHeight
        End Get
        Set(ByVal iHeight As Integer)
            If iHeight <> m_iTitleHeight Then
                m_iTitleHeight = iHeight
                m_objTitleRect = New Rectangle(5, 2, Me.Width - Me.m_iTopRightTextWidth, m_iTitleHeight)
                m_objTitle2Rect = New Rectangle(5, m_iTitleHeight + 2, Me.Width - Me.m_iTopRightTextWidth, m_iTitleHeight)
                m_objTopRightRect = New Rectangle(Me.Width - (m_iTopRightTextWidth + 6), 2, m_iTopRightTextWidth, m_iTitleHeight)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Restarts the idle count. It is called on input to the form's controls, by the tick handler
    ''' when paused or when the form cannot take focus, and on every change of TimerEnabled.
    ''' </summary>
    Public Sub ResetActivity()
        m_lCurrentTimeOut = 0
    End Sub

    ''' <summary>
    ''' Hides Form.ShowDialog(owner) for calls made through this type. A call through a plain Form
    ''' reference reaches the base version and skips the look-and-feel and animation logic below.
    ''' </summary>
    Public Overloads Sub ShowDialog(ByVal owner As IWin32Window)

        If m_bTimeoutSet = False Then
            If Me.AutoCloseTimeOut = 0 Then
            End If
        End If


        ' The global look and feel decides first. m_eSlideMode matters only for looks other than
        ' eWindows10 and eVisaDialog.
        Select Case gblOptions.eLookAndFeel
            Case enumLookAndFeel.eWindows10
                Me.FormTheme = cBaseDraw.eTheme.eWindows10
                Me.StartPosition = FormStartPosition.CenterParent
                Try
                    ' Exceptions from the modal call are swallowed here and in the eNormal branch,
                    ' but not in the animated branches.
                    MyBase.ShowDialog(owner)
                Catch ex As Exception
                End Try
                ' Pumps pending messages once the modal loop has ended, before control returns to
                ' the caller.
                Application.DoEvents()

            Case enumLookAndFeel.eVisaDialog
                AllowMoveDialog = False
                ' Shows a Form_Container built from this form instead of the form itself, then
                ' disposes the container. This form is not disposed here.
                m_oVistaDlg = New Form_Container(Me)
                m_oVistaDlg.StartPosition = FormStartPosition.CenterScreen
                m_oVistaDlg.ShowDialog(owner)
                m_oVistaDlg.Dispose()
                m_oVistaDlg = Nothing
                Application.DoEvents()
            Case Else
                Select Case m_eSlideMode
                    Case eSlideMode.eNormal
                        If owner IsNot Nothing Then
                            Me.StartPosition = FormStartPosition.CenterParent
                        Else
                            Me.StartPosition = FormStartPosition.CenterScreen
                        End If
                        Try
                            MyBase.ShowDialog(owner)
                        Catch ex As Exception
                        End Try
                        Application.DoEvents()
                    Case eSlideMode.eFadeInOut
                        Me.StartPosition = FormStartPosition.CenterParent
                        ' Opacity is set to 0 before the window appears, so the fade thread raises
                        ' it from nothing. The thread starts before the modal call, which blocks
                        ' until the form closes, and it marshals each step back to the UI thread.
                        SafeSetOpacity(0)

                        Dim thread1 As New Threading.Thread(AddressOf FadeIntoView)
                        thread1.Start()
                        MyBase.ShowDialog(owner)
                        Application.DoEvents()
                    Case eSlideMode.eSlideLeftToMiddle
                        Me.StartPosition = FormStartPosition.Manual
                        ' The form starts fully off the left edge of the primary screen,
                        ' vertically centred, and SlideIntoView moves it right until it reaches
                        ' the horizontal centre. For a 1024 x 768 screen and a 400 x 300 form it
                        ' starts at (-400, 234) and stops at X 312 after 178 steps of 4 px.
                        Dim iH As Integer = Screen.PrimaryScreen.Bounds.Height
                        Dim iW As Integer = Screen.PrimaryScreen.Bounds.Width
                        Dim objPoint As New Point(CInt(iW / 2 - Me.Width / 2), CInt(iH / 2 - Me.Height / 2))
                        Me.Left = 0 - Me.Width
                        Me.Top = objPoint.Y
                        Dim thread1 As New Threading.Thread(AddressOf SlideIntoView)
                        thread1.Start()
                        MyBase.ShowDialog(owner)
                        Application.DoEvents()
                    Case eSlideMode.eOpenFromCentre
                        Me.StartPosition = FormStartPosition.CenterParent
                        ' The real size is saved and the form is shrunk to 0 x 0, then
                        ' OpenFromCentre grows it one pixel per step back to the saved size.
                        m_iDialogHeight = Me.Height
                        m_iDialogWidth = Me.Width
                        Me.Height = 0
                        Me.Width = 0
                        Dim ntThread As New Threading.Thread(AddressOf OpenFromCentre)
                        ntThread.Start()
                        MyBase.ShowDialog(owner)
                        Application.DoEvents()
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' The ownerless version. Compared with the owner version, its eVisaDialog path also turns off
    ''' rounded drawing, and its other paths set a transparent back colour. Its eNormal branch
    ''' always centres on the screen, since there is no parent to centre on.
    ''' </summary>
    Public Overloads Sub ShowDialog()

        If m_bTimeoutSet = False Then
            If Me.AutoCloseTimeOut = 0 Then
            End If
        End If


        Select Case gblOptions.eLookAndFeel
            Case enumLookAndFeel.eVisaDialog

                AllowMoveDialog = False
                DrawRounded = False
                m_oVistaDlg = New Form_Container(Me)
                m_oVistaDlg.StartPosition = FormStartPosition.CenterScreen
                m_oVistaDlg.ShowDialog()
                m_oVistaDlg.Dispose()
                m_oVistaDlg = Nothing
                Application.DoEvents()
            Case enumLookAndFeel.eWindows10
                BackColor = Color.Transparent
                StartPosition = FormStartPosition.CenterScreen
                MyBase.ShowDialog()
                Application.DoEvents()
            Case Else
                BackColor = Color.Transparent
                Select Case m_eSlideMode
                    Case eSlideMode.eNormal
                        Me.StartPosition = FormStartPosition.CenterScreen
                        MyBase.ShowDialog()
                        Application.DoEvents()
                    Case eSlideMode.eFadeInOut
                        Me.StartPosition = FormStartPosition.CenterParent
                        SafeSetOpacity(0)

                        Dim thread1 As New Threading.Thread(AddressOf FadeIntoView)
                        thread1.Start()
                        MyBase.ShowDialog()
                        Application.DoEvents()
                    Case eSlideMode.eSlideLeftToMiddle
                        Me.StartPosition = FormStartPosition.Manual
                        Dim iH As Integer = Screen.PrimaryScreen.Bounds.Height
                        Dim iW As Integer = Screen.PrimaryScreen.Bounds.Width
                        Dim objPoint As New Point(CInt(iW / 2 - Me.Width / 2), CInt(iH / 2 - Me.Height / 2))
                        Me.Left = 0 - Me.Width
                        Me.Top = objPoint.Y
                        Dim thread1 As New Threading.Thread(AddressOf SlideIntoView)
                        thread1.Start()
                        MyBase.ShowDialog()
                        Application.DoEvents()
                    Case eSlideMode.eOpenFromCentre
                        Me.StartPosition = FormStartPosition.CenterParent
                        m_iDialogHeight = Me.Height
                        m_iDialogWidth = Me.Width
                        Me.Height = 0
                        Me.Width = 0
                        Dim ntThread As New Threading.Thread(AddressOf OpenFromCentre)
                        ntThread.Start()
                        MyBase.ShowDialog()
                        Application.DoEvents()
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Runs on its own thread. Width and height each grow by one pixel per step until both reach
    ''' the saved size, so a 400 x 300 dialog takes 400 steps and its height is complete after 300.
    ''' Each step waits for the UI thread inside SafeSetSize, and there is no sleep between steps.
    ''' </summary>
    Private Sub OpenFromCentre()
        Dim objSize As New Size(0, 0)
        ' Waits for ShowDialog to create the window, so every step is marshalled to the UI thread.
        While Not Me.IsHandleCreated AndAlso Not Me.IsDisposed
            System.Threading.Thread.Sleep(m_iDelaySpeed)
        End While
        While objSize.Width < m_iDialogWidth Or objSize.Height < m_iDialogHeight
            If objSize.Width < m_iDialogWidth Then
                objSize.Width = objSize.Width + 1
            End If
            If objSize.Height < m_iDialogHeight Then
                objSize.Height = objSize.Height + 1
            End If
            SafeSetSize(objSize)
        End While
    End Sub

    ''' <summary>
    ''' Runs on its own thread after a 100 ms pause. Each SafeSlide call moves the form 4 px right
    ''' on the UI thread until its left edge reaches the centre position, which is worked out from
    ''' the form's size at that moment.
    ''' </summary>
    Private Sub SlideIntoView()
        System.Threading.Thread.Sleep(100)
        Dim iH As Integer = Screen.PrimaryScreen.Bounds.Height
        Dim iW As Integer = Screen.PrimaryScreen.Bounds.Width
        Dim objPoint As New Point(CInt(iW / 2 - Me.Width / 2), CInt(iH / 2 - Me.Height / 2))
        Select Case m_eSlideMode
            Case eSlideMode.eSlideLeftToMiddle
                While Me.Left < objPoint.X
                    SafeSlide()
                End While
        End Select
    End Sub

    ''' <summary>
    ''' Runs on its own thread. After 100 ms it raises opacity from 0 in steps of 0.1, with
    ''' m_iDelaySpeed ms between steps, and then sets it to exactly 1 to cover any rounding left by
    ''' the repeated additions.
    ''' </summary>
    Private Sub FadeIntoView()
        Dim dLevel As Double = 0.0
        System.Threading.Thread.Sleep(100)
        While dLevel <= 1.0
            SafeSetOpacity(dLevel)
            dLevel += 0.1
            System.Threading.Thread.Sleep(m_iDelaySpeed)
        End While
        SafeSetOpacity(1)
    End Sub

    Private Delegate Sub DelegateSetRedraw(ByVal bRedraw As Boolean)
    Private Sub SafeSetRedraw(ByVal bDraw As Boolean)
        If Me.InvokeRequired Then
            Dim d As New DelegateSetRedraw(AddressOf SafeSetRedraw)
            Try
                Me.Invoke(d, New Object() {bDraw})
            Catch ex As Exception

            End Try
        Else
            If bDraw Then
                Me.ResumeLayout()
            Else
                Me.SuspendLayout()
            End If
        End If
    End Sub

    Private Delegate Sub DelegateSetControlVisible(ByVal objControl As Control, ByVal bVisible As Boolean)
    ''' <summary>
    ''' Sets a control's visibility on the UI thread. DisplayButtons and the Want*Button setters go
    ''' through it.
    ''' </summary>
    Public Sub SafeSetControlVisible(ByVal objControl As Control, ByVal bVisible As Boolean)
        If Me.InvokeRequired Then
            Dim d As New DelegateSetControlVisible(AddressOf SafeSetControlVisible)
            Try
                Me.Invoke(d, New Object() {objControl, bVisible})
            Catch ex As Exception

            End Try
        Else
            objControl.Visible = bVisible
        End If
    End Sub

    Private Delegate Sub DelegateSetControlText(ByVal objControl As Control, ByVal szText As String)
    ''' <summary>
    ''' Lets code on another thread set a control's text through the UI thread; any exception during
    ''' the marshal is swallowed.
    ''' </summary>
    Public Sub SafeSetControlText(ByVal objControl As Control, ByVal szText As String)
        If Me.InvokeRequired Then
            Dim d As New DelegateSetControlText(AddressOf SafeSetControlText)
            Try
                Me.Invoke(d, New Object() {objControl, szText})
            Catch ex As Exception

            End Try
        Else
            objControl.Text = szText
        End If
    End Sub

    Public Property FromAutoCloseTimeOut() As Boolean
        Get
            Return m_bFromAutoCloseTimeOut
        End Get
        Set(ByVal bValue As Boolean)
            m_bFromAutoCloseTimeOut = bValue
        End Set
    End Property

    Private Delegate Sub DelegateCloseForm(ByVal objResult As DialogResult)
    ''' <summary>
    ''' Sets the dialog result on the UI thread. For a form shown with ShowDialog, setting
    ''' DialogResult to anything other than None ends the modal loop. Close is therefore called as
    ''' well only when DrawRounded is False, which the ownerless ShowDialog sets for the eVisaDialog
    ''' look and feel. The method is Overridable, so a subclass can act before closing or instead of
    ''' it.
    ''' </summary>
    Public Overridable Sub CloseForm(ByVal objResult As DialogResult)
        If Me.InvokeRequired Then
            Dim d As New DelegateCloseForm(AddressOf CloseForm)
            Try
                Me.Invoke(d, New Object() {objResult})
            Catch ex As Exception

            End Try
        Else
            Me.DialogResult = objResult
            If m_bDrawRounded = False Then
                Me.Close()
            End If
        End If
    End Sub

    Private Delegate Sub DelegateClosenondialog(ByVal objResult As DialogResult)
    ''' <summary>
    ''' Sets the result and always calls Close, which also closes a form shown modelessly. The
    ''' time-out uses it in countdown mode and when NonDialog is True.
    ''' </summary>
    Public Overridable Sub CloseNonDialog(ByVal objResult As DialogResult)
        If Me.InvokeRequired Then
            Dim d As New DelegateClosenondialog(AddressOf CloseNonDialog)
            Try
                Me.Invoke(d, New Object() {objResult})
            Catch ex As Exception

            End Try
        Else
            Me.DialogResult = objResult
            Me.Close()

        End If
    End Sub
    Private Delegate Sub DelegateSlide()
    ''' <summary>
    ''' One slide step of 4 px to the right, run on the UI thread. Thread.Sleep(0) gives up the rest
    ''' of the time slice.
    ''' </summary>
    Private Sub SafeSlide()
        If Me.InvokeRequired Then
            Dim d As New DelegateSlide(AddressOf SafeSlide)
            Try
                Me.Invoke(d)
            Catch ex As Exception

            End Try
        Else
            Select Case m_eSlideMode
                Case eSlideMode.eSlideLeftToMiddle
                    Try
                        Me.Left = Me.Left + 4
                    Catch ex As Exception
                    End Try
            End Select
            Threading.Thread.Sleep(0)
        End If
    End Sub
    Private Delegate Sub DelegateSetSize(ByVal objSize As Size)
    ''' <summary>
    ''' Applies one size step on the UI thread. Any exception from the resize is swallowed, so the
    ''' animation loop keeps going.
    ''' </summary>
    Private Sub SafeSetSize(ByVal objSize As Size)
        If Me.InvokeRequired Then
            Dim d As New DelegateSetSize(AddressOf SafeSetSize)
            Try
                Me.Invoke(d, New Object() {objSize})
            Catch ex As Exception

            End Try
        Else
            Try
                Me.Size = objSize
            Catch ex As Exception
            End Try
            Threading.Thread.Sleep(0)
        End If
    End Sub
    Private Delegate Sub DelegateInvalidateRect(ByVal r As Rectangle, ByVal bUpdate As Boolean)
    ''' <summary>
    ''' Invalidates only the given rectangle. With bUpdate True it also forces the paint at once,
    ''' which Prompt uses; the title and top-right setters pass False and wait for the next paint
    ''' message.
    ''' </summary>
    Private Sub SafeInvalidateRect(ByVal r As Rectangle, ByVal bUpdate As Boolean)
        If Me.InvokeRequired Then
            Dim d As New DelegateInvalidateRect(AddressOf SafeInvalidateRect)
            Try
                Me.Invoke(d, New Object() {r, bUpdate})
            Catch ex As Exception
            End Try
        Else
            Me.Invalidate(r)
            If bUpdate Then
                Try
                    Me.Update()

                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    Private Delegate Sub DelegateSetOpacity(ByVal dLevel As Double)
    ''' <summary>
    ''' Clamps the level to the range 0 to 1, so a value of 1.1 left over from the fade loop becomes
    ''' 1. It then applies the level and repaints at once, so each step is visible before the next
    ''' one.
    ''' </summary>
    Private Sub SafeSetOpacity(ByVal dLevel As Double)
        If Me.InvokeRequired Then
            Dim d As New DelegateSetOpacity(AddressOf SafeSetOpacity)
            Try
                Me.Invoke(d, New Object() {dLevel})
            Catch ex As Exception
            End Try
        Else
            If dLevel < 0 Then
                dLevel = 0
            End If
            If dLevel > 1 Then
                dLevel = 1
            End If
            Try
                Me.Opacity = dLevel
            Catch ex As Exception
            End Try

            Try
                Me.Update()
            Catch ex As Exception
            End Try

        End If
    End Sub


    Public Property PromptImage() As Image
        Get
            Return m_objImage
        End Get
        Set(ByVal objImage As Image)
            m_objImage = objImage
        End Set
    End Property


    Public Property AllowMoveDialog() As Boolean
        Get
            Return m_bAllowMoveDialog
        End Get
        Set(ByVal bValue As Boolean)
            m_bAllowMoveDialog = bValue
        End Set
    End Property
    ''' <summary>
    ''' A change repaints the prompt rectangle at once. The prompt is drawn centred both ways and
    ''' cut short with an ellipsis when it does not fit.
    ''' </summary>
    Public Property Prompt() As String
        Get
            Return m_szPrompt
        End Get
        Set(ByVal szText As String)
            If m_szPrompt <> szText Then
                m_szPrompt = szText
                SafeInvalidateRect(m_objPromptRect, True)
            End If
        End Set
    End Property

    ''' <summary>
    ''' A change invalidates only the first title rectangle, where the text is drawn left-aligned.
    ''' </summary>
    Public Property Title() As String
        Get
            Return m_szTitle
        End Get
        Set(ByVal szTitle As String)
            If m_szTitle <> szTitle Then
                m_szTitle = szTitle
                SafeInvalidateRect(m_objTitleRect, False)
            End If
        End Set
    End Property

    Public Property Title2() As String
        Get
            Return m_szTitle2
        End Get
        Set(ByVal szTitle As String)
            If m_szTitle2 <> szTitle Then
                m_szTitle2 = szTitle
                SafeInvalidateRect(m_objTitle2Rect, False)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Like the other Want*Button setters, a change updates that button's visibility and runs
    ''' DisplayButtons again, so the remaining buttons close up from the right.
    ''' </summary>
    Public Property WantAddNewButton() As Boolean
        Get
            Return m_bWantAddNewButton
        End Get
        Set(ByVal bValue As Boolean)
            If m_bWantAddNewButton <> bValue Then
                m_bWantAddNewButton = bValue
                SafeSetControlVisible(btnAddNew, m_bWantAddNewButton)
                DisplayButtons()
            End If
        End Set
    End Property

    Public Property WantDeleteButton() As Boolean
        Get
            Return m_bWantDeleteButton
        End Get
        Set(ByVal bValue As Boolean)
            If m_bWantDeleteButton <> bValue Then
                m_bWantDeleteButton = bValue
                SafeSetControlVisible(btnDelete, m_bWantDeleteButton)
                DisplayButtons()
            End If
        End Set
    End Property

    Public Property WantExitButton() As Boolean
        Get
            Return m_bWantExitButton
        End Get
        Set(ByVal bValue As Boolean)
            If m_bWantExitButton <> bValue Then
                m_bWantExitButton = bValue
                SafeSetControlVisible(btnExit, m_bWantExitButton)
                DisplayButtons()
            End If
        End Set
    End Property

    Public Property WantPrintButton() As Boolean
        Get
            Return m_bWantPrintButton
        End Get
        Set(ByVal bValue As Boolean)
            If m_bWantPrintButton <> bValue Then
                m_bWantPrintButton = bValue
                SafeSetControlVisible(btnPrint, m_bWantPrintButton)
                DisplayButtons()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Fits a list view between the title band and the button row, with an equal margin each side:
    ''' 4 px on small devices, otherwise 10. On a normal device with a 400 px client the list is 380
    ''' wide, and its height runs from TitleHeight down to m_iButtonGap px above the buttons. On
    ''' small devices it also applies the default fonts to frmParent, and BeepDisabled is set only
    ''' when a terminal record exists.
    ''' </summary>
    Public Sub PositionListView(ByVal objListView As RoundedListview, ByVal iItemPadding As Integer, ByVal frmParent As Form)
        Dim iBaseGap As Byte
        If gblOptions.eDeviceMode = enumDeviceMode.eSmallDevice Then
            iBaseGap = 4
            If frmParent IsNot Nothing Then CustomControl.cFonts.SetAllDefaultFont(frmParent)
        Else
            iBaseGap = 10
        End If

        objListView.Top = TitleHeight
        objListView.Left = iBaseGap
        objListView.Width = Me.ClientRectangle.Width - (iBaseGap * 2)
        objListView.Height = CInt(ButtonTop - objListView.Top - m_iButtonGap)
        objListView.ItemPadding = iItemPadding
        If gblOptions.cThisECR IsNot Nothing Then
            objListView.BeepDisabled = m_bBeepDisabled
        End If
    End Sub

    Public Property WantOKButton() As Boolean
        Get
            Return m_bWantOKButton
        End Get
        Set(ByVal bValue As Boolean)
            If m_bWantOKButton <> bValue Then
                m_bWantOKButton = bValue
                SafeSetControlVisible(btnOK, m_bWantOKButton)
                DisplayButtons()
            End If
        End Set
    End Property

    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        If m_bmpOffscreen Is Nothing Then 'Do not draw the background if double buffering. Text is being drawn flickers.
            Try
                MyBase.OnPaintBackground(e)
            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Disposes the old prompt font and builds one at the new size. The new font takes the name and
    ''' style of the form's own Font, whereas the constructor built the first one from the default
    ''' font name in regular style.
    ''' </summary>
    Public Property PromptFontSize() As Integer
        Get
            Return m_iPromptFontSize
        End Get
        Set(ByVal iSize As Integer)
            If iSize <> m_iPromptFontSize Then
                m_iPromptFontSize = iSize
                If m_PromptFont IsNot Nothing Then
                    m_PromptFont.Dispose()
                    m_PromptFont = Nothing
                End If
                m_PromptFont = cFonts.GetFont(Me.Font.Name, CSng(m_iPromptFontSize), Me.Font.Style)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Draws in layers, each over the last: the back skin, the themed base from m_objBaseDraw, the
    ''' prompt, the two titles, the queued text and colour items, then the top-right text. The
    ''' prompt, titles and top-right text are skipped when the clip rectangle r does not touch their
    ''' areas. The base and the queued items are not filtered by the clip.
    ''' </summary>
    Private Sub PaintIt(ByVal g As Graphics, ByVal r As Rectangle, ByVal bSaveBackSkin As Boolean)
        Dim pt As Point
        If Owner IsNot Nothing Then
            pt = Owner.PointToScreen(New Point(Me.Location.X, Me.Location.Y))
        End If
        If TypeOf Owner Is Form Then
            pt.X = Me.Left
            pt.Y = Me.Top
        Else
            pt.X = Me.Left
            pt.Y = Me.Top
        End If

        ' Copies the back-skin area at the form's position and size onto the whole client area.
        If m_objBackSkin IsNot Nothing Then
            g.DrawImage(m_objBackSkin, New Rectangle(New Point(0, 0), Me.Size), New Rectangle(pt, Me.Size), GraphicsUnit.Pixel)
        End If

        If m_objBaseDraw IsNot Nothing Then
            m_objBaseDraw.DrawBase(Me, g, Me.ClientRectangle, 5, m_BackGroundColour1, m_bDrawRounded, m_objButtonColour)
        End If

        If m_szPrompt.Length > 0 AndAlso r.IntersectsWith(m_objPromptRect) Then
            If m_PromptFont IsNot Nothing Then
                cBaseDraw.DrawString(g, m_szPrompt, m_PromptFont, m_objPromptBrush, m_objPromptRect, m_sf)
            End If
        End If

        If Me.Title.Length > 0 Then
            If r.IntersectsWith(m_objTitleRect) Then
                ' Under the eWindows10 theme the titles use the button-text brush; other themes
                ' use the prompt text brush.
                If Me.FormTheme = cBaseDraw.eTheme.eWindows10 Then
                    If m_objButtonColorBrush IsNot Nothing Then
                        cBaseDraw.DrawString(g, Me.Title, m_PromptFont, m_objButtonColorBrush, m_objTitleRect, m_sfPrompt)
                    End If
                Else
                    If m_PromptFont IsNot Nothing Then
                        cBaseDraw.DrawString(g, Me.Title, m_PromptFont, m_objPromptBrush, m_objTitleRect, m_sfPrompt)
                    End If
                End If
            End If
        End If
        If Me.Title2.Length > 0 Then
            If r.IntersectsWith(m_objTitle2Rect) Then
                If Me.FormTheme = cBaseDraw.eTheme.eWindows10 Then
                    If m_objButtonColorBrush IsNot Nothing Then
                        cBaseDraw.DrawString(g, Me.Title2, m_PromptFont, m_objButtonColorBrush, m_objTitle2Rect, m_sfPrompt)
                    End If
                Else
                    If m_PromptFont IsNot Nothing Then
                        cBaseDraw.DrawString(g, Me.Title2, m_PromptFont, m_objPromptBrush, m_objTitle2Rect, m_sfPrompt)
                    End If
                End If
            End If
        End If

        If m_arrText IsNot Nothing AndAlso m_arrText.Count > 0 Then
            ' One StringFormat serves every item and is disposed after the loop. Each item sets
            ' its own horizontal alignment, while vertical centring stays fixed.
            Dim sfTxt As New StringFormat
            Dim objText As cText
            For Each objText In m_arrText
                If m_PromptFont IsNot Nothing Then
                    sfTxt.Alignment = objText.m_eAlignMent
                    sfTxt.LineAlignment = StringAlignment.Center
                    Select Case objText.m_eType
                        Case cText.eNumobjectType.eTEXT
                            cBaseDraw.DrawString(g, objText.m_szText, m_PromptFont, m_objPromptBrush, objText.m_objRect, sfTxt)
                        Case cText.eNumobjectType.eColour
                            Dim iColour As Integer
                            Try
                                ' A string that does not convert falls back to 0, which the next
                                ' check treats as nothing to draw.
                                iColour = CInt(objText.m_szText)
                            Catch ex As Exception
                                iColour = 0
                            End Try
                            If iColour <> 0 Then
                                Dim objBrush As New SolidBrush(Color.FromArgb(iColour))
                                Try
                                    g.FillRectangle(objBrush, objText.m_objRect)
                                Catch ex As Exception
                                End Try
                                objBrush.Dispose()
                                objBrush = Nothing
                            End If
                    End Select
                End If
            Next
            sfTxt.Dispose()
            sfTxt = Nothing
        End If

        If m_bTopRightTextVisible AndAlso m_szTopRightText.Length > 0 AndAlso r.IntersectsWith(m_objTopRightRect) Then
            If Me.FormTheme = cBaseDraw.eTheme.eWindows10 Then
                If m_objButtonColorBrush IsNot Nothing Then
                    cBaseDraw.DrawString(g, m_szTopRightText, m_PromptFont, m_objButtonColorBrush, m_objTopRightRect, m_sfTopRightPrompt)
                End If
            Else
                If m_PromptFont IsNot Nothing Then
                    cBaseDraw.DrawString(g, m_szTopRightText, m_PromptFont, m_objPromptBrush, m_objTopRightRect, m_sfTopRightPrompt)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' With ManualDoubleBuffering on, the first paint allocates a client-sized 32-bit ARGB bitmap
    ''' and later paints reuse it. If the allocation fails, the form paints straight to the screen.
    ''' Either way, PaintIt receives the paint message's clip rectangle.
    ''' </summary>
    Private Sub DoOnPaintEvent(ByVal e As PaintEventArgs)
        If Me.SuspendPaint = False Then
            Dim bSaveBackSkin As Boolean = False
            Dim bmpBackGround As Bitmap = m_objBackSkin
            If Me.ManualDoubleBuffering Then
                If m_bmpOffscreen Is Nothing Then
                    Try
                        m_bmpOffscreen = New Bitmap(ClientSize.Width, ClientSize.Height, Imaging.PixelFormat.Format32bppArgb)
                        bSaveBackSkin = True
                    Catch ex As Exception
                        m_bmpOffscreen = Nothing
                    End Try
                End If
            End If
            If m_bmpOffscreen IsNot Nothing Then
                '2005
                Dim g As Graphics = Graphics.FromImage(m_bmpOffscreen)
                PaintIt(g, e.ClipRectangle, bSaveBackSkin)
                Call DrawImage(e.Graphics, m_bmpOffscreen)
                g.Dispose()
                g = Nothing
            Else
                PaintIt(e.Graphics, e.ClipRectangle, bSaveBackSkin)
            End If
        End If
    End Sub
    ''' <summary>Copies the offscreen bitmap, drawn at the form's client origin, to the screen.</summary>
    Private Sub DrawImage(ByVal objGraphics As Graphics, ByVal bmpImage As Bitmap)
        objGraphics.DrawImageUnscaled(bmpImage, 0, 0)
    End Sub
    ''' <summary>
    ''' Any exception while painting is swallowed, so a drawing failure never reaches the message
    ''' loop.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Try
            DoOnPaintEvent(e)
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Detaches the idle-reset handlers that the Load handler attached to the top-level controls.
    ''' It runs as the form closes, so later input no longer resets the count.
    ''' </summary>
    Public Sub RemoveHandlers()
        Dim ctl As Control
        Try
            For Each ctl In Me.Controls
                Try
                    RemoveHandler ctl.MouseDown, AddressOf Control_MouseDown
                    RemoveHandler ctl.KeyPress, AddressOf Control_KeyPress
                    RemoveHandler ctl.GotFocus, AddressOf Control_GotFocus
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' In eFadeInOut mode the fade-out runs here on the UI thread and holds up the close. From full
    ''' opacity it takes about ten steps of 0.1 with m_iDelaySpeed ms between them, around 150 ms at
    ''' 15 ms.
    ''' </summary>
    Private Sub frmPopupBase_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.RemoveHandlers()
        If m_eSlideMode = eSlideMode.eFadeInOut Then
            Dim dLevel As Double = Me.Opacity
            Me.TimerEnabled = False
            While dLevel > 0
                SafeSetOpacity(dLevel)
                dLevel -= 0.1
                Threading.Thread.Sleep(m_iDelaySpeed)
            End While
            SafeSetOpacity(0)
        End If
    End Sub

    ''' <summary>
    ''' Hooks the idle-reset handlers to the top-level controls only, so input in a control nested
    ''' inside a panel or group box does not reset the count this way. It then themes the children,
    ''' sizes the title and prompt areas to the loaded width, and starts or stops the timer to match
    ''' AutoCloseTimeOut. A time-out set before the form is shown therefore takes effect here.
    ''' </summary>
    Private Sub frmPopupBase_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim objControl As Control
        For Each objControl In Me.Controls
            AddHandler objControl.MouseDown, AddressOf Control_MouseDown
            AddHandler objControl.KeyPress, AddressOf Control_KeyPress
            AddHandler objControl.GotFocus, AddressOf Control_GotFocus
        Next
        SetControlFonts()
        m_objPromptRect.Width = Me.Width - 10
        m_objPromptRect.Height = Me.Height - 110

        ' Here each title takes the width less 10 px. The Resize handler and TitleHeight instead
        ' leave room for the top-right text by subtracting m_iTopRightTextWidth.
        m_objTitleRect.Width = Me.Width - 10
        m_objTitle2Rect.Width = Me.Width - 10
        m_objTopRightRect.X = Me.Width - (m_iTopRightTextWidth + 6)

        If Me.AutoCloseTimeOut > 0 Then
            StartTimer()
        Else
            StopTimer()
        End If
    End Sub

    ''' <summary>
    ''' Starts the background connection check when a host and a positive port are both given and no
    ''' check thread exists yet. Later calls only replace the host and port that the running loop
    ''' reads. A successful check makes the next timer tick close the form, so it has an effect only
    ''' while an auto-close time-out is running.
    ''' </summary>
    Public Sub AutoCloseOnConnect(ByVal szIP As String, ByVal iPort As Integer)
        m_szCloseOnIP = szIP
        m_iCloseOnPort = iPort
        If m_szCloseOnIP.Length > 0 AndAlso m_iCloseOnPort > 0 Then
            If m_objConnectThread Is Nothing Then
                m_objConnectThread = New Threading.Thread(AddressOf DoIPCheck)
                m_bIPCheckRunning = True
                m_objConnectThread.Start()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Loops until StopTimer clears m_bIPCheckRunning, trying a connection with a time-out argument
    ''' of 1 on each pass. A connection counts only if it connected with a ping-back. On success the
    ''' idle count is pushed to AutoCloseTimeOut + 1: with a 30-second time-out the count becomes
    ''' 31, and the next tick raises it to 32 and closes the form. Any exception ends the loop
    ''' without notice.
    ''' </summary>
    Private Sub DoIPCheck()
        Try
            While m_bIPCheckRunning
                If m_szCloseOnIP.Length > 0 AndAlso m_iCloseOnPort > 0 Then
                    Dim cTCPClient As New cTCPClient2("", gblOptions.cThisECR)
                    Dim bResult As Boolean
                    bResult = cTCPClient.ConnectWithTimeout(m_szCloseOnIP, m_iCloseOnPort, 1)
                    If bResult = True Then
                        If cTCPClient.ConnectedWithPingBack = False Then bResult = False
                    End If
                    cTCPClient.Disconnect()
                    If bResult = True Then
                        m_lCurrentTimeOut = Me.AutoCloseTimeOut + 1
                    End If
                End If
            End While
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Clears the countdown text, disposes the tick timer so StartTimer can later create a new one,
    ''' and ends the connection-check loop. The idle count itself is left unchanged.
    ''' </summary>
    Public Sub StopTimer()
        Me.TopRightText = String.Empty
        If m_objTickThread IsNot Nothing Then
            m_objTickThread.Stop()
            m_objTickThread.Dispose()
            m_objTickThread = Nothing
        End If
        m_bIPCheckRunning = False

    End Sub

    ''' <summary>
    ''' Does nothing if a timer already exists, so repeated calls neither restart the interval nor
    ''' reset the count. A new timer starts from a zeroed count and ticks once a second on the UI
    ''' thread.
    ''' </summary>
    Private Sub StartTimer()
        If m_objTickThread Is Nothing Then
            ResetActivity()
            m_objTickThread = New System.Windows.Forms.Timer
            m_objTickThread.Interval = 1000
            m_objTickThread.Start()
        End If
    End Sub

    ''' <summary>
    ''' Applies the default theme, colours, fonts and beep setting to each top-level control by its
    ''' type. It then goes one level deeper into panels, rounded panels, group boxes and tab pages
    ''' through the Check* helpers. A control that passes more than one type test receives each
    ''' matching set of values in turn.
    ''' </summary>
    Public Sub SetControlFonts()
        Dim ctl As Control
        For Each ctl In Me.Controls
            If TypeOf (ctl) Is SearchListView Then
                With DirectCast(ctl, SearchListView)
                    .FontName = m_szDefaultFontName
                    .FontSize = m_iDefaultFontSize
                    .FontStyle = m_eDefaultFontStyle
                    .Theme = m_eDefaultTheme
                    .BeepDisabled = m_bBeepDisabled
                End With
            End If
            If TypeOf (ctl) Is InputBox Then
                With DirectCast(ctl, InputBox)
                    .PopupButtonColour = m_objButtonColour
                    .ButtonTextColour = m_ButtonTextColour
                    .PopupColour1 = m_BackGroundColour1
                    .PopupColour2 = m_BackGroundColour2
                    .PopupFontName = m_szDefaultFontName
                    .PopupFontSize = m_iDefaultFontSize
                    .PopupFontStyle = m_eDefaultFontStyle
                    .PopupTheme = m_eDefaultTheme
                    .PopupForeColour = m_ButtonTextColour
                    .LabelFontColour = m_TextColour
                    .BeepDisabled = m_bBeepDisabled
                End With
            End If

            If TypeOf (ctl) Is ComboBoxEx2 Then
                Dim objCbo As ComboBoxEx2 = DirectCast(ctl, ComboBoxEx2)
                objCbo.BeepDisabled = m_bBeepDisabled
            End If
            If TypeOf (ctl) Is UpDownEx Then
                Dim objUpDown As UpDownEx = DirectCast(ctl, UpDownEx)
                objUpDown.BeepDisabled = m_bBeepDisabled
            End If
            If TypeOf (ctl) Is Label Then
                Dim objLbl As Label = DirectCast(ctl, Label)
                objLbl.ForeColor = m_TextColour
            End If

            If TypeOf (ctl) Is CustomControl.Keypad Then
                Dim objKeyPad As Keypad = DirectCast(ctl, Keypad)
                objKeyPad.Keygap = m_KeyGap
            End If

            If TypeOf (ctl) Is CustomControl.LabelEx Then
                Dim objLbl As LabelEx = DirectCast(ctl, LabelEx)
                objLbl.ForeColor = m_TextColour
            End If

            If TypeOf (ctl) Is CheckBox Then
                Dim objChk As CheckBox = DirectCast(ctl, CheckBox)
                If objChk.Appearance = Appearance.Button Then
                    objChk.ForeColor = m_ButtonTextColour
                    objChk.BackColor = m_objButtonColour
                Else
                    objChk.ForeColor = m_TextColour
                End If
            End If
            If TypeOf (ctl) Is fsButton Then
                Dim objBtn As fsButton = DirectCast(ctl, fsButton)
                objBtn.BeepDisabled = m_bBeepDisabled
                objBtn.ButtonTheme = m_eDefaultTheme
                objBtn.ThemeColor = m_objButtonColour
                objBtn.ForeColor = m_ButtonTextColour
            End If

            If TypeOf (ctl) Is ReportView Then
                Dim objReportView As ReportView = DirectCast(ctl, ReportView)
                objReportView.BeepDisabled = m_bBeepDisabled
                objReportView.ButtonTheme = m_eDefaultTheme
            End If

            If TypeOf (ctl) Is OnScreenKeyboard Then
                Dim objKey As OnScreenKeyboard = DirectCast(ctl, OnScreenKeyboard)
                objKey.BeepDisabled = m_bBeepDisabled
                objKey.ButtonTheme = m_eDefaultTheme
                objKey.ButtonColour = m_objButtonColour
                objKey.ForeColor = m_ButtonTextColour
            End If

            If TypeOf (ctl) Is RoundedListview Then
                Dim objList As RoundedListview = DirectCast(ctl, RoundedListview)
                objList.DefaultFontName = m_szDefaultFontName
                objList.DefaultFontSize = m_iDefaultFontSize
                objList.BeepDisabled = m_bBeepDisabled
                objList.ButtonTheme = m_eDefaultTheme
            End If
            ' Tab pages are themed without changing label colours, while panels and group boxes
            ' also recolour their labels and check boxes.
            CheckPanels(ctl, True)
            CheckRoundedPanels(ctl, True)
            CheckGroupBox(ctl, True)
            CheckTabControl(ctl, False)
        Next
    End Sub
    Private Delegate Function DelegateCanFocus() As Boolean

    ''' <summary>
    ''' Returns whether the form can take focus, asking on the UI thread when needed and returning
    ''' False if that fails. The tick handler relies on it: while a modal window owned by this form
    ''' is open, the form is disabled, CanFocus is False, and the idle count is held at zero.
    ''' </summary>
    Public Function SafeCanFocus() As Boolean


        Dim bResult As Boolean = False
        If Me.InvokeRequired Then
            Dim d As New DelegateCanFocus(AddressOf SafeCanFocus)
            Try
                bResult = CBool(Me.Invoke(d))
            Catch ex As Exception
            End Try
        Else
            Try
                bResult = Me.CanFocus
            Catch ex As Exception
            End Try
        End If
        Return bResult
    End Function

    Private Sub DoTick()
        If Me.AutoCloseTimeOut > 0 Then
            While m_lCurrentTimeOut < Me.AutoCloseTimeOut
                System.Threading.Thread.Sleep(1000)
                If Me.SafeCanFocus() Then
                    If m_bTimerEnabled Then
                        m_lCurrentTimeOut += 1
                    End If
                    If m_bRunning = False Then
                        Exit While
                    End If
                End If
            End While
            If m_bRunning Then
                If CInt(Me.DialogResult) = 0 Then
                    RaiseEvent OnAutoDialogClose(Me, New EventArgs)
                    CloseForm(DialogResult.Cancel)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Themes only the direct children of a group box; containers nested inside it are not visited.
    ''' Plain Buttons take the button colours, and the themed custom controls are touched only when
    ''' a terminal record exists.
    ''' </summary>
    Private Sub CheckGroupBox(ByVal objControl As Control, ByVal bChangeLabelFonts As Boolean)
        If TypeOf (objControl) Is GroupBox Then
            With DirectCast(objControl, GroupBox)
                If bChangeLabelFonts Then
                    .ForeColor = m_TextColour
                End If

                Dim ctl As Control
                For Each ctl In objControl.Controls
                    If TypeOf (ctl) Is InputBox Then
                        Dim objInp As InputBox = DirectCast(ctl, InputBox)
                        objInp.PopupButtonColour = m_objButtonColour
                        objInp.ButtonTextColour = m_ButtonTextColour
                        objInp.PopupColour1 = m_BackGroundColour1
                        objInp.PopupColour2 = m_BackGroundColour2
                        objInp.PopupFontName = m_szDefaultFontName
                        objInp.PopupFontSize = m_iDefaultFontSize
                        objInp.PopupFontStyle = m_eDefaultFontStyle
                        objInp.PopupTheme = m_eDefaultTheme
                        objInp.PopupForeColour = m_ButtonTextColour
                        objInp.BeepDisabled = m_bBeepDisabled
                    End If

                    If TypeOf (ctl) Is ComboBoxEx2 Then
                        Dim objCbo As ComboBoxEx2 = DirectCast(ctl, ComboBoxEx2)
                        objCbo.BeepDisabled = m_bBeepDisabled
                    End If

                    If bChangeLabelFonts Then
                        If TypeOf (ctl) Is Label Then
                            Dim objLbl As Label = DirectCast(ctl, Label)
                            objLbl.ForeColor = m_TextColour
                        End If
                        If TypeOf (ctl) Is LabelEx Then
                            Dim objLbl As LabelEx = DirectCast(ctl, LabelEx)
                            objLbl.ForeColor = m_TextColour
                        End If
                        If TypeOf (ctl) Is CheckBox Then
                            Dim objChk As CheckBox = DirectCast(ctl, CheckBox)
                            If objChk.Appearance = Appearance.Button Then
                                objChk.ForeColor = m_ButtonTextColour
                                objChk.BackColor = m_objButtonColour
                            Else
                                objChk.ForeColor = m_TextColour
                            End If
                        End If
                    End If
                    If TypeOf (ctl) Is Button Then
                        Dim objBtn As Button = DirectCast(ctl, Button)
                        objBtn.ForeColor = m_ButtonTextColour
                        objBtn.BackColor = m_objButtonColour
                    End If

                    If gblOptions.cThisECR IsNot Nothing Then
                        If TypeOf (ctl) Is fsButton Then
                            Dim objBtn As fsButton = DirectCast(ctl, fsButton)
                            objBtn.BeepDisabled = m_bBeepDisabled
                        End If
                        If TypeOf (ctl) Is UpDownEx Then
                            Dim objUpDown As UpDownEx = DirectCast(ctl, UpDownEx)
                            If gblOptions.cThisECR IsNot Nothing Then
                                objUpDown.BeepDisabled = m_bBeepDisabled
                            End If
                        End If
                        If TypeOf (ctl) Is RoundedListview Then
                            Dim objList As RoundedListview = DirectCast(ctl, RoundedListview)
                            objList.BeepDisabled = m_bBeepDisabled
                            objList.DefaultFontName = m_szDefaultFontName
                            objList.DefaultFontSize = m_iDefaultFontSize
                        End If
                        If TypeOf (ctl) Is KeyboardControl Then
                            Dim objKeyControl As KeyboardControl = DirectCast(ctl, KeyboardControl)
                            objKeyControl.BeepDisabled = m_bBeepDisabled
                        End If
                        If TypeOf (ctl) Is OnScreenKeyboard Then
                            Dim objKey As OnScreenKeyboard = DirectCast(ctl, OnScreenKeyboard)
                            objKey.BeepDisabled = m_bBeepDisabled
                            objKey.ButtonTheme = m_eDefaultTheme
                            objKey.ButtonColour = m_objButtonColour
                            objKey.ForeColor = m_ButtonTextColour
                        End If
                    End If


                Next

            End With
        End If
    End Sub

    ''' <summary>
    ''' Treats a Panel's direct children the same way CheckGroupBox does, except that the panel's
    ''' own colours are left alone and fsButtons also receive the theme, theme colour and text
    ''' colour.
    ''' </summary>
    Private Sub CheckPanels(ByVal objControl As Control, ByVal bChangeLabelFonts As Boolean)
        If TypeOf (objControl) Is Panel Then

            Dim ctl As Control
            For Each ctl In objControl.Controls
                If TypeOf (ctl) Is InputBox Then
                    With DirectCast(ctl, InputBox)
                        .PopupButtonColour = m_objButtonColour
                        .ButtonTextColour = m_ButtonTextColour
                        .PopupColour1 = m_BackGroundColour1
                        .PopupColour2 = m_BackGroundColour2
                        .PopupFontName = m_szDefaultFontName
                        .PopupFontSize = m_iDefaultFontSize
                        .PopupFontStyle = m_eDefaultFontStyle
                        .PopupTheme = m_eDefaultTheme
                        .PopupForeColour = m_ButtonTextColour
                        .BeepDisabled = m_bBeepDisabled
                    End With
                End If

                If TypeOf (ctl) Is ComboBoxEx2 Then
                    Dim objCbo As ComboBoxEx2 = DirectCast(ctl, ComboBoxEx2)
                    objCbo.BeepDisabled = m_bBeepDisabled
                End If

                If bChangeLabelFonts Then
                    If TypeOf (ctl) Is Label Then
                        Dim objLbl As Label = DirectCast(ctl, Label)
                        objLbl.ForeColor = m_TextColour
                    End If
                    If TypeOf (ctl) Is LabelEx Then
                        Dim objLbl As LabelEx = DirectCast(ctl, LabelEx)
                        objLbl.ForeColor = m_TextColour
                    End If
                    If TypeOf (ctl) Is CheckBox Then
                        Dim objChk As CheckBox = DirectCast(ctl, CheckBox)
                        If objChk.Appearance = Appearance.Button Then
                            objChk.ForeColor = m_ButtonTextColour
                            objChk.BackColor = m_objButtonColour
                        Else
                            objChk.ForeColor = m_TextColour
                        End If
                    End If
                End If


                If TypeOf (ctl) Is Button Then
                    Dim objBtn As Button = DirectCast(ctl, Button)
                    objBtn.ForeColor = m_ButtonTextColour
                    objBtn.BackColor = m_objButtonColour
                End If

                If gblOptions.cThisECR IsNot Nothing Then

                    If TypeOf (ctl) Is fsButton Then
                        With DirectCast(ctl, fsButton)
                            .BeepDisabled = m_bBeepDisabled
                            .ButtonTheme = m_eDefaultTheme
                            .ThemeColor = m_objButtonColour
                            .ForeColor = m_ButtonTextColour
                        End With
                    End If


                    If TypeOf (ctl) Is UpDownEx Then
                        Dim objUpDown As UpDownEx = DirectCast(ctl, UpDownEx)
                        If gblOptions.cThisECR IsNot Nothing Then
                            objUpDown.BeepDisabled = m_bBeepDisabled
                        End If
                    End If
                    If TypeOf (ctl) Is RoundedListview Then
                        With DirectCast(ctl, RoundedListview)
                            .BeepDisabled = m_bBeepDisabled
                            .DefaultFontName = m_szDefaultFontName
                            .DefaultFontSize = m_iDefaultFontSize
                        End With
                    End If
                    If TypeOf (ctl) Is KeyboardControl Then
                        DirectCast(ctl, KeyboardControl).BeepDisabled = m_bBeepDisabled
                    End If
                    If TypeOf (ctl) Is OnScreenKeyboard Then
                        With DirectCast(ctl, OnScreenKeyboard)
                            .BeepDisabled = m_bBeepDisabled
                            .ButtonTheme = m_eDefaultTheme
                            .ButtonColour = m_objButtonColour
                            .ForeColor = m_ButtonTextColour
                        End With
                    End If
                End If

            Next
        End If
    End Sub
    ''' <summary>
    ''' Gives a RoundedPanel the button colours itself, then themes its direct children the same way
    ''' CheckPanels does.
    ''' </summary>
    Private Sub CheckRoundedPanels(ByVal objControl As Control, ByVal bChangeLabelFonts As Boolean)
        If TypeOf (objControl) Is RoundedPanel Then

            With DirectCast(objControl, RoundedPanel)
                .ForeColor = m_ButtonTextColour
                .BackColor = m_objButtonColour
            End With
            Dim ctl As Control
            For Each ctl In objControl.Controls
                If TypeOf (ctl) Is InputBox Then
                    Dim objInp As InputBox = DirectCast(ctl, InputBox)
                    objInp.PopupButtonColour = m_objButtonColour
                    objInp.ButtonTextColour = m_ButtonTextColour
                    objInp.PopupColour1 = m_BackGroundColour1
                    objInp.PopupColour2 = m_BackGroundColour2
                    objInp.PopupFontName = m_szDefaultFontName
                    objInp.PopupFontSize = m_iDefaultFontSize
                    objInp.PopupFontStyle = m_eDefaultFontStyle
                    objInp.PopupTheme = m_eDefaultTheme
                    objInp.PopupForeColour = m_ButtonTextColour
                    objInp.BeepDisabled = m_bBeepDisabled
                End If

                If TypeOf (ctl) Is ComboBoxEx2 Then
                    Dim objCbo As ComboBoxEx2 = DirectCast(ctl, ComboBoxEx2)
                    objCbo.BeepDisabled = m_bBeepDisabled
                End If

                If bChangeLabelFonts Then
                    If TypeOf (ctl) Is Label Then
                        Dim objLbl As Label = DirectCast(ctl, Label)
                        objLbl.ForeColor = m_TextColour
                    End If
                    If TypeOf (ctl) Is LabelEx Then
                        Dim objLbl As LabelEx = DirectCast(ctl, LabelEx)
                        objLbl.ForeColor = m_TextColour
                    End If
                    If TypeOf (ctl) Is CheckBox Then
                        Dim objChk As CheckBox = DirectCast(ctl, CheckBox)
                        If objChk.Appearance = Appearance.Button Then
                            objChk.ForeColor = m_ButtonTextColour
                            objChk.BackColor = m_objButtonColour
                        Else
                            objChk.ForeColor = m_TextColour
                        End If
                    End If
                End If

                If TypeOf (ctl) Is Button Then
                    Dim objBtn As Button = DirectCast(ctl, Button)
                    objBtn.ForeColor = m_ButtonTextColour
                    objBtn.BackColor = m_objButtonColour
                End If

                If gblOptions.cThisECR IsNot Nothing Then
                    If TypeOf (ctl) Is fsButton Then
                        With DirectCast(ctl, fsButton)
                            .BeepDisabled = m_bBeepDisabled
                            .ButtonTheme = m_eDefaultTheme
                            .ThemeColor = m_objButtonColour
                            .ForeColor = m_ButtonTextColour
                        End With
                    End If
                    If TypeOf (ctl) Is UpDownEx Then
                        Dim objUpDown As UpDownEx = DirectCast(ctl, UpDownEx)
                        If gblOptions.cThisECR IsNot Nothing Then
                            objUpDown.BeepDisabled = m_bBeepDisabled
                        End If
                    End If
                    If TypeOf (ctl) Is RoundedListview Then
                        Dim objList As RoundedListview = DirectCast(ctl, RoundedListview)
                        objList.BeepDisabled = m_bBeepDisabled
                        objList.DefaultFontName = m_szDefaultFontName
                        objList.DefaultFontSize = m_iDefaultFontSize
                    End If
                    If TypeOf (ctl) Is KeyboardControl Then
                        DirectCast(ctl, KeyboardControl).BeepDisabled = m_bBeepDisabled
                    End If
                    If TypeOf (ctl) Is OnScreenKeyboard Then
                        Dim objKey As OnScreenKeyboard = DirectCast(ctl, OnScreenKeyboard)
                        objKey.BeepDisabled = m_bBeepDisabled
                        objKey.ButtonTheme = m_eDefaultTheme
                        objKey.ButtonColour = m_objButtonColour
                        objKey.ForeColor = m_ButtonTextColour
                    End If
                End If

            Next
        End If
    End Sub

    ''' <summary>
    ''' Visits each TabPage of a TabControl and themes the controls placed directly on it, with the
    ''' same per-type rules as the panel helpers.
    ''' </summary>
    Private Sub CheckTabControl(ByVal objControl As Control, ByVal bChangeLabelFonts As Boolean)
        If TypeOf (objControl) Is TabControl Then

            With DirectCast(objControl, TabControl)
                Dim ctl As Control
                For Each ctl In objControl.Controls
                    If TypeOf (ctl) Is TabPage Then
                        Dim ctl2 As Control
                        For Each ctl2 In ctl.Controls
                            If TypeOf (ctl2) Is CustomControl.InputBox Then
                                Dim objInp As InputBox = DirectCast(ctl2, InputBox)
                                objInp.PopupButtonColour = m_objButtonColour
                                objInp.ButtonTextColour = m_ButtonTextColour
                                objInp.PopupColour1 = m_BackGroundColour1
                                objInp.PopupColour2 = m_BackGroundColour2
                                objInp.PopupFontName = m_szDefaultFontName
                                objInp.PopupFontSize = m_iDefaultFontSize
                                objInp.PopupFontStyle = m_eDefaultFontStyle
                                objInp.PopupTheme = m_eDefaultTheme
                                objInp.PopupForeColour = m_ButtonTextColour
                                objInp.BeepDisabled = m_bBeepDisabled
                            End If

                            If TypeOf (ctl2) Is CustomControl.ComboBoxEx2 Then
                                Dim objCbo As ComboBoxEx2 = DirectCast(ctl2, ComboBoxEx2)
                                objCbo.BeepDisabled = m_bBeepDisabled
                            End If

                            If bChangeLabelFonts Then
                                If TypeOf (ctl2) Is Label Then
                                    Dim objLbl As Label = DirectCast(ctl2, Label)
                                    objLbl.ForeColor = m_TextColour
                                End If
                                If TypeOf (ctl2) Is LabelEx Then
                                    Dim objLbl As LabelEx = DirectCast(ctl2, LabelEx)
                                    objLbl.ForeColor = m_TextColour
                                End If
                                If TypeOf (ctl2) Is CheckBox Then
                                    Dim objChk As CheckBox = DirectCast(ctl2, CheckBox)
                                    If objChk.Appearance = Appearance.Button Then
                                        objChk.ForeColor = m_ButtonTextColour
                                        objChk.BackColor = m_objButtonColour
                                    Else
                                        objChk.ForeColor = m_TextColour
                                    End If
                                End If
                            End If

                            If TypeOf (ctl2) Is Button Then
                                Dim objBtn As Button = DirectCast(ctl2, Button)
                                objBtn.ForeColor = m_ButtonTextColour
                                objBtn.BackColor = m_objButtonColour
                            End If

                            If TypeOf (ctl2) Is CustomControl.UpDownEx Then
                                Dim objUpDown As UpDownEx = DirectCast(ctl2, UpDownEx)
                                If gblOptions.cThisECR IsNot Nothing Then
                                    objUpDown.BeepDisabled = m_bBeepDisabled
                                End If
                            End If
                            If gblOptions.cThisECR IsNot Nothing Then
                                If TypeOf (ctl2) Is CustomControl.fsButton Then
                                    With DirectCast(ctl2, fsButton)
                                        .BeepDisabled = m_bBeepDisabled
                                        .ButtonTheme = m_eDefaultTheme
                                        .ThemeColor = m_objButtonColour
                                        .ForeColor = m_ButtonTextColour
                                    End With
                                End If
                                If TypeOf (ctl2) Is CustomControl.RoundedListview Then
                                    With DirectCast(ctl2, RoundedListview)
                                        .BeepDisabled = m_bBeepDisabled
                                        .DefaultFontName = m_szDefaultFontName
                                        .DefaultFontSize = m_iDefaultFontSize
                                    End With
                                End If
                                If TypeOf (ctl2) Is CustomControl.KeyboardControl Then
                                    DirectCast(ctl2, KeyboardControl).BeepDisabled = m_bBeepDisabled
                                End If
                                If TypeOf (ctl2) Is CustomControl.OnScreenKeyboard Then
                                    With DirectCast(ctl2, OnScreenKeyboard)
                                        .BeepDisabled = m_bBeepDisabled
                                        .ButtonTheme = m_eDefaultTheme
                                        .ButtonColour = m_objButtonColour
                                        .ForeColor = m_ButtonTextColour
                                    End With
                                End If
                            End If
                        Next
                    End If
                Next
            End With
        End If
    End Sub

    ''' <summary>
    ''' A press on the form's own surface counts as activity unless the countdown is shown, in which
    ''' case the count keeps running. When moving is allowed, a press within the title band height,
    ''' 30 px by default, starts a drag.
    ''' </summary>
    Private Sub frmPopupBase_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If m_bShowCountDown = False Then
            ResetActivity()
        End If
        If m_bAllowMoveDialog Then
            If e.Location.Y <= m_objTitleRect.Height Then
                m_objStartPointMouse = e.Location
                m_bMouseDown = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' e.Location is relative to the form, which moves with the pointer, so the offset from the
    ''' press point is the distance still to move. Pressing at (50, 10) and moving to (60, 14)
    ''' shifts the form 10 px right and 4 px down.
    ''' </summary>
    Private Sub frmPopupBase_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If m_bMouseDown Then
            If IsMoving = False Then IsMoving = True
            Dim iX As Integer = e.Location.X - m_objStartPointMouse.X
            Dim iY As Integer = e.Location.Y - m_objStartPointMouse.Y
            Dim objPoint As New Point(Me.Left + iX, Me.Top + iY)
            Me.Location = objPoint
        End If
    End Sub

    Private Sub frmPopupBase_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If m_bMouseDown Then
            m_bMouseDown = False
            IsMoving = False
        End If
    End Sub

    ''' <summary>
    ''' Any move makes the stored back skin out of date, so it is released and the whole form is
    ''' repainted.
    ''' </summary>
    Private Sub frmPopupBase_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move
        If m_objBackSkin IsNot Nothing Then
            m_objBackSkin.Dispose()
            m_objBackSkin = Nothing
        End If
        SafeInvalidate()
    End Sub


    ''' <summary>
    ''' Acts only when the size has really changed since last time. It then resizes the prompt and
    ''' title areas, moves the top-right area to the new right edge, lays out the buttons again and
    ''' passes m_objBaseDraw the new title rectangle. For a 500 px wide form the top-right area
    ''' starts at X 434 and the titles are 440 wide.
    ''' </summary>
    Private Sub frmPopupBase_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If m_objSize <> Me.Size Then
            If m_objBaseDraw IsNot Nothing Then
                m_objBaseDraw.Reset()
            End If
            m_objPromptRect.Width = Me.Width - 10
            m_objPromptRect.Height = Me.Height - 110
            m_objTitleRect.Width = Me.Width - Me.m_iTopRightTextWidth
            m_objTitle2Rect.Width = Me.Width - Me.m_iTopRightTextWidth
            m_objTopRightRect.X = Me.Width - (m_iTopRightTextWidth + 6)
            DisplayButtons()
            m_objSize = Me.Size
            If Me.m_objBaseDraw IsNot Nothing Then
                Me.m_objBaseDraw.SetTitleHeight(m_objTitleRect)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Client height left between the bottom of the title and 20 px above the buttons. A 300 px
    ''' client, 40 px buttons and the default title rectangle ending at Y 32 give 300 - 40 - 20 - 32
    ''' = 208.
    ''' </summary>
    Public ReadOnly Property WorkingAreaHeight() As Integer
        Get
            Return Me.ClientRectangle.Height - btnOK.Height - 20 - (m_objTitleRect.Top + m_objTitleRect.Height)
        End Get
    End Property

    Private Delegate Sub DelegateDisplayButtons()
    ''' <summary>
    ''' Lays the buttons out right to left in the order OK, Cancel, Print, Add New, Delete, each 10
    ''' px above the bottom edge. A hidden button is still placed at the current position but does
    ''' not use up a slot. Every button is treated as being as wide as btnExit. For a 400 px wide
    ''' form with 80 px buttons the first slot is at X 305 (400 - 5 - 80 - 10); with OK and Cancel
    ''' shown, Print would go at 135.
    ''' </summary>
    Private Sub DisplayButtons()
        If Me.InvokeRequired Then
            Dim d As New DelegateDisplayButtons(AddressOf DisplayButtons)
            Try
                Me.Invoke(d)
            Catch ex As Exception

            End Try
        Else
            Dim iWidth As Integer = btnExit.Width
            Dim iGap As Integer = 5
            Dim iCurrentLeft As Integer = Me.Width - iGap - iWidth
            iCurrentLeft -= 10

            Dim i As Integer
            For i = 1 To 5
                Select Case i
                    Case 1
                        btnOK.Top = Me.Height - (btnOK.Height + 10)
                        btnOK.Left = iCurrentLeft
                        If m_bWantOKButton Then iCurrentLeft -= iWidth + iGap
                        SafeSetControlVisible(btnOK, m_bWantOKButton)
                    Case 2
                        btnExit.Top = Me.Height - (btnOK.Height + 10)
                        btnExit.Left = iCurrentLeft
                        If m_bWantExitButton Then iCurrentLeft -= iWidth + iGap
                        SafeSetControlVisible(btnExit, m_bWantExitButton)
                    Case 3
                        btnPrint.Top = Me.Height - (btnOK.Height + 10)
                        btnPrint.Left = iCurrentLeft
                        If m_bWantPrintButton Then iCurrentLeft -= iWidth + iGap
                        SafeSetControlVisible(btnPrint, m_bWantPrintButton)
                    Case 4
                        btnAddNew.Top = Me.Height - (btnOK.Height + 10)
                        btnAddNew.Left = iCurrentLeft
                        If m_bWantAddNewButton Then iCurrentLeft -= iWidth + iGap
                        SafeSetControlVisible(btnAddNew, m_bWantAddNewButton)
                    Case 5
                        btnDelete.Top = Me.Height - (btnOK.Height + 10)
                        btnDelete.Left = iCurrentLeft
                        If m_bWantDeleteButton Then
                            iCurrentLeft -= iWidth + iGap
                        Else
                            SafeSetControlVisible(btnDelete, m_bWantDeleteButton)
                        End If
                End Select
            Next
        End If
    End Sub

    ''' <summary>
    ''' Overridable, so a subclass can supply or transform the value that the typed Return*
    ''' properties below parse.
    ''' </summary>
    Public Overridable Property ReturnString() As String
        Get
            Return m_szReturnString
        End Get
        Set(ByVal szValue As String)
            m_szReturnString = szValue
        End Set
    End Property

    ''' <summary>
    ''' Reads the string as HHMM on today's date, padding short input on the right with zeros. "930"
    ''' becomes "9300", which is hour 93, so no time is returned; "0930" gives 09:30 and "12" gives
    ''' 12:00. Padding rewrites the stored string. An empty string, an hour of 24 or more, or
    ''' minutes of 60 or more make the getter return the default Date value, and any part that does
    ''' not convert counts as 0.
    ''' </summary>
    Public Overridable ReadOnly Property ReturnTime() As DateTime
        Get

            If m_szReturnString IsNot Nothing AndAlso m_szReturnString.Length > 0 Then
                If m_szReturnString.Length < 4 Then
                    m_szReturnString = m_szReturnString.PadRight(4, "0"c)
                End If

                Dim iHour As Integer
                Try
                    iHour = CInt(Mid(m_szReturnString, 1, 2))
                Catch ex As Exception
                End Try

                If iHour < 24 Then
                    Dim iMin As Integer
                    Try
                        iMin = CInt(Mid(m_szReturnString, 3, 2))
                    Catch ex As Exception
                    End Try

                    If iMin < 60 Then
                        Dim dDate As Date
                        Try
                            dDate = New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day, iHour, iMin, 0)
                        Catch ex As Exception
                        End Try
                        Return dDate
                    End If
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Uses Val, which reads the leading number and stops at the first character it cannot use, so
    ''' "12.5kg" gives 12.5 and "abc" gives 0.
    ''' </summary>
    Public Overridable ReadOnly Property ReturnValue() As Double
        Get
            Dim dVal As Double = 0
            Try
                dVal = Val(m_szReturnString)
            Catch ex As Exception
                dVal = 0
            End Try
            Return dVal
        End Get
    End Property

    ''' <summary>
    ''' Converts the whole string: "123" gives 123 and "12.6" rounds to 13. Text that does not
    ''' convert, or an empty string, gives 0.
    ''' </summary>
    Public Overridable ReadOnly Property ReturnLong() As Long
        Get
            Dim dVal As Double = 0
            If m_szReturnString IsNot Nothing AndAlso m_szReturnString.Length > 0 Then
                Try
                    dVal = CLng(m_szReturnString)
                Catch ex As Exception
                    dVal = 0
                End Try
            End If
            Return CLng(dVal)
        End Get
    End Property

    ''' <summary>
    ''' Works like ReturnLong but within the Integer range; a value outside that range fails to
    ''' convert and gives 0.
    ''' </summary>
    Public Overridable ReadOnly Property ReturnInt() As Integer
        Get
            Dim iVal As Integer = 0
            If m_szReturnString IsNot Nothing AndAlso m_szReturnString.Length > 0 Then
                Try
                    iVal = CInt(m_szReturnString)
                Catch ex As Exception
                    iVal = 0
                End Try
            End If
            Return iVal
        End Get
    End Property

    ''' <summary>
    ''' Sets up painting and loads the shared button images. The Opaque and AllPaintingInWmPaint
    ''' styles mean the form paints everything itself in OnPaint, with built-in double buffering
    ''' off. Unless IsInDesign is True, colours, fonts, theme and beep setting come from global
    ''' options and the current terminal record, and fixed light colours are used when options are
    ''' not yet initialised. The button layout is worked out once here, before any resize.
    ''' </summary>
    Public Sub New()

        If gblOptions.eLookAndFeel = enumLookAndFeel.eWindows10 Then
            myAnimator = New FormAnimator(Me, FormAnimator.AnimationTypes.Blend, FormAnimator.SlideDirections.Up, 300)
        End If
        m_eSlideMode = eSlideMode.eNormal
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.Opaque, True)
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, False)


        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        If m_objBaseDraw IsNot Nothing Then
            ' m_objBaseDraw receives the size set by InitializeComponent.
            m_objBaseDraw.Init(Me.Height, Me.Width)
        End If

        If m_objAddNewImage Is Nothing Then
            Try
                m_objAddNewImage = cImageCache.LoadResource(My.Resources.AddNew)
            Catch ex As Exception
            End Try
        End If
        If m_objPrintImage Is Nothing Then
            Try
                m_objPrintImage = cImageCache.LoadResource(My.Resources.PrintBmp)
            Catch ex As Exception
            End Try
        End If
        If m_objOKImage Is Nothing Then
            Try
                m_objOKImage = cImageCache.LoadResource(My.Resources.OKBMP)
            Catch ex As Exception
            End Try
        End If
        If m_objCancelImage Is Nothing Then
            Try
                m_objCancelImage = cImageCache.LoadResource(My.Resources.CancelBMP)
            Catch ex As Exception
            End Try
        End If
        If m_objDeleteImage Is Nothing Then
            Try
                m_objDeleteImage = cImageCache.LoadResource(My.Resources.Delete)
            Catch ex As Exception
            End Try
        End If
        Me.SuspendLayout()
        btnDelete.ButtonImage = m_objDeleteImage
        btnExit.ButtonImage = m_objCancelImage
        btnOK.ButtonImage = m_objOKImage
        btnAddNew.ButtonImage = m_objAddNewImage
        btnPrint.ButtonImage = m_objPrintImage

        btnAddNew.Text = cUsrTxt.Txt(m_szAddNewButtonText)
        btnPrint.Text = cUsrTxt.Txt(m_szPrintButtonText)
        btnOK.Text = cUsrTxt.Txt("OK")
        btnExit.Text = cUsrTxt.Txt("Cancel")
        btnDelete.Text = cUsrTxt.Txt("Delete")

        If IsInDesign() = False Then

            If cGlobalOptions.OptionsInitalized Then

                If gblOptions.cThisECR IsNot Nothing Then
                    m_bBeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eDisableAllBeeps)

                    ' A terminal flagged for its own button theme uses that theme. Otherwise, and
                    ' when there is no terminal record, the global default theme applies.
                    If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.eInstallSpecificButtonTheme) Then
                        m_eDefaultTheme = gblOptions.cThisECR.ThisEcrButtonTheme
                    Else
                        m_eDefaultTheme = cGlobalOptions.GetOption.DefaultTheme
                    End If
                Else
                    m_eDefaultTheme = cGlobalOptions.GetOption.DefaultTheme
                End If

                m_BackGroundColour1 = cGlobalOptions.GetOption.m_BackGround1
                m_BackGroundColour2 = cGlobalOptions.GetOption.m_BackGround2
                Me.m_objButtonColour = cGlobalOptions.GetOption.m_ButtonColour
                m_szDefaultFontName = cGlobalOptions.GetOption.DefaultFontName
                m_iDefaultFontSize = GetDefaultFontSize()
                m_eDefaultFontStyle = cGlobalOptions.GetOption.DefaultFontStyle
                m_ButtonTextColour = cGlobalOptions.GetOption.m_ButtonTextColour
                m_TextColour = cGlobalOptions.GetOption.m_TextColour
                m_KeyGap = cGlobalOptions.GetOption.KeyGap
                m_objPromptBrush.Color = m_TextColour
                m_objButtonColorBrush.Color = m_ButtonTextColour
            Else
                m_objButtonColour = Color.LightGray
                m_BackGroundColour1 = Color.LightBlue
                m_BackGroundColour2 = Color.LightBlue
            End If
            If gblOptions.cThisECR IsNot Nothing Then
                btnOK.BeepDisabled = m_bBeepDisabled
                btnExit.BeepDisabled = m_bBeepDisabled
                btnPrint.BeepDisabled = m_bBeepDisabled
                btnAddNew.BeepDisabled = m_bBeepDisabled
                btnDelete.BeepDisabled = m_bBeepDisabled
                ' A positive key gap set on the terminal overrides the global one; 0 keeps the
                ' global value.
                If gblOptions.cThisECR.KeyGap > 0 Then
                    m_KeyGap = gblOptions.cThisECR.KeyGap
                End If
            End If
        Else
            m_objButtonColour = Color.LightGray
            m_BackGroundColour1 = Color.LightBlue
            m_BackGroundColour2 = Color.LightBlue
            Me.BackColor = Drawing.Color.LightGray
        End If

        m_sf.LineAlignment = StringAlignment.Center
        m_sf.Alignment = StringAlignment.Center
        m_sf.Trimming = StringTrimming.EllipsisCharacter

        m_sfPrompt.LineAlignment = StringAlignment.Center
        m_sfPrompt.Alignment = StringAlignment.Near
        m_sfPrompt.Trimming = StringTrimming.EllipsisCharacter

        m_sfTopRightPrompt.LineAlignment = StringAlignment.Center
        m_sfTopRightPrompt.Alignment = StringAlignment.Far
        m_sfTopRightPrompt.Trimming = StringTrimming.EllipsisCharacter
        ' The first prompt font is built from the default font name at 14 points in regular style.
        ' Changing PromptFontSize later replaces it.
        m_PromptFont = cFonts.GetFont(m_szDefaultFontName, CSng(m_iPromptFontSize), FontStyle.Regular)
        DisplayButtons()
        Me.ResumeLayout(False)
    End Sub


    ''' <summary>
    ''' Uses the current terminal's font size when it is above 0, otherwise the global default size.
    ''' CInt converts that default, rounding a half value such as 10.5 to the even number 10.
    ''' </summary>
    Public Function GetDefaultFontSize() As Integer
        Dim iSize As Integer
        If gblOptions.cThisECR IsNot Nothing AndAlso gblOptions.cThisECR.FontSize > 0 Then
            iSize = gblOptions.cThisECR.FontSize
        Else
            iSize = CInt(cGlobalOptions.GetOption.DefaultFontSize)
        End If
        Return iSize
    End Function


    ''' <summary>
    ''' Attached in Load to each top-level control, like the KeyPress and GotFocus handlers below.
    ''' Each counts as activity only when an auto-close time-out is set.
    ''' </summary>
    Private Sub Control_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Me.AutoCloseTimeOut > 0 Then

            ResetActivity()
        End If
    End Sub
    Private Sub Control_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Me.AutoCloseTimeOut > 0 Then

            ResetActivity()
        End If
    End Sub
    Private Sub Control_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If Me.AutoCloseTimeOut > 0 Then

            ResetActivity()
        End If
    End Sub

    ''' <summary>
    ''' The button handlers only raise events; closing and setting the result are left to whoever
    ''' handles them.
    ''' </summary>
    Private Sub btnOK_OnButtonClick(sender As Object, e As System.EventArgs) Handles btnOK.OnButtonClick
        RaiseEvent OnOKPressed(sender, e)
    End Sub

    Private Sub btnExit_OnButtonClick(sender As Object, e As System.EventArgs) Handles btnExit.OnButtonClick
        RaiseEvent OnCancelPressed(sender, e)
    End Sub

    Private Sub btnPrint_OnButtonClick(sender As Object, e As System.EventArgs) Handles btnPrint.OnButtonClick
        RaiseEvent OnPrintButtonPressed(sender, e)
    End Sub

    Private Sub btnAddNew_OnButtonClick(sender As Object, e As System.EventArgs) Handles btnAddNew.OnButtonClick
        RaiseEvent OnAddNewPressed(sender, e)
    End Sub

    Private Sub btnDelete_OnButtonClick(sender As Object, e As System.EventArgs) Handles btnDelete.OnButtonClick
        RaiseEvent OnDeleteButtonPressed(sender, e)
    End Sub

    ''' <summary>
    ''' Runs once a second on the UI thread. While paused, or while the form cannot take focus, the
    ''' count is zeroed. Otherwise the countdown text shows the seconds left before the count
    ''' advances, and the form closes once the count exceeds the time-out: with 10 seconds the text
    ''' runs from 10 down to 0 over eleven ticks, and the eleventh tick closes it. Countdown forms
    ''' always close with OK. Other forms close with Cancel only if no result is set yet; if one is,
    ''' the count restarts.
    ''' </summary>
    Private Sub m_objTickThread_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_objTickThread.Tick
        If m_bTimerEnabled Then
            If m_bRunning Then

                If m_bShowCountDown = True Then
                    Me.TopRightText = CStr(Me.AutoCloseTimeOut - m_lCurrentTimeOut)
                End If
                If SafeCanFocus() Then
                    m_lCurrentTimeOut += 1

                    ' OnAutoDialogClose is raised, m_eSelected is set from the default button and
                    ' the sound is stopped before the close decision. These happen even when a
                    ' result is already set and the form stays open.
                    If m_lCurrentTimeOut > Me.AutoCloseTimeOut Then
                        RaiseEvent OnAutoDialogClose(Me, New EventArgs)
                        m_eSelected = m_eDefaultButton
                        StopSound()

                        If m_bShowCountDown = True Then
                            FromAutoCloseTimeOut = True
                            StopTimer()
                            CloseNonDialog(DialogResult.OK)
                        Else
                            If NonDialog Then
                                If CInt(DialogResult) = 0 Then
                                    FromAutoCloseTimeOut = True
                                    StopTimer()
                                    CloseNonDialog(DialogResult.Cancel)
                                Else
                                    ResetActivity()
                                End If
                            Else
                                If CInt(DialogResult) = 0 Then
                                    FromAutoCloseTimeOut = True
                                    StopTimer()
                                    CloseForm(DialogResult.Cancel)
                                Else
                                    ResetActivity()
                                End If
                            End If
                        End If
                    End If
                Else
                    ResetActivity()
                End If
            End If
        Else
            ResetActivity()
        End If
    End Sub
End Class
