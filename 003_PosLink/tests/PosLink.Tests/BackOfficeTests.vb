Imports CustomControl.Keypad
Imports Mono.Data.Sqlite

''' <summary>
''' The back office, by a clerk signed on (its number keyed, then the clerk logon function): the
''' program backup and its restore into a new database, the database backup; a sale in the sales file for head office; a
''' delivery's stored line on the delivery screen that stock taking opens.
''' </summary>
<Collection("Till")>
Public Class BackOfficeTests
    Private Const CLERK As Long = 2503
    Private ReadOnly m_objTill As TillFixture

    Public Sub New(ByVal objTill As TillFixture)
        m_objTill = objTill
        m_objTill.AddClerk(CLERK, 0)
    End Sub

    ''' <summary>The clerk logon function with szCode keyed on the numeric keyboard: signs that clerk on, or with no code the clerk off.</summary>
    Private Sub ClerkLogon(ByVal szCode As String)
        m_objTill.OnUi(Sub() CType(m_objTill.Ctl("NumericKeyboard"), KeyboardControl).HandleChar(szCode))
        PressFunction(cFunctions.FunctionKey.eClerkLogon)
    End Sub

    ''' <summary>Presses a function key of that type on the main keyboard.</summary>
    Private Sub PressFunction(ByVal eType As cFunctions.FunctionKey)
        Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(eType)}
        m_objTill.Press(m_objTill.Ctl("MainKeyboard"), objKey, 3000)
    End Sub

    ''' <summary>Answers the message box that opens with its key of that text.</summary>
    Private Sub Answer(ByVal szKey As String)
        Dim objBox As frmMsgBox = m_objTill.Dialog(Of frmMsgBox)()
        Dim objPad As Keypad = CType(objBox.Controls.Find("KeyPadControl1", True)(0), Keypad)
        m_objTill.Press(objPad, objPad.GetKeys().Values.Cast(Of Keypadkey)().First(Function(k) k.Text = szKey), 3000)
        Assert.True(m_objTill.Closed(objBox))
    End Sub

    Private Sub AddPlu(ByVal lPluNo As Long)
        Dim objPlu As New cPlu
        objPlu.AddNew()
        objPlu.Fields("PLUNo") = lPluNo
        objPlu.Fields("Description") = "Back Office " & lPluNo
        objPlu.Update()
        objPlu.Close()
    End Sub

    ''' <summary>The rows of the database file's Plus table with that number.</summary>
    Private Shared Function PluRows(ByVal szDatabase As String, ByVal lPluNo As Long) As Long
        Using objConn As New SqliteConnection("Data Source=" & szDatabase), objCmd As New SqliteCommand("SELECT COUNT(*) FROM Plus WHERE PLUNo = @PluNo", objConn)
            objConn.Open()
            objCmd.Parameters.AddWithValue("@PluNo", lPluNo)
            Return CLng(objCmd.ExecuteScalar())
        End Using
    End Function

    <Fact>
    Public Sub ProgramBackupRestoresIntoANewDatabase()
        Day.Seed(m_objTill)
        AddPlu(2510)
        m_objTill.AddFunction(cFunctions.FunctionKey.eRestoreProgram)
        ClerkLogon(CStr(CLERK))
        Dim objTerminal As New cTerminalConfig
        objTerminal.SaveEcrRec(gblOptions.cThisECR)
        objTerminal.Close()
        PressFunction(cFunctions.FunctionKey.eBackupProgram)
        Answer("OK")
        Answer("OK")
        Dim szBackup As String = Path.GetFileName(Directory.GetFiles(m_objTill.AppPath & "ProgramBackup", "*.SQL").OrderBy(Function(f) File.GetLastWriteTime(f)).Last())

        Dim szDatabase As String = cRecordset.DatabaseName
        cRecordset.CloseDatabase(False, m_objTill.AppPath)
        cRecordset.DatabaseName = "Restored"
        Try
            Assert.Null(New cPlu().FindCache(2510))
            ' The restore screen lists the backups; the one just made is chosen with the list's OK (Enter).
            PressFunction(cFunctions.FunctionKey.eRestoreProgram)
            Dim objRestore As frmRestoreProgram = m_objTill.Dialog(Of frmRestoreProgram)()
            Dim objList As RoundedListview = CType(objRestore.Controls.Find("lstFiles", True)(0), RoundedListview)
            Dim objItem As RoundedListview.RoundedListViewItem = Nothing
            m_objTill.OnUi(Sub()
                               objItem = objList.GetItems().Cast(Of RoundedListview.RoundedListViewItem).FirstOrDefault(Function(i) Path.GetFileName(CStr(i.ItemData)) = szBackup)
                               If objItem Is Nothing Then Return
                               objList.SelectItemFromItem(objItem)
                               GetType(RoundedListview).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objList, {New KeyEventArgs(Keys.Enter)})
                           End Sub)
            Assert.True(objItem IsNot Nothing, szBackup & " is not listed")
            Assert.True(m_objTill.Closed(objRestore, 120000))
            Assert.True(File.Exists(m_objTill.AppPath & "Restored.db"))
            Assert.NotNull(New cPlu().FindCache(2510))
            Assert.NotNull(New cClerk().FindClerkBySignOnCode(CLERK))
            ' The condiment keyboard that Latte's trigger list opens.
            Assert.NotNull(New cKeyboardHead().FindCache(cKeyboardHeadRec.eKeyBoardType.CONDIMENTKYBD_1, 20))
        Finally
            cRecordset.CloseDatabase(False, m_objTill.AppPath)
            cRecordset.DatabaseName = szDatabase
            ClerkLogon(String.Empty)
        End Try
    End Sub

    <Fact>
    Public Sub DatabaseBackupHoldsTheLatestRows()
        AddPlu(2511)
        ClerkLogon(CStr(CLERK))
        PressFunction(cFunctions.FunctionKey.eBackupSQLDatabase)
        Answer("OK")
        Answer("OK")
        ClerkLogon(String.Empty)
        Assert.Equal(1L, PluRows(Directory.GetFiles(m_objTill.AppPath & "DatabaseBackup", "*.db").Single(), 2511))
    End Sub

    ''' <summary>A key of that type and offset pressed on the main keyboard.</summary>
    Private Sub PressKey(ByVal eType As KeyboardControl.cButton.enumKeyTypes, ByVal lOffset As Long)
        m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = eType, .KeyOffset = lOffset}, 3000)
    End Sub

    <Fact>
    Public Sub SaleIsInTheSalesFileForHeadOffice()
        Day.Seed(m_objTill)
        ClerkLogon(CStr(CLERK))
        Try
            PressKey(KeyboardControl.cButton.enumKeyTypes.PLU, 102)
            m_objTill.OnUi(Sub() CType(m_objTill.Ctl("NumericKeyboard"), KeyboardControl).HandleChar("180"))
            PressKey(KeyboardControl.cButton.enumKeyTypes.Media, 1)
            ' The sale's PLU row (report, terminal, PLU, modifier, price level, quantity, value ...) in a file the background
            ' sales task writes to SalesDataToSend, which the sales posting sends to head office.
            Dim szRow As String = String.Join(ChrW(31), CInt(cReportTotals.eNumReports.Plu), gblOptions.cThisECR.EcrNo, 102) & ChrW(31)
            Dim dtStop As Date = Date.Now.AddSeconds(60)
            Do Until Directory.Exists(m_objTill.AppPath & "SalesDataToSend") AndAlso
                Directory.GetFiles(m_objTill.AppPath & "SalesDataToSend", "*.txt").Any(Function(f) File.ReadAllLines(f).Any(Function(l) l.StartsWith(szRow) AndAlso l.Split(ChrW(31))(6) = "1.8"))
                Assert.True(Date.Now < dtStop, "no sales file holds " & szRow.Replace(ChrW(31), "|"))
                Thread.Sleep(500)
            Loop
        Finally
            ClerkLogon(String.Empty)
        End Try
    End Sub

    ' Stock taking's Delivery module (a function of that type, DropDownValue1 eDelivery), answered with the location, supplier
    ' and note number of a delivery with a stored line, opens the delivery screen: its line, highlighted, is drawn with its text.
    ' The line double-clicked opens its quantity screen; 2 and OK keyed on its keypad list the line with quantity 2 and its
    ' subtotal, and the screen's OK saves that quantity and the header's Net.
    <Fact>
    Public Sub DeliveryLineShowsOnTheDeliveryScreen()
        Dim objLocation As New cStockTakingLocations
        objLocation.AddNew()
        objLocation.Fields("Location") = "BO"
        objLocation.Update()
        objLocation.Close()
        Dim objLine As New cStockTakingOrderDetail
        objLine.AddNew()
        objLine.Fields("Location") = "BO"
        objLine.Fields("OrderType") = cStockTakingOrderHeader.eNumOrderType.eDelivery
        objLine.Fields("Supplier") = "SUP"
        objLine.Fields("OrderNo") = "DN2512"
        objLine.Fields("ProdNum") = 2512
        objLine.Fields("Price") = 12.5
        objLine.Update()
        objLine.Close()
        Dim objFunction As New cFunctions
        objFunction.AddNew()
        objFunction.Fields("FunctionNo") = 2512
        objFunction.Fields("FunctionType") = cFunctions.FunctionKey.eStockTaking
        objFunction.Fields("DropDownValue1") = FunctionFlags.cStockTaking.eStockTakingType.eDelivery
        objFunction.Update()
        objFunction.RemoveCacheRec(2512)
        objFunction.Close()
        ClerkLogon(CStr(CLERK))
        Try
            PressKey(KeyboardControl.cButton.enumKeyTypes.FunctionKey, 2512)
            Dim objAsk As frmGetStockTakingUpdates = m_objTill.Dialog(Of frmGetStockTakingUpdates)()
            m_objTill.OnUi(Sub()
                               CType(objAsk.Controls.Find("comLocation", True)(0), ComboBoxEx).SelectedItemData = "BO"
                               objAsk.Controls.Find("txtSupplier", True)(0).Text = "SUP"
                               objAsk.Controls.Find("txtNoteNumber", True)(0).Text = "DN2512"
                               CType(objAsk.Controls.Find("btnOK", True)(0), Button).PerformClick()
                           End Sub, 3000)
            Dim objDelivery As frmEnterDelivery = m_objTill.Dialog(Of frmEnterDelivery)()
            Dim objList As RoundedListview = CType(objDelivery.Controls.Find("lstItems", True)(0), RoundedListview)
            ' The screen's load reads the lines on a thread of its own.
            Dim dtStop As Date = Date.Now.AddSeconds(10)
            Do Until objList.ItemsCount = 1
                Assert.True(Date.Now < dtStop, "the delivery's line is not listed")
                Thread.Sleep(100)
            Loop
            Dim objRow As Rectangle
            m_objTill.OnUi(Sub()
                               objList.HilightFirstItem()
                               objRow = ProgrammingTests.HilightedRow(objList)
                           End Sub)
            m_objTill.OnUi(Sub() GetType(RoundedListview).GetMethod("OnMouseDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(
                               objList, {New MouseEventArgs(MouseButtons.Left, 2, objRow.Left + objRow.Width \ 2, objRow.Top + objRow.Height \ 2, 0)}), 3000)
            Dim objEdit As frmEditOrderValue = m_objTill.Dialog(Of frmEditOrderValue)()
            Day.Answer(m_objTill, "2")
            ' The Price box touched, then 9 (the pad's first row, third column) touched: 12.5 becomes 12.59.
            Dim objPad As Keypad = CType(objEdit.Controls.Find("KeyPadControl1", True)(0), Keypad)
            Dim objPrice As Control = objEdit.Controls.Find("txtPrice", True)(0)
            m_objTill.OnUi(Sub()
                               ProgrammingTests.Touch(objPrice, objPrice.ClientRectangle)
                               ProgrammingTests.Touch(objPad, New Rectangle(objPad.ClientSize.Width * 2 \ 3, 0, objPad.ClientSize.Width \ 3, objPad.ClientSize.Height \ 5))
                           End Sub, 3000)
            ' OK, two keys wide beside Cancel on the pad's fifth row, touched where it is drawn.
            m_objTill.OnUi(Sub() ProgrammingTests.Touch(objPad, New Rectangle(objPad.ClientSize.Width \ 3, objPad.ClientSize.Height * 4 \ 5, objPad.ClientSize.Width * 2 \ 3, objPad.ClientSize.Height \ 5)), 3000)
            Assert.True(m_objTill.Closed(objEdit))
            Dim objItem As RoundedListview.RoundedListViewItem = CType(objList.Items(0), RoundedListview.RoundedListViewItem)
            Assert.Equal("2", CStr(objItem.Item(cStockTakingOrderDetail.eColumnID.eQty, 1)))
            Assert.Equal("25.18", CStr(objItem.Item(cStockTakingOrderDetail.eColumnID.eSubTotal, 1)))
            m_objTill.OnUi(Sub() CType(objDelivery.Controls.Find("btnOK", True)(0), Button).PerformClick(), 3000)
            Dim objSaved As New cStockTakingOrderDetail
            Assert.True(objSaved.Open("SELECT * FROM StockTakingOrderDetail WHERE OrderNo=@p0", True, "DN2512"))
            Assert.Equal(2.0, objSaved.DoubleValue("Qty"))
            Assert.Equal(12.59, objSaved.DoubleValue("Price"))
            objSaved.Close()
            Dim objHeader As New cStockTakingOrderHeader
            Assert.True(objHeader.Open("SELECT * FROM StockTakingOrderHeader WHERE OrderNo=@p0", True, "DN2512"))
            Assert.Equal(25.18, objHeader.DoubleValue("Net"), 2)
            objHeader.Close()
            ' Stock taking asks again once its screen is closed.
            objAsk = m_objTill.Dialog(Of frmGetStockTakingUpdates)()
            m_objTill.OnUi(Sub() CType(objAsk.Controls.Find("btnExit", True)(0), Button).PerformClick(), 3000)
            Assert.True(m_objTill.Closed(objAsk))
        Finally
            ClerkLogon(String.Empty)
        End Try
    End Sub
End Class
