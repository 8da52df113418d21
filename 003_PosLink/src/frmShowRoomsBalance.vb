' Shows a room's transaction rows and balance in a popup, and lets the user pick a row, pay the
' balance or print a statement. Callers construct the form, then fill rows through one of the
' AddBalance or AddBalanceItem overloads, passing iPos = 0 on the first call so the columns are
' rebuilt. They then call AddGuest to set the balance and show the form. Rows and balance must be
' supplied before the form loads, because the Load handler uses them to decide whether the pay key
' appears. The close handlers record the selected row and the finalise flag, which callers read
' back through the properties.
Imports EposDatabase
Imports CustomControl

Public Class frmShowRoomsBalance
  Inherits frmPopupBase

  Private m_SelectedItem As RoundedListview.RoundedListViewItem = Nothing
  Private m_bFinaliseRoom As Boolean = False
  Private m_dBalanceToPay As Double = 0.0
  Private m_iTransItems As Integer = 0
  Private m_bShowFinalizeRoom As Boolean = False
  Private m_szRoomNo As String = String.Empty
  Private m_szGuestName As String = String.Empty
  Private m_arrSales As New ArrayList
  Private m_arrSettlements As New ArrayList

  Private m_dTotalSales As Double = 0.0
  Private m_dTotalSettlements As Double = 0.0

  Public ReadOnly Property FinaliseRoom() As Boolean
    Get
      Return m_bFinaliseRoom
    End Get
  End Property

  Public ReadOnly Property RoomBalance() As Double
    Get
      Return m_dBalanceToPay
    End Get
  End Property

  Public ReadOnly Property TotalSales() As Double
    Get
      Return m_dTotalSales
    End Get
  End Property

  Public ReadOnly Property TotalSettlements() As Double
    Get
      Return m_dTotalSettlements
    End Get
  End Property

  ''' <summary>
  ''' Rebuilds the currency settings on every call. When a symbol is set, the minus sign goes in
  ''' front of it, so -5.5 gives "-" &amp; symbol &amp; "5.50" rather than the symbol followed by
  ''' "-5.50". With no symbol, Format already yields "-5.50".
  ''' </summary>
  Private Function FormatVal(ByVal dValue As Double) As String
    Dim globalCurrencySettings As cGlobalSettings.cCurrencySettings
    Dim globalSettings As New cGlobalSettings
    globalCurrencySettings = globalSettings.GetInterFace(cGlobalSettings.eGlobalSettingsType.currency)
    Dim cSymbol As String = globalCurrencySettings.CurrencySymbolFormatted
    Dim szVal As String = cSymbol & Format(dValue, "#0.00")
    If cSymbol.Length > 0 Then
      If dValue < 0 Then
        dValue = dValue * -1
        szVal = "-" & cSymbol & Format(dValue, "#0.00")
      End If

    End If

    Return szVal
  End Function

  ''' <summary>
  ''' szLocation and iTerminal are not used. Rows added here do not go into the sales or settlement
  ''' lists, so printing falls back to passing the list control.
  ''' </summary>
  Public Sub AddBalance(ByVal dtDate As DateTime, ByVal iType As Integer, ByVal szLocation As String, _
                        ByVal iTerminal As Integer, ByVal dValue As Decimal, ByVal iPos As Integer)
    Dim item As RoundedListview.RoundedListViewItem

    ' The first row resets the columns, which drops the single column the constructor added.
    If iPos = 0 Then
      lstGuests.ClearCols()
      lstGuests.AddCol(1, 1, "XXX/XX/XXXX", StringAlignment.Near, String.Empty)
      lstGuests.AddCol(2, 1, "XXX/XX/XXXX", StringAlignment.Near, String.Empty)
      lstGuests.AddCol(3, 1, "XXX/XX/XXXX", StringAlignment.Far, String.Empty)
    End If

    item = New RoundedListview.RoundedListViewItem
    item.SetItem(1, 1, dtDate)
    ' Any iType other than 0 or 1 leaves the description column empty.
    Select Case iType
      Case 0 'Sale"
        item.SetItem(2, 1, "Sale")
      Case 1 'Payment"
        item.SetItem(2, 1, "Settlement")
    End Select

    ' The value is shown without a currency symbol, so 12.5 shows as "12.50".
    item.SetItem(3, 1, Format(dValue, "#0.00"))
    lstGuests.AddItem(item)
    m_iTransItems += 1
  End Sub

  ''' <summary>
  ''' Same layout as AddBalance plus a description column. Rows are also collected per type and
  ''' summed, for use by the printed statement.
  ''' </summary>
  Public Sub AddBalanceItem(ByVal dtDate As DateTime, ByVal iType As Integer, ByVal szLocation As String, _
                       ByVal iTerminal As Integer, ByVal dValue As Decimal, ByVal iPos As Integer, _
                       ByVal szItemDesc As String)
    Dim item As RoundedListview.RoundedListViewItem

    If iPos = 0 Then
      lstGuests.ClearCols()
      lstGuests.AddCol(1, 1, "XXX/XX/XXXX", StringAlignment.Near, String.Empty)
      lstGuests.AddCol(2, 1, "XXX/XX/XXXX", StringAlignment.Near, String.Empty)
      lstGuests.AddCol(3, 1, "XXX/XX/XXXX", StringAlignment.Near, String.Empty)
      lstGuests.AddCol(4, 1, "XXX/XX/XXXX", StringAlignment.Far, String.Empty)
    End If

    item = New RoundedListview.RoundedListViewItem
    item.SetItem(1, 1, dtDate)
    ' The same item object is kept in both a list and the control. A type other than 0 or 1 is
    ' displayed but counted in neither total.
    Select Case iType
      Case 0 'Sale"
        item.SetItem(2, 1, cUsrTxt.Txt("Sale"))
        m_arrSales.Add(item)
        ' The Decimal value is added into a Double total, so sales of 10.00 and 2.50 give
        ' TotalSales 12.5.
        m_dTotalSales += dValue
      Case 1 'Payment"
        item.SetItem(2, 1, cUsrTxt.Txt("Settlement"))
        m_arrSettlements.Add(item)
        m_dTotalSettlements += dValue
    End Select
    item.SetItem(3, 1, szItemDesc)
    item.SetItem(4, 1, Format(dValue, "#0.00"))
    lstGuests.AddItem(item)

    m_iTransItems += 1
  End Sub

  ''' <summary>
  ''' Takes already-formatted strings and turns headers on. Totals and the sales and settlement
  ''' lists are not touched here.
  ''' </summary>
  Public Sub AddBalance(ByVal szDate As String, ByVal szDesc As String, ByVal szValue As String, ByVal iPos As Integer)
    Dim item As RoundedListview.RoundedListViewItem

    If iPos = 0 Then
      lstGuests.ClearCols()
      lstGuests.ShowHeaders = True
      lstGuests.AddCol(1, 1, "XXX/XX/XXXX", StringAlignment.Near, "Date")
      lstGuests.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Description")
      lstGuests.AddCol(3, 1, "�XXXX.XX", StringAlignment.Far, "Value")
    End If

    item = New RoundedListview.RoundedListViewItem
    item.SetItem(1, 1, szDate)
    item.SetItem(2, 1, szDesc)
    item.SetItem(3, 1, szValue)
    lstGuests.AddItem(item)

    m_iTransItems += 1
  End Sub

  ''' <summary>
  ''' The balance stored here drives both the label and whether the Load handler shows the pay key.
  ''' </summary>
  Public Sub AddGuest(ByVal szGuestName As String, ByVal dBalance As Double)
    lblGuestBalance.Text = cUsrTxt.Txt("Balance") & ": " & FormatVal(dBalance)
    lblGuestname.Text = szGuestName
    m_szGuestName = szGuestName
    m_dBalanceToPay = dBalance
  End Sub

  Public ReadOnly Property ItemData1() As Object
    Get
      If Not m_SelectedItem Is Nothing Then
        Return m_SelectedItem.ItemData
      End If

      Return Nothing
    End Get
  End Property

  ''' <summary>
  ''' Returns the guest name only after a row has been selected. After a cancel, or before any
  ''' selection, it returns an empty string.
  ''' </summary>
  Public ReadOnly Property GuestName() As String
    Get
      If Not m_SelectedItem Is Nothing Then
        Return m_szGuestName
      End If

      Return String.Empty
    End Get
  End Property

  Public ReadOnly Property ItemData2() As Object
    Get
      If Not m_SelectedItem Is Nothing Then
        Return m_SelectedItem.ItemData2
      End If

      Return Nothing
    End Get
  End Property

  Public ReadOnly Property SelectedItem() As RoundedListview.RoundedListViewItem
    Get
      Return m_SelectedItem
    End Get
  End Property

  ''' <summary>
  ''' bShowFinalizeRoom only takes effect in the Load handler, combined with the row count and
  ''' balance.
  ''' </summary>
  Public Sub New(ByVal szRoomNo As String, ByVal bShowFinalizeRoom As Boolean)
    Me.InitializeComponent()
    Me.SetControlFonts()
    m_bShowFinalizeRoom = bShowFinalizeRoom
    m_szRoomNo = szRoomNo
    Title = cUsrTxt.Txt("Room Balance - Room ") & szRoomNo

    ' Placeholder column used until the first AddBalance or AddBalanceItem call with iPos = 0
    ' clears it.
    Dim iWidth As Integer = 500
    lstGuests.AddCol(1, 1, iWidth, StringAlignment.Near, "")
    lstGuests.ItemPadding = 10

    If Not gblOptions.cThisECR Is Nothing Then
      lstGuests.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.NoKeyClickySound)
    End If
    Dim fButtonFont As Font = cFonts.GetFont(cGlobalOptions.GetOption.DefaultFontName, GetDefaultFontSize, cGlobalOptions.GetOption.DefaultFontStyle)
    lblGuestBalance.Font = fButtonFont
    lblGuestBalance.ForeColor = cGlobalOptions.GetOption.m_TextColour
    lblGuestname.Font = fButtonFont
    lblGuestname.ForeColor = cGlobalOptions.GetOption.m_TextColour
    lblTransactions.Font = fButtonFont
    lblTransactions.ForeColor = cGlobalOptions.GetOption.m_TextColour

    ' The print button is offered only when the terminal has a receipt printer number above zero.
    If gblOptions.cThisECR.ReceiptPrinter > 0 Then
      WantPrintButton = True
    Else
      WantPrintButton = False
    End If
  End Sub

  Private Sub frmShowRoomsBalance_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' The pay key needs at least one row, a non-zero balance and the constructor flag. Any missing
    ' condition hides it.
    If m_iTransItems > 0 Then
      If RoomBalance <> 0 Then
        If m_bShowFinalizeRoom Then
          PaymentKeypad.ButtonTheme = EposDatabase.cGlobalOptions.GetOption.DefaultTheme
          PaymentKeypad.FontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
          PaymentKeypad.FontSize = GetDefaultFontSize
          PaymentKeypad.FontStyle = EposDatabase.cGlobalOptions.GetOption.DefaultFontStyle
          PaymentKeypad.ForeColor = EposDatabase.cGlobalOptions.GetOption.m_ButtonTextColour
          PaymentKeypad.Visible = True
          PaymentKeypad.Rows = 1
          PaymentKeypad.Cols = 1
          ' A single one-by-one key, so any button event on this keypad means "pay".
          PaymentKeypad.InitKey(1, 1, cGlobalOptions.GetOption.m_ButtonColour, True, Keypad.Keypadkey.enumButtonType.Text, "Pay Room Balance", Nothing, Theme.ImagePosition.Left, False, 1, String.Empty, Nothing, 0)
        Else
          PaymentKeypad.Visible = False
        End If
      Else
        PaymentKeypad.Visible = False
      End If
    Else
      PaymentKeypad.Visible = False
    End If
  End Sub

  ''' <summary>
  ''' Clearing the selection makes ItemData1 and ItemData2 return Nothing and GuestName return an
  ''' empty string to the caller.
  ''' </summary>
  Private Sub frmSelectGuest_OnCancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnCancelPressed
    m_SelectedItem = Nothing
    CloseForm(System.Windows.Forms.DialogResult.Cancel)
  End Sub

  Private Sub frmSelectGuest_OnOKPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnOKPressed
    ' May store Nothing if no row is selected, while the form still closes with OK.
    m_SelectedItem = lstGuests.SelectedItem()
    CloseForm(System.Windows.Forms.DialogResult.OK)
  End Sub

  Private Sub lstGuests_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstGuests.OnCancelPressed
    m_SelectedItem = Nothing
    CloseForm(System.Windows.Forms.DialogResult.Cancel)
  End Sub

  Private Sub lstGuests_OnItemDoubleClicked(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstGuests.OnItemDoubleClicked
    m_SelectedItem = e.Item
    CloseForm(System.Windows.Forms.DialogResult.OK)
  End Sub

  ''' <summary>
  ''' Requires a selected row. Without one, the press is ignored and the form stays open with
  ''' FinaliseRoom still False.
  ''' </summary>
  Private Sub PaymentKeypad_OnButton(ByVal sender As Object, ByVal e As CustomControl.Keypad.KeypadEventArgs) Handles PaymentKeypad.OnButton
    m_SelectedItem = lstGuests.SelectedItem()
    If Not m_SelectedItem Is Nothing Then
      m_bFinaliseRoom = True
      CloseForm(System.Windows.Forms.DialogResult.OK)
    End If
  End Sub

  Private Sub frmShowRoomsBalance_OnPrintButtonPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnPrintButtonPressed
    Dim pdoc As New cPrintDocument
    pdoc.PrinterNo = gblOptions.cThisECR.ReceiptPrinter
    pdoc.WantFeedAndCut = True
    pdoc.SendLogo = True

    ' The itemised statement is used only when AddBalanceItem recorded at least one sale. A room
    ' with only settlements, or rows from the other overloads, is printed from the list control
    ' instead.
    If m_arrSales.Count > 0 Then
      cPrinting.PrintRoomStateMent(pdoc, m_arrSales, m_arrSettlements, "Room Statement - Room " & m_szRoomNo, Me.RoomBalance, m_szRoomNo, m_szGuestName, TotalSales, TotalSettlements, gblOptions.objCurrentClerk, gblOptions.cThisECR)
    Else
      cPrinting.PrintRoomStateMent(pdoc, lstGuests, "Room Statement - Room " & m_szRoomNo, Me.RoomBalance, m_szRoomNo, m_szGuestName, gblOptions.objCurrentClerk, gblOptions.cThisECR)
    End If

    pdoc.Print(gblOptions.szAppPath, gblOptions.cThisECR)
  End Sub

End Class
