' Edits the quantity, price and, when a product record is given, the barcode of one stock-taking
' order line through an on-screen keypad. The constructor fills the text boxes from the records
' and builds the keypad with extra Cancel and OK keys. Each keypad press edits whichever box has
' focus. Enter, keypad OK and the form's OK event parse the boxes back into the stored records and
' close with OK, while either Cancel path sets ReturnString to "0" and closes without writing
' anything.
Imports EposDatabase
Imports CustomControl

Public Class frmEditOrderValue

    Public Property DecimalPlaces() As Integer
        Get
            Return KeyPadControl1.DecimalPlaces
        End Get
        Set(ByVal value As Integer)
            KeyPadControl1.DecimalPlaces = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses the box that keypad input edits; when none of the three has focus, input goes to the
    ''' quantity box.
    ''' </summary>
    Private Function GetFocusItem() As Control

        If txtQty.Focused Then
            Return txtQty
        ElseIf txtPrice.Focused Then
            Return txtPrice
        ElseIf txtBarCode.Focused Then
            Return txtBarCode
        Else
            Return txtQty
        End If

    End Function

    Private Sub KeyPadControl1_OnButton(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton

        'Handle the new OnButtonPress events for the newstyle keypad
        Dim rec As Control
        rec = GetFocusItem()

        If rec IsNot Nothing Then

            Select Case e.KeyType

                ' Enter, Blank, OK and Cancel add nothing to the field; closing on them is handled in
                ' OnButtonEnter, OnButtonOK and OnButtonCancel, which the keypad raises after this.
                Case Keypad.Keypadkey.enumButtonType.Enter, Keypad.Keypadkey.enumButtonType.Blank, Keypad.Keypadkey.enumButtonType.Ok, Keypad.Keypadkey.enumButtonType.Cancel

                Case Keypad.Keypadkey.enumButtonType.Delete
                    ' Delete clears the whole field, unlike BackSpace, which removes one
                    ' character.
                    rec.Text = String.Empty

                Case Keypad.Keypadkey.enumButtonType.BackSpace
                    ' Mid is 1-based, so "12.5" (length 4) becomes Mid(text, 1, 3) = "12."; the
                    ' length check keeps an empty field from asking for length -1.
                    If rec.Text.Length > 0 Then rec.Text = Mid(rec.Text, 1, rec.Text.Length - 1)

                Case Keypad.Keypadkey.enumButtonType.Value
                    ' Digits are appended as plain text; the text is only turned into a number
                    ' when the form closes through an OK path.
                    rec.Text = rec.Text & e.Text

                Case Else
                    rec.Text = rec.Text & e.Text

            End Select


        End If

    End Sub

    Private Sub KeyPadControl1_OnButtonCancel(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonCancel
        ' Only a key whose type is Cancel closes the form here.
        If e.KeyType = Keypad.Keypadkey.enumButtonType.Cancel Then
            ReturnString = "0"
            CloseForm(DialogResult.Cancel)
        End If
    End Sub

    Private Sub KeyPadControl1_OnButtonEnter(ByVal Sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonEnter

        ' Enter is the only close path that takes ReturnString from the keypad's Value; the OK
        ' paths leave ReturnString unchanged.
        ReturnString = KeyPadControl1.Value
        m_objStockRec.m_dQty = EposDatabase.cUtilities.StringToDouble(txtQty.Text)
        m_objStockRec.m_dPrice = EposDatabase.cUtilities.StringToDouble(txtPrice.Text)
        If m_objProduct IsNot Nothing Then
            m_objProduct.Barcode = txtBarCode.Text
        End If
        CloseForm(DialogResult.OK)

    End Sub

    ''' <summary>
    ''' The records are set once in the constructor and written only by the three OK handlers.
    ''' </summary>
    Dim m_objStockRec As EposDatabase.cStockTakingOrderDetail.cOrderDetRec
    Dim m_rstStockTakingUnits As New cStockTakingUnits
    Dim m_objProduct As EposDatabase.cStockTakingProducts.cProductRec

    Private Sub frmEditOrderValue_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        txtQty.Focus()
    End Sub
    ''' <summary>
    ''' The form's own Cancel event does the same as the keypad Cancel key.
    ''' </summary>
    Private Sub frmTableEntry_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        ReturnString = "0"
        CloseForm(DialogResult.Cancel)


    End Sub

    Private Sub frmTableEntry_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed


        ' Same write-back as Enter and keypad OK, so a change to one should be copied to all
        ' three.
        m_objStockRec.m_dQty = EposDatabase.cUtilities.StringToDouble(txtQty.Text)
        m_objStockRec.m_dPrice = EposDatabase.cUtilities.StringToDouble(txtPrice.Text)
        If m_objProduct IsNot Nothing Then
            m_objProduct.Barcode = txtBarCode.Text
        End If
        CloseForm(DialogResult.OK)

    End Sub

    Public Sub New(ByRef objItemRec As EposDatabase.cStockTakingOrderDetail.cOrderDetRec, ByRef objProd As cStockTakingProducts.cProductRec)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_objStockRec = objItemRec
        m_objProduct = objProd

        AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

        ' Zero is shown as a blank field so that typing starts a new number: a quantity of 0
        ' followed by a press of 5 gives "5", not "05".
        If m_objStockRec.m_dPrice <> 0 Then
            txtPrice.Text = m_objStockRec.m_dPrice
        Else
            txtPrice.Text = String.Empty
        End If
        txtSize.Text = m_objStockRec.FormattedUnit

        If m_objStockRec.m_dQty <> 0 Then
            txtQty.Text = m_objStockRec.m_dQty
        Else
            txtQty.Text = String.Empty
        End If

        If m_objProduct IsNot Nothing Then
            txtBarCode.Text = m_objProduct.Barcode
        End If


        Title = objItemRec.m_szDescription


        Dim Theme As fsButton.Themes
        Dim wantClear As Boolean = False

        ' The terminal's own theme is used only when a terminal record exists and its WantECRTheme
        ' flag is set; otherwise the global default theme is used. wantClear stays False when
        ' there is no terminal record.
        If gblOptions.cThisECR IsNot Nothing Then
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.WantECRTheme) Then
                Theme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                Theme = cGlobalOptions.GetOption.DefaultTheme
            End If

            wantClear = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.OrderEntryViaCoversScreen)
        Else
            Theme = cGlobalOptions.GetOption.DefaultTheme
        End If

        KeyPadControl1.InitDecimalLayoutWithBkSpace(Nothing, cGlobalOptions.GetOption.m_ButtonColour, cGlobalOptions.GetOption.m_ButtonTextColour, wantClear, Theme, cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize(), cGlobalOptions.GetOption.DefaultFontStyle, cGlobalOptions.GetOption.m_TextColour)

        'Now add the extra buttons we want.

        'Cancel button
        KeyPadControl1.InitKey(1, 5, Color.FromArgb(225, 82, 82), True, Keypad.Keypadkey.enumButtonType.Cancel, "Cancel", Nothing, 3, False, 1, String.Empty, Nothing, 0)
        ' Green OK key beside the red Cancel key; it raises OnButtonOK, which saves and closes.
        KeyPadControl1.InitKey(2, 5, Color.FromArgb(82, 225, 82), True, Keypad.Keypadkey.enumButtonType.Ok, "OK", Nothing, 3, False, 2, String.Empty, Nothing, 0)

        txtQty.Focus()

    End Sub

    Private Sub KeyPadControl1_OnButtonOK(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonOK
        ' Parses the boxes back into the records the same way Enter does, but ReturnString is not
        ' set here.
        m_objStockRec.m_dQty = EposDatabase.cUtilities.StringToDouble(txtQty.Text)
        m_objStockRec.m_dPrice = EposDatabase.cUtilities.StringToDouble(txtPrice.Text)
        If m_objProduct IsNot Nothing Then
            m_objProduct.Barcode = txtBarCode.Text
        End If
        CloseForm(DialogResult.OK)

    End Sub
End Class
