' A keypad entry dialog: the constructors build the key layout of KeyPadControl1, which shows its
' value in lblDisplay, and keyboard keys are forwarded to the same control. Enter or OK stores the
' keypad value in ReturnString and closes the form with DialogResult OK, while Cancel stores "0"
' and closes it with DialogResult Cancel. Callers read the result through Text once the dialog
' closes. Decimal places and entry length limits are passed straight through to the keypad
' control.
Imports EposDatabase
Imports EposDatabase.cECRRec

Public Class frmOciusEntry

    ''' <summary>
    ''' Backing fields for MaxEntryLength and MinEntryLength; each setter also copies its value to
    ''' the keypad control.
    ''' </summary>
    Private m_iMaxStringLen As Integer, m_iMinStringLen As Integer
    Private m_ButtonColour As Color
    ''' <summary>
    ''' Only the two-argument constructor sets this, before InitKeyLayout runs; the parameterless
    ''' constructor leaves it False, so the standard layout is built. Changing it later does not
    ''' rebuild the keys.
    ''' </summary>
    Private m_bAlphaMode As Boolean

    Public Property DecimalPlaces() As Integer
        Get
            Return KeyPadControl1.DecimalPlaces
        End Get
        Set(ByVal value As Integer)
            KeyPadControl1.DecimalPlaces = value
        End Set
    End Property

    Public Sub SetValue(ByVal szVal As String)
        KeyPadControl1.Value = szVal
    End Sub

    ''' <summary>
    ''' The getter returns ReturnString rather than the caption, so after ShowDialog it gives the
    ''' entered value, or "0" after a cancel.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return ReturnString
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
            ' KeyPadControl1 is Nothing until InitializeComponent has created it. When it exists,
            ' setting Text also preloads the keypad with the same string.
            If value IsNot Nothing AndAlso KeyPadControl1 IsNot Nothing Then
                KeyPadControl1.Value = value
            End If
        End Set
    End Property

    Private Sub KeyPadControl1_OnButton(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton
        ResetActivity()

    End Sub

    Private Sub KeyPadControl1_OnButtonCancel(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonCancel
        ' "0" is also a value the user could enter, so callers must check DialogResult to tell a
        ' cancel apart.
        ReturnString = "0"
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub KeyPadControl1_OnButtonEnter(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonEnter
        ' DialogResult is set before Close so that ShowDialog returns OK to the caller.
        DialogResult = System.Windows.Forms.DialogResult.OK
        ReturnString = Me.KeyPadControl1.Value
        Me.Close()
    End Sub


    ''' <summary>
    ''' Physical keyboard input takes the same path as touch buttons. In WinForms the form receives
    ''' these keys only when KeyPreview is on or the form itself has focus.
    ''' </summary>
    Private Sub frmOciusEntry_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        KeyPadControl1.ProcessKey(e.KeyChar)

    End Sub

    ''' <summary>
    ''' These two handlers for the form's own OK and Cancel events give the same results as the
    ''' keypad's Enter and Cancel handlers.
    ''' </summary>
    Private Sub frmTableEntry_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        ReturnString = "0"
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub frmTableEntry_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        DialogResult = System.Windows.Forms.DialogResult.OK
        ReturnString = Me.KeyPadControl1.Value
        Me.Close()
    End Sub

    Public Sub New()

        'this constructor can be used when no parameters are supplied

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitKeyLayout()
    End Sub

    Private Sub InitKeyLayout()

        ' The ECR's own button theme is used only when an ECR record exists and its
        ' EntryFormTakesEcrTheme flag is set. Both other cases fall back to the global default
        ' theme.
        If gblOptions.cThisECR IsNot Nothing Then
            If gblOptions.cThisECR.GetFlag2(eFlags2.EntryFormTakesEcrTheme) Then
                KeyPadControl1.ButtonTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                KeyPadControl1.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme
            End If
        Else
            KeyPadControl1.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme
        End If

        KeyPadControl1.FontName = cGlobalOptions.GetOption.DefaultFontName
        KeyPadControl1.FontSize = GetDefaultFontSize()
        KeyPadControl1.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
        KeyPadControl1.ForeColor = cGlobalOptions.GetOption.m_ButtonTextColour
        ' AndAlso skips the flag check when there is no ECR record, so beeping stays on in that
        ' case.
        KeyPadControl1.BeepDisabled = gblOptions.cThisECR IsNot Nothing AndAlso gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.DisableKeyBeep)
        ' The keypad writes its current value into this label.
        KeyPadControl1.DisplayControl = Me.lblDisplay
        KeyPadControl1.WantABCText = m_bAlphaMode

        If m_bAlphaMode = True Then

            ' The first two arguments are column (1 to 3) and row (1 to 5). Digits 1 to 9 fill
            ' rows 1 to 3, and the letter groups come from the ABC text enabled above. Key 9
            ' carries only "YZ".
            KeyPadControl1.InitKey(1, 1, cGlobalOptions.GetOption.m_ButtonColour, True, CustomControl.Keypad.Keypadkey.enumButtonType.KEY1, "1", Nothing, CustomControl.Theme.ImagePosition.image_Above_Top, False, 1, "ABC", Nothing, 0)
            KeyPadControl1.InitKey(2, 1, cGlobalOptions.GetOption.m_ButtonColour, True, CustomControl.Keypad.Keypadkey.enumButtonType.KEY2, "2", Nothing, CustomControl.Theme.ImagePosition.image_Above_Top, False, 1, "DEF", Nothing, 0)
            KeyPadControl1.InitKey(3, 1, cGlobalOptions.GetOption.m_ButtonColour, True, CustomControl.Keypad.Keypadkey.enumButtonType.KEY3, "3", Nothing, CustomControl.Theme.ImagePosition.image_Above_Top, False, 1, "GHI", Nothing, 0)
            KeyPadControl1.InitKey(1, 2, cGlobalOptions.GetOption.m_ButtonColour, True, CustomControl.Keypad.Keypadkey.enumButtonType.KEY4, "4", Nothing, CustomControl.Theme.ImagePosition.image_Above_Top, False, 1, "JKL", Nothing, 0)
            KeyPadControl1.InitKey(2, 2, cGlobalOptions.GetOption.m_ButtonColour, True, CustomControl.Keypad.Keypadkey.enumButtonType.KEY5, "5", Nothing, CustomControl.Theme.ImagePosition.image_Above_Top, False, 1, "MNO", Nothing, 0)
            KeyPadControl1.InitKey(3, 2, cGlobalOptions.GetOption.m_ButtonColour, True, CustomControl.Keypad.Keypadkey.enumButtonType.KEY6, "6", Nothing, CustomControl.Theme.ImagePosition.image_Above_Top, False, 1, "PQR", Nothing, 0)
            KeyPadControl1.InitKey(1, 3, cGlobalOptions.GetOption.m_ButtonColour, True, CustomControl.Keypad.Keypadkey.enumButtonType.KEY7, "7", Nothing, CustomControl.Theme.ImagePosition.image_Above_Top, False, 1, "STU", Nothing, 0)
            KeyPadControl1.InitKey(2, 3, cGlobalOptions.GetOption.m_ButtonColour, True, CustomControl.Keypad.Keypadkey.enumButtonType.KEY8, "8", Nothing, CustomControl.Theme.ImagePosition.image_Above_Top, False, 1, "VWX", Nothing, 0)
            KeyPadControl1.InitKey(3, 3, cGlobalOptions.GetOption.m_ButtonColour, True, CustomControl.Keypad.Keypadkey.enumButtonType.KEY9, "9", Nothing, CustomControl.Theme.ImagePosition.image_Above_Top, False, 1, "YZ", Nothing, 0)
            ' Row 4 holds the alpha toggle, 0 (with "SP+-"), and backspace. m_bAlphaMode is always
            ' True inside this branch.
            KeyPadControl1.InitKey(1, 4, cGlobalOptions.GetOption.m_ButtonColour, m_bAlphaMode, CustomControl.Keypad.Keypadkey.enumButtonType.ALPHAKEY, "Abc", Nothing, CustomControl.Theme.ImagePosition.image_Above_Top, False, 1, "", Nothing, 0)
            KeyPadControl1.InitKey(2, 4, cGlobalOptions.GetOption.m_ButtonColour, True, CustomControl.Keypad.Keypadkey.enumButtonType.KEY0, "0", Nothing, CustomControl.Theme.ImagePosition.image_Above_Top, False, 1, "SP+-", Nothing, 0)
            KeyPadControl1.InitKey(3, 4, cGlobalOptions.GetOption.m_ButtonColour, True, CustomControl.Keypad.Keypadkey.enumButtonType.BACKSPACE, "<-", Nothing, CustomControl.Theme.ImagePosition.image_Above_Top, False, 1, "", Nothing, 0)

            ' Cancel and Enter use fixed red and green colours instead of the configured button
            ' colour. Enter is given 2 where every other key is given 1.
            KeyPadControl1.InitKey(1, 5, Color.FromArgb(225, 82, 82), True, CustomControl.Keypad.Keypadkey.enumButtonType.CANCEL, "Cancel", Nothing, CustomControl.Theme.ImagePosition.image_Above_Top, False, 1, "", Nothing, 0)
            KeyPadControl1.InitKey(2, 5, Color.FromArgb(82, 225, 82), True, CustomControl.Keypad.Keypadkey.enumButtonType.OK, "Enter", Nothing, CustomControl.Theme.ImagePosition.image_Above_Top, False, 2, "", Nothing, 0)
        Else
            ' The standard layout receives the label, colours, beep setting, theme and font again
            ' as explicit arguments. It always uses the default theme and ignores the ECR theme
            ' choice made above.
            KeyPadControl1.InitStandardLayout(Me.lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, gblOptions.cThisECR IsNot Nothing AndAlso gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.DisableKeyBeep), cGlobalOptions.GetOption.DefaultTheme, cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle, False, cGlobalOptions.GetOption.m_TextColour)

        End If


    End Sub
    ''' <summary>
    ''' m_bAlphaMode must be assigned before InitKeyLayout, because the layout branch reads it.
    ''' </summary>
    Public Sub New(ByVal szTitle As String, ByVal bAlphaMode As Boolean)

        ' This constructor can be used when parameters are supplied

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Title = szTitle
        m_bAlphaMode = bAlphaMode
        InitKeyLayout()
    End Sub
    ' The maximum number of characters in input string.
    Public Property MaxEntryLength() As Integer
        Get
            Return m_iMaxStringLen
        End Get
        Set(ByVal value As Integer)
            m_iMaxStringLen = value
            KeyPadControl1.MaxEntryLength = m_iMaxStringLen
        End Set
    End Property
    ' The minimum number of characters in input string.
    Public Property MinEntryLength() As Integer
        Get
            Return m_iMinStringLen
        End Get
        Set(ByVal value As Integer)
            m_iMinStringLen = value
            KeyPadControl1.MinEntryLength = m_iMinStringLen
        End Set
    End Property
End Class
