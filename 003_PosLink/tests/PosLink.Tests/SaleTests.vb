''' <summary>
''' A sale: PLU keys ring their lines at their prices, a touched line is voided, a PLU that does not exist is
''' refused; a price level, a condiment and its lists, a discount, a refund, stock countdowns reset and an external order;
''' a timed event enabled again prices the next sale, a PLU shift not set to stay goes after one item, a language
''' change keeps the sales function bar, and a web voucher's refused redemption is shown.
''' </summary>
<Collection("Till")>
Public Class SaleTests
    ''' <summary>
    ''' The till fixture shared by every test in the "Till" collection. xUnit runs the tests of one
    ''' collection one after another, so each test finds the till as the previous test left it, and
    ''' each test must pay off or clear its own sale.
    ''' </summary>
    Private ReadOnly m_objTill As TillFixture

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test, so Day.SignedOn runs before every
    ''' test and each one starts with a clerk signed on.
    ''' </summary>
    Public Sub New(ByVal objTill As TillFixture)
        m_objTill = objTill
        Day.SignedOn(objTill)
    End Sub

    <Fact>
    Public Sub KeysRingAtTheirPricesALineIsVoidedAndAnUnknownPluIsRefused()
        ' Cake is pressed twice, and the journal shows two separate lines: 2.50 + 1.80 + 3.20 +
        ' 3.20 = 10.70.
        For Each szKey As String In {"Coffee", "Tea", "Cake", "Cake"}
            Day.Press(m_objTill, "MainKeyboard", szKey)
        Next
        Assert.Equal("Coffee 2.50; Tea 1.80; Cake 3.20; Cake 3.20 = 10.70", Day.Journal(m_objTill))

        ' TouchLine counts lines from zero, so index 1 selects Tea, the second line. Error Correct
        ' then voids it: 10.70 - 1.80 = 8.90, and the voided line stays on the journal at 0.00.
        Day.TouchLine(m_objTill, 1)
        Day.Press(m_objTill, "FunctionBar", "Error Correct")
        Assert.Equal("Coffee 2.50; Tea 0.00 voided; Cake 3.20; Cake 3.20 = 8.90", Day.Journal(m_objTill))

        ' Pressed with a 3000 ms wait, PLU Entry is expected to return False because its entry
        ' screen stays open. The digits 9, 9, 9 and Enter then key PLU 999 into it.
        Assert.False(Day.Press(m_objTill, "FunctionBar", "PLU Entry", 3000))
        Day.Answer(m_objTill, "9", "9", "9", "Enter")
        ' The refusal message is answered with OK. The total still ends "= 8.90", so the unknown
        ' PLU added no line.
        Assert.Equal("PLU 999 Not Found", Day.Answer(m_objTill, "OK"))
        Assert.EndsWith("= 8.90", Day.Journal(m_objTill))
        ' The keyed 1000 tenders 10.00 against 8.90, which leaves 1.10 change.
        Day.PayCash(m_objTill, "1000")
    End Sub

    ' Void Tran, confirmed, voids the sale's lines and ends it: a second Void Tran finds nothing to void and the next
    ' sale starts afresh.
    <Fact>
    Public Sub AVoidedSaleEndsAndTheNextSaleStartsAfresh()
        ' Coffee 2.50 and Cake 3.20 make a 5.70 sale for Void Tran to clear.
        Day.Press(m_objTill, "MainKeyboard", "Coffee")
        Day.Press(m_objTill, "MainKeyboard", "Cake")
        Assert.False(Day.Press(m_objTill, "FunctionBar", "Void Tran", 3000))
        ' The message box is captured before it is answered, so Closed can then confirm that the
        ' OK really dismissed it.
        Dim objAsk As frmMsgBox = m_objTill.Dialog(Of frmMsgBox)()
        Assert.Equal("Clear Transaction ?", Day.Answer(m_objTill, "OK"))
        Assert.True(m_objTill.Closed(objAsk))
        ' Void Tran leaves each line on the journal marked voided at 0.00, and the total drops to
        ' 0.00.
        Assert.Equal("Coffee 0.00 voided; Cake 0.00 voided = 0.00", Day.Journal(m_objTill))

        ' Now that the sale is void, a second Void Tran stops on a message instead of the
        ' confirmation.
        Assert.False(Day.Press(m_objTill, "FunctionBar", "Void Tran", 3000))
        Assert.Equal("No Items In Transaction", Day.Answer(m_objTill, "OK"))
        Day.Press(m_objTill, "MainKeyboard", "Tea")
        Assert.Equal("Tea 1.80 = 1.80", Day.Journal(m_objTill))
        ' Only Tea is on the new sale, so nothing from the voided sale carried over.
        Day.PayCash(m_objTill, String.Empty)
    End Sub

    ' Cash on an empty sale is refused and the subtotal it made comes off, so Coffee sells; after Payment Screen's subtotal
    ' Tea sells too, and the sale is paid.
    <Fact>
    Public Sub AfterARefusedCashOrASubtotalTheNextItemSellsAndIsPaid()
        ' Cash on a sale with no items is refused with a message that names the media on a second
        ' line.
        Assert.False(Day.Press(m_objTill, "FunctionBar", "Cash", 3000))
        Assert.Equal("Zero Balance Transaction Not Allowed For Media" & vbNewLine & "Cash", Day.Answer(m_objTill, "OK"))
        ' If Coffee does not ring within 5000 ms, a message must have stayed open. Its text, read
        ' through Answer, becomes the failure message, so a broken subtotal state shows the till's
        ' own words.
        If Not Day.Press(m_objTill, "MainKeyboard", "Coffee", 5000) Then Assert.Fail(Day.Answer(m_objTill, "OK"))
        Day.Press(m_objTill, "FunctionBar", "Payment Screen")
        ' Tea, keyed after Payment Screen has made its subtotal, must still ring as an ordinary
        ' item.
        If Not Day.Press(m_objTill, "MainKeyboard", "Tea", 5000) Then Assert.Fail(Day.Answer(m_objTill, "OK"))
        Assert.Equal("Coffee 2.50; Tea 1.80 = 4.30", Day.Journal(m_objTill))
        ' 1000 keyed is 10.00 tendered against 4.30: 10.00 - 4.30 = 5.70 change.
        Day.PayCash(m_objTill, "1000")
        Assert.EndsWith("Cash 10.00; CHANGE 5.70 = 5.70", Day.Journal(m_objTill))
    End Sub

    ' Happy hour (price level 2, for this sale only) prices the latte and the oat milk chosen on its condiment
    ' keyboard at their level 2 prices, the milk at its condiment price; the next sale starts afresh at level 1.
    <Fact>
    Public Sub APriceLevelPricesTheSaleAndACondimentGoesUnderItsLine()
        ' Happy Hour sets price level 2 for this sale only.
        Day.Press(m_objTill, "FunctionBar", "Happy Hour")
        Day.Press(m_objTill, "MainKeyboard", "Latte")
        ' Ringing the latte switches the engine to condiment mode, so the main keyboard now shows
        ' the latte's condiment list.
        Assert.Equal(eMode.eCondmentMode, m_objTill.Engine.CurrentMode)
        Day.Press(m_objTill, "MainKeyboard", "Oat Milk")
        ' Choosing Oat Milk ends condiment mode and returns to sales mode. The milk is priced at
        ' its level 2 condiment price: 2.40 + 0.30 = 2.70.
        Assert.Equal(eMode.eSalesMode, m_objTill.Engine.CurrentMode)
        Assert.Equal("Latte 2.40; Oat Milk 0.30 = 2.70", Day.Journal(m_objTill))
        Day.PayCash(m_objTill, String.Empty)

        ' The next sale is back at level 1, so Tea sells at its usual 1.80.
        Day.Press(m_objTill, "MainKeyboard", "Tea")
        Assert.Equal("Tea 1.80 = 1.80", Day.Journal(m_objTill))
        Day.PayCash(m_objTill, String.Empty)
    End Sub

    ' 10 % off takes 0.50 off 5.00 and the VAT follows (4.50 / 6); in refund mode a tea goes in refunded: the sale
    ' is -1.80, its VAT -0.30, and the cash is paid out.
    <Fact>
    Public Sub ADiscountTakesItsShareOffTheTotalAndTaxAndARefundPaysALineBack()
        ' A loopback printer captures the receipt text so the discount and VAT lines can be
        ' matched.
        Dim objPrinter As LoopbackPrinter = Day.Printer()
        objPrinter.Received(String.Empty)
        ' Receipts are turned on if they are off, so that a receipt prints for the printer to
        ' capture.
        If Not m_objTill.Engine.RecieptOn Then Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
        Try
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            Day.Press(m_objTill, "MainKeyboard", "Cake")
            ' 10% of 1.80 + 3.20 = 5.00 is 0.50. The discount is a separate -0.50 line, and the
            ' total becomes 4.50.
            Day.Press(m_objTill, "FunctionBar", "10% Off")
            Assert.Equal("Tea 1.80; Cake 3.20; 10% Off -0.50 = 4.50", Day.Journal(m_objTill))
            Day.PayCash(m_objTill, String.Empty)
            ' [\s\S]* spans line breaks, so the pattern matches the discount, VAT and TOTAL lines
            ' in that order anywhere in the receipt. The VAT is 4.50 / 6 = 0.75.
            Assert.Matches("10% Off +-0\.50[\s\S]*VAT +0\.75[\s\S]*TOTAL\W+4\.50", objPrinter.Received("Cash"))

            ' Refund mode is on for this sale, so the Tea line keeps its 1.80 but counts against
            ' the total as -1.80.
            Day.Press(m_objTill, "FunctionBar", "Refund")
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            Assert.Equal("Tea 1.80 = -1.80", Day.Journal(m_objTill))
            Day.PayCash(m_objTill, String.Empty)
            ' The refund receipt shows VAT -1.80 / 6 = -0.30 and cash paid out as -1.80.
            Assert.Matches("VAT +-0\.30[\s\S]*TOTAL\W+-1\.80[\s\S]*Cash\W+-1\.80", objPrinter.Received("Cash"))
        Finally
            Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
        End Try
    End Sub

    ' Refund Trans finds the sale on the sales posting service (answering at once with the sale as the till kept it) and lists
    ' its lines at each look-up; Refund All makes them a refund of that sale, paid back to its media only.
    <Fact>
    Public Sub RefundTransRefundsTheSaleItFindsToItsMediaOnly()
        Day.Press(m_objTill, "MainKeyboard", "Coffee")
        Day.Press(m_objTill, "MainKeyboard", "Cake")
        ' The GUID is read before payment, because objCurrentTransaction refers to the refund sale
        ' later in this test. The GUID names the sale's saved file.
        Dim szGuid As String = gblOptions.objCurrentTransaction.TransactionGUID
        Day.PayCash(m_objTill, String.Empty)
        ' The sale's file must be written before it is read back. This call waits for pending
        ' sales writes to finish.
        cEposEngine.WaitForPendingSalesWrite(30)
        ' The sale is read back as the till stored it, from TodaysTransactions\<guid>.Bin under
        ' the application path. The fake service's reply is built from this copy.
        Dim objSale As cTransaction = cTransaction.Deserialize(Path.Combine(m_objTill.AppPath, "TodaysTransactions", szGuid & ".Bin"))
        Dim szPlus As String = String.Empty
        Dim szMedias As String = String.Empty
        ' Each line becomes an XML fragment with its value, quantity, line key and description.
        ' PLU lines add their modifier and use Offset as m_lPluNo. Media lines use Offset as
        ' m_iMediaNo. Lines of any other type are left out.
        For Each objLine As cTransItem In objSale.ClonedItemsArray
            Dim szLine As String = "<m_dTotalValue>" & Xml.XmlConvert.ToString(objLine.TotalValue) & "</m_dTotalValue><m_iQty>" & objLine.Quantity & "</m_iQty><m_lLineNum>" &
                objLine.LineKey & "</m_lLineNum><m_szDescription>" & objLine.Description & "</m_szDescription>"
            If objLine.LineType = cTransItem.eLineTypes.PLU Then szPlus &= "<cReportingPlusRec>" & szLine & "<m_iModifierNo>" & objLine.ModifierNo & "</m_iModifierNo><m_lPluNo>" & objLine.Offset & "</m_lPluNo></cReportingPlusRec>"
            If objLine.LineType = cTransItem.eLineTypes.eMedia Then szMedias &= "<cReportingMediaRec>" & szLine & "<m_iMediaNo>" & objLine.Offset & "</m_iMediaNo></cReportingMediaRec>"
        Next
        Dim szURL As String = Nothing
        ' The service answers GetReceipt with the sale's media and PLU lines. Any other action
        ' gets a single-transaction list that carries the sale's number and GUID. szURL receives
        ' the address it listens on.
        Dim objServer As Net.HttpListener = Day.LoopbackService("sales",
            Function(c, szBody)
                ' Each answer ends its connection, so the till waits for nothing more: the look-up is done at once.
                c.Response.KeepAlive = False
                Return Day.SoapResponse(Day.SoapAction(c.Request), "http://eposdataimport.example/", If(Day.SoapAction(c.Request) = "GetReceipt",
                    "<m_arrMedias>" & szMedias & "</m_arrMedias><m_arrPlus>" & szPlus & "</m_arrPlus>",
                    "<m_arrTransactions><cReportingTransRec><m_lTransID>" & objSale.TransNo & "</m_lTransID><m_lTransNo>" & objSale.TransNo & "</m_lTransNo><m_szTransactionGUID>" &
                    objSale.TransactionGUID & "</m_szTransactionGUID></cReportingTransRec></m_arrTransactions>"))
            End Function, szURL)
        Dim objOptions As cOptionsRec = cGlobalOptions.GetOption
        ' The two settings are saved as Objects so the Finally can put back the posting URL and
        ' the import timeout exactly as they were.
        Dim arrOld() As Object = {objOptions.SalesPostingServiceURL, objOptions.EposDataImportTimeout}
        objOptions.SalesPostingServiceURL = szURL
        objOptions.EposDataImportTimeout = 10
        ' AddFunction adds a Refund Transaction function and returns its number, which the button
        ' uses as its key offset. The Finally deletes that function row again.
        Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eRefundTransaction)}
        Try
            ' Looked up twice: Cancel the first time, Refund All the second.
            For Each szButton As String In {"btnExit", "btnAddNew"}
                ' Pressed with a 3000 ms wait, the key is expected to return False because the
                ' refund screen stays open.
                Assert.False(m_objTill.Press(m_objTill.Ctl("FunctionBar"), objKey, 3000))
                Dim objRefund As frmRefundTransaction = m_objTill.Dialog(Of frmRefundTransaction)()
                Dim objList As RoundedListview = CType(objRefund.Controls.Find("lstTransactions", True)(0), RoundedListview)
                Dim dtStop As Date = Date.Now.AddSeconds(10)
                ' The list is filled from the service in the background. The test polls every 100
                ' ms, for at most 10 seconds, until both PLU lines are listed and both buttons are
                ' visible, and fails if that does not happen in time.
                Do Until objList.ItemsCount = 2 AndAlso objRefund.Controls.Find("btnAddNew", True)(0).Visible AndAlso objRefund.Controls.Find("btnExit", True)(0).Visible
                    Assert.True(Date.Now < dtStop, "the sale's lines are not listed")
                    Thread.Sleep(100)
                Loop
                ' PerformClick runs on the UI thread through OnUi, as a real click would.
                m_objTill.OnUi(Sub() CType(objRefund.Controls.Find(szButton, True)(0), Button).PerformClick(), 3000)
                Assert.True(m_objTill.Closed(objRefund))
            Next
            ' Refund All rings the sale's lines as a refund: 2.50 + 3.20 = 5.70 becomes -5.70.
            Assert.Equal("Coffee 2.50; Cake 3.20 = -5.70", Day.Journal(m_objTill))
            Assert.Equal("REFUND", CType(m_objTill.Ctl("CustomJournal1"), CustomJournal).ModeText)
            ' The refund is flagged as a refund by transaction and linked to the original sale's
            ' GUID and number.
            Assert.True(gblOptions.objCurrentTransaction.RefundFlags.m_bRefundnByTransaction)
            Assert.Equal(objSale.TransactionGUID, gblOptions.objCurrentTransaction.RefundFlags.OriginalTransGuid)
            Assert.Equal(objSale.TransNo, gblOptions.objCurrentTransaction.OriginalTransID)
            Day.Press(m_objTill, "FunctionBar", "Payment Screen")
            ' Media key 2 is refused, because the message allows a refund only to the media the
            ' original sale used, which here is Cash.
            Assert.False(m_objTill.Press(m_objTill.Ctl("FunctionBar"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.eMedia, .KeyOffset = 2}, 3000))
            Assert.Equal("You Can Only Refund To The Following Medias" & vbCrLf & "Cash", Day.Answer(m_objTill, "OK"))
            Day.PayCash(m_objTill, String.Empty)
            ' Paying -5.70 in cash brings the balance to 0.00.
            Assert.EndsWith("Cash -5.70 = 0.00", Day.Journal(m_objTill))
        Finally
            ' The Finally restores the options, stops the listener and deletes the added function.
            ' Clearing the functions cache stops the till from keeping the deleted row.
            objOptions.SalesPostingServiceURL = CStr(arrOld(0))
            objOptions.EposDataImportTimeout = CInt(arrOld(1))
            objServer.Stop()
            Assert.True(New cRecordset().Open("DELETE FROM Functions WHERE FunctionNo=@p0", False, objKey.KeyOffset))
            Call New cFunctions().RemoveCacheRec(Nothing)
        End Try
    End Sub

    ' A message PLU key (its offset the keyboard to go back to, sales keyboard 1) lists the message PLUs; its Exit goes back.
    <Fact>
    Public Sub TheMessagesKeyboardsExitGoesBackToTheSalesKeyboard()
        ' The keyboard control is read directly so its keys and level can be inspected.
        Dim objKeyboard As KeyboardControl = CType(m_objTill.Ctl("MainKeyboard"), KeyboardControl)
        ' A MessagePLU key with offset 1 is pressed directly, without a key on any keyboard. The
        ' offset gives the keyboard to return to.
        m_objTill.Press(objKeyboard, New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.MessagePLU, .KeyOffset = 1})
        Assert.Equal("Table Ready; Exit", KeyTexts(objKeyboard))
        Day.Press(m_objTill, "MainKeyboard", "Exit")
        ' After Exit the keyboard is back at level 1 and shows the sales keys again, Tea among
        ' them.
        Assert.Equal(1L, objKeyboard.KeyboardLevel)
        Assert.Contains("Tea", KeyTexts(objKeyboard))
    End Sub

    ' The latte given a second condiment list, Sweet: on its milk, the condiment bar's Next shows the sugar and Prev the milk
    ' again, and each list takes its own item.
    <Fact>
    Public Sub NextAndPrevShowTheOtherCondimentListsKeys()
        ' KeyTexts reads this control's keys, and that is how the condiment lists on show are
        ' compared.
        Dim objKeyboard As KeyboardControl = CType(m_objTill.Ctl("MainKeyboard"), KeyboardControl)
        ' PLU 105 gets a second trigger list, 21. The Finally sets it back to 0. Clearing the PLU
        ' cache makes the till read the change before the latte rings.
        Assert.True(New cRecordset().Execute("UPDATE PLUS SET TriggerList02 = 21 WHERE PLUNo = 105"))
        Call New cPlu().RemoveCacheRec(Nothing)
        Try
            Day.Press(m_objTill, "MainKeyboard", "Latte")
            ' Next moves the condiment bar to the second list, which holds only Sugar. Prev
            ' returns to the first list, which holds only Oat Milk.
            Day.Press(m_objTill, "FunctionBar", "Next")
            Assert.Equal("Sugar", KeyTexts(objKeyboard))
            Day.Press(m_objTill, "FunctionBar", "Prev")
            Assert.Equal("Oat Milk", KeyTexts(objKeyboard))
            ' Each list takes its own condiment, so both end up under the latte at level 1 prices:
            ' 2.80 + 0.40 + 0.10 = 3.30.
            Day.Press(m_objTill, "MainKeyboard", "Oat Milk")
            Day.Press(m_objTill, "MainKeyboard", "Sugar")
            Assert.Equal("Latte 2.80; Oat Milk 0.40; Sugar 0.10 = 3.30", Day.Journal(m_objTill))
            Day.PayCash(m_objTill, String.Empty)
        Finally
            Assert.True(New cRecordset().Execute("UPDATE PLUS SET TriggerList02 = 0 WHERE PLUNo = 105"))
            Call New cPlu().RemoveCacheRec(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the key texts of the keyboard's GetKeys(1), joined with "; " so they can be compared
    ''' with the strings in the asserts. The keys are read on the UI thread, and the result is
    ''' handed back through szTexts.
    ''' </summary>
    Private Function KeyTexts(ByVal objKeyboard As KeyboardControl) As String
        Dim szTexts As String = Nothing
        ' The lambda writes the captured szTexts. OnUi is expected to have run it before the
        ' Return reads the variable.
        m_objTill.OnUi(Sub() szTexts = String.Join("; ", objKeyboard.GetKeys(1).Values.Cast(Of KeyboardControl.cButton).Select(Function(k) k.KeyText)))
        Return szTexts
    End Function

    ' Refund mode is refused while a Pepper customer is on the sale: the engine asks the sale for it by its journal line's kind.
    <Fact>
    Public Sub RefundIsRefusedWhileAPepperCustomerIsOnTheSale()
        ' Both the customer line and its removal go through the journal control, so the line is
        ' added and taken off on screen as well.
        Dim objJournal As CustomJournal = CType(m_objTill.Ctl("CustomJournal1"), CustomJournal)
        Dim objTrans As cTransaction = gblOptions.objCurrentTransaction
        Dim objCustomer As cTransItem = Nothing
        ' The customer line is added on the UI thread, and the returned item is kept so the
        ' Finally can remove exactly that line.
        m_objTill.OnUi(Sub() objCustomer = objTrans.AddPepperCustomer(objJournal, String.Empty, cMediaRec.eNumMediaTypes.ePepper, "U1", "Pat", 0, 0, String.Empty,
                                                                       gblOptions.cThisECR, gblOptions.objCurrentClerk, Nothing, Nothing, Nothing, Nothing, 0, Nothing, "P1"))
        Try
            ' With the customer on the sale, Refund stops on its refusal message.
            Assert.False(Day.Press(m_objTill, "FunctionBar", "Refund", 3000))
            Assert.Equal("Cannot Refund When Pepper Customer On Transaction", Day.Answer(m_objTill, "OK"))
        Finally
            ' Removing the customer line keeps it from reaching the tests that follow in the
            ' collection.
            m_objTill.OnUi(Sub() objTrans.RemoveItem(objJournal, objCustomer, False, Nothing))
        End Try
    End Sub

    ' The Refund key turns refund mode off again while no line is refunded: REFUND goes from the journal and the next item
    ' sells; once a line is refunded it is refused.
    <Fact>
    Public Sub TheRefundKeyLeavesRefundModeUntilALineIsRefunded()
        Dim objJournal As CustomJournal = CType(m_objTill.Ctl("CustomJournal1"), CustomJournal)
        Dim szMode As String = Nothing
        ' The first Refund press turns refund mode on, and the journal's ModeText shows REFUND.
        Day.Press(m_objTill, "FunctionBar", "Refund")
        m_objTill.OnUi(Sub() szMode = objJournal.ModeText)
        Assert.Equal("REFUND", szMode)
        ' While no line is refunded, the second press must finish without a message. If one
        ' appears, its text becomes the failure.
        If Not Day.Press(m_objTill, "FunctionBar", "Refund", 3000) Then Assert.Fail(Day.Answer(m_objTill, "OK"))
        m_objTill.OnUi(Sub() szMode = objJournal.ModeText)
        ' With refund mode off, ModeText is empty and Tea rings at +1.80.
        Assert.Equal(String.Empty, szMode)
        Day.Press(m_objTill, "MainKeyboard", "Tea")
        Assert.Equal("Tea 1.80 = 1.80", Day.Journal(m_objTill))
        Day.PayCash(m_objTill, String.Empty)

        Day.Press(m_objTill, "FunctionBar", "Refund")
        Day.Press(m_objTill, "MainKeyboard", "Tea")
        ' After Tea has rung as a refund, Refund can no longer turn the mode off. The sale stays
        ' at -1.80 and is paid out that way.
        Assert.False(Day.Press(m_objTill, "FunctionBar", "Refund", 3000))
        Assert.Equal("Cannot Turn Off Refund Mode When Refunds Have Been Performed", Day.Answer(m_objTill, "OK"))
        Assert.Equal("Tea 1.80 = -1.80", Day.Journal(m_objTill))
        Day.PayCash(m_objTill, String.Empty)
    End Sub

    ' The Refund key's REFUND is drawn on the journal's header when the key is pressed, and goes when it is pressed again.
    <Fact>
    Public Sub TheRefundKeysModeTextIsDrawnOnTheJournalAtOnce()
        Dim objJournal As CustomJournal = CType(m_objTill.Ctl("CustomJournal1"), CustomJournal)
        Dim szBefore As String = Nothing, szRefund As String = Nothing, szAfter As String = Nothing
        ' The header pixels are captured before the press, after it, and after a second press. The
        ' press must change them, and the second press must restore them exactly.
        m_objTill.OnUi(Sub() szBefore = DrawnHeader(objJournal))
        Day.Press(m_objTill, "FunctionBar", "Refund")
        m_objTill.OnUi(Sub() szRefund = DrawnHeader(objJournal))
        Day.Press(m_objTill, "FunctionBar", "Refund")
        m_objTill.OnUi(Sub() szAfter = DrawnHeader(objJournal))
        Assert.NotEqual(szBefore, szRefund)
        Assert.Equal(szBefore, szAfter)
    End Sub

    ' The journal's header as the journal draws it: its pixels' colours, row by row.
    Private Shared Function DrawnHeader(ByVal objJournal As CustomJournal) As String
        Dim objPixels As New System.Text.StringBuilder
        ' The bitmap is as large as the whole journal, but only rows 0 to HeaderSize - 1 are read.
        ' Changes further down the journal, such as new lines, do not affect the comparison.
        Using objBitmap As New Bitmap(objJournal.Width, objJournal.Height)
            objJournal.DrawToBitmap(objBitmap, New Rectangle(0, 0, objBitmap.Width, objBitmap.Height))
            For iY As Integer = 0 To objJournal.HeaderSize - 1
                For iX As Integer = 0 To objBitmap.Width - 1
                    ' Each pixel adds its ARGB integer and a comma, so a 200-pixel-wide, 30-row
                    ' header gives 6000 numbers. Any single changed pixel makes the strings
                    ' differ.
                    objPixels.Append(objBitmap.GetPixel(iX, iY).ToArgb()).Append(","c)
                Next
            Next
        End Using
        Return objPixels.ToString()
    End Function

    ' Set Stock Qty's row for the muffin, 2 left, counting down and not sold below zero: two ring and count it to 0, the key
    ' goes disabled and the third is refused.
    <Fact>
    Public Sub APluStockCountdownCountsItsSalesDownAndRefusesTheOneBelowZero()
        ' PLU 141 gets a countdown of 2 with sales below zero prohibited. The Finally does not
        ' clear this row.
        Assert.True(New cPluStock().UpdateDatabase(New cPluStockRec With {.m_lOffset = 141, .m_eType = cPluStockRec.eNumCountDownType.ePLu,
                                                                         .m_bEnablePluCountdown = True, .m_bPhohibitSaleBelowZero = True, .PluCountDownQty = 2}))
        Day.Press(m_objTill, "MainKeyboard", "Muffin")
        Day.Press(m_objTill, "MainKeyboard", "Muffin")
        ' Two sales count the stock down from 2 to 1 to 0. The countdown quantity is a Double,
        ' hence 0.0.
        Assert.Equal(0.0, New cPluStock().GetStockRec(cPluStockRec.eNumCountDownType.ePLu, 141).PluCountDownQty)
        Dim objKeyboard As KeyboardControl = CType(m_objTill.Ctl("MainKeyboard"), KeyboardControl)
        ' At zero the Muffin key is marked disabled on keyboard level 1. First throws if no key is
        ' labelled Muffin.
        Assert.True(objKeyboard.GetKeys(1).Values.Cast(Of KeyboardControl.cButton).First(Function(k) k.KeyText = "Muffin").KeyDisabled)
        ' The third press is refused with a message naming the PLU number and description. The
        ' journal keeps only the two muffins: 2.00 + 2.00 = 4.00.
        Assert.False(Day.Press(m_objTill, "MainKeyboard", "Muffin", 3000))
        Assert.Equal("141 - Muffin" & vbNewLine & "Disabled", Day.Answer(m_objTill, "OK"))
        Assert.Equal("Muffin 2.00; Muffin 2.00 = 4.00", Day.Journal(m_objTill))
        Day.PayCash(m_objTill, String.Empty)
    End Sub

    ' Cake at most 2 a sale (MaxQtyPerSale): with one on the bill, 2 keyed and Cake is refused, as the bill would pass 2.
    <Fact>
    Public Sub AMultipliedSaleThatWouldPassTheMaxQtyPerSaleIsRefused()
        ' Cake (PLU 103) is limited to 2 per sale. The Finally sets the limit back to NULL and
        ' clears the PLU cache so the limit is gone for later tests.
        Assert.True(New cRecordset().Execute("UPDATE PLUS SET MaxQtyPerSale = 2 WHERE PLUNo = 103"))
        Call New cPlu().RemoveCacheRec(Nothing)
        Try
            Day.Press(m_objTill, "MainKeyboard", "Cake")
            ' Keying 2 before the Cake key makes a quantity-2 sale. With one Cake already on the
            ' bill, that makes 3, which is over the limit of 2.
            Day.Keypad(m_objTill, "2")
            Assert.False(Day.Press(m_objTill, "MainKeyboard", "Cake", 3000))
            Assert.Equal("Cannot Sell More Than 2", Day.Answer(m_objTill, "OK"))
            ' The refused press adds nothing, so the journal still holds the single Cake at 3.20.
            Assert.Equal("Cake 3.20 = 3.20", Day.Journal(m_objTill))
            Day.PayCash(m_objTill, String.Empty)
        Finally
            Assert.True(New cRecordset().Execute("UPDATE PLUS SET MaxQtyPerSale = NULL WHERE PLUNo = 103"))
            Call New cPlu().RemoveCacheRec(Nothing)
        End Try
    End Sub

    ' The Wastage key puts the sale in wastage mode: Coffee and Cake sell, and WASTAGE stays on the journal when Tea is voided;
    ' the wastage media (the Individual method) finishes it: both go to the clerk's wastage book entry for the business day,
    ' the wastage receipt prints and the clerk is signed off. The next sale is an ordinary one.
    <Fact>
    Public Sub AWastageSaleGoesToTheWastageBookAndTheNextSaleIsOrdinary()
        Dim objJournal As CustomJournal = CType(m_objTill.Ctl("CustomJournal1"), CustomJournal)
        Dim objPrinter As LoopbackPrinter = Day.Printer()
        ' The receipt setting is saved so that the Finally can press Receipt On/Off only if the
        ' test changed it.
        Dim bReceipt As Boolean = m_objTill.Engine.RecieptOn
        Dim szMode As String = Nothing
        Dim lHeader As Long = 0
        ' A wastage function is added, and a media with number 30 is inserted with media type
        ' eWastage and OpensDrawerNo 0. The Finally deletes both, together with the wastage book
        ' rows.
        Dim objWastage As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eEnterWastage)}
        Dim objMedia As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.eMedia, .KeyOffset = 30}
        Assert.True(New cRecordset().Open("INSERT INTO Medias (MediaNo, Description, MediaType, OpensDrawerNo) VALUES (@p0, 'Wastage', @p1, 0)", False,
                                          objMedia.KeyOffset, CInt(cMediaRec.eNumMediaTypes.eWastage)))
        ' Clearing the media cache lets the till see the new media 30 before its key is pressed.
        Call New cMedia().RemoveCacheRec(Nothing)
        objPrinter.Received(String.Empty)
        If Not bReceipt Then Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
        Try
            m_objTill.Press(m_objTill.Ctl("FunctionBar"), objWastage)
            For Each szKey As String In {"Coffee", "Cake", "Tea"}
                ' Each item must ring within 5000 ms. If it does not, the open message becomes the
                ' failure.
                If Not Day.Press(m_objTill, "MainKeyboard", szKey, 5000) Then Assert.Fail(Day.Answer(m_objTill, "OK"))
            Next
            ' Index 2 (counted from zero) is Tea. Voiding it leaves Coffee 2.50 + Cake 3.20 =
            ' 5.70, and the journal keeps WASTAGE as its mode text.
            Day.TouchLine(m_objTill, 2)
            Day.Press(m_objTill, "FunctionBar", "Error Correct")
            m_objTill.OnUi(Sub() szMode = objJournal.ModeText)
            Assert.Equal("WASTAGE", szMode)
            Assert.Equal("Coffee 2.50; Cake 3.20; Tea 0.00 voided = 5.70", Day.Journal(m_objTill))
            ' The wastage media finishes the sale. The receipt is then expected to show WASTAGE,
            ' both items and a Wastage line of 5.70.
            If Not m_objTill.Press(m_objTill.Ctl("FunctionBar"), objMedia, 5000) Then Assert.Fail(Day.Answer(m_objTill, "OK"))
            Assert.Matches("WASTAGE[\s\S]*Coffee +2\.50[\s\S]*Cake +3\.20[\s\S]*Wastage\W+5\.70", objPrinter.Received("Wastage"))

            Dim objBook As New cRecordset
            Dim szBook As String = String.Empty
            ' The join lists each detail row with its header, ordered by detail ID so the rows
            ' come in the order they were rung. The voided Tea is not expected among them.
            Assert.True(objBook.Open("SELECT h.ID, h.ClerkID, h.Busdate, d.Description, d.StockQty, d.RetailPrice, d.TotalValue FROM WastageBookHead h " &
                                     "JOIN WastageBookDet d ON d.HeaderID = h.ID ORDER BY d.ID", True))
            While Not objBook.EOF
                ' The header ID is kept for the Finally's deletes. If no row is found it stays 0.
                lHeader = objBook.LongValue("ID")
                Assert.Equal(1L, objBook.LongValue("ClerkID"))
                ' Every row must belong to clerk 1 and to the till's business date. Only the date
                ' part is compared.
                Assert.Equal(gblOptions.cThisECR.BusinessDate.Date, objBook.DateValue("Busdate").Date)
                ' Each row is formatted as "description qty price total; ", which gives "Coffee 1
                ' 2.50 2.50; Cake 1 3.20 3.20; " for this sale.
                szBook &= objBook.StringValue("Description") & " " & objBook.DoubleValue("StockQty") & " " & objBook.DoubleValue("RetailPrice").ToString("0.00") &
                          " " & objBook.DoubleValue("TotalValue").ToString("0.00") & "; "
                objBook.MoveNext()
            End While
            objBook.Close()
            Assert.Equal("Coffee 1 2.50 2.50; Cake 1 3.20 3.20; ", szBook)

            ' The wastage media signs the clerk off, so the test signs on again before ringing the
            ' next sale.
            Day.SignedOn(m_objTill)
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            ' An empty ModeText shows that wastage mode ended with the wastage sale. The cash
            ' receipt that follows is an ordinary one.
            m_objTill.OnUi(Sub() szMode = objJournal.ModeText)
            Assert.Equal(String.Empty, szMode)
            Assert.Equal("Tea 1.80 = 1.80", Day.Journal(m_objTill))
            Day.PayCash(m_objTill, String.Empty)
            Assert.Matches("Tea +1\.80[\s\S]*Cash\W+1\.80", objPrinter.Received("Cash"))
        Finally
            If m_objTill.Engine.RecieptOn <> bReceipt Then Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
            ' A single statement removes the wastage book rows under lHeader, media 30 and the
            ' added function. The media and function caches are then cleared.
            Assert.True(New cRecordset().Open("DELETE FROM WastageBookDet WHERE HeaderID=@p0; DELETE FROM WastageBookHead WHERE ID=@p0; " &
                                              "DELETE FROM Medias WHERE MediaNo=@p1; DELETE FROM Functions WHERE FunctionNo=@p2", False, lHeader, objMedia.KeyOffset, objWastage.KeyOffset))
            Call New cMedia().RemoveCacheRec(Nothing)
            Call New cFunctions().RemoveCacheRec(Nothing)
        End Try
    End Sub

    ' Auto Set Printer Group (group 0: the next above the sale's highest) puts Coffee and Tea in Starters under its Starters
    ' line; pressed again it finds no item without a group; Cake, sold after, goes in Mains.
    <Fact>
    Public Sub AutoSetPrinterGroupPutsTheItemsWithNoGroupInTheNextGroup()
        ' Print groups 1 (Starters) and 2 (Mains) are created for this test. The Finally deletes
        ' every row in PrintingGroups.
        Assert.True(New cRecordset().Execute("INSERT INTO PrintingGroups (PrintGroupNo, Description, PrintOrder) VALUES (1, 'Starters', 1), (2, 'Mains', 2)"))
        Call New cPrintGroup().RemoveCacheRec(Nothing)
        Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eAutoSetPrinterGroup)}
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            ' With no message to answer, the press finishes and returns True. Coffee and Tea both
            ' go into group 1, and a Starters line at 0.00 follows them.
            Assert.True(m_objTill.Press(m_objTill.Ctl("FunctionBar"), objKey))
            Assert.Equal("Coffee 2.50; Tea 1.80; Starters 0.00 = 4.30", Day.Journal(m_objTill))
            Assert.Equal("1 1", ItemPrintGroups())
            ' Pressed again, the key finds every item already grouped and stops on its message.
            Assert.False(m_objTill.Press(m_objTill.Ctl("FunctionBar"), objKey, 3000))
            Assert.Equal("No Items With Print Group Not Set", Day.Answer(m_objTill, "OK"))
            Day.Press(m_objTill, "MainKeyboard", "Cake")
            ' Cake is the only item without a group. The next group above the sale's highest (1)
            ' is 2, so Cake goes into Mains under a Mains line.
            Assert.True(m_objTill.Press(m_objTill.Ctl("FunctionBar"), objKey))
            Assert.Equal("Coffee 2.50; Tea 1.80; Starters 0.00; Cake 3.20; Mains 0.00 = 7.50", Day.Journal(m_objTill))
            Assert.Equal("1 1 2", ItemPrintGroups())
            Day.PayCash(m_objTill, String.Empty)
        Finally
            Assert.True(New cRecordset().Execute("DELETE FROM PrintingGroups"))
            Call New cPrintGroup().RemoveCacheRec(Nothing)
            Assert.True(New cRecordset().Open("DELETE FROM Functions WHERE FunctionNo=@p0", False, objKey.KeyOffset))
            Call New cFunctions().RemoveCacheRec(Nothing)
        End Try
    End Sub

    ' The print groups of the sale's items, in their order.
    Private Shared Function ItemPrintGroups() As String
        Dim szGroups As String = String.Empty
        For Each objLine As cTransItem In gblOptions.objCurrentTransaction.GetLineItems(cTransItem.eLineTypes.eItem)
            ' Each group is added after a leading space, and the Trim removes the first one.
            szGroups &= " " & objLine.PrinterGroup
        Next
        Return szGroups.Trim()
    End Function

    ' Track Spend Limit keyed at 10.00, warning at 80 %: 7.50 goes by, Tea to 9.30 warns that the limit is near, and Cake,
    ' which would pass it, is refused (Cancel).
    <Fact>
    Public Sub ASpendLimitWarnsAtItsPercentAndRefusesWhatPassesIt()
        Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eTrackSpendLimit)}
        ' DropDownValue1 holds the warning percentage, 80, so the warning starts at 80% of the
        ' limit.
        Assert.True(New cRecordset().Open("UPDATE Functions SET DropDownValue1=80 WHERE FunctionNo=@p0", False, objKey.KeyOffset))
        Call New cFunctions().RemoveCacheRec(Nothing)
        Try
            Assert.False(m_objTill.Press(m_objTill.Ctl("FunctionBar"), objKey, 3000))
            Dim objLimit As frmEntry = m_objTill.Dialog(Of frmEntry)()
            ' The keys 1, 0, 0, 0 enter 10.00, which the messages later show as the limit. The
            ' limit goes on the sale as its own "Spend Limit 10.00" line.
            Day.Answer(m_objTill, "1", "0", "0", "0", "Enter")
            Assert.True(m_objTill.Closed(objLimit))
            ' Coffee 2.50 + Tea 1.80 + Cake 3.20 = 7.50, which is below 8.00 (80% of 10.00), so
            ' each item rings with no message.
            For Each szItem As String In {"Coffee", "Tea", "Cake"}
                Assert.True(Day.Press(m_objTill, "MainKeyboard", szItem, 5000), szItem)
            Next
            Assert.False(Day.Press(m_objTill, "MainKeyboard", "Tea", 3000))
            Dim objWarning As frmMsgBox = m_objTill.Dialog(Of frmMsgBox)()
            Assert.Equal("Approaching Max Spend Limit Of 10.00", Day.Answer(m_objTill, "OK"))
            Assert.True(m_objTill.Closed(objWarning))
            ' Cake would bring the total to 12.50, over 10.00, so it is refused. Answering Cancel
            ' leaves it off the sale, and the total stays 9.30.
            Assert.False(Day.Press(m_objTill, "MainKeyboard", "Cake", 3000))
            Dim objRefusal As frmMsgBox = m_objTill.Dialog(Of frmMsgBox)()
            Assert.Equal("Selling This Item Will Exceed The Max Spend Limit Of 10.00", Day.Answer(m_objTill, "Cancel"))
            Assert.True(m_objTill.Closed(objRefusal))
            Assert.Equal("Spend Limit 10.00; Coffee 2.50; Tea 1.80; Cake 3.20; Tea 1.80 = 9.30", Day.Journal(m_objTill))
            Day.PayCash(m_objTill, String.Empty)
        Finally
            Assert.True(New cRecordset().Open("DELETE FROM Functions WHERE FunctionNo=@p0", False, objKey.KeyOffset))
            Call New cFunctions().RemoveCacheRec(Nothing)
        End Try
    End Sub

    ' Extra Charge 'Service' at 1.25 a time, asking its quantity: 2 charges 2.50.
    <Fact>
    Public Sub AnExtraChargeAskedItsQuantityChargesThatManyTimesItsValue()
        Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eExtraCharge)}
        ' The extra charge gets the description Service, 1.25 per unit, and a prompt for a
        ' quantity.
        Assert.True(New cRecordset().Open("UPDATE Functions SET Description='Service', DoubleValue1=1.25, DropDownValue1=@p0 WHERE FunctionNo=@p1", False,
                                          CInt(FunctionFlags.cExtraCharge.ePromptType.PromptQty), objKey.KeyOffset))
        Call New cFunctions().RemoveCacheRec(Nothing)
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Assert.False(m_objTill.Press(m_objTill.Ctl("FunctionBar"), objKey, 3000))
            Dim objQuantity As frmEntry = m_objTill.Dialog(Of frmEntry)()
            ' A quantity of 2 charges 2 × 1.25 = 2.50, so the sale is 2.50 + 2.50 = 5.00.
            Day.Answer(m_objTill, "2", "Enter")
            Assert.True(m_objTill.Closed(objQuantity))
            Assert.Equal("Coffee 2.50; Service 2.50 = 5.00", Day.Journal(m_objTill))
            Day.PayCash(m_objTill, String.Empty)
        Finally
            Assert.True(New cRecordset().Open("DELETE FROM Functions WHERE FunctionNo=@p0", False, objKey.KeyOffset))
            Call New cFunctions().RemoveCacheRec(Nothing)
        End Try
    End Sub

    ' Suspend Sale parks Coffee and Tea and leaves an empty sale, and with nothing on it says so; Resume Sale brings the sale back.
    <Fact>
    Public Sub ASuspendedSaleLeavesAnEmptySaleAndIsResumed()
        ' Two functions are added, one to suspend sales and one to resume them. This test does not
        ' delete them.
        Dim objSuspend As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eSuspendSale)}
        Dim objResume As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eResumeSale)}
        Day.Press(m_objTill, "MainKeyboard", "Coffee")
        Day.Press(m_objTill, "MainKeyboard", "Tea")
        ' After Suspend the journal shows only " = 0.00": the sale has no lines and no value.
        m_objTill.Press(m_objTill.Ctl("MainKeyboard"), objSuspend)
        Assert.Equal(" = 0.00", Day.Journal(m_objTill))
        ' Suspend on the now-empty sale stops on its message instead of parking an empty sale.
        Assert.False(m_objTill.Press(m_objTill.Ctl("MainKeyboard"), objSuspend, 3000))
        Assert.Equal("No Sale To Suspend", Day.Answer(m_objTill, "OK"))
        ' Resume must finish within 5000 ms and bring back both lines. StartsWith does not check
        ' what follows them.
        If Not m_objTill.Press(m_objTill.Ctl("MainKeyboard"), objResume, 5000) Then Assert.Fail(Day.Answer(m_objTill, "OK"))
        Assert.StartsWith("Coffee 2.50; Tea 1.80", Day.Journal(m_objTill))
        Day.PayCash(m_objTill, String.Empty)
    End Sub

    ' Verify Customer with two 5 Loyalty customers on the sale lists them; the one chosen is asked about and keeps the answer.
    <Fact>
    Public Sub VerifyCustomerAsksWhetherTheChosenLoyaltyCustomerIsAStudent()
        Dim objJournal As CustomJournal = CType(m_objTill.Ctl("CustomJournal1"), CustomJournal)
        Dim objTrans As cTransaction = gblOptions.objCurrentTransaction
        ' arrCustomers(1) declares two elements, indexes 0 and 1, one for each customer.
        Dim arrCustomers(1) As cTransItem
        m_objTill.OnUi(Sub()
                           For iCustomer As Integer = 0 To 1
                               ' Both customers are added on the UI thread with their verification
                               ' not carried out, so any later change to it comes from the Verify
                               ' Customer key.
                               arrCustomers(iCustomer) = objTrans.Add5LoyaltyCustomer(objJournal, String.Empty, "C" & iCustomer, If(iCustomer = 0, "Pat", "Sam"), gblOptions.cThisECR, gblOptions.objCurrentClerk,
                                   Nothing, Nothing, Nothing, Nothing, 0, String.Empty, "U" & iCustomer, cTransItem.eVerifyResult.eVerifyNotCarriedOut, cTransItem.eVerifyMethod.e5Loyalty, String.Empty, False)
                           Next
                       End Sub)
        Try
            ' The Verify Customer key is built inline, and its function row is not deleted
            ' afterwards. The press is expected to return False because the selection list stays
            ' open.
            Assert.False(m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey,
                                                                                                          .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eVerifyCustomer)}, 3000))
            Dim objList As frmListSelection = m_objTill.Dialog(Of frmListSelection)()
            Assert.NotNull(objList)
            Dim objRows As RoundedListview = CType(objList.Controls.Find("RoundedListview1", True)(0), RoundedListview)
            m_objTill.OnUi(Sub()
                               ' The row whose ItemData is the second customer's line is selected.
                               ' Then the list's non-public OnKeyDown is called through reflection
                               ' with Enter, as a key press would call it.
                               objRows.SelectItemFromItem(objRows.GetItems().Cast(Of RoundedListview.RoundedListViewItem).First(Function(i) i.ItemData Is arrCustomers(1)))
                               GetType(RoundedListview).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objRows, {New KeyEventArgs(Keys.Enter)})
                           End Sub)
            Dim objAsk As frmMsgBox = m_objTill.Dialog(Of frmMsgBox)()
            Assert.Equal("Is The Customer A Student", Day.Answer(m_objTill, "Yes"))
            Assert.True(m_objTill.Closed(objAsk))
            ' Only the chosen customer takes the Yes answer. The other customer keeps
            ' eVerifyNotCarriedOut.
            Assert.Equal(cTransItem.eVerifyResult.eIsStudent, arrCustomers(1).VerifyResult)
            Assert.Equal(cTransItem.eVerifyResult.eVerifyNotCarriedOut, arrCustomers(0).VerifyResult)
        Finally
            m_objTill.OnUi(Sub()
                               For Each objCustomer As cTransItem In arrCustomers
                                   ' Both customer lines are removed so that they do not stay on
                                   ' the sale for later tests.
                                   objTrans.RemoveItem(objJournal, objCustomer, False, Nothing)
                               Next
                           End Sub)
        End Try
    End Sub

    ' Tea and Cake counted down to none: Reset Stock Countdown's PLU list, Cake's row pressed, then Enter and Yes, clears Cake's
    ' countdown alone (Cake sells, Tea is still refused). The list's Select All chooses every row; its ESC goes back to the
    ' menu, and the menu's ESC closes the screen.
    <Fact>
    Public Sub ResetStockCountdownClearsTheRowsChosen()
        ' Tea (102) and Cake (103) each get a countdown of 1 with sales below zero prohibited. The
        ' sale on the next lines takes both to 0 and disables both keys.
        For Each lPlu As Long In {102L, 103L}
            Assert.True(New cPluStock().UpdateDatabase(New cPluStockRec With {.m_lOffset = lPlu, .m_eType = cPluStockRec.eNumCountDownType.ePLu,
                                                                             .m_bEnablePluCountdown = True, .m_bPhohibitSaleBelowZero = True, .PluCountDownQty = 1}))
        Next
        Day.Press(m_objTill, "MainKeyboard", "Tea")
        Day.Press(m_objTill, "MainKeyboard", "Cake")
        Day.PayCash(m_objTill, String.Empty)
        Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eResetStockCountDown)}
        Dim objSelect As frmPLUCountDownSelect = Nothing
        Try
            ' This opens the PLU list, which must include Cake.
            objSelect = CountdownsOf(objKey, 103)
            Dim objList As RoundedListview = CType(objSelect.Controls.Find("RoundedListview1", True)(0), RoundedListview)
            ' A click on Cake's row toggles it, and Cake must be the only toggled row.
            TouchRow(objList, 103)
            Assert.Equal({103L}, ToggledRows(objList))
            TouchKey(objSelect, "Enter")
            ' After Enter, the reset is confirmed with Yes, and the screen closes.
            Assert.Equal("Reset The Selected PLU Countdowns", Day.Answer(m_objTill, "Yes"))
            Assert.True(m_objTill.Closed(objSelect))
            ' Only Cake's countdown was cleared, so Cake rings again while Tea is still disabled.
            Day.Press(m_objTill, "MainKeyboard", "Cake")
            Assert.False(Day.Press(m_objTill, "MainKeyboard", "Tea", 3000))
            Assert.Equal("102 - Tea" & vbNewLine & "Disabled", Day.Answer(m_objTill, "OK"))
            Assert.Equal("Cake 3.20 = 3.20", Day.Journal(m_objTill))
            Day.PayCash(m_objTill, String.Empty)

            objSelect = CountdownsOf(objKey, 102)
            objList = CType(objSelect.Controls.Find("RoundedListview1", True)(0), RoundedListview)
            ' Select All toggles every row. The number of toggled rows must match ItemsCount.
            TouchKey(objSelect, "Select All")
            Assert.Contains(102L, ToggledRows(objList))
            Assert.Equal(objList.ItemsCount, ToggledRows(objList).Length)
            ' The first ESC goes back from the PLU list to the main menu, and the second ESC
            ' closes the screen.
            TouchKey(objSelect, "ESC")
            Assert.Equal(frmPLUCountDownSelect.eSelectMode.eMain, objSelect.SelectMode)
            TouchKey(objSelect, "ESC")
            Assert.True(m_objTill.Closed(objSelect))
        Finally
            ' If a failure left the screen open, it is closed on the UI thread.
            If objSelect IsNot Nothing AndAlso Not objSelect.IsDisposed Then m_objTill.OnUi(Sub() objSelect.Close())
            For Each lPlu As Long In {102L, 103L}
                ' Both PLUs lose their countdown and are enabled again, so later tests can sell
                ' Tea and Cake freely.
                Assert.True(New cPluStock().ClearStockLevels(lPlu, cPluStockRec.eNumCountDownType.ePLu))
                m_objTill.OnUi(Sub() m_objTill.Engine.EnableDisableItemProc(cPluStockRec.eNumCountDownType.ePLu, lPlu, EnumPluSelectMode.EnableItem, False, "Test"))
            Next
            Assert.True(New cRecordset().Open("DELETE FROM Functions WHERE FunctionNo=@p0", False, objKey.KeyOffset))
            Call New cFunctions().RemoveCacheRec(Nothing)
        End Try
    End Sub

    ''' <summary>Reset Stock Countdown pressed and its PLU list chosen on its menu (its row chosen, then Enter), listing PLU lPlu.</summary>
    Private Function CountdownsOf(ByVal objKey As KeyboardControl.cButton, ByVal lPlu As Long) As frmPLUCountDownSelect
        Assert.False(m_objTill.Press(m_objTill.Ctl("FunctionBar"), objKey, 3000))
        Dim objSelect As frmPLUCountDownSelect = m_objTill.Dialog(Of frmPLUCountDownSelect)()
        Dim objList As RoundedListview = CType(objSelect.Controls.Find("RoundedListview1", True)(0), RoundedListview)
        ' The menu row is found by its ItemData, the ePlu mode value, not by its text.
        m_objTill.OnUi(Sub() objList.SelectItemFromItemData(frmPLUCountDownSelect.eSelectMode.ePlu))
        TouchKey(objSelect, "Enter")
        Assert.Equal(frmPLUCountDownSelect.eSelectMode.ePlu, objSelect.SelectMode)
        ' Fails unless the PLU list includes a row whose ItemData is lPlu.
        Assert.True(objList.HasItemData(lPlu))
        Return objSelect
    End Function

    ''' <summary>The list's row whose item data is lData touched, as a click on it does.</summary>
    Private Sub TouchRow(ByVal objList As RoundedListview, ByVal lData As Long)
        ' RowsArea, RowHeight and OnMouseClick are non-public, so they are reached through
        ' reflection with these binding flags.
        Const NONPUBLIC As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        m_objTill.OnUi(Sub()
                           ' The row's position in the list is found by converting each row's
                           ' ItemData to Long and comparing it with lData. FindIndex gives -1 if
                           ' no row matches.
                           Dim iRow As Integer = objList.GetItems().Cast(Of RoundedListview.RoundedListViewItem).ToList().FindIndex(Function(i) CLng(i.ItemData) = lData)
                           Dim objArea As Rectangle = CType(GetType(RoundedListview).GetProperty("RowsArea", NONPUBLIC).GetValue(objList), Rectangle)
                           Dim iHeight As Integer = CInt(GetType(RoundedListview).GetProperty("RowHeight", NONPUBLIC).GetValue(objList))
                           ' The click lands 5 pixels in from the left and in the vertical middle
                           ' of the row: Top + iRow × iHeight + iHeight \ 2. With Top 10, row 2
                           ' and height 40, that is 10 + 80 + 20 = 110.
                           GetType(RoundedListview).GetMethod("OnMouseClick", NONPUBLIC).Invoke(objList, {New MouseEventArgs(MouseButtons.Left, 1, objArea.Left + 5, objArea.Top + iRow * iHeight + iHeight \ 2, 0)})
                       End Sub)
    End Sub

    ''' <summary>The item data of the list's toggled rows.</summary>
    Private Function ToggledRows(ByVal objList As RoundedListview) As Long()
        Dim arrRows As Long() = Nothing
        ' Each toggled row's ItemData is converted to Long. The array is read on the UI thread and
        ' handed back through arrRows.
        m_objTill.OnUi(Sub() arrRows = objList.GetSelectedToggledItems().Cast(Of RoundedListview.RoundedListViewItem).Select(Function(i) CLng(i.ItemData)).ToArray())
        Return arrRows
    End Function

    ''' <summary>The last key showing szText on the screen's on-screen keyboard touched, as a press reaches it.</summary>
    Private Sub TouchKey(ByVal objScreen As Form, ByVal szText As String)
        ' The screen's on-screen keyboard is found by name, anywhere among its child controls.
        Dim objKeys As OnScreenKeyboard = CType(objScreen.Controls.Find("InputKeyboard1", True)(0), OnScreenKeyboard)
        ' The non-public KeyRects returns each key's definition paired with its rectangle. The
        ' last pair whose text matches gives the rectangle that is touched. Last throws if no key
        ' shows that text.
        m_objTill.OnUi(Sub() ProgrammingTests.Touch(objKeys, CType(GetType(OnScreenKeyboard).GetMethod("KeyRects", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objKeys, Nothing),
                                                                   List(Of KeyValuePair(Of OnScreenKeyboard.sKeyDef, Rectangle))).Last(Function(k) k.Key.m_szKeyText = szText).Value), 3000)
    End Sub

    ''' <summary>
    ''' An external order (Steltronic) posted to its interface's port is stored, the same reference again refused; External Order
    ''' lists it, and the order picked is on the sale and its journal at once, is paid, and is listed no more.
    ''' </summary>
    <Fact>
    Public Sub AnExternalOrderPickedIsRungAndTakenOff()
        ' Starting a listener on port 0 lets the system choose a free port on loopback. The
        ' listener is stopped at once, and only the port number is kept for the interface.
        Dim objFree As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        objFree.Start()
        Dim iPort As Integer = CType(objFree.LocalEndpoint, Net.IPEndPoint).Port
        objFree.Stop()
        ' The Steltronic interface (its port in Combo1), as its settings screen saves it.
        Assert.True(New cRecordset().Open("INSERT INTO Interfaces (InterfaceType, Combo1) VALUES (@p0, @p1)", False, CInt(cInterfaces.eInterfaceType.eSteltronic), iPort))
        Call New cInterfaces().RemoveCacheRec(Nothing)
        ' The interface is started only after the Interfaces cache has been cleared, so it reads
        ' the row just inserted, including its port.
        m_objTill.Engine.InitSteltronic()
        Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eExternalOrder)}
        Try
            Dim szOrder As String = "{""senderRef"":""B7"",""isOpen"":true,""transactionitems"":[{""linekey"":""L1"",""offset"":101,""quantity"":1,""useposprice"":true}," &
                                    "{""linekey"":""L2"",""offset"":102,""quantity"":1,""useposprice"":true}]}"
            ' Setting Proxy to Nothing sends the request directly to the loopback address,
            ' bypassing any configured proxy.
            Using objClient As New Net.WebClient With {.Proxy = Nothing}
                Assert.DoesNotContain("Already", objClient.UploadString("http://127.0.0.1:" & iPort & "/ORDER", "POST", szOrder))
                ' The same body posted again carries the same senderRef, so the interface answers
                ' that the order was already received.
                Assert.Contains("Order Already Received", objClient.UploadString("http://127.0.0.1:" & iPort & "/ORDER", "POST", szOrder))
            End Using
            Assert.False(m_objTill.Press(m_objTill.Ctl("FunctionBar"), objKey, 3000))
            Dim objList As frmListSelection = m_objTill.Dialog(Of frmListSelection)()
            Dim objRows As RoundedListview = CType(objList.Controls.Find("RoundedListview1", True)(0), RoundedListview)
            m_objTill.OnUi(Sub()
                               ' The order is picked by the text in its cell (1, 1). Single fails
                               ' if no row, or more than one row, shows B7.
                               objRows.SelectItemFromItem(objRows.GetItems().Cast(Of RoundedListview.RoundedListViewItem).Single(Function(i) CStr(i.Item(1, 1)) = "B7"))
                               GetType(RoundedListview).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objRows, {New KeyEventArgs(Keys.Enter)})
                           End Sub)
            Assert.True(m_objTill.Closed(objList))
            Assert.Equal("Coffee 2.50; Tea 1.80 = 4.30", Day.Journal(m_objTill))
            Day.PayCash(m_objTill, String.Empty)
            ' Once paid, the order is no longer listed, and the key stops on its message.
            Assert.False(m_objTill.Press(m_objTill.Ctl("FunctionBar"), objKey, 3000))
            Assert.Equal("No Orders", Day.Answer(m_objTill, "OK"))
        Finally
            ' The interface is closed, and the Finally removes its row and every stored order head
            ' along with it.
            m_objTill.Engine.CloseSteltronic()
            Assert.True(New cRecordset().Execute("DELETE FROM Interfaces WHERE InterfaceType = " & CInt(cInterfaces.eInterfaceType.eSteltronic) & "; DELETE FROM SteltronicOrdersHead"))
            Assert.True(New cRecordset().Open("DELETE FROM Functions WHERE FunctionNo=@p0", False, objKey.KeyOffset))
            Call New cFunctions().RemoveCacheRec(Nothing)
            Call New cInterfaces().RemoveCacheRec(Nothing)
        End Try
    End Sub

    ' Happy hour as a timed event (Select Price Level, level 2, all day): its key disables it for the business day, so a latte
    ' sells at level 1; the key that enables it clears that day, so the next sale's latte sells at happy hour again.
    <Fact>
    Public Sub AnEnabledTimedEventPricesTheNextSaleAgain()
        ' One timed event selects price level 2 (Offset1) for the whole of today, from midnight to
        ' one second before the next midnight. Function 9201 disables events and 9202 enables
        ' them; both have function type eDisableTimedEvents and differ in DropDownValue1.
        Assert.True(New cRecordset().Open("INSERT INTO TimedEvents (EventNo, EventType, Description, Offset1, Offset2, StartTime, EndTime) VALUES (1, @p0, 'Happy Hour', 2, 0, @p1, @p2); " &
                                          "INSERT INTO Functions (FunctionNo, Description, FunctionType, DropDownValue1, DropDownValue2) VALUES (9201, 'Disable', @p3, 1, 1), (9202, 'Enable', @p3, 0, 1)",
                                          False, CInt(cTimedEventRec.eEventTypes.SelectPriceLevel), Date.Today, Date.Today.AddDays(1).AddSeconds(-1), CInt(cFunctions.FunctionKey.eDisableTimedEvents)))
        Call New cTimedEvent().RemoveCacheRec(Nothing)
        Call New cFunctions().RemoveCacheRec(Nothing)
        Dim objKeyboard As Control = m_objTill.Ctl("MainKeyboard")
        Try
            ' Pressed with a 3000 ms wait, 9201 is expected to return False because its message
            ' stays open.
            Assert.False(m_objTill.Press(objKeyboard, New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = 9201}, 3000))
            Assert.Equal("Happy Hour Event Disabled", Day.Answer(m_objTill, "OK"))
            ' With the event disabled, the latte and milk ring at level 1: 2.80 + 0.40 = 3.20.
            Day.Press(m_objTill, "MainKeyboard", "Latte")
            Day.Press(m_objTill, "MainKeyboard", "Oat Milk")
            Assert.Equal("Latte 2.80; Oat Milk 0.40 = 3.20", Day.Journal(m_objTill))
            ' Pressing 9202 enables the event again during this sale. That does not change the
            ' level 1 prices already on the journal.
            Assert.False(m_objTill.Press(objKeyboard, New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = 9202}, 3000))
            Assert.Equal("Happy Hour Event Enabled", Day.Answer(m_objTill, "OK"))
            Day.PayCash(m_objTill, String.Empty)

            ' The next sale is priced by the event again at level 2: 2.40 + 0.30 = 2.70.
            Day.Press(m_objTill, "MainKeyboard", "Latte")
            Day.Press(m_objTill, "MainKeyboard", "Oat Milk")
            Assert.Equal("Latte 2.40; Oat Milk 0.30 = 2.70", Day.Journal(m_objTill))
            ' Disabled again, so the sale after this one starts at level 1.
            Assert.False(m_objTill.Press(objKeyboard, New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = 9201}, 3000))
            Day.Answer(m_objTill, "OK")
            Day.PayCash(m_objTill, String.Empty)
        Finally
            ' The event and both function rows are deleted, and their caches cleared, whether the
            ' test passed or not.
            Assert.True(New cRecordset().Execute("DELETE FROM TimedEvents WHERE EventNo = 1; DELETE FROM Functions WHERE FunctionNo IN (9201, 9202)"))
            Call New cTimedEvent().RemoveCacheRec(Nothing)
            Call New cFunctions().RemoveCacheRec(Nothing)
        End Try
    End Sub

    ' PLU Shift 100 (Coffee's key sells Large Coffee, PLU 201): not set to stay after an item, the shift goes with Coffee and
    ' Tea sells as Tea; set to stay, Tea sells as Large Tea too.
    <Fact>
    Public Sub APluShiftNotSetToStayGoesAfterOneItem()
        ' Large Coffee (201) and Large Tea (202) get level 1 prices of 3.50 and 2.20. Functions
        ' 9204 and 9205 both shift by 100, and only 9205 has the StaysAfterItem flag.
        Assert.True(New cRecordset().Open("INSERT INTO PLUS (PLUNo, Description, SalesGroupNo, TaxCode) VALUES (201, 'Large Coffee', 1, 1), (202, 'Large Tea', 1, 1); " &
                                          "INSERT INTO PluPrices (PLUNo, Price, CondimentPrice, PriceLevel, ModifierNo) VALUES (201, 3.50, 0, 1, 1), (202, 2.20, 0, 1, 1); " &
                                          "INSERT INTO Functions (FunctionNo, Description, FunctionType, DropDownValue1, Flag1) VALUES (9204, 'Large', @p0, 100, 0), (9205, 'Large Stays', @p0, 100, @p1)",
                                          False, CInt(cFunctions.FunctionKey.ePLUShift), CInt(FunctionFlags.cPluShift.Flags.StaysAfterItem)))
        ' The loop works because cPlu, cPluPrices and cFunctions all derive from cRecordset, so
        ' one call clears each cache.
        For Each objTable As cRecordset In {New cPlu, New cPluPrices, New cFunctions}
            objTable.RemoveCacheRec(Nothing)
        Next
        Dim objKeyboard As Control = m_objTill.Ctl("MainKeyboard")
        Try
            m_objTill.Press(objKeyboard, New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = 9204})
            ' Under shift 100, Coffee's key (PLU 101) sells 101 + 100 = 201, Large Coffee. Without
            ' the staying flag the shift then ends, and Tea sells as Tea: 3.50 + 1.80 = 5.30.
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            Assert.Equal("Large Coffee 3.50; Tea 1.80 = 5.30", Day.Journal(m_objTill))
            Day.PayCash(m_objTill, String.Empty)

            m_objTill.Press(objKeyboard, New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = 9205})
            ' With the staying flag, Tea (102) also shifts to 202, Large Tea: 3.50 + 2.20 = 5.70.
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            Assert.Equal("Large Coffee 3.50; Large Tea 2.20 = 5.70", Day.Journal(m_objTill))
            ' The staying shift key is pressed a second time before payment, so that the shift is
            ' not left set when the test ends.
            m_objTill.Press(objKeyboard, New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = 9205})
            Day.PayCash(m_objTill, String.Empty)
        Finally
            Assert.True(New cRecordset().Execute("DELETE FROM PLUS WHERE PLUNo IN (201, 202); DELETE FROM PluPrices WHERE PLUNo IN (201, 202); DELETE FROM Functions WHERE FunctionNo IN (9204, 9205)"))
            For Each objTable As cRecordset In {New cPlu, New cPluPrices, New cFunctions}
                objTable.RemoveCacheRec(Nothing)
            Next
        End Try
    End Sub

    ' Change Language set to English: once the change is complete, the sales screen keeps its function bar.
    <Fact>
    Public Sub ChangeLanguageKeepsTheSalesFunctionBar()
        ' The current language is saved, and the Finally restores it whatever the test does.
        Dim eLanguage As cUsrTxt.eCountrys = cUsrTxt.AutoTransLateLang
        Assert.True(New cRecordset().Open("INSERT INTO Functions (FunctionNo, Description, FunctionType, DropDownValue1) VALUES (9203, 'English', @p0, @p1)", False,
                                          CInt(cFunctions.FunctionKey.eChangeLanguage), CInt(cUsrTxt.eCountrys.eEnglish)))
        Call New cFunctions().RemoveCacheRec(Nothing)
        Try
            ' Pressed with a 3000 ms wait, the function with number 9203 is expected to return
            ' False because a completion message stays open.
            Assert.False(m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = 9203}, 3000))
            Assert.Equal("Language Change Complete", Day.Answer(m_objTill, "OK"))
            ' After the change, the function bar's keys must still include Payment Screen.
            Assert.Contains("Payment Screen", KeyTexts(CType(m_objTill.Ctl("FunctionBar"), KeyboardControl)))
        Finally
            cUsrTxt.AutoTransLateLang = eLanguage
            Assert.True(New cRecordset().Execute("DELETE FROM Functions WHERE FunctionNo = 9203"))
            Call New cFunctions().RemoveCacheRec(Nothing)
        End Try
    End Sub

    ' A PassBook (FlyPay) media voucher of 2.00 on a 2.50 sale: its amount prompt cancelled, no media is added and the key
    ' reports it as not done (the key's return in the till's key log).
    <Fact>
    Public Sub APassBookMediaVoucherWhoseAmountIsCancelledIsNotDone()
        Dim szURL As String = Nothing
        Dim objServer As Net.HttpListener = Day.LoopbackService("passbook", AddressOf PassBookVoucher, szURL)
        ' The interface gets the loopback service's URL in StringVal1 and 10 in Combo1.
        Assert.True(New cRecordset().Open("INSERT INTO Interfaces (InterfaceType, StringVal1, Combo1) VALUES (@p0, @p1, 10)", False, CInt(cInterfaces.eInterfaceType.ePassBook), szURL))
        Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eRedeemWebVoucher)}
        ' The voucher key is set to the FlyPay voucher system through DropDownValue1.
        Assert.True(New cRecordset().Open("UPDATE Functions SET DropDownValue1 = @p1 WHERE FunctionNo = @p0", False, objKey.KeyOffset, CInt(FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucherSystemFlyPay)))
        Call New cFunctions().RemoveCacheRec(Nothing)
        Dim szKeyLog As String = Path.Combine(m_objTill.AppPath, "LogFiles", "KeypadHits.log")
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            ' The key log's current length is recorded, so only the text written after this point
            ' is searched for the key's result.
            Dim iLogLength As Integer = If(File.Exists(szKeyLog), File.ReadAllText(szKeyLog).Length, 0)
            Assert.False(m_objTill.Press(m_objTill.Ctl("FunctionBar"), objKey, 3000))
            ' The digits 1, 2, 3 and Enter answer the voucher's first prompt. The service then
            ' answers with a 2.00 voucher, and the amount prompt opens.
            Day.Answer(m_objTill, "1", "2", "3", "Enter")
            Dim objAmount As frmEntry = m_objTill.Dialog(Of frmEntry)()
            Assert.Equal("Enter Value Of Voucher To Redeem", objAmount.Title)
            Dim objExit As Control = objAmount.Controls.Find("btnExit", True)(0)
            ' The amount screen's exit control is a Control, not a Button, so its non-public
            ' OnClick is called through reflection on the UI thread.
            m_objTill.OnUi(Sub() objExit.GetType().GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objExit, {EventArgs.Empty}))
            Assert.True(m_objTill.Closed(objAmount))
            Dim szOut As String = String.Empty
            ' The log is polled every 200 ms, up to 50 times (10 seconds), until the key's "Out
            ' Func" entry appears.
            For iWait As Integer = 1 To 50
                If File.Exists(szKeyLog) Then szOut = File.ReadAllText(szKeyLog).Substring(iLogLength)
                If szOut.Contains("Out Func: " & CInt(cFunctions.FunctionKey.eRedeemWebVoucher) & " ") Then Exit For
                Thread.Sleep(200)
            Next
            ' The entry must show the voucher function number, this key's offset and the
            ' ResultError return code. The journal must still hold only the Coffee, so no media
            ' line was added.
            Assert.Matches("Out Func: " & CInt(cFunctions.FunctionKey.eRedeemWebVoucher) & " No: " & objKey.KeyOffset & " .* Ret: " & CInt(EngineEnums.eNumRetCode.ResultError), szOut)
            Assert.Equal("Coffee 2.50 = 2.50", Day.Journal(m_objTill))
            Day.PayCash(m_objTill, String.Empty)
        Finally
            objServer.Close()
            Assert.True(New cRecordset().Open("DELETE FROM Interfaces WHERE InterfaceType = @p0", False, CInt(cInterfaces.eInterfaceType.ePassBook)))
            Assert.True(New cRecordset().Open("DELETE FROM Functions WHERE FunctionNo = @p0", False, objKey.KeyOffset))
            Call New cFunctions().RemoveCacheRec(Nothing)
        End Try
    End Sub

    ''' <summary>The PassBook service's answer: a media voucher (type 1) of 2.00 on the cash media.</summary>
    Private Shared Function PassBookVoucher(ByVal c As Net.HttpListenerContext, ByVal szBody As String) As String
        Return Day.SoapResponse("Voucher", "http://passbook.example/", "<m_bError>false</m_bError><m_dValue>2</m_dValue><m_iType>1</m_iType><m_lOffset>1</m_lOffset>")
    End Function

    ' A RippleEffect voucher (code 001234, adjustment 1, 10% Off) on a 2.50 sale that the service's check passes but whose
    ' redemption it refuses: the refusal is shown.
    <Fact>
    Public Sub ARippleEffectVoucherWhoseRedemptionIsRefusedShowsTheRefusal()
        Dim szURL As String = Nothing
        Dim objServer As Net.HttpListener = Day.LoopbackService("ripple", AddressOf RippleOffer, szURL)
        Assert.True(New cRecordset().Open("INSERT INTO Interfaces (InterfaceType, StringVal1, Combo1) VALUES (@p0, @p1, 10)", False, CInt(cInterfaces.eInterfaceType.RippleEffect), szURL))
        Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eRedeemWebVoucher)}
        Assert.True(New cRecordset().Open("UPDATE Functions SET DropDownValue1 = @p1 WHERE FunctionNo = @p0", False, objKey.KeyOffset, CInt(FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucherSystemRippleEffect)))
        Call New cFunctions().RemoveCacheRec(Nothing)
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Assert.False(m_objTill.Press(m_objTill.Ctl("FunctionBar"), objKey, 3000))
            ' The digits 0, 0, 1, 2, 3, 4 key the voucher code 001234. The service's check passes
            ' and its redemption is refused, and the refusal text is shown.
            Day.Answer(m_objTill, "0", "0", "1", "2", "3", "4", "Enter")
            Assert.Equal("Offer Already Used", Day.Answer(m_objTill, "OK"))
        Finally
            objServer.Close()
            Assert.True(New cRecordset().Open("DELETE FROM Interfaces WHERE InterfaceType = @p0", False, CInt(cInterfaces.eInterfaceType.RippleEffect)))
            Assert.True(New cRecordset().Open("DELETE FROM Functions WHERE FunctionNo = @p0", False, objKey.KeyOffset))
            Call New cFunctions().RemoveCacheRec(Nothing)
            ' The sale is paid in the Finally, after the service and the rows are gone, so the
            ' Coffee does not stay on the till even when the test fails.
            Day.PayCash(m_objTill, String.Empty)
        End Try
    End Sub

    ''' <summary>The RippleEffect service's answer: its check passes the offer, its redemption refuses it.</summary>
    Private Shared Function RippleOffer(ByVal c As Net.HttpListenerContext, ByVal szBody As String) As String
        Dim szAction As String = If(szBody.Contains("checkOffer"), "checkOffer", "redeemOffer")
        ' The envelope is written out in full, with the service's own namespace prefix, and the
        ' response element is named after the action.
        Return "<SOAP-ENV:Envelope xmlns:SOAP-ENV=""http://schemas.xmlsoap.org/soap/envelope/"" xmlns:ns1=""urn:ripple""><SOAP-ENV:Body><ns1:" & szAction & "Response>" &
               If(szAction = "checkOffer", "OK", "Offer Already Used") & "</ns1:" & szAction & "Response></SOAP-ENV:Body></SOAP-ENV:Envelope>"
    End Function

    ' A points reward (10% Off for 20 of the card's 50 points) on a 2.50 sale while the loyalty service refuses the use: the
    ' refusal is shown and the discount it added is taken off again.
    <Fact>
    Public Sub APointsRewardTheLoyaltyServiceRefusesTakesItsDiscountOff()
        Dim szURL As String = Nothing
        Dim objServer As Net.HttpListener = Day.LoopbackService("loyalty", AddressOf RefusedPointsReward, szURL)
        Dim objJournal As CustomJournal = CType(m_objTill.Ctl("CustomJournal1"), CustomJournal)
        Dim objTrans As cTransaction = gblOptions.objCurrentTransaction
        Dim objCard As New cTransactionItems.cLoyaltyInfo With {.CardNo = "L100", .OpeningPoints = 50}
        objCard.m_lCustomerNo = 7
        objCard.AddReward(New cTransactionItems.cLoyaltyInfo.cPointsRewardRec With {.m_lRewardNo = 3, .m_lAdjustmentNo = 1, .m_iPoints = 20})
        ' LoyaltyService points the loyalty settings at szURL and returns the previous settings,
        ' which GiveBackLoyaltyService restores in the Finally.
        Dim arrWas() As Object = Day.LoyaltyService(szURL)
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            ' The card is put on the sale as a loyalty customer line on the UI thread, after
            ' Coffee has rung.
            m_objTill.OnUi(Sub() objTrans.AddStockLinkLoyaltyCustomer(objJournal, String.Empty, objCard, gblOptions.cThisECR, gblOptions.objCurrentClerk, Nothing, Nothing, False, False,
                                                                       Nothing, Nothing, False, String.Empty, False, Nothing, False, False, 0, False, String.Empty))
            ' The key's DatabaseID selects a points redemption. The press is expected to return
            ' False because the refusal message stays open.
            Assert.False(m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.UseLoyaltyReward,
                                                                                                          .DatabaseID = eUseRewardType.eRedeemPoints, .KeyOffset = 3}, 5000))
            Assert.Equal("Reward Refused", Day.Answer(m_objTill, "OK"))
            ' The 10% Off line added for the reward is voided to 0.00, so the total stays 2.50.
            Assert.Equal("Coffee 2.50; 10% Off 0.00 voided = 2.50", Day.Journal(m_objTill))
        Finally
            Day.GiveBackLoyaltyService(arrWas)
            objServer.Close()
            ' The loyalty customer line is looked up again and removed, if it is present, before
            ' the sale is paid.
            Dim objLine As cTransItem = objTrans.GetLineItem(cTransItem.eLineTypes.eLoyaltyCustomer)
            If objLine IsNot Nothing Then m_objTill.OnUi(Sub() objTrans.RemoveItem(objJournal, objLine, False, Nothing))
        End Try
        ' This payment sits after the Try, so it runs only if the test body got through without
        ' failing.
        Day.PayCash(m_objTill, String.Empty)
    End Sub

    ''' <summary>The loyalty service's answer: every use of a reward is refused.</summary>
    Private Shared Function RefusedPointsReward(ByVal c As Net.HttpListenerContext, ByVal szBody As String) As String
        Return Day.SoapResponse(Day.SoapAction(c.Request), "http://poslinkloyaltywebservice.example/", "<m_bError>true</m_bError><m_szError>Reward Refused</m_szError>")
    End Function
End Class
