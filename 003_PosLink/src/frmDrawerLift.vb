' Shows a popup list of payment media where a clerk enters a lifted cash amount for each media and
' sees a running total. On Save it writes the amounts to the report totals table and prints a
' slip. The constructor sets up the columns, the clerk combo and the option flags. Load adds one
' row per visible media, and the amount for each row is held in its ItemData2. Each click edits
' one row's amount and marks the form changed when the new amount differs. OK writes two record
' sets, one under CASH_LIFT_TTL tagged with the selected clerk and one under CASH_LIFT with clerk
' 0, then prints; it writes nothing when no amount changed or the clerk is an engineer.
Imports CustomControl
Imports EposDatabase

Public Class frmDrawerLift
  Inherits frmPopupBase

  ''' <summary>
  ''' Clerk ID stored in the CASH_LIFT_TTL records and passed to the printout; it stays 0 when no
  ''' clerk is passed in, and it follows the clerk combo after that.
  ''' </summary>
  Private m_lCurrentClerk As Long = 0
  Private m_bEngineer As Boolean = False
  Private m_bTwoConfirmations As Boolean = False
  ''' <summary>
  ''' Set when any entered amount differs from the row's previous amount, and never cleared by
  ''' entering the old value again; it decides whether OK writes and prints anything.
  ''' </summary>
  Private m_bChanges As Boolean = False
  Private m_iCurrentSession As Integer

  ''' <summary>
  ''' After OK is pressed by an engineer clerk this reads False, because the OK handler clears the
  ''' flag before writing.
  ''' </summary>
  Public ReadOnly Property CashDecChanged() As Boolean
    Get
      Return m_bChanges
    End Get
  End Property

  Public Sub New(ByRef objCurrentClerk As cClerkRec, objFlags As FunctionFlags.cCashLift, iCurrentSession As Integer)
    MyBase.New()

    InitializeComponent()
    SetControlFonts()

    m_iCurrentSession = iCurrentSession

    Label2.Text = cUsrTxt.Txt("Total") & ":"
    Title = cUsrTxt.Txt("Cash Lift")
    m_bChanges = False

    ' Three columns: a narrow spacer, the media description, and the right-aligned amount that the
    ' click handler rewrites.
    lstMedias.AddCol(1, 1, 5, StringAlignment.Near, "")
    lstMedias.AddCol(2, 1, 250, StringAlignment.Near, "")
    lstMedias.AddCol(3, 1, 80, StringAlignment.Far, "")

    If gblOptions.cThisECR IsNot Nothing Then
      lstMedias.BeepDisabled = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.NoSounds)
    End If

    If objCurrentClerk IsNot Nothing Then
      m_lCurrentClerk = objCurrentClerk.ClerkID
      m_bEngineer = objCurrentClerk.EngineerClerk
    End If

    Dim c As New cClerk
    ' The combo is only filled when a clerk is given, since its security level limits the list;
    ' the selection below then falls back to ID 0.
    If objCurrentClerk IsNot Nothing Then
      c.InitComboWithSecurity(comClerks, objCurrentClerk.SecurityLevel(gblOptions.cThisECR))
    End If
    comClerks.SelectedItemData = m_lCurrentClerk
    If objFlags.GetFlag(FunctionFlags.cCashLift.Flags.ALLOW_CLERK_SELECT) = False Then
      comClerks.Enabled = False
    Else
      comClerks.Enabled = True
    End If

    ' This flag is only passed on to the printout; the form itself asks for no second
    ' confirmation.
    m_bTwoConfirmations = objFlags.GetFlag(FunctionFlags.cCashLift.Flags.TWO_CONFIRMATIONS)
    lstMedias.OKButtonText = "Save"
  End Sub

  Private Sub frmCashDec_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    lstMedias.ClearItems()
    lstMedias.ItemPadding = 15

    Dim ttlCashTransactions As Double
    Dim oMedia As New cMedia
    If oMedia.Open("Select * From Medias Order By MediaNo", True) Then
      Do Until oMedia.EOF
        Dim oMediaRec As New cMediaRec
        oMediaRec.InitFromDatabase(oMedia)
        ' Media flagged DontShowInCashLift get no row, so no lift records are ever written for
        ' them.
        If oMediaRec.DontShowInCashLift = False Then
          Dim Item As New RoundedListview.RoundedListViewItem
          Item.SetItem(1, 1, "")
          Item.SetItem(2, 1, oMediaRec.Description)
          Item.SetItem(3, 1, Format(ttlCashTransactions, "#0.00"))
          Item.ItemData = oMediaRec
          ' ItemData2 is the amount store read by the total, the change check and the OK handler;
          ' every row starts at 0.
          Item.ItemData2 = 0 'Hold expected media amount
          lstMedias.AddItem(Item)
        End If
        oMedia.MoveNext()
      Loop
    End If
    ' Close runs whether or not Open succeeded.
    oMedia.Close()
    oMedia = Nothing
    lblTotal.Text = Format(0, "#0.00")
  End Sub

  Private Sub lstMedias_ItemClicked(sender As Object, e As RoundedListview.RoundedListviewEventArgs) Handles lstMedias.ItemClicked
    If e.Item Is Nothing = False Then
      Dim dExpected As Double = 0.0
      Try
        ' Val reads the row's previous amount for the change check below; any failure counts it as
        ' 0.
        dExpected = Val(e.Item.ItemData2)
      Catch ex As Exception
        dExpected = 0
      End Try

      Dim frmGetValue As New frmEntry(cUsrTxt.Txt("Enter Value For") & ": " & CType(e.Item.ItemData, cMediaRec).Description, cMagCardConfig.eNumCardTypes.NOT_SET, 10, False, False, String.Empty)
      frmGetValue.DecimalPlaces = 2
      frmGetValue.StartPosition = FormStartPosition.CenterParent
      frmGetValue.ShowDialog()
      If frmGetValue.DialogResult = Windows.Forms.DialogResult.OK Then
        Try
          e.Item.ItemData2 = frmGetValue.ReturnValue
          e.Item.SetItem(3, 1, Format(frmGetValue.ReturnValue, "#0.00"))
        Catch ex As Exception
        End Try
        ' Example: a row holding 20.00 re-entered as 20.00 leaves the flag alone, while entering
        ' 25.00 sets it.
        If dExpected <> frmGetValue.ReturnValue Then
          m_bChanges = True
        End If
      End If
      frmGetValue.Dispose()
      lstMedias.Refresh()
    End If

    ' The total is rebuilt from all rows on every click, even when no item was hit; rows of 10.50
    ' and 5 give 15.50.
    Dim dTtlCashDecs As Double
    Dim objListItem As RoundedListview.RoundedListViewItem = Nothing
    For Each objListItem In lstMedias.GetItems
      dTtlCashDecs += cUtilities.ObjectToDouble(objListItem.ItemData2)
    Next
    lblTotal.Text = Format(dTtlCashDecs, "#0.00")
  End Sub


  Private Sub lstMedias_OnCancelPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstMedias.OnCancelPressed
    CloseForm(Windows.Forms.DialogResult.Cancel)
  End Sub

  Private Sub lstMedias_OnOkPressed(ByVal sender As Object, ByVal e As CustomControl.RoundedListview.RoundedListviewEventArgs) Handles lstMedias.OnOkPressed
    Dim rt As New cReportTotals
    Dim objListItem As RoundedListview.RoundedListViewItem = Nothing

    ' An engineer clerk skips all writing and printing, but the form still closes with OK.
    If m_bEngineer = True Then
      m_bChanges = False
    End If

    If m_bChanges = True Then
      'Write the expected to db
      Dim iReportNumber As Integer = cReportTotals.eNumReports.CASH_LIFT_TTL
      ' Each save gets a new batch number, one past the highest SubReportOffset stored for this
      ' report type. For example, if the highest is 7, every media row of this save shares offset
      ' 8.
      Dim lSubRepOffset As Long = rt.MaxNo("SubReportOffset", "ReportType=" & iReportNumber) + 1

      For Each objListItem In lstMedias.GetItems
        Dim objMedia As cMediaRec = CType(objListItem.ItemData, cMediaRec)
        ' Records are looked up by terminal, report type, media number, batch offset and clerk. A
        ' match is edited; otherwise a new record gets its terminal and clerk set once.
        If rt.Find(gblOptions.cThisECR.EcrNo, cReportTotals.eNumReports.CASH_LIFT_TTL, objMedia.m_lMediaNo, lSubRepOffset, m_lCurrentClerk) = True Then
          rt.Edit()
        Else
          rt.AddNew()
          rt.SetFields("TerminalNo", gblOptions.cThisECR.EcrNo)
          rt.SetFields("SubReportOffset2", m_lCurrentClerk)
        End If

        rt.SetFields("ReportType", cReportTotals.eNumReports.CASH_LIFT_TTL)
        rt.SetFields("ReportOffset", objMedia.m_lMediaNo)
        rt.SetFields("SubReportOffset", lSubRepOffset)

        ' All four levels get quantity 1 and the same entered amount, and rows with a zero amount
        ' are written too.
        rt.SetFields("RepQuantityL1", 1)
        rt.SetFields("RepStockQuantityL1", 1)
        rt.SetFields("RepValueL1", objListItem.ItemData2)
        rt.SetFields("RepQuantityL2", 1)
        rt.SetFields("RepStockQuantityL2", 1)
        rt.SetFields("RepValueL2", objListItem.ItemData2)
        rt.SetFields("RepQuantityL3", 1)
        rt.SetFields("RepStockQuantityL3", 1)
        rt.SetFields("RepValueL3", objListItem.ItemData2)
        rt.SetFields("RepQuantityL4", 1)
        rt.SetFields("RepStockQuantityL4", 1)
        rt.SetFields("RepValueL4", objListItem.ItemData2)

        ' Sales data is written with the business date, terminal and session before Update commits
        ' the record.
        rt.WriteSalesData(gblOptions.szAppPath, rt, gblOptions.cThisECR.BusinessDate, gblOptions.cThisECR.EcrNo, m_iCurrentSession)

        rt.Update()
        rt.Close()
      Next

      'Write the actual input to db
      iReportNumber = cReportTotals.eNumReports.CASH_LIFT
      ' The CASH_LIFT batch number is worked out separately from the CASH_LIFT_TTL one and
      ' overwrites it, so only this value reaches the printout.
      lSubRepOffset = rt.MaxNo("SubReportOffset", "ReportType=" & iReportNumber) + 1

      For Each objListItem In lstMedias.GetItems
        Dim objMedia As cMediaRec = CType(objListItem.ItemData, cMediaRec)
        ' Clerk 0 is used in this set, so these records are not kept per clerk, unlike the
        ' CASH_LIFT_TTL pass.
        If rt.Find(gblOptions.cThisECR.EcrNo, cReportTotals.eNumReports.CASH_LIFT, objMedia.m_lMediaNo, lSubRepOffset, 0L) = True Then
          rt.Edit()
        Else
          rt.AddNew()
          rt.SetFields("TerminalNo", gblOptions.cThisECR.EcrNo)
          rt.SetFields("SubReportOffset2", 0)
        End If

        rt.SetFields("ReportType", cReportTotals.eNumReports.CASH_LIFT)
        rt.SetFields("ReportOffset", objMedia.m_lMediaNo)
        rt.SetFields("SubReportOffset", lSubRepOffset)

        rt.SetFields("RepQuantityL1", 1)
        rt.SetFields("RepStockQuantityL1", 1)
        rt.SetFields("RepValueL1", objListItem.ItemData2)
        rt.SetFields("RepQuantityL2", 1)
        rt.SetFields("RepStockQuantityL2", 1)
        rt.SetFields("RepValueL2", objListItem.ItemData2)
        rt.SetFields("RepQuantityL3", 1)
        rt.SetFields("RepStockQuantityL3", 1)
        rt.SetFields("RepValueL3", objListItem.ItemData2)
        rt.SetFields("RepQuantityL4", 1)
        rt.SetFields("RepStockQuantityL4", 1)
        rt.SetFields("RepValueL4", objListItem.ItemData2)

        rt.WriteSalesData(gblOptions.szAppPath, rt, gblOptions.cThisECR.BusinessDate, gblOptions.cThisECR.EcrNo, m_iCurrentSession)

        rt.Update()
        rt.Close()
      Next

      ' The printout gets the CASH_LIFT batch number, the selected clerk, the confirmation flag
      ' and the list control, with the amounts still in its rows.
      Call cPrinting.PrintDrawerLift(gblOptions.szAppPath, lSubRepOffset, m_lCurrentClerk, m_bTwoConfirmations, lstMedias, gblOptions.cThisECR)
    End If
    CloseForm(Windows.Forms.DialogResult.OK)
  End Sub

  Private Sub comClerks_SelectedValueChanged(sender As Object, e As EventArgs) Handles comClerks.SelectedValueChanged
    ' Changing the combo changes which clerk the CASH_LIFT_TTL records and the printout use when
    ' OK is pressed.
    m_lCurrentClerk = comClerks.SelectedItemData
  End Sub
End Class
