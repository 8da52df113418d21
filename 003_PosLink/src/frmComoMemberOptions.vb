' Shows a pop-up keypad for choosing which kind of identifier will be used to look up a member.
' The constructor styles the keypad from the global options and lays out one user key per
' identifier, each tagged with that identifier's enum value. Pressing a user key turns the key
' number back into the identifier, stores it and closes the dialog with OK. Cancel closes with
' Cancel and leaves the stored value at its default, so callers should read ComoMemberSource only
' after an OK result.
Imports System.Drawing
Imports CustomControl
Public Class frmComoMemberOptions : Inherits frmPopupBase

    ''' <summary>
    ''' Stays NoIdentifier until a user key is pressed, so after Cancel the property still reports
    ''' NoIdentifier.
    ''' </summary>
    Private m_eComoID As EposDatabase.cTransItem.eComoIdentifier = EposDatabase.cTransItem.eComoIdentifier.NoIdentifier

    Public ReadOnly Property ComoMemberSource() As EposDatabase.cTransItem.eComoIdentifier
        Get
            Return m_eComoID
        End Get
    End Property

    ''' <summary>
    ''' bWantCoupon only decides whether the Coupon key is enabled; the key is laid out either way,
    ''' so the grid keeps the same shape.
    ''' </summary>
    Public Sub New(ByVal bWantCoupon As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        'set default font/colour/theme
        With KeyPadControl1
            .ButtonTheme = EposDatabase.cGlobalOptions.GetOption.DefaultTheme
            .FontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
            .FontSize = GetDefaultFontSize()
            .FontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
            .ForeColor = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour
            ' Key beeps are turned off when this terminal has the NoBeep flag set.
            .BeepDisabled = (Global.PosLink.gblOptions.cThisECR.GetFlag1(EposDatabase.cECRRec.eFlags1.NoBeep))
        End With

        ' Add any initialization after the InitializeComponent() call.

        AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds

        'InitKey(column,row,colour,enabled,type,text,image,pos,invisible,keyspan,controlname,control,useridentifier)
        KeyPadControl1.InitKey(1, 1, EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, True, Keypad.Keypadkey.enumButtonType.NoCursorSetUserKey, "Phone Number", Nothing, Theme.ImagePosition.CentreMiddle, False, 1, String.Empty, Nothing, CType(EposDatabase.cTransItem.eComoIdentifier.Phone, Integer))
        ' As with the Phone Number key above, the last argument is the identifier's enum value as
        ' an Integer. The user-key handler casts the pressed key's number straight back to the
        ' enum, so each key's value must match its label.
        KeyPadControl1.InitKey(2, 1, EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, True, Keypad.Keypadkey.enumButtonType.NoCursorSetUserKey, "Email", Nothing, Theme.ImagePosition.CentreMiddle, False, 1, String.Empty, Nothing, CType(EposDatabase.cTransItem.eComoIdentifier.eMail, Integer))
        KeyPadControl1.InitKey(3, 1, EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, True, Keypad.Keypadkey.enumButtonType.NoCursorSetUserKey, "Member Card", Nothing, Theme.ImagePosition.CentreMiddle, False, 1, String.Empty, Nothing, CType(EposDatabase.cTransItem.eComoIdentifier.CardNo, Integer))
        KeyPadControl1.InitKey(4, 1, EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, True, Keypad.Keypadkey.enumButtonType.NoCursorSetUserKey, "App ID", Nothing, Theme.ImagePosition.CentreMiddle, False, 1, String.Empty, Nothing, CType(EposDatabase.cTransItem.eComoIdentifier.AppID, Integer))
        KeyPadControl1.InitKey(1, 2, EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, True, Keypad.Keypadkey.enumButtonType.NoCursorSetUserKey, "Custom ID", Nothing, Theme.ImagePosition.CentreMiddle, False, 1, String.Empty, Nothing, CType(EposDatabase.cTransItem.eComoIdentifier.CustomerID, Integer))
        If bWantCoupon Then
            KeyPadControl1.InitKey(2, 2, EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, True, Keypad.Keypadkey.enumButtonType.NoCursorSetUserKey, "Coupon", Nothing, Theme.ImagePosition.CentreMiddle, False, 1, String.Empty, Nothing, CType(EposDatabase.cTransItem.eComoIdentifier.Coupon, Integer))
        Else
            KeyPadControl1.InitKey(2, 2, EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, False, Keypad.Keypadkey.enumButtonType.NoCursorSetUserKey, "Coupon", Nothing, Theme.ImagePosition.CentreMiddle, False, 1, String.Empty, Nothing, CType(EposDatabase.cTransItem.eComoIdentifier.Coupon, Integer))
        End If
        ' The Cancel key spans two columns from (3,2) and fills the rest of the second row. Its
        ' Cancel type sends presses to OnButtonCancel, and that handler does not read the key's
        ' identifier value.
        KeyPadControl1.InitKey(3, 2, Color.FromArgb(225, 82, 82), True, Keypad.Keypadkey.enumButtonType.Cancel, "Cancel", Nothing, Theme.ImagePosition.CentreMiddle, False, 2, String.Empty, Nothing, CType(EposDatabase.cTransItem.eComoIdentifier.CustomerID, Integer))

    End Sub

    Private Sub KeyPadControl1_OnButtonCancel(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonCancel
        e.Cancel = True
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub

    Private Sub KeyPadControl1_OnButtonUserKey(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonUserKey
        ' For example, pressing the Email key gives the eMail value here, and that value becomes
        ' ComoMemberSource.
        m_eComoID = CType(e.ButtonNo, EposDatabase.cTransItem.eComoIdentifier)
        e.Cancel = True
        ' The OK result tells the caller that ComoMemberSource now holds a real selection.
        CloseForm(Windows.Forms.DialogResult.OK)
    End Sub

End Class
