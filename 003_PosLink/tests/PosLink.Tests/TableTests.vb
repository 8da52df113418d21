''' <summary>Tables: a table is opened by number, its items stored, then recalled and paid; a seating area's key loads its keyboard.</summary>
<Collection("Till")>
Public Class TableTests
    ''' <summary>
    ''' Each test drives the single till the "Till" collection shares through this fixture, and its
    ''' database carries over from test to test. The tests here therefore pay off any table they
    ''' open and put back any function, plan or setting they change.
    ''' </summary>
    Private ReadOnly m_objTill As TillFixture

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test, so Day.SignedOn runs before every
    ''' test and each one starts with the clerk already on.
    ''' </summary>
    Public Sub New(ByVal objTill As TillFixture)
        m_objTill = objTill
        Day.SignedOn(objTill)
    End Sub

    <Fact>
    Public Sub TableIsOpenedStoredRecalledAndPaid()
        ' The number keyed on the pad before Open Table is taken as the table number, so this
        ' opens table 5 and makes the current transaction a table track.
        Day.Keypad(m_objTill, "5")
        Day.Press(m_objTill, "FunctionBar", "Open Table")
        Assert.Equal(cTransaction.eTrackType.ekTable, gblOptions.objCurrentTransaction.TrackType)
        Day.Press(m_objTill, "MainKeyboard", "Coffee")
        Day.Press(m_objTill, "MainKeyboard", "Tea")
        ' Store takes the lines off the screen, leaving the journal at 0.00. The track keeps the
        ' total: Coffee 2.50 plus Tea 1.80 is 4.30, which TableTotal reads back from table 5's
        ' row.
        Day.Press(m_objTill, "FunctionBar", "Store")
        Assert.EndsWith(" = 0.00", Day.Journal(m_objTill))
        Assert.Equal(4.3, TableTotal())

        ' Opening table 5 again brings back its stored lines, followed by a line naming the clerk
        ' who stored them.
        Day.Keypad(m_objTill, "5")
        Day.Press(m_objTill, "FunctionBar", "Open Table")
        Assert.StartsWith("Coffee 2.50; Tea 1.80; Stored By Alice", Day.Journal(m_objTill))
        ' Amounts are keyed in pence, so "1000" tenders 10.00. Against 4.30 that leaves change of
        ' 10.00 − 4.30 = 5.70, which is the line the journal ends with.
        Day.PayCash(m_objTill, "1000")
        Assert.EndsWith("CHANGE 5.70 = 5.70", Day.Journal(m_objTill))
        ' Once the table is paid, TableTotal finds no stored total for table 5 and returns 0.
        Assert.Equal(0.0, TableTotal())
    End Sub

    <Fact>
    Public Sub OpenTableWithNoNumberAsksForIt()
        ' A sale is rung before the table is asked for, and its journal text is kept so the cancel
        ' can be shown to leave it exactly as it was.
        Day.Press(m_objTill, "MainKeyboard", "Cake")
        Dim szSale As String = Day.Journal(m_objTill)
        ' With nothing keyed, Open Table opens the table entry form instead of a table. The press
        ' comes back False, and the form it left open is fetched next.
        Assert.False(Day.Press(m_objTill, "FunctionBar", "Open Table", 3000))
        Dim objEntry As frmTableEntry = m_objTill.Dialog(Of frmTableEntry)()
        Dim objCancel As Control = objEntry.Controls.Find("btnExit", True)(0)
        ' Protected OnClick is called through reflection on the UI thread, which raises the
        ' button's Click as a tap on Cancel would.
        m_objTill.OnUi(Sub() objCancel.GetType().GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objCancel, {EventArgs.Empty}))
        Assert.True(m_objTill.Closed(objEntry))
        Assert.Equal(szSale, Day.Journal(m_objTill))
        Assert.NotEqual(cTransaction.eTrackType.ekTable, gblOptions.objCurrentTransaction.TrackType)
        ' Pays off the Cake sale so the second round starts with no sale on the till.
        Day.PayCash(m_objTill, String.Empty)

        Assert.False(Day.Press(m_objTill, "FunctionBar", "Open Table", 3000))
        objEntry = m_objTill.Dialog(Of frmTableEntry)()
        ' Keying 5 and Enter on the same form opens table 5. The transaction's Offset then holds
        ' the table number.
        Day.Answer(m_objTill, "5", "Enter")
        Assert.True(m_objTill.Closed(objEntry))
        Assert.Equal(cTransaction.eTrackType.ekTable, gblOptions.objCurrentTransaction.TrackType)
        Assert.Equal(5L, gblOptions.objCurrentTransaction.Offset)
        ' Cake is rung on table 5 and paid there, so no stored table is left behind for the next
        ' test.
        Day.Press(m_objTill, "MainKeyboard", "Cake")
        Day.PayCash(m_objTill, String.Empty)
    End Sub

    <Fact>
    Public Sub SeatingAreaKeyLoadsTheAreasKeyboard()
        ' The transaction's seating area is saved and set to 1. For area 1, the Area Keyboard key
        ' is expected to load main keyboard level 2.
        Dim iArea As Integer = gblOptions.objCurrentTransaction.SeatingArea
        gblOptions.objCurrentTransaction.SeatingArea = 1
        Try
            Day.Press(m_objTill, "FunctionBar", "Area Keyboard")
            Assert.Equal(2L, CType(m_objTill.Ctl("MainKeyboard"), KeyboardControl).KeyboardLevel)
        Finally
            ' The area is put back and the home keyboard is reloaded on the UI thread, so later
            ' tests find their usual sales keys on MainKeyboard.
            gblOptions.objCurrentTransaction.SeatingArea = iArea
            m_objTill.OnUi(Sub() m_objTill.Engine.LoadHomekeyboard(gblOptions.objCurrentTransaction))
        End Try
    End Sub

    ''' <summary>Table 6 split (Tea on bill 2, paid first, then Coffee): each bill is paid on its own, and its receipt prints its own lines' VAT (1.80 / 6, 2.50 / 6).</summary>
    <Fact>
    Public Sub SplitBillIsPaidABillAtATime()
        ' Receipts go to this loopback printer. Received gives back the printed text the test
        ' reads, here looked at up to the named line.
        Dim objPrinter As LoopbackPrinter = Day.Printer()
        ' Receipts may be off on the till. They are switched on only when they were off, and the
        ' Finally switches them off again only in that case.
        Dim bReceiptOff As Boolean = Not m_objTill.Engine.RecieptOn
        If bReceiptOff Then Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
        Try
            Day.Keypad(m_objTill, "6")
            Day.Press(m_objTill, "FunctionBar", "Open Table")
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            ' Moves Tea onto bill 2, which is then paid first.
            Day.SplitTeaOff(m_objTill)
            ' 2.00 tendered on bill 2 (Tea 1.80) prints that bill's VAT alone. VAT inside a 20%
            ' price is a sixth of it, so 1.80 / 6 = 0.30.
            Day.Keypad(m_objTill, "200")
            Day.Press(m_objTill, "FunctionBar", "Cash")
            Assert.Matches("VAT\W+0\.30", objPrinter.Received("CHANGE"))
            ' After bill 2 is paid, only Coffee is left on screen, with a subtotal of 2.50.
            Assert.StartsWith("Coffee 2.50", Day.Journal(m_objTill))
            Assert.EndsWith("SUBTOTAL 2.50 = 2.50", Day.Journal(m_objTill))
            ' 3.00 on the last bill (Coffee 2.50): its VAT is 2.50 / 6 = 0.4166…, printed as 0.42,
            ' and the change is 3.00 − 2.50 = 0.50.
            Day.Keypad(m_objTill, "300")
            Day.Press(m_objTill, "FunctionBar", "Cash")
            Assert.Matches("VAT\W+0\.42", objPrinter.Received("CHANGE"))
            Assert.EndsWith("CHANGE 0.50 = 0.50", Day.Journal(m_objTill))
            ' With both bills paid, the current transaction is no longer a table.
            Assert.NotEqual(cTransaction.eTrackType.ekTable, gblOptions.objCurrentTransaction.TrackType)
        Finally
            If bReceiptOff Then Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
        End Try
    End Sub

    ''' <summary>Transaction Name (its name set on the key) on the table plan, table 7 picked: the name goes on table 7's stored track.</summary>
    <Fact>
    Public Sub TransactionNameOnThePlanNamesTheTable()
        ' Table 7 is stored with a Coffee so that it has a tracking row for the name to go on.
        Day.Keypad(m_objTill, "7")
        Day.Press(m_objTill, "FunctionBar", "Open Table")
        Day.Press(m_objTill, "MainKeyboard", "Coffee")
        Day.Press(m_objTill, "FunctionBar", "Store")
        ' ShowPlan opens the plan with table 7 picked. The value it returns is handed back to
        ' ClosePlan in the Finally.
        Dim iLevel As Integer = Day.ShowPlan(m_objTill, 7)
        Try
            ' The Transaction Name function is added with "Smith" as its name. This press is
            ' expected to finish without a dialog.
            m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eTransactionName, "Smith")})
            ' Table tracks sit in TrackingMaster keyed by Offset (the table number) and TrackType.
            ' The name is expected in TrackDesc on table 7's row.
            Dim objTracks As New cTrackingMaster
            objTracks.Open("SELECT * FROM TrackingMaster WHERE Offset=@p0 AND TrackType=@p1", True, 7, CInt(cTransaction.eTrackType.ekTable))
            Assert.Equal("Smith", objTracks.StringValue("TrackDesc"))
            objTracks.Close()
        Finally
            Day.ClosePlan(m_objTill, iLevel)
        End Try
        ' Table 7 is opened again and paid so it is not left stored.
        Day.Keypad(m_objTill, "7")
        Day.Press(m_objTill, "FunctionBar", "Open Table")
        Day.PayCash(m_objTill, String.Empty)
    End Sub

    ''' <summary>
    ''' Print Bill on the plan after the start's take-up (the fixture's start), table 12 stored and picked: a tick of the plan's
    ''' timer that fetches no status leaves the table its status, and the table's bill prints. With no tracking master the table
    ''' is then open on no till (Bill Printed on the plan's next fetch), so Move takes it to table 9 at once.
    ''' </summary>
    <Fact>
    Public Sub PrintBillOnThePlanPrintsTheTablesBill()
        Dim objPrinter As LoopbackPrinter = Day.Printer()
        ' Table 12 is stored with a Cake: the table whose bill is printed and then moved.
        Day.Keypad(m_objTill, "12")
        Day.Press(m_objTill, "FunctionBar", "Open Table")
        Day.Press(m_objTill, "MainKeyboard", "Cake")
        Day.Press(m_objTill, "FunctionBar", "Store")
        ' Adds table 9 to plan level 1 at x 300, y 50, 100 by 100, giving Move a free table to go
        ' to.
        Assert.True(New cRecordset().Open("INSERT INTO TablePlanDet (LevelNo, TableNo, Description, xPos, yPos, Width, Height, SeatsAccross, SeatsDown) VALUES (1, @p0, 'T', 300, 50, 100, 100, 1, 1)", False, 9))
        Dim iLevel As Integer = Day.ShowPlan(m_objTill, 12)
        ' A terminal number other than 0, so that a lock left on the table shows in its OnEcr.
        Dim iEcrNo As Integer = gblOptions.cThisECR.EcrNo
        gblOptions.cThisECR.EcrNo = 1
        Try
            Dim objPlan As TablePlan = CType(m_objTill.Ctl("TablePlan1"), TablePlan)
            ' The plan's private tick counter is read through reflection, on the UI thread, every
            ' 200 ms for up to 100 tries (about 20 s). The wait ends on the first tick that has
            ' moved off the start and is not a multiple of 6. For example, from a start of 17 the
            ' next tick, 18, does not end it, but 19 does.
            Dim objTicks As Reflection.FieldInfo = GetType(TablePlan).GetField("m_iTicks", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Dim iStart As Integer = CInt(objTicks.GetValue(objPlan))
            Dim iTick As Integer = iStart
            For iTry As Integer = 1 To 100
                If iTick <> iStart AndAlso iTick Mod 6 <> 0 Then Exit For
                Thread.Sleep(200)
                m_objTill.OnUi(Sub() iTick = CInt(objTicks.GetValue(objPlan)))
            Next
            ' After that tick, table 12 must still carry a status entry with a file name, which
            ' shows its stored track was kept.
            Dim bStored As Boolean = False
            m_objTill.OnUi(Sub() bStored = objPlan.Table(1, 12, 0).StatusInfo.Cast(Of cTablePlanStatusInfo).Any(Function(o) o.FileName.Length > 0))
            Assert.True(bStored)
            ' Print Bill on the picked table prints its bill. The text up to "Total To Pay" names
            ' table 12.
            m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.ePrintBill)})
            Assert.Contains("Table: 12", objPrinter.Received("Total To Pay"))
            ' OnEcr is 0 on table 12's track after the bill prints. With EcrNo set to 1, a lock
            ' left on the table would show as 1 here instead.
            Dim objTracks As New cTrackingMaster
            objTracks.Open("SELECT * FROM TrackingMaster WHERE Offset=@p0 AND TrackType=@p1", True, 12, CInt(cTransaction.eTrackType.ekTable))
            Assert.Equal(0, objTracks.IntValue("OnEcr"))
            objTracks.Close()

            ' The statuses fetched as the plan's timer fetches them, then Move on table 12 and a touch on table 9.
            m_objTill.OnUi(Sub() m_objTill.Engine.InitTableStatus(False, True, gblOptions.objCurrentClerk, gblOptions.objCurrentTransaction, True))
            ' The table record is read again after the fetch and must now be marked BillPrinted.
            Dim objTable As TablePlanDetRec = Nothing
            m_objTill.OnUi(Sub() objTable = objPlan.Table(1, 12, 0))
            Assert.Equal(TablePlanDetRec.TableStatus.BillPrinted, objTable.m_TableStatus)
            ' Move Table keeps that same table record as the engine's MoveFromTable, not a copy.
            ' Assert.Same checks object identity.
            m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eMoveTable)})
            Assert.Same(objTable, m_objTill.Engine.MoveFromTable)
            ' The plan is redrawn so table 9 has its rectangle, and then a touch on that rectangle
            ' takes the move there.
            m_objTill.OnUi(Sub()
                               objPlan.Refresh()
                               ProgrammingTests.Touch(objPlan, objPlan.Table(1, 9, 0).getRect())
                           End Sub)
            ' Table 9 now has a tracking row, meaning the stored sale went to it.
            objTracks.Open("SELECT * FROM TrackingMaster WHERE Offset=@p0 AND TrackType=@p1", True, 9, CInt(cTransaction.eTrackType.ekTable))
            Assert.False(objTracks.EOF)
            objTracks.Close()
        Finally
            ' The terminal number is put back and the plan closed, even if an assertion failed.
            gblOptions.cThisECR.EcrNo = iEcrNo
            Day.ClosePlan(m_objTill, iLevel)
        End Try
        ' The moved sale is paid from table 9, where it now is.
        Day.Keypad(m_objTill, "9")
        Day.Press(m_objTill, "FunctionBar", "Open Table")
        Day.PayCash(m_objTill, String.Empty)
    End Sub

    ''' <summary>Table 11 stored, then touched twice on the plan: the table opens on the sales screen with its lines, and is paid there.</summary>
    <Fact>
    Public Sub TableOpenedOnThePlanShowsItsSale()
        ' Table 11 is stored with Tea so the plan has a stored table to open.
        Day.Keypad(m_objTill, "11")
        Day.Press(m_objTill, "FunctionBar", "Open Table")
        Day.Press(m_objTill, "MainKeyboard", "Tea")
        Day.Press(m_objTill, "FunctionBar", "Store")
        Dim iLevel As Integer = Day.ShowPlan(m_objTill, 11)
        Try
            Dim objPlan As TablePlan = CType(m_objTill.Ctl("TablePlan1"), TablePlan)
            ' A double click with the left button and a click count of 2 goes to the plan's
            ' OnMouseDoubleClick at the centre of table 11's rectangle. Integer division is used,
            ' so a rectangle at X 300 with Width 100 is clicked at X 350.
            m_objTill.OnUi(Sub()
                               Dim objRect As Rectangle = objPlan.Table(1, 11, 0).getRect()
                               GetType(TablePlan).GetMethod("OnMouseDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(
                                   objPlan, {New MouseEventArgs(MouseButtons.Left, 2, objRect.X + objRect.Width \ 2, objRect.Y + objRect.Height \ 2, 0)})
                           End Sub)
            ' The double click leaves the plan for sales mode with table 11's lines and its total
            ' of 1.80.
            Assert.Equal(eMode.eSalesMode, m_objTill.Engine.CurrentMode)
            Assert.StartsWith("Tea 1.80; Stored By Alice", Day.Journal(m_objTill))
            Assert.EndsWith(" = 1.80", Day.Journal(m_objTill))
        Finally
            Day.ClosePlan(m_objTill, iLevel)
        End Try
        ' The table is paid on the sales screen after the plan is closed, and the transaction is
        ' then no longer a table.
        Day.PayCash(m_objTill, String.Empty)
        Assert.NotEqual(cTransaction.eTrackType.ekTable, gblOptions.objCurrentTransaction.TrackType)
    End Sub

    ''' <summary>
    ''' Table 14 holding 4.30 on the plan, and Table Info's key with its mode Amount: the table shows its amount under its name;
    ''' the same key again takes it off.
    ''' </summary>
    <Fact>
    Public Sub TableInfoAmountShowsTheTablesAmountOnThePlan()
        ' Table 14 is stored with Coffee 2.50 and Tea 1.80, for a total of 4.30.
        Day.Keypad(m_objTill, "14")
        Day.Press(m_objTill, "FunctionBar", "Open Table")
        Day.Press(m_objTill, "MainKeyboard", "Coffee")
        Day.Press(m_objTill, "MainKeyboard", "Tea")
        Day.Press(m_objTill, "FunctionBar", "Store")
        Dim iLevel As Integer = Day.ShowPlan(m_objTill, 14)
        ' AddFunction returns the new function's number. The Functions row is then changed so its
        ' first drop-down holds the Amount mode.
        Dim lFunction As Long = m_objTill.AddFunction(cFunctions.FunctionKey.eTableInfo)
        Try
            Dim objFunctions As New cFunctions
            objFunctions.Open("SELECT * FROM Functions WHERE FunctionNo=@p0", False, lFunction)
            objFunctions.Edit()
            objFunctions.SetFields("DropDownValue1", CInt(FunctionFlags.cShowTableInfo.eMode.eTableAmount))
            Assert.True(objFunctions.Update())
            objFunctions.Close()
            ' The cached function records are cleared so the key press reads the new mode rather
            ' than the cached one.
            objFunctions.RemoveCacheRec(Nothing)
            Dim objPlan As TablePlan = CType(m_objTill.Ctl("TablePlan1"), TablePlan)
            Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = lFunction}
            ' The first press adds the amount on its own line under the table's name, so the text
            ' ends with a line feed and 4.30.
            m_objTill.Press(m_objTill.Ctl("MainKeyboard"), objKey)
            Assert.EndsWith(vbLf & "4.30", TableText(objPlan, 14))
            ' The same key pressed again takes the amount off the table's text.
            m_objTill.Press(m_objTill.Ctl("MainKeyboard"), objKey)
            Assert.DoesNotContain("4.30", TableText(objPlan, 14))
        Finally
            ' The mode is put back to 0 and the cache cleared again, so later tests find the
            ' function as it was added.
            Assert.True(New cRecordset().Open("UPDATE Functions SET DropDownValue1 = 0 WHERE FunctionNo = @p0", False, lFunction))
            Call New cFunctions().RemoveCacheRec(Nothing)
            Day.ClosePlan(m_objTill, iLevel)
        End Try
        ' Table 14 is opened again and paid so it is not left stored.
        Day.Keypad(m_objTill, "14")
        Day.Press(m_objTill, "FunctionBar", "Open Table")
        Day.PayCash(m_objTill, String.Empty)
    End Sub

    ''' <summary>
    ''' Hold Table on the plan for table 16, free beside table 15 (stored), held for Smith: the table is reserved on the plan;
    ''' Hold Table again offers to remove the hold, and once removed the table is free again.
    ''' </summary>
    <Fact>
    Public Sub HeldTableShowsReservedAndFreeOnceTheHoldIsRemoved()
        ' Table 15 is stored, and table 16 is added to plan level 1 as a free table to hold.
        Day.Keypad(m_objTill, "15")
        Day.Press(m_objTill, "FunctionBar", "Open Table")
        Day.Press(m_objTill, "MainKeyboard", "Tea")
        Day.Press(m_objTill, "FunctionBar", "Store")
        Assert.True(New cRecordset().Open("INSERT INTO TablePlanDet (LevelNo, TableNo, Description, xPos, yPos, Width, Height, SeatsAccross, SeatsDown) VALUES (1, @p0, 'T', 300, 50, 100, 100, 1, 1)", False, 16))
        Dim iLevel As Integer = Day.ShowPlan(m_objTill, 15)
        Try
            Dim objPlan As TablePlan = CType(m_objTill.Ctl("TablePlan1"), TablePlan)
            Dim objTable As TablePlanDetRec = Nothing
            ' Table 16 is selected on the UI thread, and its record is kept. Its status is read
            ' after each step, and the same object is expected to change in place.
            m_objTill.OnUi(Sub()
                               objPlan.SelectedTableNo(16)
                               objTable = objPlan.SelectedTable
                           End Sub)
            Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eHoldTable)}
            ' Hold Table on a free table opens the reserve form. The press returns with the form
            ' still open.
            Assert.False(m_objTill.Press(m_objTill.Ctl("MainKeyboard"), objKey, 3000))
            Dim objReserve As frmReserveTable = m_objTill.Dialog(Of frmReserveTable)()
            m_objTill.OnUi(Sub() objReserve.Controls.Find("txtCustomerName", True)(0).Text = "Smith")
            Dim objOK As Control = objReserve.Controls.Find("btnOK", True)(0)
            ' The customer's name is typed in, then OK is clicked through the protected OnClick,
            ' as a tap would do.
            m_objTill.OnUi(Sub() objOK.GetType().GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objOK, {EventArgs.Empty}))
            Assert.True(m_objTill.Closed(objReserve))
            ' The held table shows as reserved on the plan.
            Assert.Equal(TablePlanDetRec.TableStatus.eReserved, objTable.m_TableStatus)

            ' Hold Table again on the held table asks about the hold instead, with the customer's
            ' name on a second line. Remove Hold is the answer given.
            Assert.False(m_objTill.Press(m_objTill.Ctl("MainKeyboard"), objKey, 3000))
            Dim objAsk As frmMsgBox = m_objTill.Dialog(Of frmMsgBox)()
            Assert.Equal("Table Already On Hold For Customer" & vbCrLf & "Smith", Day.Answer(m_objTill, "Remove Hold"))
            Assert.True(m_objTill.Closed(objAsk))
            ' Once the hold is removed, the table is NotOpen again and no reservation rows remain
            ' for table 16.
            Assert.Equal(TablePlanDetRec.TableStatus.NotOpen, objTable.m_TableStatus)
            Assert.Equal(0L, New cReservation().GetRecordCount("TableNo = 16"))
        Finally
            Day.ClosePlan(m_objTill, iLevel)
        End Try
        ' Table 15 is paid so only the plan's extra table row is left over.
        Day.Keypad(m_objTill, "15")
        Day.Press(m_objTill, "FunctionBar", "Open Table")
        Day.PayCash(m_objTill, String.Empty)
    End Sub

    ''' <summary>The text the plan draws on table lTableNo.</summary>
    Private Function TableText(ByVal objPlan As TablePlan, ByVal lTableNo As Long) As String
        Dim szText As String = Nothing
        ' Calls the plan's private TableText through reflection on the UI thread for the table
        ' record on plan level 1, where the tables in these tests are placed.
        m_objTill.OnUi(Sub() szText = CStr(GetType(TablePlan).GetMethod("TableText", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objPlan, {objPlan.Table(1, lTableNo, 0)})))
        Return szText
    End Function

    ''' <summary>Allocate Track Pickup Card on table 14: card 5555 goes on the table, and the same card again is refused.</summary>
    <Fact>
    Public Sub APickupCardGoesOnTheTableOnce()
        ' Table 14 is opened with a Coffee but not stored, so the card goes on an open table
        ' track.
        Day.Keypad(m_objTill, "14")
        Day.Press(m_objTill, "FunctionBar", "Open Table")
        Day.Press(m_objTill, "MainKeyboard", "Coffee")
        Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eAllocateTrackPickupCard)}
        ' The pickup card key opens an entry form. Keying 5555 and Enter adds a Pickup Card line
        ' at 0.00, so the total stays at 2.50.
        Assert.False(m_objTill.Press(m_objTill.Ctl("MainKeyboard"), objKey, 3000))
        Dim objCard As frmEntry = m_objTill.Dialog(Of frmEntry)()
        Day.Answer(m_objTill, "5", "5", "5", "5", "Enter")
        Assert.True(m_objTill.Closed(objCard))
        Assert.Equal("Coffee 2.50; Pickup Card 5555 0.00 = 2.50", Day.Journal(m_objTill))
        ' The same number again on the same track is refused with a message, and the journal stays
        ' as it was.
        Assert.False(m_objTill.Press(m_objTill.Ctl("MainKeyboard"), objKey, 3000))
        Day.Answer(m_objTill, "5", "5", "5", "5", "Enter")
        Assert.Equal("Card Already Allocated To This Track", Day.Answer(m_objTill, "OK"))
        Assert.Equal("Coffee 2.50; Pickup Card 5555 0.00 = 2.50", Day.Journal(m_objTill))
        Day.PayCash(m_objTill, String.Empty)
    End Sub

    ''' <summary>
    ''' Preset Track Pickup with track preset 1 as the preset screen saves it, a tab (the screen offers Table and Tab), number 4:
    ''' the key opens tab 4, which is stored, opened again by the key with its coffee, and paid.
    ''' </summary>
    <Fact>
    Public Sub ATabPresetOpensItsTabWhichIsStoredRecalledAndPaid()
        Assert.True(New cRecordset().Open("INSERT INTO PresetItemsDetail (PresetType, LineNum, ItemText, ItemValue1, ItemValue2) VALUES (@p0, 1, 'Tab 4', @p1, '4')", False,
                                          CInt(cPresetItemsHead.eNumType.TrackPreset), CStr(CInt(cTransaction.eTrackType.Tab))))
        Call New cPresetItemsDetail().RemoveCacheRec(Nothing)
        Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.ePresetTrackPickup)}
        ' The key's first drop-down is set to 1 to point it at that preset, and the cached
        ' function records are cleared so the press reads it.
        Assert.True(New cRecordset().Open("UPDATE Functions SET DropDownValue1 = 1 WHERE FunctionNo = @p0", False, objKey.KeyOffset))
        Call New cFunctions().RemoveCacheRec(Nothing)
        Try
            ' The first press opens tab 4 with no number keyed.
            m_objTill.Press(m_objTill.Ctl("MainKeyboard"), objKey)
            Assert.Equal(cTransaction.eTrackType.ekTab, gblOptions.objCurrentTransaction.TrackType)
            Assert.Equal(4L, gblOptions.objCurrentTransaction.Offset)
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            ' Store takes tab 4's lines off the screen, leaving 0.00 on the journal.
            Day.Press(m_objTill, "FunctionBar", "Store")
            Assert.EndsWith(" = 0.00", Day.Journal(m_objTill))

            ' The same key opens tab 4 again with its stored Coffee.
            m_objTill.Press(m_objTill.Ctl("MainKeyboard"), objKey)
            Assert.StartsWith("Coffee 2.50; Stored By Alice", Day.Journal(m_objTill))
            Day.PayCash(m_objTill, String.Empty)
            Assert.NotEqual(cTransaction.eTrackType.ekTab, gblOptions.objCurrentTransaction.TrackType)
        Finally
            ' Every line of the track preset type is deleted, not just the one added here.
            Assert.True(New cRecordset().Execute("DELETE FROM PresetItemsDetail WHERE PresetType = " & CInt(cPresetItemsHead.eNumType.TrackPreset)))
            Call New cPresetItemsDetail().RemoveCacheRec(Nothing)
        End Try
    End Sub

    ''' <summary>Allocate Track Pickup Card on a clerk's sale (Tea) is refused as its code says, and the sale stays as it was.</summary>
    <Fact>
    Public Sub ATrackPickupCardIsRefusedOnAClerkSale()
        ' Tea is rung on the clerk's own sale with no table or tab opened, which is the case the
        ' allocation refuses.
        Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eAllocateTrackPickupCard)}
        Day.Press(m_objTill, "MainKeyboard", "Tea")
        Assert.False(m_objTill.Press(m_objTill.Ctl("MainKeyboard"), objKey, 3000))
        Assert.Equal("Cannot Allocate To Clerk Tracks", Day.Answer(m_objTill, "OK"))
        ' After the refusal, the sale still holds only its Tea line.
        Assert.Equal("Tea 1.80 = 1.80", Day.Journal(m_objTill))
        Day.PayCash(m_objTill, String.Empty)
    End Sub

    ''' <summary>
    ''' Booking Info with DesignMyNight set up (its settings saved and the interface started again, as the settings screen
    ''' does) on table 16 holding booking 9001: DesignMyNight is asked for that booking and its details are shown.
    ''' </summary>
    <Fact>
    Public Sub BookingInfoAsksDesignMyNightForTheSalesBooking()
        Dim arrCalls As New Concurrent.ConcurrentQueue(Of String)
        Dim szURL As String = Nothing
        ' A loopback HTTP service stands in for DesignMyNight. Each call's path and query is
        ' queued. /v4/bookings answers with booking 9001 (id B1), and any other path answers with
        ' venue V1. szURL is passed in here and then saved as the interface's first string.
        Dim objServer As Net.HttpListener = Day.LoopbackService("dmn",
            Function(c, szBody)
                arrCalls.Enqueue(c.Request.Url.PathAndQuery)
                c.Response.ContentType = "application/json"
                If c.Request.Url.AbsolutePath.EndsWith("/v4/bookings") Then
                    Return "{""payload"":{""bookings"":[{""_id"":""B1"",""booking_id"":9001,""first_name"":""Ann"",""last_name"":""Lee"",""num_people"":4}]}}"
                End If
                Return "{""payload"":{""venue"":{""_id"":""V1"",""name"":""Cafe""}}}"
            End Function, szURL)
        ' The reservation interface row: StringVal2 'V1' matches the venue id the service answers
        ' with, and Combo1 selects DesignMyNight.
        Assert.True(New cRecordset().Open("INSERT INTO Interfaces (InterfaceType, StringVal1, StringVal2, StringVal3, StringVal4, Combo1, Combo3) VALUES (@p0, @p1, 'V1', 'app', 'secret', @p2, 5)", False,
                                          CInt(cInterfaces.eInterfaceType.eTableReservation), szURL, CInt(cInterfaces.cTableResInterface.enumReservationInterface.eDesignMyNight)))
        Try
            ' The engine's reservation interface is started again on the UI thread so it takes up
            ' the row just added.
            m_objTill.OnUi(Sub() m_objTill.Engine.InitResInterface())
            Day.Keypad(m_objTill, "16")
            ' With the interface running, Open Table on 16 first asks to confirm the seating.
            ' Confirm is answered.
            Assert.False(Day.Press(m_objTill, "FunctionBar", "Open Table", 3000))
            Dim objConfirm As frmTableReservationConfirm = m_objTill.Dialog(Of frmTableReservationConfirm)()
            Assert.StartsWith("You Are Seating Table", Day.Answer(m_objTill, "Confirm"))
            Assert.True(m_objTill.Closed(objConfirm))
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            ' The booking is put straight on the transaction: check id B1, the _id in the
            ' service's answer, and reference 9001.
            gblOptions.objCurrentTransaction.ResCheckID = "B1"
            gblOptions.objCurrentTransaction.ResBookingRef = "9001"
            ' Booking Info waits up to 5 s and leaves its info form open, with the booking's
            ' reference shown in it.
            Assert.False(m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey,
                                                                                                          .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eResBookingInfo)}, 5000))
            Dim objInfo As frmResBookingInfo = m_objTill.Dialog(Of frmResBookingInfo)()
            Assert.NotNull(objInfo)
            Assert.Equal("9001", objInfo.Controls.Find("txtBookingRef", True)(0).Text)
            m_objTill.OnUi(Sub() objInfo.CloseForm(DialogResult.OK))
            Assert.True(m_objTill.Closed(objInfo))
            ' The queued calls must include the booking lookup by booking_id 9001.
            Assert.Contains(arrCalls, Function(szCall) szCall.Contains("/v4/bookings?booking_id=9001"))
        Finally
            ' The interface row is deleted and the interface started again without it, before the
            ' service is stopped.
            Assert.True(New cRecordset().Open("DELETE FROM Interfaces WHERE InterfaceType = @p0", False, CInt(cInterfaces.eInterfaceType.eTableReservation)))
            m_objTill.OnUi(Sub() m_objTill.Engine.InitResInterface())
            objServer.Stop()
        End Try
        ' Table 16 is paid so it is not left open for the next test.
        Day.PayCash(m_objTill, String.Empty)
    End Sub

    ''' <summary>
    ''' Update Table Status set to Seated, on table 16 holding DesignMyNight booking B1: the stage is posted to that booking
    ''' and, as DesignMyNight answers with the booking at that stage, the till says the status was set.
    ''' </summary>
    <Fact>
    Public Sub UpdateTableStatusPostsTheStageToDesignMyNightAndSaysItWasSet()
        Dim arrPosts As New Concurrent.ConcurrentQueue(Of String)
        Dim szURL As String = Nothing
        ' The handler queues each POST's path and body and answers with booking B1 at stage
        ' seated. Other requests get the venue answer.
        Dim objServer As Net.HttpListener = Day.LoopbackService("dmn",
            Function(c, szBody)
                c.Response.ContentType = "application/json"
                If c.Request.HttpMethod = "POST" Then
                    arrPosts.Enqueue(c.Request.Url.AbsolutePath & " " & szBody)
                    Return "{""payload"":{""booking"":{""_id"":""B1"",""current_stage"":""seated""}}}"
                End If
                Return "{""payload"":{""venue"":{""_id"":""V1"",""name"":""Cafe""}}}"
            End Function, szURL)
        Dim lFunction As Long = m_objTill.AddFunction(cFunctions.FunctionKey.eUpdateTableStatus)
        ' The function's first drop-down holds the Seated status. Only this function number's
        ' cached record is cleared.
        Assert.True(New cRecordset().Open("UPDATE Functions SET DropDownValue1 = @p0 WHERE FunctionNo = @p1", False, CInt(cTransaction.eNumResStatus.eSeated), lFunction))
        Call New cFunctions().RemoveCacheRec(CInt(lFunction))
        Assert.True(New cRecordset().Open("INSERT INTO Interfaces (InterfaceType, StringVal1, StringVal2, StringVal3, StringVal4, Combo1, Combo3) VALUES (@p0, @p1, 'V1', 'app', 'secret', @p2, 5)", False,
                                          CInt(cInterfaces.eInterfaceType.eTableReservation), szURL, CInt(cInterfaces.cTableResInterface.enumReservationInterface.eDesignMyNight)))
        Try
            m_objTill.OnUi(Sub() m_objTill.Engine.InitResInterface())
            Day.Keypad(m_objTill, "16")
            Day.Press(m_objTill, "FunctionBar", "Open Table")
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            gblOptions.objCurrentTransaction.ResCheckID = "B1"
            ' The key posts the stage for check id B1, waits up to 5 s, and leaves a message
            ' confirming the status was set.
            Assert.False(m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = lFunction}, 5000))
            Assert.StartsWith("Reservation Status Set To", Day.Answer(m_objTill, "OK"))
            ' Exactly one POST is expected: to the booking's path under /dmn, with Seated sent as
            ' the stage "seated".
            Assert.Equal({"/dmn/v4/bookings/B1 {""current_stage"": ""seated""}"}, arrPosts.ToArray())
        Finally
            ' The interface row is deleted and the interface restarted, then the function's
            ' drop-down is reset to 0 and its cache entry cleared.
            Assert.True(New cRecordset().Open("DELETE FROM Interfaces WHERE InterfaceType = @p0", False, CInt(cInterfaces.eInterfaceType.eTableReservation)))
            m_objTill.OnUi(Sub() m_objTill.Engine.InitResInterface())
            Assert.True(New cRecordset().Open("UPDATE Functions SET DropDownValue1 = 0 WHERE FunctionNo = @p0", False, lFunction))
            Call New cFunctions().RemoveCacheRec(CInt(lFunction))
            objServer.Stop()
        End Try
        ' Table 16 is paid after the interface is gone.
        Day.PayCash(m_objTill, String.Empty)
    End Sub

    ''' <summary>The total stored on table 5's track (0 when it has none).</summary>
    Private Shared Function TableTotal() As Double
        Dim objTracks As New cTrackingMaster
        ' Looks up table 5's tracking row by Offset and TrackType.
        objTracks.Open("SELECT * FROM TrackingMaster WHERE Offset=@p0 AND TrackType=@p1", True, 5, CInt(cTransaction.eTrackType.ekTable))
        ' With no row (EOF), the result is 0. Otherwise it is the row's SubTotal, such as 4.30 for
        ' Coffee and Tea stored.
        TableTotal = If(objTracks.EOF, 0.0, objTracks.DoubleValue("SubTotal"))
        objTracks.Close()
    End Function
End Class
