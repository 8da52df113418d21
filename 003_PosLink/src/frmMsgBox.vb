' Shows a touch-screen message box whose answer buttons sit in a single row of a keypad control. A
' caller builds it, sets the buttons with one of the init methods or with ButtonText (button 1
' first), and then shows it. Pressing any key records that key's column in ButtonSelected and
' closes the form with OK. Button colour, theme, fonts and beep come from the global and
' per-terminal options when the form is constructed.
Imports EposDatabase

Public Class frmMsgBox
    Inherits PosLink.frmPopupBase
    ''' <summary>
    ''' Back colour for every key made by ButtonText, set by the constructors from the global
    ''' options, or LightGray when options are not initialised.
    ''' </summary>
    Private m_ButtonColour As System.Drawing.Color

    ''' <summary>
    ''' The buttons a caller asks for by number (frmBase.SafeShowMsgBox): eOK is OK alone.
    ''' </summary>
    Public Enum eButtons
        eOK = 1
    End Enum
    ''' <summary>
    ''' Each init method writes button 1 first, which resets the keypad, so calling one replaces any
    ''' earlier buttons rather than adding to them.
    ''' </summary>
    Public Sub initOKCancel()
        ButtonText(1, cUsrTxt.Txt("OK"))
        ButtonText(2, cUsrTxt.Txt("Cancel"))
    End Sub

    ''' <summary>
    ''' Passes straight through to the keypad. Both constructors set it True, so turn it off only
    ''' after construction.
    ''' </summary>
    Public Property SizeToFit() As Boolean
        Get
            Return KeyPadControl1.SizeToFit
        End Get
        Set(ByVal value As Boolean)
            KeyPadControl1.SizeToFit = value
        End Set
    End Property


    Public Sub initYesNo()
        ButtonText(1, cUsrTxt.Txt("Yes"))
        ButtonText(2, cUsrTxt.Txt("No"))
    End Sub

    Public Sub initYesNoCancel()
        ButtonText(1, cUsrTxt.Txt("Yes"))
        ButtonText(2, cUsrTxt.Txt("No"))
        ButtonText(3, cUsrTxt.Txt("Cancel"))
    End Sub

    Public Sub initContinueCancel()
        ButtonText(1, cUsrTxt.Txt("Continue"))
        ButtonText(2, cUsrTxt.Txt("Cancel"))
    End Sub

    Public Sub initRetryCancel()
        ButtonText(1, cUsrTxt.Txt("Retry"))
        ButtonText(2, cUsrTxt.Txt("Cancel"))
    End Sub

    Public Sub initOK()
        ButtonText(1, cUsrTxt.Txt("OK"))
    End Sub

    ''' <summary>
    ''' Puts a caption on key iButton in the single row and widens the keypad so Cols is at least
    ''' iButton. Button 1 resets the keypad to one column, so buttons must be set in ascending
    ''' order: initYesNoCancel gives Cols 1, then 2, then 3, while setting button 2 before button 1
    ''' would lose button 2.
    ''' </summary>
    Public Sub ButtonText(ByVal iButton As Long, ByVal szCaption As String)
        If iButton = 1 Then
            'if we have not already initialised here
            KeyPadControl1.Cols = 1
            KeyPadControl1.ResetButtons()
        End If
        If KeyPadControl1.Cols < iButton Then
            KeyPadControl1.Cols = CInt(iButton)
        End If
        KeyPadControl1.InitKey(CInt(iButton), 1, m_ButtonColour, True, CustomControl.Keypad.Keypadkey.enumButtonType.xNormal, szCaption,  _
                 Nothing, CustomControl.Theme.ImagePosition.xImageOnly)
    End Sub

    ''' <summary>
    ''' Follows the same layout rules, but also hands iEnableAfterSeconds to InitKey, with fixed
    ''' values for the parameters in between.
    ''' </summary>
    Public Sub ButtonText(ByVal iButton As Long, ByVal szCaption As String, ByVal iEnableAfterSeconds As Integer)
        If iButton = 1 Then
            'if we have not already initialised here
            KeyPadControl1.Cols = 1
            KeyPadControl1.ResetButtons()
        End If
        If KeyPadControl1.Cols < iButton Then
            KeyPadControl1.Cols = CInt(iButton)
        End If
        KeyPadControl1.InitKey(CInt(iButton), 1, m_ButtonColour, True, CustomControl.Keypad.Keypadkey.enumButtonType.xNormal, szCaption,  _
                Nothing, CustomControl.Theme.ImagePosition.xImageOnly, False, 1, String.Empty, Nothing, 0, iEnableAfterSeconds)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        KeyPadControl1.Rows = 1
        KeyPadControl1.Cols = 1
        ' Unlike the two-argument constructor, this reads the global options without checking
        ' OptionsInitalized.
        m_ButtonColour = Global.EposDatabase.cGlobalOptions.GetOption.m_ButtonColour
        If gblOptions.cThisECR IsNot Nothing Then
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.USECOMPANYTHEME) Then
                KeyPadControl1.ButtonTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                KeyPadControl1.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme
            End If
            KeyPadControl1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.DISABLEBEEP)
        Else
            KeyPadControl1.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme
        End If
        KeyPadControl1.FontName = cGlobalOptions.GetOption.DefaultFontName
        KeyPadControl1.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
        KeyPadControl1.FontSize = GetDefaultFontSize()
        Me.KeyPadControl1.ForeColor = cGlobalOptions.GetOption.m_ButtonTextColour
        KeyPadControl1.SizeToFit = True
    End Sub

    Public Sub New(ByVal szTitle As String, ByVal szPrompt As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Prompt = szPrompt
        Title = szTitle
        KeyPadControl1.Rows = 1
        KeyPadControl1.Cols = 1
        ' Theme, colour and fonts are applied only at run time and only once options are loaded;
        ' otherwise the designer's fonts stay and just the key colour gets a fallback.
        If Not Me.DesignMode Then
            If cGlobalOptions.OptionsInitalized Then
                KeyPadControl1.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme
                m_ButtonColour = cGlobalOptions.GetOption.m_ButtonColour
                KeyPadControl1.FontName = cGlobalOptions.GetOption.DefaultFontName
                KeyPadControl1.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
                KeyPadControl1.FontSize = GetDefaultFontSize()
                Me.KeyPadControl1.ForeColor = cGlobalOptions.GetOption.m_ButtonTextColour
            Else
                m_ButtonColour = System.Drawing.Color.LightGray
            End If

            If gblOptions.cThisECR IsNot Nothing Then
                ' The default theme set above is overridden only when the terminal asks for the
                ' company theme.
                If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.USECOMPANYTHEME) Then
                    KeyPadControl1.ButtonTheme = gblOptions.cThisECR.ThisEcrButtonTheme
                End If
                KeyPadControl1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.DISABLEBEEP)
            End If
        End If

        KeyPadControl1.SizeToFit = True
    End Sub

    Public Property ButtonSelected() As eButtonSelected
        Get
            Return m_eSelected
        End Get
        Set(ByVal value As eButtonSelected)
            m_eSelected = value
        End Set
    End Property

    ''' <summary>
    ''' Every key closes with DialogResult.OK, so callers tell answers apart by ButtonSelected,
    ''' which holds the key's column: under initYesNoCancel, Yes is 1, No is 2 and Cancel is 3. The
    ''' timer and sound are stopped before closing.
    ''' </summary>
    Private Sub KeyPadControl1_OnButton(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton
        m_eSelected = e.Col
        StopTimer()
        StopSound()
        If NonDialog Then
            CloseNonDialog(Windows.Forms.DialogResult.OK)
        Else
            CloseForm(Windows.Forms.DialogResult.OK)
        End If
    End Sub
End Class
