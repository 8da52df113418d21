' Shows a popup list of guests for a room and returns the guest the operator confirms. The
' constructor's three flags fix which columns exist (room, name, balance, credit limit, always in
' that order), and AddGuest fills cells using the same flags, so both must agree for a row to line
' up with its headers. The caller constructs the form, calls AddGuest once per guest, then shows
' it. On Load, if exactly one guest was added, the list is hidden and a two-key OK/Cancel keypad
' with that guest's details is shown instead. Every close path sets m_SelectedItem, which the
' read-only properties expose afterwards, with Nothing meaning cancelled.
Option Explicit On
Option Strict On

Imports EposDatabase
Imports CustomControl

Public Class frmSelectGuest
    Inherits PosLink.frmPopupBase

    ''' <summary>
    ''' Holds a row's raw balance and credit limit in ItemData3, so Load can reformat them for the
    ''' prompt without parsing the displayed text.
    ''' </summary>
    Private Class cTotals
        Public m_dBalance As Double
        Public m_dCreditLimit As Double
    End Class

    ''' <summary>
    ''' Written only by the close handlers; it stays Nothing until a guest is confirmed and is reset
    ''' to Nothing on every cancel path.
    ''' </summary>
    Private m_SelectedItem As RoundedListview.RoundedListViewItem = Nothing
    Private m_bShowBalance As Boolean
    Private m_bShowCreditLimit As Boolean
    Private m_bShowRoomNo As Boolean
    ''' <summary>
    ''' Set in the constructor to the index given to each amount column; each stays 0 when its
    ''' column is not shown.
    ''' </summary>
    Private m_iBalanceCol As Integer
    Private m_iCreditLimitCol As Integer

    ''' <summary>
    ''' Cells are 1-based columns in row 1, filled in the same order as the constructor's AddCol
    ''' calls. For example, with room shown, balance hidden and credit limit shown, the room goes in
    ''' column 1, the name in 2 and the credit limit in 3. Room and name are trimmed and amounts go
    ''' through FormatVal, while the unformatted amounts are kept in cTotals.
    ''' </summary>
    Public Sub AddGuest(ByVal szRoomNo As String, ByVal szName As String, ByVal objItemData1 As Object, ByVal objitemData2 As Object, ByVal dBalance As Double, ByVal dCreditLimit As Double)
        Dim objItem As RoundedListview.RoundedListViewItem
        objItem = New RoundedListview.RoundedListViewItem

        ' iCol advances only for columns that are shown, so shown columns stay contiguous with no
        ' gaps.
        Dim iCol As Integer = 1
        Dim objTotals As cTotals = New cTotals

        objTotals.m_dBalance = dBalance
        objTotals.m_dCreditLimit = dCreditLimit

        If m_bShowRoomNo Then
            objItem.SetItem(iCol, 1, Trim(szRoomNo))
            iCol += 1
            objItem.SetItem(iCol, 1, Trim(szName))
            iCol += 1
            If m_bShowBalance Then
                objItem.SetItem(iCol, 1, cUtilities.FormatVal(dBalance))
                iCol += 1
            End If
            If m_bShowCreditLimit Then
                objItem.SetItem(iCol, 1, cUtilities.FormatVal(dCreditLimit))
                iCol += 1
            End If
            ' ItemData and ItemData2 are caller-defined payloads handed back through the ItemData1
            ' and ItemData2 properties. ItemData3 is kept for the totals that Load reads back.
            objItem.ItemData = objItemData1
            objItem.ItemData2 = objitemData2
            objItem.ItemData3 = objTotals
            Me.lstGuests.AddItem(objItem)

        Else
            objItem.SetItem(iCol, 1, Trim(szName))
            iCol += 1
            If m_bShowBalance Then
                objItem.SetItem(iCol, 1, cUtilities.FormatVal(dBalance))
                iCol += 1
            End If
            If m_bShowCreditLimit Then
                objItem.SetItem(iCol, 1, cUtilities.FormatVal(dCreditLimit))
                iCol += 1
            End If
            objItem.ItemData = objItemData1
            objItem.ItemData2 = objitemData2
            objItem.ItemData3 = objTotals
            Me.lstGuests.AddItem(objItem)

        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing both before the form closes and after a cancel, so callers must check for
    ''' Nothing before casting.
    ''' </summary>
    Public ReadOnly Property ItemData1() As Object
        Get
            Dim obj As Object

            If Me.m_SelectedItem Is Nothing Then
                obj = Nothing
            Else
                obj = Me.m_SelectedItem.ItemData
            End If

            Return obj

        End Get

    End Property


    ''' <summary>
    ''' Reads the name column, which is column 2 when the room column is shown and column 1
    ''' otherwise. Returns an empty string when nothing was chosen.
    ''' </summary>
    Public ReadOnly Property GuestName() As String
        Get
            Dim str As String

            If Me.m_SelectedItem Is Nothing Then
                str = String.Empty
            Else
                str = CStr(Me.m_SelectedItem.Item(If(Me.m_bShowRoomNo, 2, 1), 1))

            End If

            Return str

        End Get

    End Property


    ''' <summary>
    ''' Same rule as ItemData1: Nothing unless a guest was confirmed.
    ''' </summary>
    Public ReadOnly Property ItemData2() As Object
        Get
            Dim obj As Object

            If Me.m_SelectedItem Is Nothing Then
                obj = Nothing
            Else
                obj = Me.m_SelectedItem.ItemData2
            End If

            Return obj

        End Get

    End Property


    ''' <summary>
    ''' Returns the confirmed row itself, so callers can read any cell or any of the three ItemData
    ''' slots.
    ''' </summary>
    Public ReadOnly Property SelectedItem() As RoundedListview.RoundedListViewItem
        Get
            Return Me.m_SelectedItem
        End Get
    End Property

    ''' <summary>
    ''' szRoomNo is used only in the title. The three flags are fixed for the form's lifetime
    ''' because AddGuest, GuestName and Load all read them.
    ''' </summary>
    Public Sub New(ByVal szRoomNo As String, ByVal bShowBalance As Boolean, ByVal bShowRoomNo As Boolean, ByVal bShowCreditLimit As Boolean)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.SetControlFonts()


        'Add any initialization after the InitializeComponent() call

        Me.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds

        Me.m_bShowBalance = bShowBalance
        Me.m_bShowRoomNo = bShowRoomNo
        Me.m_bShowCreditLimit = bShowCreditLimit

        Me.Title = cUsrTxt.Txt("Select Guest - Room #1", szRoomNo)
        Me.lstGuests.ShowHeaders = True

        ' Columns are numbered from 1 and only shown columns take an index. For example, with the
        ' room hidden and both amounts shown, the name is 1, the balance 2 and the credit limit 3.
        Dim iCol As Integer = 1

        If m_bShowRoomNo Then
            Me.lstGuests.AddCol(iCol, 1, "ROOMXXXXX", StringAlignment.Near, "Room")
            iCol += 1
            Me.lstGuests.AddCol(iCol, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Name")
            iCol += 1
            If m_bShowBalance Then
                m_iBalanceCol = iCol
                Me.lstGuests.AddCol(iCol, 1, "�0000.000", StringAlignment.Far, "Balance")
                iCol += 1
            End If
            If m_bShowCreditLimit Then
                m_iCreditLimitCol = iCol
                Me.lstGuests.AddCol(iCol, 1, "�0000000.000", StringAlignment.Far, "Credit Limit")
                iCol += 1
            End If

        Else
            Me.lstGuests.AddCol(iCol, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Name")
            iCol += 1
            If m_bShowBalance Then
                m_iBalanceCol = iCol
                Me.lstGuests.AddCol(iCol, 1, "�0000.000", StringAlignment.Far, "Balance")
                iCol += 1
            End If
            If m_bShowCreditLimit Then
                m_iCreditLimitCol = iCol
                Me.lstGuests.AddCol(iCol, 1, "�0000000.000", StringAlignment.Far, "Credit Limit")
                iCol += 1
            End If

        End If

        ' The beep setting comes from the current terminal record when one is loaded; otherwise
        ' the list keeps its default.
        If Not gblOptions.cThisECR Is Nothing Then Me.lstGuests.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.BeepDisabled)


        Me.lstGuests.ItemPadding = 10


        ' The terminal's own button theme is used only when its override flag is set. Otherwise,
        ' or when no terminal record exists, the global default theme applies.
        If Not gblOptions.cThisECR Is Nothing Then
            If gblOptions.cThisECR.GetFlag2(cECRRec.eFlags2.ButtonThemeOverride) = True Then
                Me.KeyPadControl1.ButtonTheme = gblOptions.cThisECR.ThisEcrButtonTheme
            Else
                Me.KeyPadControl1.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme
            End If

            Me.KeyPadControl1.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.BeepDisabled)

        Else
            Me.KeyPadControl1.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme

        End If

        Me.KeyPadControl1.FontName = cGlobalOptions.GetOption.DefaultFontName
        Me.KeyPadControl1.FontStyle = cGlobalOptions.GetOption.DefaultFontStyle
        Me.KeyPadControl1.FontSize = CSng(Me.GetDefaultFontSize)
        Me.KeyPadControl1.ForeColor = cGlobalOptions.GetOption.m_ButtonTextColour
        ' The keypad stays hidden unless Load switches to single-guest mode.
        Me.KeyPadControl1.Visible = False

    End Sub

    Private Sub frmSelectGuest_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim objItem As RoundedListview.RoundedListViewItem

        ' Passes the index of the name column, which is 2 when the room column comes first and 1
        ' otherwise.
        If Me.m_bShowRoomNo Then
            Me.lstGuests.SizeToCols(2)

        Else
            Me.lstGuests.SizeToCols(1)

        End If

        ' Single-guest mode: with exactly one row, the list is replaced by a fixed-size panel
        ' whose prompt shows the guest's details, plus OK/Cancel keys. With zero rows or more than
        ' one, the list stays as it is.
        If Me.lstGuests.ItemsCount = 1 Then
            objItem = DirectCast(Me.lstGuests.GetItems(0), RoundedListview.RoundedListViewItem)
            If Not objItem Is Nothing Then

                Me.Size = New Size(487, 334)
                Me.CenterToScreen()

                ' Column 1 holds the room number when the room column is shown, and the name
                ' otherwise.
                Me.Prompt = CStr(objItem.Item(1, 1))

                Dim objTotals As cTotals

                ' This cast relies on AddGuest having stored a cTotals in ItemData3 for every row.
                objTotals = DirectCast(objItem.ItemData3, cTotals)

                If Me.m_bShowBalance Then
                    Me.Prompt = Me.Prompt & vbCrLf & cUsrTxt.Txt("Balance #1", cUtilities.FormatVal(objTotals.m_dBalance))
                End If
                If Me.m_bShowCreditLimit Then
                    Me.Prompt = Me.Prompt & vbCrLf & cUsrTxt.Txt("Credit Limit #1", cUtilities.FormatVal(objTotals.m_dCreditLimit))
                End If

                ' The OK key sits in keypad column 1 and Cancel in column 2, which is how
                ' KeyPadControl1_OnButton tells them apart.
                Me.KeyPadControl1.InitKey(1, 1, cGlobalOptions.GetOption.m_ButtonColour, True, Keypad.Keypadkey.enumButtonType.Standard, "OK", Nothing, Theme.ImagePosition.Top, False, 1, String.Empty, Nothing, 0)
                Me.KeyPadControl1.InitKey(2, 1, cGlobalOptions.GetOption.m_ButtonColour, True, Keypad.Keypadkey.enumButtonType.Standard, "Cancel", Nothing, Theme.ImagePosition.Top, False, 1, String.Empty, Nothing, 0)

                Me.KeyPadControl1.Visible = True
                Me.lstGuests.Visible = False
                ' The base form's own OK and exit buttons are turned off, leaving the keypad keys
                ' as the way to answer.
                Me.WantOKButton = False
                Me.WantExitButton = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Cancelling from the base form clears the selection, so ItemData1 and ItemData2 return
    ''' Nothing and GuestName returns an empty string.
    ''' </summary>
    Private Sub frmSelectGuest_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        Me.m_SelectedItem = Nothing
        Me.CloseForm(DialogResult.Cancel)

    End Sub

    ''' <summary>
    ''' Takes whatever row the list currently reports as selected.
    ''' </summary>
    Private Sub frmSelectGuest_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        Me.m_SelectedItem = Me.lstGuests.SelectedItem
        Me.CloseForm(DialogResult.OK)

    End Sub

    Private Sub lstGuests_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstGuests.OnCancelPressed
        Me.m_SelectedItem = Nothing
        Me.CloseForm(DialogResult.Cancel)

    End Sub

    ''' <summary>
    ''' A double-click confirms the clicked row directly, whatever the highlighted row is.
    ''' </summary>
    Private Sub lstGuests_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstGuests.OnItemDoubleClicked
        Me.m_SelectedItem = e.Item
        Me.CloseForm(System.Windows.Forms.DialogResult.OK)

    End Sub

    Private Sub KeyPadControl1_OnButton(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles KeyPadControl1.OnButton
        Select Case e.Col
            Case 1
                ' In single-guest mode row 0 is the only row, so OK confirms it. Any other key
                ' column cancels.
                Me.m_SelectedItem = DirectCast(Me.lstGuests.GetItems(0), RoundedListview.RoundedListViewItem)
                Me.CloseForm(DialogResult.OK)

            Case Else
                Me.m_SelectedItem = Nothing
                Me.CloseForm(DialogResult.Cancel)

        End Select

    End Sub

End Class
