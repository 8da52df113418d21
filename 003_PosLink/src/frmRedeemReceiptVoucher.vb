' Lets the operator pick one receipt voucher from a keypad that has one button per usable voucher
' plus an Exit button. The constructor reads every receipt voucher head record and keeps those
' that are not past their expiry date and have m_lOffset of at least 1. It then lays the kept
' vouchers out row by row, with the Exit key after them. Pressing a voucher key stores its record
' in SelectedVoucher and closes the form with OK, while Exit or Cancel closes it with Cancel. The
' Enter, OK and Cancel handlers also set ReturnString, which is "0" on cancel.
Imports EposDatabase
Imports CustomControl
Imports System.Collections
Imports System.Drawing

Public Class frmRedeemReceiptVoucher

    ''' <summary>
    ''' Holds only the vouchers that passed the filters in New, and VoucherCount reports its size;
    ''' when it is empty, only the Exit key is shown.
    ''' </summary>
    Private m_arrVouchers As New ArrayList
    Private m_objSelectedVoucher As cReceiptVoucherHeadRec = Nothing

    Public ReadOnly Property VoucherCount() As Integer
        Get
            Return m_arrVouchers.Count
        End Get
    End Property

    Private Sub KeyPadControl1_OnButton(ByVal sender As System.Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton
        ' New gives each voucher key its record as item data and gives the Exit key none, so a
        ' press with no item data is treated as Cancel and leaves SelectedVoucher unchanged.
        If e.ItemData Is Nothing Then
            CloseForm(DialogResult.Cancel)
            Exit Sub
        End If
        m_objSelectedVoucher = e.ItemData
        CloseForm(DialogResult.OK)

    End Sub

    Public ReadOnly Property SelectedVoucher() As cReceiptVoucherHeadRec
        Get
            Return m_objSelectedVoucher
        End Get
    End Property

    Private Sub KeyPadControl1_OnButtonCancel(ByVal sender As System.Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonCancel
        ReturnString = "0"
        CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub KeyPadControl1_OnButtonEnter(ByVal sender As System.Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButtonEnter
        ReturnString = KeyPadControl1.Value
        CloseForm(DialogResult.OK)
    End Sub

    Private Sub frmTableEntry_OnCancelPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.OnCancelPressed
        Me.ReturnString = "0"
        Me.CloseForm(DialogResult.Cancel)
    End Sub

    Private Sub frmTableEntry_OnOKPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.OnOKPressed
        Me.ReturnString = KeyPadControl1.Value
        Me.CloseForm(DialogResult.OK)
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Me.Title = cUsrTxt.Txt("Select Voucher")


        ' The terminal's own button theme is used only when this terminal exists and has the
        ' ECR-specific colours flag set; in every other case the global default theme is used.
        If Not gblOptions.cThisECR Is Nothing Then
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.WantECRSpecificColours) Then
                Me.KeyPadControl1.ButtonTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                Me.KeyPadControl1.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme
            End If
        Else
            Me.KeyPadControl1.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme
        End If

        Me.KeyPadControl1.FontName = cGlobalOptions.GetOption.DefaultFontName
        Me.KeyPadControl1.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
        Me.KeyPadControl1.FontSize = GetDefaultFontSize()

        Me.KeyPadControl1.ForeColor = cGlobalOptions.GetOption.m_ButtonTextColour

        If Not gblOptions.cThisECR Is Nothing Then
            Me.KeyPadControl1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.ExcludeKeyBeep)
        End If

        Me.KeyPadControl1.Password = False
        Me.KeyPadControl1.DecimalPlaces = 0

        Dim rsVoucher As New cReceiptVoucherHead
        Dim rVoucher As cReceiptVoucherHeadRec
        Dim bOK As Boolean
        If rsVoucher.Find("", True) Then
            While Not rsVoucher.EOF
                rVoucher = New cReceiptVoucherHeadRec
                rVoucher.InitFromDatabase(rsVoucher)
                ' Each record starts as kept. It is dropped when its expire type is ExpireDate and
                ' the current time is strictly later than m_dtExpireDate, or when m_lOffset is
                ' below 1; other expire types skip the date test.
                bOK = True
                'Check it hasn't expired
                If rVoucher.m_eExpireType = cReceiptVoucherHeadRec.eExpireType.ExpireDate And Date.Compare(Date.Now, rVoucher.m_dtExpireDate) > 0 Then
                    bOK = False
                End If
                If rVoucher.m_lOffset < 1 Then
                    bOK = False
                End If
                If bOK Then
                    m_arrVouchers.Add(rVoucher)
                End If
                rsVoucher.MoveNext()
            End While
        End If
        rsVoucher.Close()

        Dim lCols, lRows As Integer
        Dim lBtnCount As Integer
        ' The grid starts square, with each side set to half the button count (vouchers plus Exit)
        ' as rounded by CInt, which rounds halves to even. For example, 4 vouchers give 5/2=2.5,
        ' which rounds to 2, so the grid starts at 2 by 2; Rows and Cols always receive the same
        ' value.
        lBtnCount = m_arrVouchers.Count + 1
        lCols = CInt(lBtnCount / 2)
        lRows = CInt(lBtnCount / 2)
        KeyPadControl1.Rows = lCols
        KeyPadControl1.Cols = lRows

        Dim Col, Row As Integer
        Dim btnKey As Keypad.Keypadkey

        Col = 1
        Row = 1

        ' Keys fill the grid left to right and wrap to a new row after Cols, and Rows grows
        ' whenever a key lands below the grid. With 4 vouchers on a 2 by 2 grid, they fill (1,1),
        ' (2,1), (1,2) and (2,2); Col then wraps to row 3, Rows becomes 3, and Exit goes in column
        ' 1 of row 3.
        For Each rVoucher In m_arrVouchers

            btnKey = KeyPadControl1.InitKey(Col, Row, Color.Black, True, Keypad.Keypadkey.enumButtonType.ButtonEntry, rVoucher.m_szDescription, Nothing, Theme.ImagePosition.Image_left)
            btnKey.m_objItemData = rVoucher

            Col = Col + 1

            If Col > KeyPadControl1.Cols Then
                Col = 1
                Row = Row + 1
            End If
            If Row > KeyPadControl1.Rows Then
                KeyPadControl1.Rows = Row
            End If

        Next
        ' Exit is drawn in red at the position left after the last voucher and is given no item
        ' data.
        KeyPadControl1.InitKey(Col, Row, Color.Red, True, Keypad.Keypadkey.enumButtonType.ButtonEntry, cUsrTxt.Txt("Exit"))

    End Sub

End Class
