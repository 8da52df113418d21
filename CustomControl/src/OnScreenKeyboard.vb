''' <summary>
''' A touch keyboard drawn as rows of keys: a top row of the arrows when ArrowKeys is on, the two
''' user keys (columns 4 and 5) and back space, then the digits, the letters,
''' enter, caps lock and the space bar. A key pressed raises OnButton, types into FocusControl (a
''' text box is edited directly, any other control gets the key sent to it), then AfterOnButton;
''' enter on a single-line entry raises OnButtonEnter instead of typing. Key(row, col) gives a key
''' so a screen can widen or hide it (m_dKeyOffsetWidth, in key widths; 0 hides it).
''' </summary>
Public Class OnScreenKeyboard
    Inherits UserControl
    Public Enum KeyTypes
        Normal
    End Enum

    Public Enum eKeyTypes
        eNormal
        eESC
        eSelectAll
        ETBackSpace
        eEnter
        eCapsLock
        eSpace
        eLeftArrow
        eRightArrow
        ' The two user keys: the screens name the first eUserDefined1 or eESC, the second eSelectAll
        ' (a screen's ESC and Select All are its user keys, which do only what the screen does with
        ' them, so the top row's own escape and select all places, columns 0 and 1, stay hidden).
        eUserDefined1 = eESC
        eUserKey2 = eSelectAll
    End Enum

    Public Class OnButtonEventArgs
        Inherits EventArgs
        Public Property ButtonKey As sKeyDef
    End Class

    Public Class sKeyDef
        Public m_eKeyType As eKeyTypes
        Public m_szKeyText As String = String.Empty
        ''' <summary>The characters typed without and with caps lock.</summary>
        Public m_szChar As String = String.Empty
        Public m_szShiftChar As String = String.Empty
        ''' <summary>The key's width in key widths; 0 hides it.</summary>
        Public m_dKeyOffsetWidth As Double = 1

        ''' <summary>True for the keys the screen defines itself (the user keys), not letters or editing keys.</summary>
        Public ReadOnly Property IsUserKey As Boolean
            Get
                Return m_eKeyType = eKeyTypes.eUserDefined1 OrElse m_eKeyType = eKeyTypes.eUserKey2
            End Get
        End Property
    End Class

    Public Event AfterOnButton(ByVal sender As Object, ByVal e As OnButtonEventArgs)
    Public Event OnButton(ByVal sender As Object, ByVal e As OnButtonEventArgs)
    Public Event OnButtonEnter(ByVal sender As Object, ByVal e As OnButtonEventArgs)

    Public Property ArrowKeys As Boolean
    Public Property BeepDisabled As Boolean
    Public Property ButtonColour As Color = Color.LightGray
    Public Property ButtonTheme As fsButton.Themes
    Public Property CapsLock As Boolean
    Public Property DontShiftNumbers As Boolean
    Public Property FocusControl As Object
    Public Property FocusHandle As Object
    Public Property KeyPadding As Integer = 2
    Public Property MainWindowHandle As Long
    Public Property MaxChars As Long
    Public Property MultiLine As Boolean
    Public Property ShowCaps As Boolean = True
    Public Property SuspendPaint As Boolean
    Private m_arrRows As New List(Of List(Of sKeyDef))

    Public Sub New()
        Me.DoubleBuffered = True
        AddRow(New sKeyDef With {.m_eKeyType = eKeyTypes.eESC, .m_szKeyText = "Esc", .m_dKeyOffsetWidth = 0},
               New sKeyDef With {.m_eKeyType = eKeyTypes.eSelectAll, .m_szKeyText = "Select All", .m_dKeyOffsetWidth = 0},
               New sKeyDef With {.m_eKeyType = eKeyTypes.eLeftArrow, .m_szKeyText = "<", .m_dKeyOffsetWidth = 1.2},
               New sKeyDef With {.m_eKeyType = eKeyTypes.eRightArrow, .m_szKeyText = ">", .m_dKeyOffsetWidth = 1.2},
               New sKeyDef With {.m_eKeyType = eKeyTypes.eUserDefined1, .m_dKeyOffsetWidth = 1.5},
               New sKeyDef With {.m_eKeyType = eKeyTypes.eUserKey2, .m_dKeyOffsetWidth = 1.5},
               New sKeyDef With {.m_eKeyType = eKeyTypes.ETBackSpace, .m_szKeyText = "Back Space", .m_dKeyOffsetWidth = 2.2})
        AddCharRow("1234567890", "!""£$%^&*()", 1)
        AddCharRow("qwertyuiop", "QWERTYUIOP", 1)
        AddCharRow("asdfghjkl", "ASDFGHJKL", 1)
        m_arrRows(3).Add(New sKeyDef With {.m_eKeyType = eKeyTypes.eEnter, .m_szKeyText = "Enter"})
        AddRow(New sKeyDef With {.m_eKeyType = eKeyTypes.eCapsLock, .m_szKeyText = "Caps"})
        For Each chKey As Char In "zxcvbnm,.@"
            m_arrRows(4).Add(New sKeyDef With {.m_szKeyText = chKey, .m_szChar = chKey, .m_szShiftChar = Char.ToUpper(chKey), .m_dKeyOffsetWidth = 0.9})
        Next
        AddCharRow("-_", "-_", 1)
        m_arrRows(5).Add(New sKeyDef With {.m_eKeyType = eKeyTypes.eSpace, .m_szKeyText = " ", .m_szChar = " ", .m_szShiftChar = " ", .m_dKeyOffsetWidth = 6})
        For Each chKey As Char In "'/"
            m_arrRows(5).Add(New sKeyDef With {.m_szKeyText = chKey, .m_szChar = chKey, .m_szShiftChar = chKey})
        Next
    End Sub

    Private Sub AddRow(ByVal ParamArray arrKeys() As sKeyDef)
        m_arrRows.Add(New List(Of sKeyDef)(arrKeys))
    End Sub

    Private Sub AddCharRow(ByVal szChars As String, ByVal szShiftChars As String, ByVal dWidth As Double)
        AddRow()
        For iChar As Integer = 0 To szChars.Length - 1
            m_arrRows(m_arrRows.Count - 1).Add(New sKeyDef With {.m_szKeyText = szChars(iChar), .m_szChar = szChars(iChar), .m_szShiftChar = szShiftChars(iChar), .m_dKeyOffsetWidth = dWidth})
        Next
    End Sub

    Public Property UserKey1 As String
        Get
            Return m_arrRows(0)(4).m_szKeyText
        End Get
        Set(ByVal szValue As String)
            m_arrRows(0)(4).m_szKeyText = If(szValue, String.Empty)
            Invalidate()
        End Set
    End Property

    Public Property UserKey2 As String
        Get
            Return m_arrRows(0)(5).m_szKeyText
        End Get
        Set(ByVal szValue As String)
            m_arrRows(0)(5).m_szKeyText = If(szValue, String.Empty)
            Invalidate()
        End Set
    End Property

    ''' <summary>The key at column iCol of row iRow (both from 0; row 0 is the editing keys).</summary>
    Public Function Key(ByVal iRow As Integer, ByVal iCol As Integer) As sKeyDef
        Invalidate()
        Return m_arrRows(iRow)(iCol)
    End Function

    ''' <summary>Shows the arrow keys, which move the caret in the entry.</summary>
    Public Sub EnableArrows()
        ArrowKeys = True
        Invalidate()
    End Sub

    ''' <summary>
    ''' Types szKeys into the focus control (or whatever has the focus) as if keyed: text as it
    ''' is, and the key names of SendKeys in braces, such as {ENTER}.
    ''' </summary>
    Public Sub DoKeySim(ByVal szKeys As String)
        If String.IsNullOrEmpty(szKeys) Then Exit Sub
        Dim objControl As Control = TryCast(FocusControl, Control)
        If objControl IsNot Nothing AndAlso objControl.CanFocus Then objControl.Focus()
        If szKeys.StartsWith("{") AndAlso szKeys.EndsWith("}") Then
            SendKeys.SendWait(szKeys)
        Else
            SendKeys.SendWait(System.Text.RegularExpressions.Regex.Replace(szKeys, "[+^%~(){}\[\]]", "{$0}"))
        End If
    End Sub

    Private Function KeyWidth(ByVal objKey As sKeyDef) As Double
        If objKey.m_eKeyType = eKeyTypes.eLeftArrow OrElse objKey.m_eKeyType = eKeyTypes.eRightArrow Then
            If Not ArrowKeys Then Return 0
        End If
        If objKey.m_eKeyType = eKeyTypes.eCapsLock AndAlso Not ShowCaps Then Return 0
        If objKey.IsUserKey AndAlso objKey.m_szKeyText.Length = 0 Then Return 0
        Return Math.Max(0, objKey.m_dKeyOffsetWidth)
    End Function

    ''' <summary>Each shown key with its rectangle; a key width is a tenth of the control's width.</summary>
    Private Function KeyRects() As List(Of KeyValuePair(Of sKeyDef, Rectangle))
        Dim arrRects As New List(Of KeyValuePair(Of sKeyDef, Rectangle))
        Dim dUnit As Double = Me.ClientSize.Width / 10.0
        Dim iHeight As Integer = Me.ClientSize.Height \ m_arrRows.Count
        For iRow As Integer = 0 To m_arrRows.Count - 1
            Dim dLeft As Double = 0
            For Each objKey As sKeyDef In m_arrRows(iRow)
                Dim dWidth As Double = KeyWidth(objKey) * dUnit
                If dWidth > 0 Then
                    arrRects.Add(New KeyValuePair(Of sKeyDef, Rectangle)(objKey, New Rectangle(CInt(dLeft) + KeyPadding, iRow * iHeight + KeyPadding,
                                                                                               Math.Max(1, CInt(dWidth) - 2 * KeyPadding), Math.Max(1, iHeight - 2 * KeyPadding))))
                End If
                dLeft += dWidth
            Next
        Next
        Return arrRects
    End Function

    Private Function KeyLabel(ByVal objKey As sKeyDef) As String
        If objKey.m_szChar.Length = 0 OrElse objKey.m_eKeyType = eKeyTypes.eSpace Then Return objKey.m_szKeyText
        Return If(Shifted(objKey), objKey.m_szShiftChar, objKey.m_szChar)
    End Function

    Private Function Shifted(ByVal objKey As sKeyDef) As Boolean
        Return CapsLock AndAlso Not (DontShiftNumbers AndAlso Char.IsDigit(objKey.m_szChar, 0))
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        If SuspendPaint Then Exit Sub
        MyBase.OnPaint(e)
        Using objFormat As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center},
              objKeyBrush As New SolidBrush(ButtonColour), objDownBrush As New SolidBrush(OpacityMix(ButtonColour, Color.Black, 30)),
              objTextBrush As New SolidBrush(Me.ForeColor)
            For Each objPair As KeyValuePair(Of sKeyDef, Rectangle) In KeyRects()
                Dim bDown As Boolean = objPair.Key.m_eKeyType = eKeyTypes.eCapsLock AndAlso CapsLock
                FillRoundedRectangle(If(bDown, objDownBrush, objKeyBrush), 4, objPair.Value, e.Graphics)
                e.Graphics.DrawString(KeyLabel(objPair.Key), Me.Font, objTextBrush, objPair.Value, objFormat)
            Next
        End Using
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        For Each objPair As KeyValuePair(Of sKeyDef, Rectangle) In KeyRects()
            If objPair.Value.Contains(e.Location) Then
                PressKey(objPair.Key)
                Exit For
            End If
        Next
    End Sub

    Private Sub PressKey(ByVal objKey As sKeyDef)
        If Not BeepDisabled Then Sounds.KeyClick()
        Dim objArgs As New OnButtonEventArgs With {.ButtonKey = objKey}
        RaiseEvent OnButton(Me, objArgs)
        Dim objBox As TextBoxBase = If(TypeOf FocusControl Is InputBox, CType(FocusControl, InputBox).EntryBox, TryCast(FocusControl, TextBoxBase))
        Select Case objKey.m_eKeyType
            Case eKeyTypes.eCapsLock
                CapsLock = Not CapsLock
                Invalidate()
            Case eKeyTypes.eEnter
                If MultiLine AndAlso objBox IsNot Nothing Then
                    TypeText(objBox, vbCrLf)
                Else
                    RaiseEvent OnButtonEnter(Me, objArgs)
                End If
            Case eKeyTypes.eNormal, eKeyTypes.eSpace
                If objBox IsNot Nothing Then
                    TypeText(objBox, If(Shifted(objKey), objKey.m_szShiftChar, objKey.m_szChar))
                ElseIf FocusControl IsNot Nothing Then
                    DoKeySim(If(Shifted(objKey), objKey.m_szShiftChar, objKey.m_szChar))
                End If
            Case eKeyTypes.ETBackSpace
                If objBox IsNot Nothing Then
                    If objBox.SelectionLength = 0 AndAlso objBox.SelectionStart > 0 Then objBox.Select(objBox.SelectionStart - 1, 1)
                    objBox.SelectedText = String.Empty
                ElseIf FocusControl IsNot Nothing Then
                    DoKeySim("{BACKSPACE}")
                End If
            Case eKeyTypes.eLeftArrow, eKeyTypes.eRightArrow
                If objBox IsNot Nothing Then
                    Dim iPos As Integer = objBox.SelectionStart + If(objKey.m_eKeyType = eKeyTypes.eLeftArrow, -1, 1)
                    objBox.Select(Math.Max(0, Math.Min(objBox.TextLength, iPos)), 0)
                ElseIf FocusControl IsNot Nothing Then
                    DoKeySim(If(objKey.m_eKeyType = eKeyTypes.eLeftArrow, "{LEFT}", "{RIGHT}"))
                End If
        End Select
        RaiseEvent AfterOnButton(Me, objArgs)
    End Sub

    ''' <summary>Types text at the caret of a text box, keeping within MaxChars when it is set.</summary>
    Private Sub TypeText(ByVal objBox As TextBoxBase, ByVal szText As String)
        If MaxChars > 0 AndAlso objBox.TextLength - objBox.SelectionLength + szText.Length > MaxChars Then Exit Sub
        objBox.SelectedText = szText
    End Sub
End Class
