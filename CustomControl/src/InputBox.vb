''' <summary>
''' A text entry: its title on the left, the box, and with WantButton a button that opens its
''' popup. It takes what its PopupType allows; Enter raises OnEnterKeyPressed, getting the focus
''' OnFocus, and a value taken in its popup OnPopUpOK.
''' </summary>
Public Class InputBox
    Inherits UserControl
    Public Enum MaskOptions
        Alphanumeric_Only
        Numbers_Only
        AlphaNumeric
        Date_Mask
        strInput
        strDec
        PopupAlphaAllCaps
        PopupNumeric
        eNum_Alpha_Underscore
        eNum_Only
        eFullDateTime
        UpperCase
        [Default]
        NUMERIC
        MO_STRING
        GeneralInputBox
        NumericOnly
        AllCharacters
        AlphaKeyboard
        AllChars
        DisplayKeyboardAllPurpose
        TextPopup
        TimeMask
        Text
        POPUP_NumberCurrency
        POPUP_Standard
        NormalText
        eDateOnly
        eTime
        ''' <summary>
        ''' eText takes Text's value, so every Select Case below treats the two as one member.
        ''' NumbersOnly, eAlphaNumeric, DateMask, eInteger and NUMERIC_ONLY are aliases in the same
        ''' way.
        ''' </summary>
        eText = Text
        ''' <summary>
        ''' After the alias eText = 23, an unvalued member would get 24, POPUP_NumberCurrency's
        ''' value. The explicit 30 lifts the count above the earlier members, as 40, 77, 83, 85 and
        ''' 95 do after the later aliases.
        ''' </summary>
        eMasked_List = 30
        eShowAllChars
        xAll
        AlphaNumericKeyBoard
        NumericKeyPad
        ptINTEGER
        AnyText
        eOptionTextAnyKey
        NotSet
        NumbersOnly = Numbers_Only
        PopupAutoLocalised = 40
        keyboardonly
        strName
        NumberPad
        msAnyString
        msCurrency
        Keyboard
        Numbers
        FullDataEntry
        Price
        eAlphaNumericMask
        NoMask
        Amount_None
        NonNumeric
        enumCalendar
        [Integer]
        NumericWholeOnly
        UserMask
        cNoControls
        cInteger
        Numeric_0_to_9
        decimal_maskonly
        alphanumeric_maskonly
        PositiveInteger
        eAllChrs
        NumericInput
        AlphaInput
        eMaskedText
        ipAddress
        TextBox
        Numeric0
        Any
        AnyCharacter
        DateEntry
        NumericKeyboard
        eNumber
        eAlphaNumeric = AlphaNumeric
        AlphaNumericPlusDefault = 77
        AlphaNull
        NormalKeyboard
        NumericPopup
        DateTimePopup
        DateMask = Date_Mask
        KeyPad = 83
        eInteger = [Integer]
        FreeFormat = 85
        DateTime
        eFullKeyboard
        ePhoneNo
        iAlphaNumeric
        FullASCII
        Number
        NORMAL
        ALPHABETIC_NOSPACE
        NUMERIC_ONLY = NumericOnly
        STRING_LIST_DATA = 95
        Name
        StringData
        IntegerData
        Alpha2
        [Date]
        eFolder
        Alpha
        poText
        poNumbers
        PopupCalculator
        ShortNumber
        AlphaNumericCaps
        cmStandard
    End Enum

    Public Enum enumLookAndFeel
        Normal
        Outline
        Flat
        Edit
        enSimpleLabel
        [Default]
        Regular
        Popup
        CUStyle
        eTouch
        eNormal
        KeyBoard
        TextBox
        Style2
        PosLink
        eLookfeelTextBox
        Windows7
        Standard
        None
        Masked_Input_Box
        lfInputBox
        OneLine
        Green
        GartaTecResort
        ControlPanel
        Ubuntu
        enumTheme
        ELLIPSES
        Plain
        XP
        AlwaysOn
        Numeric
        Office2007
        Touch
        MattFlat
        eNewLook
        eWindows7
        ecrRecords
        OriginalLabel
        enumManual
        NotTransparent
        DefaultColor
        Dotted
        Label
        XPLook
        TorterelGrey
        smButtons
        Blue
        SoftTouch
        BigEdit
        Encore
        Win2000style
        Themed
        KeyboardEnterButtonLook
        rectangleWithOutTitle
        Keypad
        ModernWithRoundButtons
        RoundedOpaque
    End Enum

    ''' <summary>
    ''' Carries the value taken to OnPopUpOK and OnFolderSelected. Setting Cancel in an OnPopUpOK
    ''' handler puts the previous text and DateTimeValue back.
    ''' </summary>
    Public Class cInputEventArgs
        Inherits EventArgs
        Public Property DataString As String
        Public Property Cancel As Boolean
        Public Property Folder As String
    End Class

    Public Event OnEnquiry(ByVal sender As Object, ByVal e As EventArgs)
    Public Event OnEnterKeyPressed(ByVal sender As Object, ByVal e As EventArgs)
    Public Event OnFocus(ByVal sender As Object, ByVal e As EventArgs)
    Public Event OnFolderSelected(ByVal sender As Object, ByVal e As cInputEventArgs)
    Public Event OnPopUpOK(ByVal sender As Object, ByVal e As cInputEventArgs)

    Public Property BeepDisabled As Boolean
    Public Property ButtonTextColour As Color
    ''' <summary>The Clear key of the box's number pad takes the last character off instead of all of them.</summary>
    Public Property ClearIsBackSpace As Boolean
    ''' <summary>The box takes only letters and digits, what a Dallas key's number is made of: a reader's other characters are kept out.</summary>
    Public Property DallasFilterEnabled As Boolean
    ''' <summary>
    ''' Filled by the date popup. A value in or before year 1900 is treated there as not set.
    ''' </summary>
    Public Property DateTimeValue As Date
    ''' <summary>
    ''' Above 0, a number box accepts one decimal separator and opens the pad that has a decimal
    ''' point.
    ''' </summary>
    Public Property DecimalPlaces As Integer
    ''' <summary>
    ''' When set, the date popup's years run from 1900 to the current year instead of ten years
    ''' either side.
    ''' </summary>
    Public Property IsDateOfBirth As Boolean
    ''' <summary>Typing is refused; a press opens the box's popup or asks the screen for a value.</summary>
    Public Property ISReadonly As Boolean
    Public Property ItemData As Object
    Public Property LabelFontColour As Color
    Public Property LookFeel As enumLookAndFeel
    ''' <summary>The most characters the box takes (0: no limit).</summary>
    Public Property MaxLength As Integer
    Public Property PopupButtonColour As Color
    Public Property PopupColour1 As Color
    Public Property PopupColour2 As Color
    Public Property PopupFontName As String
    Public Property PopupFontSize As Single
    Public Property PopupFontStyle As FontStyle
    Public Property PopupForeColour As Color
    Public Property PopupTheme As fsButton.Themes
    Public Property PopUpTitle As String
    ''' <summary>What the box takes (numbers, text in capitals, a date, a time, a folder, a pick from a list) and the popup it opens.</summary>
    Public Property PopupType As MaskOptions
    ''' <summary>A card swiped into the box (from a track's start sentinel, "%" or ";", to the Enter that ends the swipe) is kept out of it.</summary>
    Public Property SwipeCardFilterEnabled As Boolean

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below receive the text box's events.
    ''' </summary>
    Private WithEvents m_txtEntry As TextBox
    Private WithEvents m_btnPopup As fsButton
    Private m_szTitle As String = String.Empty
    Private m_bWantButton As Boolean
    ''' <summary>
    ''' Goes True at a swipe's start sentinel while SwipeCardFilterEnabled. ProcessCmdKey clears it
    ''' at the Enter that ends the swipe.
    ''' </summary>
    Private m_bInSwipe As Boolean

    Public Sub New()
        m_txtEntry = New TextBox With {.BorderStyle = BorderStyle.FixedSingle}
        m_btnPopup = New fsButton With {.Text = "...", .Visible = False}
        Me.Controls.AddRange(New Control() {m_txtEntry, m_btnPopup})
        ' Lays the parts out once now. Resize, font, title, button and multi-line changes lay them
        ' out again.
        LayoutParts()
    End Sub

    ''' <summary>The box's text.</summary>
    Public Overrides Property Text As String
        Get
            ' Until the constructor has made m_txtEntry, the base control's text is read and
            ' written instead.
            If m_txtEntry Is Nothing Then Return MyBase.Text
            Return m_txtEntry.Text
        End Get
        Set(ByVal szValue As String)
            ' Nothing is stored in the text box as an empty string.
            If m_txtEntry Is Nothing Then MyBase.Text = szValue Else m_txtEntry.Text = If(szValue, String.Empty)
        End Set
    End Property

    ''' <summary>The text box the on-screen keyboard types into (none when the box is read only).</summary>
    Friend ReadOnly Property EntryBox As TextBox
        Get
            ' A read-only box hands out no text box, so an on-screen keyboard has nothing to type
            ' into.
            Return If(ISReadonly, Nothing, m_txtEntry)
        End Get
    End Property

    ''' <summary>Shown left of the box, in LabelFontColour.</summary>
    Public Property Title As String
        Get
            Return m_szTitle
        End Get
        Set(ByVal szValue As String)
            m_szTitle = If(szValue, String.Empty)
            LayoutParts()
        End Set
    End Property

    ''' <summary>A button right of the box that opens its popup.</summary>
    Public Property WantButton As Boolean
        Get
            Return m_bWantButton
        End Get
        Set(ByVal bValue As Boolean)
            m_bWantButton = bValue
            LayoutParts()
        End Set
    End Property

    Public Property ISPassword As Boolean
        Get
            Return m_txtEntry.UseSystemPasswordChar
        End Get
        Set(ByVal bValue As Boolean)
            m_txtEntry.UseSystemPasswordChar = bValue
        End Set
    End Property

    Public Property MultiLine As Boolean
        Get
            Return m_txtEntry.Multiline
        End Get
        Set(ByVal bValue As Boolean)
            m_txtEntry.Multiline = bValue
            ' A multi-line box gets a vertical scroll bar, and LayoutParts gives it the full
            ' control height.
            m_txtEntry.ScrollBars = If(bValue, ScrollBars.Vertical, ScrollBars.None)
            LayoutParts()
        End Set
    End Property

    ''' <summary>The title on the left, the box, and the popup button on the right.</summary>
    Private Sub LayoutParts()
        If m_txtEntry Is Nothing Then Exit Sub
        ' The title takes its measured width plus a 6-pixel gap. With no title there is no gap,
        ' and the box starts at 0.
        Dim iLeft As Integer = If(m_szTitle.Length > 0, TextRenderer.MeasureText(m_szTitle, Me.Font).Width + 6, 0)
        ' The button is as wide as the control is high, up to 40 pixels. A 30-high control gets a
        ' 30-wide button, a 60-high one 40.
        Dim iButton As Integer = If(m_bWantButton, Math.Min(Me.ClientSize.Height, 40), 0)
        m_btnPopup.Visible = m_bWantButton
        m_btnPopup.SetBounds(Me.ClientSize.Width - iButton, 0, iButton, Me.ClientSize.Height)
        m_txtEntry.Font = Me.Font
        ' The box is at least 1 pixel wide. A one-line box takes its preferred height, while a
        ' multi-line one fills the control's height.
        m_txtEntry.SetBounds(iLeft, 0, Math.Max(1, Me.ClientSize.Width - iLeft - iButton), If(m_txtEntry.Multiline, Me.ClientSize.Height, m_txtEntry.PreferredHeight))
        Invalidate()
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        LayoutParts()
    End Sub

    Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
        MyBase.OnFontChanged(e)
        LayoutParts()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' An empty LabelFontColour, its default, falls back to ForeColor.
        Using objBrush As New SolidBrush(If(LabelFontColour.IsEmpty, Me.ForeColor, LabelFontColour))
            cBaseDraw.DrawString(e.Graphics, m_szTitle, Me.Font, objBrush, 0, 2)
        End Using
    End Sub

    Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
        MyBase.OnGotFocus(e)
        ' Focus given to the user control passes on to the text box, so typing lands there.
        m_txtEntry.Focus()
    End Sub

#Region "Typing"
    ''' <summary>
    ''' The seven ways a box takes its value, derived from PopupType by Kind.
    ''' </summary>
    Private Enum eKind
        eText
        eNumber
        eDate
        eDateTime
        eTime
        eFolder
        eList
    End Enum

    Private ReadOnly Property Kind As eKind
        Get
            ' Many mask names map onto each kind. Any mask not listed, including the text and
            ' keyboard masks, is eText.
            Select Case PopupType
                Case MaskOptions.Numbers_Only, MaskOptions.strDec, MaskOptions.PopupNumeric, MaskOptions.eNum_Only, MaskOptions.NUMERIC, MaskOptions.NumericOnly,
                     MaskOptions.POPUP_NumberCurrency, MaskOptions.ptINTEGER, MaskOptions.NumberPad, MaskOptions.msCurrency, MaskOptions.Numbers, MaskOptions.Price,
                     MaskOptions.Amount_None, MaskOptions.Integer, MaskOptions.NumericWholeOnly, MaskOptions.cInteger,
                     MaskOptions.decimal_maskonly, MaskOptions.PositiveInteger, MaskOptions.NumericInput, MaskOptions.Numeric0, MaskOptions.NumericKeyboard,
                     MaskOptions.eNumber, MaskOptions.NumericPopup, MaskOptions.eInteger, MaskOptions.Number, MaskOptions.NUMERIC_ONLY, MaskOptions.IntegerData,
                     MaskOptions.poNumbers, MaskOptions.ShortNumber, MaskOptions.NumericKeyPad, MaskOptions.NumbersOnly
                    Return eKind.eNumber
                Case MaskOptions.Date_Mask, MaskOptions.eDateOnly, MaskOptions.enumCalendar, MaskOptions.DateEntry, MaskOptions.DateMask, MaskOptions.Date
                    Return eKind.eDate
                Case MaskOptions.eFullDateTime, MaskOptions.DateTimePopup, MaskOptions.DateTime
                    Return eKind.eDateTime
                Case MaskOptions.TimeMask, MaskOptions.eTime
                    Return eKind.eTime
                Case MaskOptions.eFolder
                    Return eKind.eFolder
                Case MaskOptions.eMasked_List
                    Return eKind.eList
            End Select
            Return eKind.eText
        End Get
    End Property

    ''' <summary>The masks whose names ask for a popup when the box is pressed.</summary>
    Private ReadOnly Property PopupOnPress As Boolean
        Get
            Select Case PopupType
                Case MaskOptions.PopupAlphaAllCaps, MaskOptions.PopupNumeric, MaskOptions.POPUP_NumberCurrency, MaskOptions.POPUP_Standard, MaskOptions.NumberPad,
                     MaskOptions.NumericPopup, MaskOptions.TextPopup, MaskOptions.PopupAutoLocalised, MaskOptions.poText, MaskOptions.poNumbers,
                     MaskOptions.DisplayKeyboardAllPurpose, MaskOptions.NumericKeyPad, MaskOptions.KeyPad, MaskOptions.PopupCalculator
                    Return True
            End Select
            ' Besides the named popup masks, a read-only box and every date, time or list box open
            ' their popup on a click. TakesChar refuses typing into them, so the popup is their
            ' only way in.
            Return ISReadonly OrElse Kind = eKind.eDate OrElse Kind = eKind.eDateTime OrElse Kind = eKind.eTime OrElse Kind = eKind.eList
        End Get
    End Property

    Private ReadOnly Property UpperCase As Boolean
        Get
            ' Only these three masks force capitals. TextChanged enforces them, and the popup
            ' keyboard is given the same flag.
            Return PopupType = MaskOptions.UpperCase OrElse PopupType = MaskOptions.PopupAlphaAllCaps OrElse PopupType = MaskOptions.AlphaNumericCaps
        End Get
    End Property

    ''' <summary>Whether the box takes a typed character: none when read only or picked, digits (and a point where decimals are kept) for numbers.</summary>
    Private Function TakesChar(ByVal chKey As Char) As Boolean
        ' These boxes refuse every typed character, control characters included, so Backspace and
        ' Ctrl shortcuts are refused as well.
        If ISReadonly OrElse Kind = eKind.eDate OrElse Kind = eKind.eDateTime OrElse Kind = eKind.eTime OrElse Kind = eKind.eList Then Return False
        ' Control characters such as Backspace pass before the length and digit checks, so a full
        ' box can still be edited.
        If Char.IsControl(chKey) Then Return True
        If DallasFilterEnabled AndAlso Not Char.IsLetterOrDigit(chKey) Then Return False
        ' The length is counted with the selection removed, since a typed character replaces it.
        ' With MaxLength 5 and 5 characters of which 2 are selected, 5 - 2 = 3 passes.
        If MaxLength > 0 AndAlso m_txtEntry.TextLength - m_txtEntry.SelectionLength >= MaxLength Then Return False
        If Kind = eKind.eNumber AndAlso Not Char.IsDigit(chKey) Then
            ' Besides digits, a number box takes only the culture's decimal separator, once, and
            ' only when DecimalPlaces > 0. With "." as separator, "12" takes ".", but "12.5" does
            ' not. Signs are refused.
            Return DecimalPlaces > 0 AndAlso chKey.ToString() = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator AndAlso
                   Not m_txtEntry.Text.Contains(chKey)
        End If
        Return True
    End Function

    Private Sub m_txtEntry_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles m_txtEntry.KeyPress
        ' Once a start sentinel is seen, every later key is swallowed until the Enter that ends
        ' the swipe.
        If SwipeCardFilterEnabled AndAlso (m_bInSwipe OrElse e.KeyChar = "%"c OrElse e.KeyChar = ";"c) Then
            m_bInSwipe = True
            e.Handled = True
            Exit Sub
        End If
        ' A refused key is marked handled, so the text box ignores it. A taken key is raised again
        ' as this control's KeyPress, so handlers on InputBox see it.
        e.Handled = Not TakesChar(e.KeyChar)
        If Not e.Handled Then OnKeyPress(e)
    End Sub

    Private Sub m_txtEntry_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles m_txtEntry.KeyDown
        ' Delete raises no KeyPress, so both editing keys are checked here with Backspace's
        ' character. A read-only or picked box stops both.
        If (e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back) AndAlso Not TakesChar(ChrW(8)) Then e.SuppressKeyPress = True
    End Sub

    ''' <summary>Enter in a one-line box is OnEnterKeyPressed, before the form sees it.</summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' The Enter that ends a swipe only ends the swipe. It raises no OnEnterKeyPressed.
        If keyData = Keys.Enter AndAlso m_bInSwipe Then
            m_bInSwipe = False
            Return True
        End If
        ' A multi-line box keeps Enter for new lines. Otherwise, returning True stops the form
        ' from also processing the key.
        If keyData = Keys.Enter AndAlso Not MultiLine Then
            RaiseEvent OnEnterKeyPressed(Me, EventArgs.Empty)
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub m_txtEntry_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles m_txtEntry.Enter
        RaiseEvent OnFocus(Me, e)
    End Sub

    ''' <summary>A box in capitals keeps its text in capitals however it was typed or set.</summary>
    Private Sub m_txtEntry_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_txtEntry.TextChanged
        ' Upper-casing sets Text, which raises TextChanged again. Exit Sub leaves OnTextChanged to
        ' that second pass, so listeners see one change carrying the final text. Setting Text
        ' moves the caret, so its position is put back.
        If UpperCase AndAlso m_txtEntry.Text <> m_txtEntry.Text.ToUpper() Then
            Dim iPos As Integer = m_txtEntry.SelectionStart
            m_txtEntry.Text = m_txtEntry.Text.ToUpper()
            m_txtEntry.SelectionStart = iPos
            Exit Sub
        End If
        OnTextChanged(e)
    End Sub
#End Region

#Region "Popups"
    Private Sub m_txtEntry_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_txtEntry.Click
        ' Only masks that open a popup on a press act on a click. The popup button always opens
        ' it.
        If PopupOnPress Then OpenPopup()
    End Sub

    Private Sub m_btnPopup_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_btnPopup.Click
        OpenPopup()
    End Sub

    ''' <summary>
    ''' An empty Color, the default of the unset colour properties, means objDefault is used.
    ''' </summary>
    Private Shared Function Colour(ByVal objColour As Color, ByVal objDefault As Color) As Color
        Return If(objColour.IsEmpty, objDefault, objColour)
    End Function

    ''' <summary>
    ''' The box's popup: the screen's own enquiry when it handles OnEnquiry (or the box picks from
    ''' a list), a folder dialog, a calendar, a number pad, or the popup keyboard. A value taken
    ''' is put in the box and reported by OnPopUpOK (OnFolderSelected for a folder), which may
    ''' cancel it.
    ''' </summary>
    Private Sub OpenPopup()
        If Not BeepDisabled Then Sounds.KeyClick()
        ' OnEnquiryEvent is the event's hidden delegate field. Non-Nothing means a handler is
        ' attached, and the screen then supplies the value itself. A list box always goes this
        ' way, even with no handler, in which case nothing opens.
        If OnEnquiryEvent IsNot Nothing OrElse Kind = eKind.eList Then
            RaiseEvent OnEnquiry(Me, EventArgs.Empty)
            Exit Sub
        End If
        Dim szTitle As String = If(String.IsNullOrEmpty(PopUpTitle), m_szTitle, PopUpTitle)
        Dim objBack As Color = Colour(PopupColour1, SystemColors.Control)
        Dim objButton As Color = Colour(PopupButtonColour, SystemColors.ControlLight)
        Dim objText As Color = Colour(PopupForeColour, SystemColors.ControlText)
        ' Kept so that an OnPopUpOK handler setting Cancel can have both put back.
        Dim szOldText As String = Me.Text
        Dim dtOldValue As Date = DateTimeValue
        Select Case Kind
            Case eKind.eFolder
                Using objDialog As New FolderBrowserDialog With {.SelectedPath = Me.Text, .Description = szTitle}
                    ' Cancelling the dialog leaves the text unchanged and raises nothing.
                    If objDialog.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                    Me.Text = objDialog.SelectedPath
                    RaiseEvent OnFolderSelected(Me, New cInputEventArgs With {.Folder = objDialog.SelectedPath, .DataString = objDialog.SelectedPath})
                End Using
                ' A folder is reported only through OnFolderSelected and cannot be cancelled
                ' there, unlike the other popups.
                Exit Sub
            Case eKind.eDate, eKind.eDateTime, eKind.eTime
                ' The till writes its dates day first (dd/MM/yyyy); a box holding only text starts from it.
                Dim arrFormats() As String = {"dd/MM/yyyy HH:mm", "dd/MM/yyyy", "dd/MM/yy", "HH:mm"}
                Dim dtValue As Date = DateTimeValue
                ' A DateTimeValue in or before 1900, including Date's default, counts as unset.
                ' The text is then parsed in the day-first formats above, and if that fails too,
                ' the current date and time are used.
                If dtValue.Year <= 1900 AndAlso Not Date.TryParseExact(Me.Text, arrFormats, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dtValue) Then dtValue = Date.Now
                ' The popup shows the date part for every kind but eTime, and the time part for
                ' every kind but eDate.
                If Not ShowDatePopup(szTitle, dtValue, Kind <> eKind.eTime, Kind <> eKind.eDate, objBack, objButton, objText) Then Exit Sub
                DateTimeValue = dtValue
                ' The value is written back in the same invariant formats: date only as
                ' dd/MM/yyyy, time as HH:mm, and date-time as both. The parse above can then read
                ' it again next time.
                Me.Text = dtValue.ToString(If(Kind = eKind.eDate, arrFormats(1), If(Kind = eKind.eTime, arrFormats(3), arrFormats(0))), Globalization.CultureInfo.InvariantCulture)
            Case eKind.eNumber
                ' A DecimalPlaces above 0 selects mode 1, the pad with a decimal point.
                Dim szValue As String = ShowKeypadPopup(Me, szTitle, Me.Text, If(DecimalPlaces > 0, 1, 0), objBack, objButton, objText, PopupTheme, BeepDisabled, MaxLength, ClearIsBackSpace)
                ' Nothing means cancelled. An empty string is a real value and is put in the box.
                If szValue Is Nothing Then Exit Sub
                Me.Text = szValue
            Case Else
                ' The second colour falls back to the first popup colour, and the button text
                ' colour to the text colour.
                Using objForm As New frmPopupKeyboard(Nothing, objBack, Colour(PopupColour2, objBack), objButton, objText, PopupTheme, UpperCase, MaxLength, True, szTitle,
                                                      Colour(ButtonTextColour, objText))
                    objForm.Text = Me.Text
                    If objForm.ShowDialog(Me) <> DialogResult.OK Then Exit Sub
                    Me.Text = objForm.Text
                End Using
        End Select
        ' The text is changed before this event, so handlers see the new value in DataString and
        ' Text alike.
        Dim objArgs As New cInputEventArgs With {.DataString = Me.Text}
        RaiseEvent OnPopUpOK(Me, objArgs)
        If objArgs.Cancel Then
            Me.Text = szOldText
            DateTimeValue = dtOldValue
        End If
    End Sub

    ''' <summary>
    ''' Day, month and year (years back to 1900 for a date of birth) and hour and minute, each
    ''' stepped up and down; True with dtValue set when OK is pressed (a day past the month's end
    ''' is its last day).
    ''' </summary>
    Private Function ShowDatePopup(ByVal szTitle As String, ByRef dtValue As Date, ByVal bDate As Boolean, ByVal bTime As Boolean,
                                   ByVal objBack As Color, ByVal objButton As Color, ByVal objText As Color) As Boolean
        Using objForm As New Form With {.Text = szTitle, .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterParent,
                                        .ControlBox = False, .ShowInTaskbar = False, .BackColor = objBack, .ForeColor = objText}
            Dim arrParts As New List(Of UpDownEx)
            Dim arrRanges As New List(Of Long())
            ' Each range is {minimum, maximum, start}. Years run from 1900 to this year for a date
            ' of birth, otherwise from ten years before this year to ten years after.
            If bDate Then arrRanges.AddRange({New Long() {1, 31, dtValue.Day}, New Long() {1, 12, dtValue.Month},
                                              New Long() {If(IsDateOfBirth, 1900, Date.Today.Year - 10), Date.Today.Year + If(IsDateOfBirth, 0, 10), dtValue.Year}})
            If bTime Then arrRanges.AddRange({New Long() {0, 23, dtValue.Hour}, New Long() {0, 59, dtValue.Minute}})
            For Each arrRange As Long() In arrRanges
                ' Spinners sit 130 pixels apart in range order: day, month, year, hour, minute.
                ' The indexes read after OK rely on this order.
                Dim objPart As New UpDownEx With {.Bounds = New Rectangle(10 + arrParts.Count * 130, 10, 120, 90), .Font = cFonts.SharedFont(cFonts.DefaultFontName, 16, FontStyle.Bold),
                                                 .ButtonColour = objButton, .BeepDisabled = BeepDisabled}
                ' The start value is clamped into its range. For a date of birth, a stored year
                ' before 1900 starts at 1900.
                objPart.InitRange(arrRange(0), arrRange(1), Math.Max(arrRange(0), Math.Min(arrRange(1), arrRange(2))))
                arrParts.Add(objPart)
            Next
            Dim objOK As New fsButton With {.Text = "OK", .DialogResult = DialogResult.OK, .BackColor = objButton, .ButtonTheme = PopupTheme, .Bounds = New Rectangle(10, 110, 100, 40)}
            Dim objCancel As New fsButton With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .BackColor = objButton, .ButtonTheme = PopupTheme, .Bounds = New Rectangle(120, 110, 100, 40)}
            objForm.Controls.AddRange(arrParts.ToArray())
            objForm.Controls.AddRange(New Control() {objOK, objCancel})
            objForm.AcceptButton = objOK
            objForm.CancelButton = objCancel
            ' The width fits every spinner but is never less than 230, the span of the two
            ' buttons. Three spinners give 10 + 390 = 400.
            objForm.ClientSize = New Size(Math.Max(230, 10 + arrParts.Count * 130), 160)
            If objForm.ShowDialog(Me) <> DialogResult.OK Then Return False
            ' Indexes follow arrRanges: with a date, 0 is day, 1 month, 2 year, 3 hour and 4
            ' minute. A time alone has 0 hour and 1 minute.
            Dim arrValues As List(Of Integer) = arrParts.Select(Function(o) CInt(o.Value)).ToList()
            If bDate Then
                ' The day is cut to the month's length, so day 31 with month 2 of a leap year
                ' gives 29. Seconds become 0.
                dtValue = New Date(arrValues(2), arrValues(1), Math.Min(arrValues(0), Date.DaysInMonth(arrValues(2), arrValues(1))),
                                   If(bTime, arrValues(3), 0), If(bTime, arrValues(4), 0), 0)
            Else
                ' A time alone is set on today's date.
                dtValue = Date.Today.AddHours(arrValues(0)).AddMinutes(arrValues(1))
            End If
            Return True
        End Using
    End Function

    ''' <summary>
    ''' A number pad in a popup, starting from szValue (iMode 0 whole numbers, 1 with a decimal
    ''' point; at most iMaxLength characters when above 0; with bClearIsBackSpace its
    ''' Clear key takes off the last character); the value keyed when Enter is pressed, or Nothing
    ''' when cancelled.
    ''' </summary>
    Friend Shared Function ShowKeypadPopup(ByVal objOwner As Control, ByVal szTitle As String, ByVal szValue As String, ByVal iMode As Integer,
                                           ByVal objBack As Color, ByVal objButton As Color, ByVal objText As Color, ByVal eTheme As fsButton.Themes,
                                           ByVal bBeepDisabled As Boolean, Optional ByVal iMaxLength As Integer = 0,
                                           Optional ByVal bClearIsBackSpace As Boolean = False) As String
        Using objForm As New Form With {.Text = szTitle, .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterParent,
                                        .ControlBox = False, .ShowInTaskbar = False, .BackColor = objBack, .ForeColor = objText, .ClientSize = New Size(300, 400)},
              objDisplay As New Label With {.Bounds = New Rectangle(10, 10, 280, 40), .BorderStyle = BorderStyle.FixedSingle, .BackColor = Color.White,
                                            .ForeColor = Color.Black, .TextAlign = ContentAlignment.MiddleRight, .Font = cFonts.SharedFont(cFonts.DefaultFontName, 16, FontStyle.Bold)},
              objPad As New Keypad With {.Bounds = New Rectangle(10, 60, 280, 280)}
            Dim objFont As Font = cFonts.SharedFont(cFonts.DefaultFontName, 14, FontStyle.Bold)
            ' iMode 1 builds the pad with a decimal point. Any other value builds the whole-number
            ' pad with a backspace key.
            Select Case iMode
                Case 1 : objPad.InitStandardLayoutWithFreeDecimal(objDisplay, objButton, objText, bBeepDisabled, eTheme, objFont.Name, objFont.Size, objFont.Style, False)
                Case Else : objPad.InitStandardLayoutWithBkSpace(objDisplay, objButton, objText, bBeepDisabled, eTheme, objFont.Name, objFont.Size, objFont.Style, False)
            End Select
            objPad.Value = If(szValue, String.Empty)
            objPad.MaxEntryLength = iMaxLength
            ' The pad's Enter key closes the modal form with OK by setting its DialogResult.
            AddHandler objPad.OnButtonEnter, Sub(sender As Object, e As Keypad.KeypadEventArgs) objForm.DialogResult = DialogResult.OK
            AddHandler objPad.OnButton, Sub(sender As Object, e As Keypad.KeypadEventArgs)
                                            ' With bClearIsBackSpace, the pad's own Delete action
                                            ' is cancelled and a Backspace character is fed to it
                                            ' instead, removing one character.
                                            If bClearIsBackSpace AndAlso e.KeyType = Keypad.Keypadkey.enumButtonType.Delete Then
                                                e.Cancel = True
                                                objPad.HandleChar(ChrW(8))
                                            End If
                                        End Sub
            Dim objCancel As New fsButton With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .BackColor = objButton, .ButtonTheme = eTheme, .Bounds = New Rectangle(190, 350, 100, 40)}
            objForm.Controls.AddRange(New Control() {objDisplay, objPad, objCancel})
            objForm.CancelButton = objCancel
            ' Only a cancel returns Nothing, which lets callers tell a cancel from an empty entry.
            If objForm.ShowDialog(objOwner) <> DialogResult.OK Then Return Nothing
            Return objPad.Value
        End Using
    End Function
#End Region

    ''' <summary>The text read as a whole number (0 when it is not a number).</summary>
    Public ReadOnly Property LongValue As Long
        Get
            ' Math.Round rounds halves to even: 2.5 gives 2 and 3.5 gives 4.
            Return CLng(Math.Round(DoubleValue))
        End Get
    End Property

    Public ReadOnly Property IntValue As Integer
        Get
            ' Same rounding as LongValue, into an Integer.
            Return CInt(Math.Round(DoubleValue))
        End Get
    End Property

    ''' <summary>The text read as a number (0 when it is not a number); currency signs and spaces are ignored.</summary>
    Public ReadOnly Property DoubleValue As Double
        Get
            Dim dValue As Double = 0
            Dim szText As String = If(Me.Text, String.Empty).Trim()
            Dim objCulture As Globalization.CultureInfo = Globalization.CultureInfo.CurrentCulture
            ' The culture's currency symbol is removed first. NumberStyles.Any still allows
            ' thousands separators, signs and parentheses, so under a UK culture "£1,234.50" reads
            ' as 1234.5 and "(5)" as -5.
            szText = szText.Replace(objCulture.NumberFormat.CurrencySymbol, String.Empty).Trim()
            If Double.TryParse(szText, Globalization.NumberStyles.Any, objCulture, dValue) Then Return dValue
            ' Empty or unparsable text gives 0, the same result as a real 0.
            Return 0
        End Get
    End Property

    Public Sub SafeUpdateText(ByVal szText As String)
        ' Called from another thread, it runs itself again on the control's thread through a
        ' blocking Invoke and sets Text there.
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of String)(AddressOf SafeUpdateText), szText)
        Else
            Me.Text = szText
        End If
    End Sub
End Class
