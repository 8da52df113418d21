' Shows a numeric keypad popup for entering a price and hands the result back through
' ReturnString. Physical key presses go to the keypad. The keypad's own Enter and Cancel buttons
' and the popup's OK and Cancel events close the form the same way. OK returns the keypad text and
' DialogResult.OK; Cancel returns "0" and DialogResult.Cancel. Callers can pre-fill the keypad
' with SetValue, which pads the value to the keypad's decimal places.
Option Explicit On
Option Strict On

Imports EposDatabase

Public Class frmPriceEntry
    Inherits PosLink.frmPopupBase

    Private Sub KeyPadControl1_OnButtonCancel(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonCancel
        ' On cancel the result is "0" rather than empty, so a caller that reads ReturnString
        ' without checking DialogResult sees a zero price.
        ReturnString = "0"
        CloseForm(DialogResult.Cancel)

    End Sub

    Private Sub KeyPadControl1_OnButtonEnter(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonEnter
        ReturnString = KeyPadControl1.Value
        CloseForm(DialogResult.OK)

    End Sub

    Private Sub frmPriceEntry_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        KeyPadControl1.HandleChar(e.KeyChar)
    End Sub
    Private Sub frmTableEntry_OnCancelPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        ReturnString = "0"
        CloseForm(DialogResult.Cancel)
    End Sub
    Private Sub frmTableEntry_OnOKPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        ReturnString = KeyPadControl1.Value
        CloseForm(DialogResult.OK)
    End Sub
    Property MaxEntryLength() As Integer
        Get
            ' Returns 0 before the designer has created the keypad, and the setter is then
            ' ignored.
            If KeyPadControl1 IsNot Nothing Then
                Return KeyPadControl1.MaxEntryLength
            Else
                Return 0
            End If
        End Get
        Set(value As Integer)
            If KeyPadControl1 IsNot Nothing Then
                KeyPadControl1.MaxEntryLength = value
            End If
        End Set
    End Property
    Public Sub SetValue(ByVal szVal As String)
        ' Padding applies only when the keypad uses decimal places and the value is non-empty; an
        ' empty string goes to the keypad as is.
        If (KeyPadControl1.DecimalPlaces > 0 AndAlso (szVal.Length > 0)) Then
            Dim szZero As String = String.Empty
            szZero = szZero.PadLeft(KeyPadControl1.DecimalPlaces, "0"c)
            Dim iLoc As Integer = szVal.IndexOf(".")
            ' A value with no point gets one plus the full run of zeros, e.g. "5" with 2 places
            ' becomes "5.00".
            If iLoc = -1 Then
                szVal = szVal + "." + szZero
                iLoc = szVal.IndexOf(".")
            End If

            If (iLoc > -1) Then  ' right here the decimal point may be moved, for now correct
                ' Mid is 1-based, so iLoc + 2 starts just after the point. For "5.3", iLoc = 1 and
                ' szDec = "3", which is padded to give "5.30". A value with more decimals than
                ' allowed is left unchanged.
                Dim szDec As String = Mid(szVal, iLoc + 2)
                If (szDec.Length < KeyPadControl1.DecimalPlaces) Then
                    szVal = Mid(szVal, 1, iLoc) + "." + szDec.PadRight(KeyPadControl1.DecimalPlaces, "0"c)
                End If
            End If
        End If
        KeyPadControl1.Value = szVal
    End Sub
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

        Title = cUsrTxt.Txt("Enter Price")
        KeyPadControl1.Password = False
        KeyPadControl1.DecimalPlaces = 2
        Dim theme As CustomControl.fsButton.Themes
        Dim DoubleTap As Boolean = False
        ' The ECR button theme is used only when this terminal's flag asks for it; otherwise, or
        ' when there is no terminal record, the global default theme applies.
        If gblOptions.cThisECR IsNot Nothing Then
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.UseECRThemeForWindows) Then
                theme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                theme = cGlobalOptions.GetOption.DefaultTheme
            End If
            ' The NoReaderBeep flag is passed to the keypad as its DoubleTap argument.
            DoubleTap = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.NoReaderBeep)
        Else
            theme = cGlobalOptions.GetOption.DefaultTheme
        End If

        KeyPadControl1.InitStandardLayout(lblDisplay, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, DoubleTap, theme,
                                                  cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle, False, cGlobalOptions.GetOption.m_TextColour)

    End Sub
End Class
