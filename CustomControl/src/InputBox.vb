Public Class InputBox
    Inherits UserControl
    Public Enum MaskOptions
        Numbers_Only
        Alphanumeric_Only
        Date_Mask
        AlphaNumeric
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
        eText
        eMasked_List
        eShowAllChars
        xAll
        AlphaNumericKeyBoard
        NumericKeyPad
        ptINTEGER
        AnyText
        eOptionTextAnyKey
        NotSet
        NumbersOnly
        PopupAutoLocalised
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
        eAlphaNumeric
        AlphaNumericPlusDefault
        AlphaNull
        NormalKeyboard
        NumericPopup
        DateTimePopup
        DateMask
        KeyPad
        eInteger
        FreeFormat
        DateTime
        eFullKeyboard
        ePhoneNo
        iAlphaNumeric
        FullASCII
        Number
        NORMAL
        ALPHABETIC_NOSPACE
        NUMERIC_ONLY
        STRING_LIST_DATA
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
    Public Property ClearIsBackSpace As Boolean
    Public Property DallasFilterEnabled As Boolean
    Public Property DateTimeValue As Date
    Public Property DecimalPlaces As Integer
    Public Property IsDateOfBirth As Boolean
    Public Property ISPassword As Boolean
    Public Property ISReadonly As Boolean
    Public Property ItemData As Object
    Public Property LabelFontColour As Color
    Public Property LookFeel As enumLookAndFeel
    Public Property MaxLength As Integer
    Public Property MultiLine As Boolean
    Public Property PopupButtonColour As Color
    Public Property PopupColour1 As Color
    Public Property PopupColour2 As Color
    Public Property PopupFontName As String
    Public Property PopupFontSize As Single
    Public Property PopupFontStyle As FontStyle
    Public Property PopupForeColour As Color
    Public Property PopupTheme As fsButton.Themes
    Public Property PopUpTitle As String
    Public Property PopupType As MaskOptions
    Public Property SwipeCardFilterEnabled As Boolean
    Public Property Title As String
    Public Property WantButton As Boolean
    ''' <summary>The text read as a whole number (0 when it is not a number).</summary>
    Public ReadOnly Property LongValue As Long
        Get
            Return CLng(Math.Round(DoubleValue))
        End Get
    End Property

    Public ReadOnly Property IntValue As Integer
        Get
            Return CInt(Math.Round(DoubleValue))
        End Get
    End Property

    ''' <summary>The text read as a number (0 when it is not a number); currency signs and spaces are ignored.</summary>
    Public ReadOnly Property DoubleValue As Double
        Get
            Dim dValue As Double = 0
            Dim szText As String = If(Me.Text, String.Empty).Trim()
            Dim objCulture As Globalization.CultureInfo = Globalization.CultureInfo.CurrentCulture
            szText = szText.Replace(objCulture.NumberFormat.CurrencySymbol, String.Empty).Trim()
            If Double.TryParse(szText, Globalization.NumberStyles.Any, objCulture, dValue) Then Return dValue
            Return 0
        End Get
    End Property

    Public Sub SafeUpdateText(ByVal szText As String)
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of String)(AddressOf SafeUpdateText), szText)
        Else
            Me.Text = szText
        End If
    End Sub
End Class
