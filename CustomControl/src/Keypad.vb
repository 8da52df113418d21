''' <summary>
''' Draws a grid of touch keys and turns presses into an entry string and events. Keys live in a
''' table keyed by "column,row": InitKey adds one key, and the Init…Layout methods build whole pads
''' through StartLayout, AddCharKeys and AddKey. A press can come from the mouse (OnMouseDown and
''' OnMouseUp, with the repeat timer for held keys), from HandleChar, or from the one-second timer's
''' countdown, and each one is handled by PressKey. PressKey raises OnButton first, then edits the
''' entry or raises the key's own event. The raw entry is kept in m_szEntry, Value scales it by
''' DecimalPlaces, and ShowEntry copies it to DisplayControl. DrawControl paints from the same key
''' table through KeyRect, and SafeInvalidate holds repaints back while SuspendUpdate is in force.
''' </summary>
Public Class Keypad
    Inherits cBufferedControl
    ''' <summary>
    ''' Of these values, AllowsChar checks only NumericEntry and Currency, which limit typing to
    ''' digits, and ShowEntry checks only Password, which shows stars. The other values add no limit
    ''' in this class.
    ''' </summary>
    Public Enum eMaskOptions
        [NOTHING]
        eNone
        Currency
        NoMask
        None
        Password
        AllowAll
        AlphaNumeric
        NumericEntry
    End Enum

    ''' <summary>
    ''' PressKey builds one of these for each press and passes the same instance to OnButton and
    ''' then to the key's own event. A handler that sets Cancel in OnButton stops all of the key's
    ''' work.
    ''' </summary>
    Public Class KeypadEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Copied from the pressed key's ButtonType, so a handler can tell which kind of key it
        ''' was.
        ''' </summary>
        Public Property KeyType As Keypadkey.enumButtonType
        ''' <summary>
        ''' For most keys this is the key's face text. For Enter and eBtnTypeENTER, PressKey
        ''' replaces it with Value before raising OnButtonEnter, so it can read "1.50" rather than
        ''' "Enter".
        ''' </summary>
        Public Property Text As String
        ''' <summary>
        ''' Taken from the key's m_objItemData, which InitKey, SetButtonItemData or SetButtonProps
        ''' set.
        ''' </summary>
        Public Property ItemData As Object
        Public Property Col As Integer
        Public Property Row As Integer
        Public Property ButtonNo As Integer
        ''' <summary>
        ''' Read right after OnButton returns. If a handler set it to True, the entry is not edited
        ''' and no further event is raised for this press.
        ''' </summary>
        Public Property Cancel As Boolean
        ''' <summary>
        ''' Set to True only for Cancel and eBtnTypeESC keys, just before OnButtonCancel is raised.
        ''' </summary>
        Public Property CancelEventRaised As Boolean
    End Class

    Public Class Keypadkey
        ''' <summary>
        ''' PressKey acts only on the types named in its Select Case. A key of any other type still
        ''' raises OnButton but then does nothing.
        ''' </summary>
        Public Enum enumButtonType
            Enter
            Blank
            Delete
            BackSpace
            Value
            Cancel
            Ok
            Standard
            eButtonNormal
            ButtonEntry
            eFunction
            xNormal
            eNormal
            ssButton_StayDown
            BUTTON_TEXT
            NoCursorSetUserKey
            eCommand
            eNone
            Text
            KEY1
            KEY2
            KEY3
            KEY4
            KEY5
            KEY6
            KEY7
            KEY8
            KEY9
            ALPHAKEY
            KEY0
            eCaption
            eScan
            eGenerate
            eBtnTypeENTER
            eBtnTypeESC
            eBtnTypeCLEAR
            eBtnTypeSPACE
            Normal
            PRINTABLE
            NORMAL_KEY
            eComboButton
            Quantity
            UserKey
        End Enum

        ''' <summary>
        ''' Set from the pad's ButtonTheme when InitKey runs. DrawControl does not read it.
        ''' </summary>
        Public Property fsTheme As Object
        ''' <summary>
        ''' DrawControl uses this as the key's fill only when it holds a Color; any other value
        ''' falls back to SystemColors.ControlLight.
        ''' </summary>
        Public Property fsThemeColour As Object
        Public m_objItemData As Object
        Public m_objItemData2 As Object
        Public Property Col As Integer
        Public Property Row As Integer
        Public Property ButtonType As enumButtonType
        ''' <summary>
        ''' Empty text on a typing key means a press types nothing, because PressKey checks the
        ''' length first. An eBtnTypeSPACE key types a space whatever its text is.
        ''' </summary>
        Public Property Text As String = String.Empty
        ''' <summary>The letters a digit key also stands for, shown small above its digit (with WantABCText).</summary>
        Public Property AbcText As String = String.Empty
        Public Property TopLeftText As String = String.Empty
        Public Property Image As Image
        Public Property ImagePosition As Theme.ImagePosition
        Public Property Visible As Boolean = True
        ''' <summary>
        ''' When set, holding the key down presses it again on each repeat-timer tick. AddKey sets
        ''' it only for Back Space keys.
        ''' </summary>
        Public Property Repeat As Boolean
        ''' <summary>The key's width in cells.</summary>
        Public Property KeyWidth As Integer = 1
        ''' <summary>
        ''' Passed through to KeypadEventArgs.ButtonNo. The pad itself does not use it.
        ''' </summary>
        Public Property ButtonNo As Integer
        ''' <summary>
        ''' Set from the pad's ForeColor when InitKey runs, so a later change to ForeColor does not
        ''' recolour keys that already exist.
        ''' </summary>
        Public Property TextColour As Color = Color.Black
        ''' <summary>The key stays greyed until this time (from InitKey's iEnableAfterSeconds).</summary>
        Friend m_dtEnableAt As Date
        ''' <summary>
        ''' Toggled only by pressing an ssButton_StayDown key. While it is True, the key is drawn
        ''' dark like a held key.
        ''' </summary>
        Friend m_bDown As Boolean
    End Class

    Public Event OnButton(ByVal sender As Object, ByVal e As KeypadEventArgs)
    Public Event OnButtonCancel(ByVal sender As Object, ByVal e As KeypadEventArgs)
    Public Event OnButtonEnter(ByVal sender As Object, ByVal e As KeypadEventArgs)
    Public Event OnButtonOK(ByVal sender As Object, ByVal e As KeypadEventArgs)
    Public Event OnButtonQuantity(ByVal sender As Object, ByVal e As KeypadEventArgs)
    Public Event OnButtonUserKey(ByVal sender As Object, ByVal e As KeypadEventArgs)

    Public Property BeepDisabled As Boolean
    Public Property ButtonPadding As Integer = 2
    Public Property ButtonTheme As fsButton.Themes
    Public Property Cols As Integer = 3
    Public Property DecimalPlaces As Integer
    Public Property DisplayControl As Object
    Public Property EnableRaisingEvents As Boolean = True
    Public Property FontName As String
    Public Property FontSize As Single
    Public Property FontStyle As FontStyle
    Public Property FreeDecimal As Boolean
    Public Property Keygap As Integer
    Public Property Mask As eMaskOptions
    Public Property MaxEntryLength As Integer
    Public Property MaxValue As Long
    Public Property MinEntryLength As Integer
    Public Property MouseEventsDisabled As Boolean
    Public Property Password As Boolean
    Public Property Rows As Integer = 4
    Public Property SizeToFit As Boolean
    Public Property WantABCText As Boolean

    ''' <summary>
    ''' Maps "column,row" strings from CellKey to Keypadkey objects. Adding a key at a cell that is
    ''' already taken replaces the old key.
    ''' </summary>
    Private m_objKeys As New Hashtable
    ''' <summary>
    ''' The raw keyed text, with no decimal scaling. Value reads from it, and MaxEntryLength and
    ''' MinEntryLength are compared with its length.
    ''' </summary>
    Private m_szEntry As String = String.Empty
    ''' <summary>
    ''' Counts nested SuspendUpdate calls. Repaints happen only when it is 0.
    ''' </summary>
    Private m_iSuspend As Integer
    ''' <summary>
    ''' The one key that is counting down, or Nothing. A new TimeoutButton call replaces it, and any
    ''' press clears it through ResetTimeOut.
    ''' </summary>
    Private m_objTimeOutKey As Keypadkey
    Private m_iTimeOutLeft As Integer
    ''' <summary>
    ''' The key under the mouse since mouse down, if it was enabled then. It is drawn dark and is
    ''' what the repeat timer presses.
    ''' </summary>
    Private m_objPressed As Keypadkey
    ''' <summary>
    ''' Ticks once a second for two jobs: counting down the timeout key, and repainting so a delayed
    ''' key ungreys when its enable time passes.
    ''' </summary>
    Private WithEvents m_objTimer As New Timer With {.Interval = 1000}
    ''' <summary>
    ''' Waits 400 ms before the first repeat. Its Tick handler then shortens the interval to 150 ms,
    ''' and OnMouseDown sets it back to 400 ms.
    ''' </summary>
    Private WithEvents m_objRepeatTimer As New Timer With {.Interval = 400}

    Public Sub New()
        Me.DoubleBuffered = True
        ' A touch on a key leaves the focus where it was: a screen's keys type into its focused box.
        SetStyle(ControlStyles.Selectable, False)
    End Sub

#Region "Value"
    ''' <summary>
    ''' What has been keyed; with DecimalPlaces (and no free decimal point) the last digits are the
    ''' decimals, so 150 keyed is "1.50" with two.
    ''' </summary>
    Public Property Value As String
        Get
            ' Scaling applies only when the decimal point is implied and the entry is numeric. An
            ' empty entry, or one typed with FreeDecimal, is returned as it stands.
            If DecimalPlaces > 0 AndAlso Not FreeDecimal AndAlso m_szEntry.Length > 0 AndAlso IsNumeric(m_szEntry) Then
                ' Worked example: with DecimalPlaces 2, an entry of "150" gives 150 / 10^2 = 1.5,
                ' formatted "F2" in the invariant culture as "1.50", so the separator is always a
                ' point.
                Return (Val(m_szEntry) / Math.Pow(10, DecimalPlaces)).ToString("F" & DecimalPlaces, Globalization.CultureInfo.InvariantCulture)
            End If
            Return m_szEntry
        End Get
        Set(ByVal szValue As String)
            ' A Nothing value is stored as an empty entry, so m_szEntry is never Nothing.
            szValue = If(szValue, String.Empty)
            ' A value with a point is turned back into the implied-decimal digits. For example,
            ' "1.5" with two places becomes CLng(1.5 × 100) = "150". A value without a point is
            ' stored as it stands, so setting "15" then reads back as "0.15".
            If DecimalPlaces > 0 AndAlso Not FreeDecimal AndAlso szValue.Contains(".") AndAlso IsNumeric(szValue) Then
                szValue = CLng(Val(szValue) * Math.Pow(10, DecimalPlaces)).ToString()
            End If
            m_szEntry = szValue
            ShowEntry()
        End Set
    End Property

    ''' <summary>Shows the entry in the display control, as stars for a password.</summary>
    Private Sub ShowEntry()
        Dim objDisplay As Control = TryCast(DisplayControl, Control)
        If objDisplay IsNot Nothing Then
            ' The star count follows the raw entry's length, not Value's. With two implied places,
            ' "150" shows three stars even though Value is "1.50".
            objDisplay.Text = If(Password OrElse Mask = eMaskOptions.Password, New String("*"c, m_szEntry.Length), Value)
        End If
        ' The pad is repainted as well, because a countdown or a key state may change along with
        ' the entry.
        SafeInvalidate()
    End Sub

    Private Function AllowsChar(ByVal szChar As String) As Boolean
        Select Case Mask
            ' A caller must pass a non-empty string, since index 0 is read here; PressKey checks
            ' the length first. A point is allowed under these masks only with FreeDecimal.
            Case eMaskOptions.NumericEntry, eMaskOptions.Currency
                If Not (Char.IsDigit(szChar, 0) OrElse (szChar = "." AndAlso FreeDecimal)) Then Return False
        End Select
        ' Only one point is allowed per entry, under every mask.
        If szChar = "." AndAlso m_szEntry.Contains(".") Then Return False
        ' A MaxEntryLength of 0 means no length limit. Example: with a limit of 4 and "1234"
        ' keyed, the fifth character is refused.
        If MaxEntryLength > 0 AndAlso m_szEntry.Length + szChar.Length > MaxEntryLength Then Return False
        ' This check applies only when the new text would be numeric. Example: with MaxValue 500
        ' and "50" keyed, "1" would make 501 and is refused, while "0" making 500 is allowed.
        If MaxValue > 0 AndAlso IsNumeric(m_szEntry & szChar) AndAlso Val(m_szEntry & szChar) > MaxValue Then Return False
        Return True
    End Function

    ''' <summary>A character typed on a keyboard or read from a device: text is added, Enter, Escape and Back Space act as those keys.</summary>
    Public Sub HandleChar(ByVal szChar As String)
        ' A Nothing string is treated as empty, so nothing is pressed. Each character becomes its
        ' own press, so OnButton fires and the click sounds once per character.
        For Each chKey As Char In If(szChar, String.Empty)
            Select Case chKey
                ' Carriage return acts as Enter, so a scanner that ends its data with CR submits
                ' the entry.
                Case ChrW(13)
                    PressKey(New Keypadkey With {.ButtonType = Keypadkey.enumButtonType.Enter})
                Case ChrW(27)
                    PressKey(New Keypadkey With {.ButtonType = Keypadkey.enumButtonType.Cancel})
                Case ChrW(8)
                    PressKey(New Keypadkey With {.ButtonType = Keypadkey.enumButtonType.BackSpace})
                Case Else
                    ' Other control characters, such as tab or line feed, are dropped without a
                    ' press.
                    If Not Char.IsControl(chKey) Then PressKey(New Keypadkey With {.ButtonType = Keypadkey.enumButtonType.Value, .Text = chKey})
            End Select
        Next
    End Sub

    ''' <summary>A key press from the form's keyboard, handled as HandleChar handles it.</summary>
    Public Sub ProcessKey(ByVal chKey As Char)
        ' The Char widens to a one-character String, so a keyboard key takes the same path as a
        ' device character.
        HandleChar(chKey)
    End Sub
#End Region

#Region "Keys and layouts"
    Private Shared Function CellKey(ByVal iCol As Integer, ByVal iRow As Integer) As String
        ' Column comes first. The key at column 3, row 4 is stored as "3,4", and every lookup must
        ' build its key the same way.
        Return iCol & "," & iRow
    End Function

    ''' <summary>The keys by "column,row".</summary>
    Public Function GetKeys() As Hashtable
        ' This is the pad's own table, not a copy. Changes made through it take effect without a
        ' repaint until something calls SafeInvalidate.
        Return m_objKeys
    End Function

    ''' <summary>
    ''' Puts a key at a column and row (from 1) and gives it back: its colour, type, text, picture,
    ''' width in cells, the letters shown with a digit, the data its press gives, its number, and
    ''' the seconds it stays greyed.
    ''' </summary>
    Public Function InitKey(ByVal iCol As Integer, ByVal iRow As Integer, ByVal objColour As Color, ByVal bVisible As Boolean,
                            ByVal eType As Keypadkey.enumButtonType, ByVal szText As String, Optional ByVal objImage As Image = Nothing,
                            Optional ByVal eImagePos As Theme.ImagePosition = Theme.ImagePosition.Center, Optional ByVal bRepeat As Boolean = False,
                            Optional ByVal iKeyWidth As Integer = 1, Optional ByVal szAbcText As String = "", Optional ByVal objItemData As Object = Nothing,
                            Optional ByVal iButtonNo As Integer = 0, Optional ByVal iEnableAfterSeconds As Integer = 0) As Keypadkey
        ' A width below 1 becomes 1 and a negative delay becomes 0. Theme and text colour are read
        ' now, which is why StartLayout sets ButtonTheme and ForeColor before any keys are added.
        Dim objKey As New Keypadkey With {.Col = iCol, .Row = iRow, .fsThemeColour = objColour, .Visible = bVisible, .ButtonType = eType,
                                          .Text = If(szText, String.Empty), .Image = objImage, .ImagePosition = eImagePos, .Repeat = bRepeat,
                                          .KeyWidth = Math.Max(1, iKeyWidth), .AbcText = If(szAbcText, String.Empty), .m_objItemData = objItemData,
                                          .ButtonNo = iButtonNo, .fsTheme = ButtonTheme, .TextColour = Me.ForeColor,
                                          .m_dtEnableAt = Date.Now.AddSeconds(Math.Max(0, iEnableAfterSeconds))}
        ' If the cell is already taken, the earlier key is replaced. This is how the Enter key is
        ' re-added in InitStandardAlphaLayoutForGivex.
        m_objKeys(CellKey(iCol, iRow)) = objKey
        ' A key put below the last row (a screen's own Cancel and OK under its layout) adds its row to the pad.
        If iRow > Rows Then Rows = iRow
        ' The one-second timer must run so that the greyed key is repainted once its time passes.
        ' The timer stops itself when nothing is left waiting.
        If iEnableAfterSeconds > 0 Then m_objTimer.Start()
        SafeInvalidate()
        Return objKey
    End Function

    Private Function KeyAt(ByVal iCol As Integer, ByVal iRow As Integer) As Keypadkey
        ' An empty cell gives Nothing, which each SetButton… method checks for.
        Return CType(m_objKeys(CellKey(iCol, iRow)), Keypadkey)
    End Function

    Public Sub SetButtonText(ByVal iCol As Integer, ByVal iRow As Integer, ByVal szText As String)
        Dim objKey As Keypadkey = KeyAt(iCol, iRow)
        ' An empty cell is ignored without error, though the pad still repaints.
        If objKey IsNot Nothing Then objKey.Text = If(szText, String.Empty)
        SafeInvalidate()
    End Sub

    Public Sub SetButtonItemData(ByVal iCol As Integer, ByVal iRow As Integer, ByVal objItemData As Object)
        Dim objKey As Keypadkey = KeyAt(iCol, iRow)
        ' No repaint is needed here, because item data is not drawn.
        If objKey IsNot Nothing Then objKey.m_objItemData = objItemData
    End Sub

    Public Sub SetButtonNo(ByVal iCol As Integer, ByVal iRow As Integer, ByVal iButtonNo As Integer)
        Dim objKey As Keypadkey = KeyAt(iCol, iRow)
        If objKey IsNot Nothing Then objKey.ButtonNo = iButtonNo
    End Sub

    ''' <summary>Gives every key of a type the data its press reports (ItemData and ItemData2).</summary>
    Public Sub SetButtonProps(ByVal eType As Keypadkey.enumButtonType, ByVal objItemData As Object, ByVal objItemData2 As Object)
        ' Keys are matched by type, not by cell, so every key of that type gets the same data
        ' objects.
        For Each objKey As Keypadkey In m_objKeys.Values
            If objKey.ButtonType = eType Then
                objKey.m_objItemData = objItemData
                objKey.m_objItemData2 = objItemData2
            End If
        Next
    End Sub

    ''' <summary>No keys and nothing keyed.</summary>
    Public Sub ResetButtons()
        ' Rows and Cols are left as they were. DisplayControl still shows the old text until
        ' ShowEntry runs, which StartLayout does next.
        m_objKeys.Clear()
        m_szEntry = String.Empty
        ResetTimeOut()
        SafeInvalidate()
    End Sub

    ''' <summary>Columns and rows for iButtons keys: the columns set (4 when none) and as many rows as they need.</summary>
    Public Sub FormatRowsCols(ByVal iButtons As Integer)
        ' Example: ten buttons with Cols 0 gives Cols = 4 and Rows = ceiling(10 / 4) = 3. Two
        ' buttons with Cols 3 gives Cols = 2 and Rows = 1. Zero buttons gives one column and one
        ' row.
        If Cols < 1 Then Cols = 4
        Cols = Math.Max(1, Math.Min(Cols, iButtons))
        Rows = Math.Max(1, CInt(Math.Ceiling(iButtons / Cols)))
        SafeInvalidate()
    End Sub

    ''' <summary>Sets what every layout shares: the display, colours, theme, font and beep, and empties the pad.</summary>
    Private Sub StartLayout(ByVal objDisplay As Object, ByVal objButtonColour As Color, ByVal objTextColour As Color, ByVal bBeepDisabled As Boolean,
                            ByVal eTheme As fsButton.Themes, ByVal szFontName As String, ByVal sFontSize As Single, ByVal eFontStyle As FontStyle,
                            ByVal iCols As Integer, ByVal iRows As Integer, Optional ByVal objDisplayTextColour As Color = Nothing)
        ' The table is emptied first, so a layout never keeps keys from the one before.
        ' FreeDecimal, Mask, DecimalPlaces and the entry limits are not reset here, so they carry
        ' over into the new layout.
        ResetButtons()
        DisplayControl = objDisplay
        ' When the optional colour is left out, it is Color.Empty, and the display's colour stays
        ' as it was.
        If Not objDisplayTextColour.IsEmpty AndAlso TypeOf objDisplay Is Control Then CType(objDisplay, Control).ForeColor = objDisplayTextColour
        ' This must be set before any keys are added, because InitKey copies ForeColor into each
        ' key's TextColour.
        Me.ForeColor = objTextColour
        BeepDisabled = bBeepDisabled
        ButtonTheme = eTheme
        FontName = szFontName
        FontSize = sFontSize
        FontStyle = eFontStyle
        Cols = iCols
        Rows = iRows
        ' Stored for AddCharKeys and AddKey, which take the button colour from this field rather
        ' than from a parameter.
        m_objLayoutColour = objButtonColour
        ' Pushes the emptied entry to the display control.
        ShowEntry()
    End Sub
    ''' <summary>
    ''' Only StartLayout sets this, so it holds the colour of the most recent layout.
    ''' </summary>
    Private m_objLayoutColour As Color

    ''' <summary>Adds a row of keys from text: each character a key that types it, from column iFirstCol.</summary>
    Private Sub AddCharKeys(ByVal iRow As Integer, ByVal szChars As String, Optional ByVal iFirstCol As Integer = 1)
        For iChar As Integer = 0 To szChars.Length - 1
            ' Example: "789" in row 1 puts "7" at (1,1), "8" at (2,1) and "9" at (3,1). Each key
            ' is of type Value, so pressing it types its one character.
            InitKey(iFirstCol + iChar, iRow, m_objLayoutColour, True, Keypadkey.enumButtonType.Value, szChars(iChar))
        Next
    End Sub

    Private Sub AddKey(ByVal iCol As Integer, ByVal iRow As Integer, ByVal eType As Keypadkey.enumButtonType, ByVal szText As String, Optional ByVal iWidth As Integer = 1)
        ' Only Back Space keys are made to repeat, so holding one deletes a character every 150 ms
        ' after the first 400 ms.
        InitKey(iCol, iRow, m_objLayoutColour, True, eType, szText, Nothing, Theme.ImagePosition.Center, eType = Keypadkey.enumButtonType.BackSpace, iWidth)
    End Sub

    ''' <summary>The digits 7 8 9 / 4 5 6 / 1 2 3 and, in row 4, szFirst, 0 and Enter.</summary>
    Private Sub AddDigits(ByVal eFirstType As Keypadkey.enumButtonType, ByVal szFirst As String)
        AddCharKeys(1, "789")
        AddCharKeys(2, "456")
        AddCharKeys(3, "123")
        ' Row 4 reads, left to right, eFirstType's key, "0", and Enter.
        AddKey(1, 4, eFirstType, szFirst)
        AddCharKeys(4, "0", 2)
        AddKey(3, 4, Keypadkey.enumButtonType.Enter, "Enter")
    End Sub

    ''' <summary>The number pad: digits, Clear, 0 and Enter, and with bShowQtyKey a Qty key in a fourth column.</summary>
    Public Sub InitStandardLayout(ByVal objDisplay As Object, ByVal objButtonColour As Color, ByVal objTextColour As Color, ByVal bBeepDisabled As Boolean,
                                  ByVal eTheme As fsButton.Themes, ByVal szFontName As String, ByVal sFontSize As Single, ByVal eFontStyle As FontStyle,
                                  ByVal bShowQtyKey As Boolean, Optional ByVal objDisplayTextColour As Color = Nothing)
        ' A fourth column is asked for only when the Qty key needs it.
        StartLayout(objDisplay, objButtonColour, objTextColour, bBeepDisabled, eTheme, szFontName, sFontSize, eFontStyle, If(bShowQtyKey, 4, 3), 4, objDisplayTextColour)
        AddDigits(Keypadkey.enumButtonType.Delete, "Clear")
        ' Qty sits at the top of column 4 and raises OnButtonQuantity.
        If bShowQtyKey Then AddKey(4, 1, Keypadkey.enumButtonType.Quantity, "Qty")
    End Sub

    ''' <summary>The number pad with a Back Space key in a fourth column.</summary>
    Public Sub InitStandardLayoutWithBkSpace(ByVal objDisplay As Object, ByVal objButtonColour As Color, ByVal objTextColour As Color, ByVal bBeepDisabled As Boolean,
                                             ByVal eTheme As fsButton.Themes, ByVal szFontName As String, ByVal sFontSize As Single, ByVal eFontStyle As FontStyle,
                                             ByVal bShowQtyKey As Boolean)
        InitStandardLayout(objDisplay, objButtonColour, objTextColour, bBeepDisabled, eTheme, szFontName, sFontSize, eFontStyle, bShowQtyKey)
        ' Set before the Back Space key is added, because KeyRect places column 4 past the right
        ' edge when Cols is 3.
        Cols = 4
        ' Back Space moves down one row when Qty already holds (4,1).
        AddKey(4, If(bShowQtyKey, 2, 1), Keypadkey.enumButtonType.BackSpace, "<-")
    End Sub

    ''' <summary>The number pad with a decimal point key, the point keyed where it falls.</summary>
    Public Sub InitStandardLayoutWithFreeDecimal(ByVal objDisplay As Object, ByVal objButtonColour As Color, ByVal objTextColour As Color, ByVal bBeepDisabled As Boolean,
                                                 ByVal eTheme As fsButton.Themes, ByVal szFontName As String, ByVal sFontSize As Single, ByVal eFontStyle As FontStyle,
                                                 ByVal bShowQtyKey As Boolean)
        InitStandardLayoutWithBkSpace(objDisplay, objButtonColour, objTextColour, bBeepDisabled, eTheme, szFontName, sFontSize, eFontStyle, bShowQtyKey)
        ' FreeDecimal makes Value return the entry as typed, and lets AllowsChar accept one point
        ' under the numeric masks.
        FreeDecimal = True
        ' The point key goes at column 4, row 3, under Back Space.
        AddCharKeys(3, ".", 4)
    End Sub

    ''' <summary>A money pad: digits, 0, a point and Back Space, with Clear when wanted.</summary>
    Public Sub InitDecimalLayoutWithBkSpace(ByVal objDisplay As Object, ByVal objButtonColour As Color, ByVal objTextColour As Color, ByVal bWantClear As Boolean,
                                            ByVal eTheme As fsButton.Themes, ByVal szFontName As String, ByVal sFontSize As Single, ByVal eFontStyle As FontStyle,
                                            Optional ByVal objDisplayTextColour As Color = Nothing)
        ' The pad's current BeepDisabled is passed on, so this layout keeps whatever beep setting
        ' the pad already has.
        StartLayout(objDisplay, objButtonColour, objTextColour, BeepDisabled, eTheme, szFontName, sFontSize, eFontStyle, 3, 4, objDisplayTextColour)
        FreeDecimal = True
        AddCharKeys(1, "789")
        AddCharKeys(2, "456")
        AddCharKeys(3, "123")
        ' Row 4 is "." at column 1 and "0" at column 2, with Back Space added at column 3.
        AddCharKeys(4, ".0")
        AddKey(3, 4, Keypadkey.enumButtonType.BackSpace, "<-")
        If bWantClear Then
            ' A fourth column is added only for Clear, which goes at column 4, row 1.
            Cols = 4
            AddKey(4, 1, Keypadkey.enumButtonType.Delete, "Clear")
        End If
    End Sub

    ''' <summary>A pad for an IP address: the digits with a point and Back Space.</summary>
    Public Sub InitIPLayout(ByVal objDisplay As Object, ByVal objButtonColour As Color, ByVal objTextColour As Color, ByVal bBeepDisabled As Boolean,
                            ByVal eTheme As fsButton.Themes, ByVal szFontName As String, ByVal sFontSize As Single, ByVal eFontStyle As FontStyle,
                            ByVal bShowQtyKey As Boolean, Optional ByVal objDisplayTextColour As Color = Nothing)
        InitStandardLayout(objDisplay, objButtonColour, objTextColour, bBeepDisabled, eTheme, szFontName, sFontSize, eFontStyle, bShowQtyKey, objDisplayTextColour)
        Cols = 4
        ' The point and Back Space go down column 4, shifted one row down when Qty takes row 1.
        ' Without Qty they sit at (4,1) and (4,2).
        AddCharKeys(If(bShowQtyKey, 2, 1), ".", 4)
        AddKey(4, If(bShowQtyKey, 3, 2), Keypadkey.enumButtonType.BackSpace, "<-")
        m_szEntry = String.Empty
    End Sub

    ''' <summary>The number pad with a key of the screen's own (szUserKeyText) in a fourth column.</summary>
    Public Sub InitUserKeyLayout(ByVal objDisplay As Object, ByVal objButtonColour As Color, ByVal objTextColour As Color, ByVal bBeepDisabled As Boolean,
                                 ByVal eTheme As fsButton.Themes, ByVal szFontName As String, ByVal sFontSize As Single, ByVal eFontStyle As FontStyle,
                                 ByVal szUserKeyText As String, Optional ByVal objDisplayTextColour As Color = Nothing)
        InitStandardLayout(objDisplay, objButtonColour, objTextColour, bBeepDisabled, eTheme, szFontName, sFontSize, eFontStyle, False, objDisplayTextColour)
        Cols = 4
        ' The user key raises OnButtonUserKey, so the screen decides what it does.
        AddKey(4, 1, Keypadkey.enumButtonType.UserKey, szUserKeyText)
    End Sub

    ''' <summary>The letters A to Z with the digits, Clear (or Back Space when bESCIsBackSpace) and Enter, 10 keys across.</summary>
    Public Sub InitStandardAlphaLayout(ByVal objDisplay As Object, ByVal objButtonColour As Color, ByVal objTextColour As Color, ByVal bBeepDisabled As Boolean,
                                       ByVal eTheme As fsButton.Themes, ByVal szFontName As String, ByVal sFontSize As Single, ByVal eFontStyle As FontStyle,
                                       ByVal bESCIsBackSpace As Boolean)
        ' The grid is 10 columns by 4 rows. Row 1 holds the digits, rows 2 and 3 hold A–T, and row
        ' 4 holds U–Z in columns 1 to 6.
        StartLayout(objDisplay, objButtonColour, objTextColour, bBeepDisabled, eTheme, szFontName, sFontSize, eFontStyle, 10, 4)
        AddCharKeys(1, "1234567890")
        AddCharKeys(2, "ABCDEFGHIJ")
        AddCharKeys(3, "KLMNOPQRST")
        AddCharKeys(4, "UVWXYZ")
        ' Column 7 of row 4 holds either Back Space or Clear, depending on bESCIsBackSpace.
        If bESCIsBackSpace Then AddKey(7, 4, Keypadkey.enumButtonType.BackSpace, "<-") Else AddKey(7, 4, Keypadkey.enumButtonType.Delete, "Clear")
        ' Enter starts at column 9 and is two cells wide, so it covers columns 9 and 10. Column 8
        ' stays empty unless a variant fills it.
        AddKey(9, 4, Keypadkey.enumButtonType.Enter, "Enter", 2)
    End Sub

    ''' <summary>The letters with Back Space.</summary>
    Public Sub InitStandardAlphaLayoutWithBKSpace(ByVal objDisplay As Object, ByVal objButtonColour As Color, ByVal objTextColour As Color, ByVal bBeepDisabled As Boolean,
                                                  ByVal eTheme As fsButton.Themes, ByVal szFontName As String, ByVal sFontSize As Single, ByVal eFontStyle As FontStyle)
        InitStandardAlphaLayout(objDisplay, objButtonColour, objTextColour, bBeepDisabled, eTheme, szFontName, sFontSize, eFontStyle, True)
        ' Clear fills the empty column 8 next to Back Space in column 7.
        AddKey(8, 4, Keypadkey.enumButtonType.Delete, "Clear")
    End Sub

    ''' <summary>The letters with Back Space and a space bar.</summary>
    Public Sub InitStandardAlphaLayoutWithBKSpaceAndSpaceBar(ByVal objDisplay As Object, ByVal objButtonColour As Color, ByVal objTextColour As Color, ByVal bBeepDisabled As Boolean,
                                                             ByVal eTheme As fsButton.Themes, ByVal szFontName As String, ByVal sFontSize As Single, ByVal eFontStyle As FontStyle)
        InitStandardAlphaLayoutWithBKSpace(objDisplay, objButtonColour, objTextColour, bBeepDisabled, eTheme, szFontName, sFontSize, eFontStyle)
        ' Rows is set before the space bar is added. InitKey would also raise it to 5 on its own.
        Rows = 5
        ' The space bar spans all 10 columns of row 5, and pressing it types a space.
        AddKey(1, 5, Keypadkey.enumButtonType.eBtnTypeSPACE, "Space", 10)
    End Sub

    ''' <summary>The letters and digits with a dash, as gift card codes are written, and Back Space.</summary>
    Public Sub InitStandardAlphaLayoutForGivex(ByVal objDisplay As Object, ByVal objButtonColour As Color, ByVal objTextColour As Color, ByVal bBeepDisabled As Boolean,
                                               ByVal eTheme As fsButton.Themes, ByVal szFontName As String, ByVal sFontSize As Single, ByVal eFontStyle As FontStyle)
        InitStandardAlphaLayoutWithBKSpace(objDisplay, objButtonColour, objTextColour, bBeepDisabled, eTheme, szFontName, sFontSize, eFontStyle)
        ' The dash takes column 10, the second cell of the two-wide Enter key.
        AddCharKeys(4, "-", 10)
        ' Enter is re-added at the same cell with width 1, which replaces the two-wide key so it
        ' no longer covers the dash.
        AddKey(9, 4, Keypadkey.enumButtonType.Enter, "Enter")
    End Sub

    ''' <summary>A full keyboard: digits, the letters in QWERTY rows, punctuation, Back Space, Clear, Enter and a space bar.</summary>
    Public Sub InitFullKeyboard(ByVal objDisplay As Object, ByVal objButtonColour As Color, ByVal objTextColour As Color, ByVal bBeepDisabled As Boolean,
                                ByVal eTheme As fsButton.Themes, ByVal szFontName As String, ByVal sFontSize As Single, ByVal eFontStyle As FontStyle)
        ' The grid is 11 columns by 5 rows. Column 11 holds Back Space, Enter and Clear in rows 1,
        ' 3 and 4.
        StartLayout(objDisplay, objButtonColour, objTextColour, bBeepDisabled, eTheme, szFontName, sFontSize, eFontStyle, 11, 5)
        AddCharKeys(1, "1234567890")
        AddKey(11, 1, Keypadkey.enumButtonType.BackSpace, "<-")
        AddCharKeys(2, "QWERTYUIOP-")
        ' Row 3 has ten characters, so Enter fits at column 11.
        AddCharKeys(3, "ASDFGHJKL@")
        AddKey(11, 3, Keypadkey.enumButtonType.Enter, "Enter")
        AddCharKeys(4, "ZXCVBNM,./")
        AddKey(11, 4, Keypadkey.enumButtonType.Delete, "Clear")
        ' The space bar starts at column 2 and is nine cells wide, covering columns 2 to 10 of row
        ' 5.
        AddKey(2, 5, Keypadkey.enumButtonType.eBtnTypeSPACE, "Space", 9)
    End Sub
#End Region

#Region "Time out, updates and memory"
    ''' <summary>The key at iCol, iRow counts down iTimeOut seconds on its face and is pressed when it gets to 0.</summary>
    Public Sub TimeoutButton(ByVal iCol As Integer, ByVal iRow As Integer, ByVal iTimeOut As Integer)
        ' Only one key can count down at a time. If the cell is empty, the countdown is stored but
        ' the timer is not started.
        m_objTimeOutKey = KeyAt(iCol, iRow)
        m_iTimeOutLeft = iTimeOut
        ' Example: iTimeOut 5 shows "(5)" on the key, counts down once a second, and presses the
        ' key on about the fifth tick. A value of 0 or less presses the key on the first tick.
        If m_objTimeOutKey IsNot Nothing Then m_objTimer.Start()
        SafeInvalidate()
    End Sub

    Public Sub ResetTimeOut()
        ' PressKey calls this, so any press, including one from HandleChar, stops the countdown.
        m_objTimeOutKey = Nothing
        m_iTimeOutLeft = 0
        SafeInvalidate()
    End Sub

    Private Sub m_objTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_objTimer.Tick
        ' This is checked on every tick, so the timer keeps running while any key is still greyed.
        Dim bWaiting As Boolean = m_objKeys.Values.Cast(Of Keypadkey).Any(Function(k) k.m_dtEnableAt > Date.Now)
        If m_objTimeOutKey IsNot Nothing Then
            m_iTimeOutLeft -= 1
            If m_iTimeOutLeft <= 0 Then
                Dim objKey As Keypadkey = m_objTimeOutKey
                ' The countdown is cleared before the press, so the key is pressed only once.
                ' PressKey's own ResetTimeOut then finds nothing to clear.
                ResetTimeOut()
                PressKey(objKey)
            End If
        End If
        ' The timer stops only when there is no countdown and no key waiting to be enabled.
        ' InitKey and TimeoutButton start it again when needed.
        If m_objTimeOutKey Is Nothing AndAlso Not bWaiting Then m_objTimer.Stop()
        ' Repaints every tick, which updates the count shown on the key and ungreys a key whose
        ' time has passed.
        SafeInvalidate()
    End Sub

    ''' <summary>Stops redrawing while many keys are changed; ResumeUpdate draws them.</summary>
    Public Sub SuspendUpdate()
        m_iSuspend += 1
    End Sub

    Public Sub ResumeUpdate()
        ' The counter never goes below 0, so an extra ResumeUpdate does no harm. Calls must still
        ' pair up, or repaints stay held back.
        m_iSuspend = Math.Max(0, m_iSuspend - 1)
        SafeInvalidate()
    End Sub

    Public Sub SafeInvalidate()
        ' While any suspension is open, nothing repaints. ResumeUpdate catches up on the last
        ' release.
        If m_iSuspend = 0 Then InvalidateSafely(Me)
    End Sub

#End Region

#Region "Drawing and pressing"
    Private Function KeyRect(ByVal objKey As Keypadkey) As Rectangle
        ' Cells divide the client area evenly by Cols and Rows. Keys in columns beyond Cols fall
        ' outside the control.
        Dim dWidth As Double = Me.ClientSize.Width / Math.Max(1, Cols)
        Dim dHeight As Double = Me.ClientSize.Height / Math.Max(1, Rows)
        ' The gap is the larger of ButtonPadding and Keygap, and it is taken off every side of the
        ' key.
        Dim iGap As Integer = Math.Max(ButtonPadding, Keygap)
        ' Example: a 300 × 200 client with 3 columns and 4 rows makes cells 100 × 50. The key at
        ' column 2, row 1 with a gap of 2 gets x = 102, y = 2, width 96 and height 46. A two-wide
        ' key gets width 196.
        Return New Rectangle(CInt((objKey.Col - 1) * dWidth) + iGap, CInt((objKey.Row - 1) * dHeight) + iGap,
                             Math.Max(1, CInt(objKey.KeyWidth * dWidth) - 2 * iGap), Math.Max(1, CInt(dHeight) - 2 * iGap))
    End Function

    Protected Overrides Sub DrawControl(ByVal g As Graphics)
        ' A fully transparent BackColor is painted as SystemColors.Control.
        g.Clear(If(Me.BackColor.A = 0, SystemColors.Control, Me.BackColor))
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        ' FontName and FontSize fall back to the control's own font when they are not set.
        Dim objFont As Font = cFonts.SharedFont(If(FontName, Me.Font.Name), If(FontSize > 0, FontSize, Me.Font.Size), FontStyle)
        ' The small font, used for AbcText and TopLeftText, is 60% of the main size but never
        ' below 6 points.
        Dim objSmall As Font = cFonts.SharedFont(objFont.Name, Math.Max(6, objFont.Size * 0.6F), FontStyle.Regular)
        Using objFormat As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
            For Each objKey As Keypadkey In m_objKeys.Values
                If Not objKey.Visible Then Continue For
                Dim objRect As Rectangle = KeyRect(objKey)
                Dim objColour As Color = If(TypeOf objKey.fsThemeColour Is Color, CType(objKey.fsThemeColour, Color), SystemColors.ControlLight)
                ' A held key, or a stay-down key that is down, is drawn darker.
                If objKey Is m_objPressed OrElse objKey.m_bDown Then objColour = OpacityMix(objColour, Color.Black, 30)
                Dim bEnabled As Boolean = objKey.m_dtEnableAt <= Date.Now
                ' A key whose enable time has not come is mixed toward grey and gets dim grey
                ' text. OnMouseDown also refuses it.
                If Not bEnabled Then objColour = OpacityMix(objColour, Color.Gray, 60)
                Using objBrush As New SolidBrush(objColour), objText As New SolidBrush(If(bEnabled, objKey.TextColour, Color.DimGray))
                    FillRoundedRectangle(objBrush, 5, objRect, g)
                    Dim objTextRect As Rectangle = objRect
                    If objKey.Image IsNot Nothing Then
                        Dim objImageRect As Rectangle = objRect
                        If objKey.Text.Length > 0 Then
                            ' With both an image and text, the image takes the top two-thirds of
                            ' the key and the text takes the bottom third. An image without text
                            ' fills the whole key.
                            objImageRect.Height = objRect.Height * 2 \ 3
                            objTextRect = New Rectangle(objRect.Left, objImageRect.Bottom, objRect.Width, objRect.Height - objImageRect.Height)
                        End If
                        DrawImageScale(objKey.Image, objImageRect, g)
                    End If
                    Dim szText As String = objKey.Text
                    ' The counting key shows its seconds left. For example, "OK" with three
                    ' seconds left is drawn as "OK (3)".
                    If objKey Is m_objTimeOutKey Then szText &= " (" & m_iTimeOutLeft & ")"
                    g.DrawString(szText, objFont, objText, objTextRect, objFormat)
                    If WantABCText AndAlso objKey.AbcText.Length > 0 Then
                        objFormat.LineAlignment = StringAlignment.Near
                        g.DrawString(objKey.AbcText, objSmall, objText, objRect, objFormat)
                        ' The shared format is set back to centred so the keys drawn after this
                        ' one stay centred.
                        objFormat.LineAlignment = StringAlignment.Center
                    End If
                    If objKey.TopLeftText.Length > 0 Then
                        g.DrawString(objKey.TopLeftText, objSmall, objText, objRect.Location)
                    End If
                End Using
            Next
        End Using
    End Sub

    Private Function HitKey(ByVal objPoint As Point) As Keypadkey
        For Each objKey As Keypadkey In m_objKeys.Values
            ' Hidden keys cannot be hit, and neither can the gaps between keys. The first key
            ' found in the table whose rect holds the point wins.
            If objKey.Visible AndAlso KeyRect(objKey).Contains(objPoint) Then Return objKey
        Next
        Return Nothing
    End Function

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        If MouseEventsDisabled Then Exit Sub
        m_objPressed = HitKey(e.Location)
        ' A greyed key is not held and can't be pressed.
        If m_objPressed IsNot Nothing AndAlso m_objPressed.m_dtEnableAt > Date.Now Then m_objPressed = Nothing
        If m_objPressed IsNot Nothing AndAlso m_objPressed.Repeat Then
            ' The first repeat comes after 400 ms, even if an earlier hold had shortened the
            ' interval.
            m_objRepeatTimer.Interval = 400
            m_objRepeatTimer.Start()
        End If
        SafeInvalidate()
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        ' The repeat timer stops before anything else, so no repeat press can follow the release.
        m_objRepeatTimer.Stop()
        Dim objKey As Keypadkey = m_objPressed
        ' The held key is cleared before the press, so the repaint shows it up again.
        m_objPressed = Nothing
        SafeInvalidate()
        ' The key is pressed only if the mouse is released over the same key it went down on, so
        ' sliding off a key cancels the press. A held repeat key gets this one last press as well.
        If objKey IsNot Nothing AndAlso objKey Is HitKey(e.Location) Then PressKey(objKey)
    End Sub

    Private Sub m_objRepeatTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_objRepeatTimer.Tick
        ' After the first delay, repeats come every 150 ms. Example: holding Back Space for one
        ' second deletes at 400, 550, 700, 850 and 1000 ms, and once more on release.
        m_objRepeatTimer.Interval = 150
        If m_objPressed Is Nothing Then m_objRepeatTimer.Stop() Else PressKey(m_objPressed)
    End Sub

    ''' <summary>
    ''' What a key does: OnButton first (the screen may cancel), then text keys type, Clear and
    ''' Back Space edit, and Enter (its text the entry, as Value gives it), OK, Cancel, Qty and the user key
    ''' raise their own events.
    ''' </summary>
    Private Sub PressKey(ByVal objKey As Keypadkey)
        ' The click and the countdown reset happen before OnButton, so they happen even when a
        ' handler cancels the press.
        If Not BeepDisabled Then Sounds.KeyClick()
        ResetTimeOut()
        Dim objArgs As New KeypadEventArgs With {.KeyType = objKey.ButtonType, .Text = objKey.Text, .ItemData = objKey.m_objItemData,
                                                 .Col = objKey.Col, .Row = objKey.Row, .ButtonNo = objKey.ButtonNo}
        ' With EnableRaisingEvents off, no event is raised, but keys still edit the entry.
        If EnableRaisingEvents Then RaiseEvent OnButton(Me, objArgs)
        If objArgs.Cancel Then Exit Sub
        Select Case objKey.ButtonType
            Case Keypadkey.enumButtonType.Value, Keypadkey.enumButtonType.PRINTABLE, Keypadkey.enumButtonType.KEY0, Keypadkey.enumButtonType.KEY1,
                 Keypadkey.enumButtonType.KEY2, Keypadkey.enumButtonType.KEY3, Keypadkey.enumButtonType.KEY4, Keypadkey.enumButtonType.KEY5,
                 Keypadkey.enumButtonType.KEY6, Keypadkey.enumButtonType.KEY7, Keypadkey.enumButtonType.KEY8, Keypadkey.enumButtonType.KEY9,
                 Keypadkey.enumButtonType.eBtnTypeSPACE
                Dim szChar As String = If(objKey.ButtonType = Keypadkey.enumButtonType.eBtnTypeSPACE, " ", objKey.Text)
                ' AllowsChar applies the mask, the single point, the length limit and MaxValue. A
                ' refused character changes nothing and is not redisplayed.
                If szChar.Length > 0 AndAlso AllowsChar(szChar) Then
                    m_szEntry &= szChar
                    ShowEntry()
                End If
            Case Keypadkey.enumButtonType.Delete, Keypadkey.enumButtonType.eBtnTypeCLEAR
                m_szEntry = String.Empty
                ShowEntry()
            Case Keypadkey.enumButtonType.BackSpace
                ' Back Space on an empty entry leaves it empty.
                If m_szEntry.Length > 0 Then m_szEntry = m_szEntry.Substring(0, m_szEntry.Length - 1)
                ShowEntry()
            Case Keypadkey.enumButtonType.Enter, Keypadkey.enumButtonType.eBtnTypeENTER
                ' The handler gets the scaled entry, for example "1.50" rather than "150". The
                ' entry itself is not cleared after Enter.
                objArgs.Text = Value
                ' MinEntryLength is compared with the raw entry's length. A shorter entry raises
                ' no Enter event, though OnButton has already fired.
                If m_szEntry.Length >= MinEntryLength AndAlso EnableRaisingEvents Then RaiseEvent OnButtonEnter(Me, objArgs)
            Case Keypadkey.enumButtonType.Ok
                If EnableRaisingEvents Then RaiseEvent OnButtonOK(Me, objArgs)
            Case Keypadkey.enumButtonType.Cancel, Keypadkey.enumButtonType.eBtnTypeESC
                objArgs.CancelEventRaised = True
                If EnableRaisingEvents Then RaiseEvent OnButtonCancel(Me, objArgs)
            Case Keypadkey.enumButtonType.Quantity
                If EnableRaisingEvents Then RaiseEvent OnButtonQuantity(Me, objArgs)
            Case Keypadkey.enumButtonType.UserKey, Keypadkey.enumButtonType.NoCursorSetUserKey
                If EnableRaisingEvents Then RaiseEvent OnButtonUserKey(Me, objArgs)
            Case Keypadkey.enumButtonType.ssButton_StayDown
                ' A stay-down key toggles its state on each press and raises only OnButton.
                objKey.m_bDown = Not objKey.m_bDown
                SafeInvalidate()
        End Select
    End Sub
#End Region
End Class
