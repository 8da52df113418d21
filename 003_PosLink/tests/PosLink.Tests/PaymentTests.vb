''' <summary>Payment: cash tendered on the subtotal gives the change and fires the cash drawer through its port; a media key refuses what its tender checks refuse; a voucher the till holds pays its value; Como pays the amount it is asked, and asks a member swiped on the sale for a code Como sends them, gets the benefits for that member and the codes kept for them, and names the member at the end of the sale; a room charge and a ledger deposit pay through their services; an Ocius card terminal logs on when asked and pays what it approves; a ledger sale's customer search offers Add New on its keyboard, and a sale to a new ledger writes the ledger, which the next sale on it adds to; a gift card added is credited through Como; a YOYO wallet payment the service completes is paid; Pepper check-ins sort by check-in time in the order asked; a session waiting for a pay manager result with no terminal ends; a pay-at-table bill manager set to the track owner gives the owner; a card gateway refund by a clerk named with an ampersand is sent as XML and voided for its amount each time it is asked.</summary>
<Collection("Till")>
Public Class PaymentTests
    Private ReadOnly m_objTill As TillFixture

    Public Sub New(ByVal objTill As TillFixture)
        m_objTill = objTill
        Day.SignedOn(objTill)
    End Sub

    <Fact>
    Public Sub CashGivesTheChangeAndFiresTheDrawerThroughItsPort()
        Dim szPortLog As String = Path.Combine(m_objTill.AppPath, "LogFiles", "PortOpenClose.log")
        Dim iLogLength As Integer = If(File.Exists(szPortLog), File.ReadAllText(szPortLog).Length, 0)
        Day.Press(m_objTill, "MainKeyboard", "Coffee")
        Day.Press(m_objTill, "MainKeyboard", "Tea")
        Day.PayCash(m_objTill, "2000")
        Assert.Equal("Coffee 2.50; Tea 1.80; SUBTOTAL 4.30; Cash 20.00; CHANGE 15.70 = 15.70", Day.Journal(m_objTill))
        ' Drawer 1's serial port is opened to fire it; no drawer (nor port) is there.
        Assert.Contains("cCashDrawer2.OpenDrawerSerial Failed To Open COM1", File.ReadAllText(szPortLog).Substring(iLogLength))
        ' The next sale's first line takes the change off the journal: its total is a subtotal again.
        Day.Press(m_objTill, "MainKeyboard", "Tea")
        Assert.False(CType(m_objTill.Ctl("CustomJournal1"), CustomJournal).SubTotalAsChange)
        Day.PayCash(m_objTill, "200")
    End Sub

    <Fact>
    Public Sub AVoucherHeldOnTheTillPaysItsValueAndOneOutOfDateIsRefused()
        ' Refused: with voucher 1 out of date too, no voucher is left to take.
        ExpireVoucher(1, New Date(2020, 12, 31))
        Try
            Assert.False(Day.Press(m_objTill, "FunctionBar", "Redeem Voucher", 3000))
            Assert.Equal("No Receipt Vouchers Configured", Day.Answer(m_objTill, "OK"))
        Finally
            ExpireVoucher(1, New Date(2099, 12, 31))
        End Try

        Day.Press(m_objTill, "MainKeyboard", "Coffee")
        Day.Press(m_objTill, "MainKeyboard", "Cake")
        Assert.False(Day.Press(m_objTill, "FunctionBar", "Redeem Voucher", 3000))
        ' Only the voucher in date is offered (expired voucher 2 is not), with Exit.
        Dim objVouchers As frmRedeemReceiptVoucher = m_objTill.Dialog(Of frmRedeemReceiptVoucher)()
        Dim objPad As Keypad = objVouchers.Controls.Find("KeyPadControl1", True).OfType(Of Keypad).First()
        Assert.Equal({"Exit", "Voucher 5.00"}, objPad.GetKeys().Values.Cast(Of Keypad.Keypadkey).Select(Function(k) k.Text).OrderBy(Function(t) t))
        Day.Answer(m_objTill, "Voucher 5.00")
        Assert.True(m_objTill.Closed(objVouchers))
        Assert.Equal("Coffee 2.50; Cake 3.20; Gift Voucher 5.00 = 0.70", Day.Journal(m_objTill))
        Day.PayCash(m_objTill, "100")
        Assert.EndsWith("Cash 1.00; CHANGE 0.30 = 0.30", Day.Journal(m_objTill))
    End Sub

    <Fact>
    Public Sub AComoPaymentAsksTheAmountAndPaysWhatComoAuthorises()
        Dim objServer As Net.HttpListener = ComoService()
        ComoInterface(objServer.Prefixes.First())
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "MainKeyboard", "Cake")
            Day.Press(m_objTill, "FunctionBar", "Payment Screen")
            ' The amount cancelled, no code is asked and nothing is paid.
            Assert.False(Day.Press(m_objTill, "FunctionBar", "Como", 3000))
            Dim objAmount As frmComoPayment = m_objTill.Dialog(Of frmComoPayment)()
            Dim objExit As Control = objAmount.Controls.Find("btnExit", True)(0)
            m_objTill.OnUi(Sub() objExit.GetType().GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objExit, {EventArgs.Empty}))
            Assert.True(m_objTill.Closed(objAmount))
            Assert.Null(m_objTill.Dialog(Of frmComoVerificationEntry)(2000))
            Assert.Equal("Coffee 2.50; Cake 3.20; SUBTOTAL 5.70 = 5.70", Day.Journal(m_objTill))
            Assert.False(Day.Press(m_objTill, "FunctionBar", "Como", 3000))
            ' The amount asked starts at what is due; 2.00 of it is keyed, then the customer's verification code.
            objAmount = m_objTill.Dialog(Of frmComoPayment)()
            Assert.Equal("5.70", objAmount.Controls.Find("lblDisplay", True).First().Text)
            Day.Answer(m_objTill, "Clear", "2", "0", "0", "Enter")
            Dim objCode As frmComoVerificationEntry = m_objTill.Dialog(Of frmComoVerificationEntry)()
            Day.Answer(m_objTill, "4", "5", "6", "Enter")
            Assert.True(m_objTill.Closed(objCode))
            Assert.Equal("Coffee 2.50; Cake 3.20; SUBTOTAL 5.70; Como 2.00 = 3.70", Day.Journal(m_objTill))
            Day.PayCash(m_objTill, String.Empty)
        Finally
            ComoInterface(String.Empty)
            objServer.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub AComoMemberSwipedOnTheSaleIsAskedForACodeSentToTheMembersCard()
        Dim arrCalls As New Concurrent.ConcurrentQueue(Of String)
        Dim objServer As Net.HttpListener = ComoService(arrCalls)
        ComoInterface(objServer.Prefixes.First())
        ' Rule 77: a card whose track 2 starts 77 is a Como member's card (eNumCardTypes.eComoLoyaltyCard), its number track 2.
        AddRow("MagCardConfig", "RuleNo", 77, "Description", "Como Member", "RuleType", CInt(cMagCardConfig.eNumCardTypes.eComoLoyaltyCard),
               "TrackNo", 2, "ContainsString", "77", "StartCheck", 1, "EndCheck", 2, "TrackForOffset", 2)
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            ' The card swiped on the keyboard-wedge reader types its track into the till's form; the member is looked up by
            ' their card and accepted, and goes on the sale.
            m_objTill.OnUi(Sub()
                               For Each chKey As Char In ";77123456?" & vbCr
                                   GetType(frmBase).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(m_objTill.Form, {New KeyPressEventArgs(chKey)})
                               Next
                           End Sub, 3000)
            Day.Answer(m_objTill, "Member Card")
            Dim objMember As frmComoMemberActions = m_objTill.Dialog(Of frmComoMemberActions)()
            ' Coupon Codes (the third tab), Add Code, SAVE10: the code is kept on the member's line.
            Dim objTabs As Control = objMember.Controls.Find("ButtonToggleControl1", True)(0)
            m_objTill.OnUi(Sub() ProgrammingTests.Touch(objTabs, CType(objTabs.GetType().GetMethod("ButtonRect", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objTabs, {2}), Rectangle)))
            m_objTill.OnUi(Sub() CType(objMember.Controls.Find("FsButton1", True)(0), Button).PerformClick(), 3000)
            Dim objEntry As frmAlphaEntry = m_objTill.Dialog(Of frmAlphaEntry)()
            Day.Answer(m_objTill, "S", "A", "V", "E", "1", "0", "Enter")
            Assert.True(m_objTill.Closed(objEntry))
            m_objTill.OnUi(Sub() CType(objMember.Controls.Find("btnOK", True)(0), Button).PerformClick())
            Assert.True(m_objTill.Closed(objMember))

            ' Como pays what is due; the code entry offers Generate Code (Answer finds the screen by that key), which asks
            ' Como to send a code to the member. Each subtotal asks for the benefits again: the deal replaces the earlier one.
            Day.Press(m_objTill, "FunctionBar", "Payment Screen")
            Day.Press(m_objTill, "FunctionBar", "Payment Screen")
            Assert.False(Day.Press(m_objTill, "FunctionBar", "Como", 3000))
            Day.Answer(m_objTill, "Enter")
            Dim objCode As frmComoVerificationEntry = m_objTill.Dialog(Of frmComoVerificationEntry)()
            Day.Answer(m_objTill, "Generate Code", "4", "5", "6", "Enter")
            Assert.True(m_objTill.Closed(objCode))
            ' The member's line (Como gave no name) holds nothing to pay.
            Assert.Equal("Coffee 2.50;  0.00; 10% Off 0.00 voided; 10% Off -0.50; SUBTOTAL 2.00; Como 2.00; New Balance 0.00 = 0.00", JournalWhenPaid())
            ' Both the code asked for and the payment name the member by their card.
            Dim arrPayments As New List(Of String)
            For Each szCall As String In arrCalls
                If szCall.StartsWith("/como/api/v4/payment") Then arrPayments.Add(szCall)
            Next
            Assert.Equal(2, arrPayments.Count)
            For Each szCall As String In arrPayments
                Assert.Matches("""customer"":{""memberId *"": ""77123456""}", szCall)
            Next
            Assert.Contains("""verificationCode"": ""456""", arrPayments(1))
            ' The subtotal's benefits step sent the member with their kept code; the sale's own submitPurchase, which the
            ' till's sender posts on its next pass, names the member.
            Dim szSale As String = Text.RegularExpressions.Regex.Match(arrPayments(1), """transactionId"": ""[^""]+""").Value
            Dim szBenefits As String = String.Empty
            Dim szPurchase As String = String.Empty
            Dim dtUntil As Date = Date.Now.AddSeconds(60)
            Do While szPurchase.Length = 0 AndAlso Date.Now < dtUntil
                Thread.Sleep(500)
                For Each szCall As String In arrCalls
                    If szCall.StartsWith("/como/api/v4/getBenefits") Then szBenefits = szCall
                    If szCall.StartsWith("/como/api/v4/submitPurchase") AndAlso szCall.Contains(szSale) Then szPurchase = szCall
                Next
            Loop
            Assert.Matches("""customers"":\[\{""memberId *"": ""77123456""\}\]", szBenefits)
            Assert.Matches("""redeemAssets"":\s*\[\s*\{\s*""code"": ""SAVE10""", szBenefits)
            Assert.Matches("""customers"":\[\{""memberId *"": ""77123456""\}\]", szPurchase)
            ' The deal is on the coffee: its net amount is what was paid, and the deal is reported back.
            Assert.Contains("""netAmount"": 200", szPurchase)
            Assert.Matches("""deals"":\[\s*\{""key"": ""D1""", szPurchase)
        Finally
            ComoInterface(String.Empty)
            DeleteRows("MagCardConfig", "RuleNo = 77")
            objServer.Stop()
        End Try
    End Sub

    ' Add Gift Card of Como's gift cards (CommerceOne) with Como set up: 5.00 for card 1234 goes to Como as a member credit
    ' payment with the card's number.
    <Fact>
    Public Sub AGiftCardAddedIsCreditedThroughComo()
        Dim arrCalls As New Concurrent.ConcurrentQueue(Of String)
        Dim objServer As Net.HttpListener = ComoService(arrCalls)
        ComoInterface(objServer.Prefixes.First())
        Try
            Assert.False(m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eAddGiftCard)}, 3000))
            Day.Answer(m_objTill, "5", "0", "0", "Enter")
            Day.Answer(m_objTill, "1", "2", "3", "4", "Enter")
            Dim szCredit As String = Day.CallTo(arrCalls, "/como/api/v4/payment?mode=pay", 15)
            Assert.Contains("""type"": ""memberCredit""", szCredit)
            Assert.Contains("""verificationCode"": ""1234""", szCredit)
        Finally
            ' The till has read Como's reply (the form's thread is free again) before the service stops.
            m_objTill.OnUi(Sub()
                           End Sub)
            ComoInterface(String.Empty)
            objServer.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub ARoomChargePostsTheSaleToTheGuestAndSettlesIt()
        Dim arrCalls As New Concurrent.ConcurrentQueue(Of String)
        Dim szURL As String = Nothing
        Dim objServer As Net.HttpListener = SoapService("http://poslinkroomservice.example/", arrCalls, szURL,
            "GetRoomInfo", "<m_arrBookings><cRoomBookingInfo><m_dBalance>0</m_dBalance><m_lBookingRef>501</m_lBookingRef><m_lRoomNo>12</m_lRoomNo>" &
            "<m_szGuestName>Ann Lee</m_szGuestName></cRoomBookingInfo></m_arrBookings><m_eErrorCode>ensNoError</m_eErrorCode>",
            "AddRoomChargeBulk", "<m_eErrorCode>eOk</m_eErrorCode>")
        Dim arrOld() As Object = WebServices(szURL)
        ' Room media 21 (eNumMediaTypes.RoomMedia); rooms site 1 (a reason code of eReasonCodes.RoomSiteIDS, its site ID 1)
        ' on the rooms service (enumRoomsSystem.eRoomsByRef).
        AddRow("Medias", "MediaNo", 21, "Description", "Room", "MediaType", CInt(cMediaRec.eNumMediaTypes.RoomMedia), "OpensDrawerNo", 0)
        AddRow("ReasonCodes", "ReasonType", CInt(cReasonCodes.eReasonCodes.RoomSiteIDS), "ReasonNo", 1, "Description", "Hotel", "ItemData", "1")
        AddRow("RoomSiteIdDetail", "SiteId", 1, "Interface", CInt(cRoomSiteIdsDetail.enumRoomsSystem.eRoomsByRef))
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            Day.Press(m_objTill, "FunctionBar", "Payment Screen")
            Assert.False(PressMedia(21))
            Day.Answer(m_objTill, "1", "2", "Enter")
            Assert.StartsWith("Ann Lee", Day.Answer(m_objTill, "OK"))
            Assert.Equal("Coffee 2.50; Tea 1.80; SUBTOTAL 4.30; Room 4.30 = 0.00", JournalWhenPaid())
            Assert.Matches("(?m)^AddRoomChargeBulk .*<lRoomNo>12</lRoomNo><lBookingRef>501</lBookingRef>", String.Join(vbLf, arrCalls))
            ' The sale is kept (the newest of today's sales) with its items posted to room 12.
            Dim szStored As String = String.Empty
            For Each szFile As String In Directory.GetFiles(Path.Combine(m_objTill.AppPath, "TodaysTransactions"), "*.Bin")
                If szStored.Length = 0 OrElse File.GetLastWriteTime(szFile) > File.GetLastWriteTime(szStored) Then szStored = szFile
            Next
            Dim arrItems As New List(Of String)
            For Each objLine As cTransItem In cTransaction.Deserialize(szStored).ClonedItemsArray
                If objLine.PostedToRoom.Length > 0 Then arrItems.Add(objLine.Description & " " & objLine.PostedToRoom)
            Next
            Assert.Equal({"Coffee 12", "Tea 12"}, arrItems)
        Finally
            WebServices(arrOld)
            objServer.Stop()
            DeleteRows("Medias", "MediaNo = 21")
            DeleteRows("ReasonCodes", "ReasonType = " & CInt(cReasonCodes.eReasonCodes.RoomSiteIDS))
            DeleteRows("RoomSiteIdDetail", "SiteId = 1")
        End Try
    End Sub

    <Fact>
    Public Sub ADepositPaysTheSaleGoesToTheLedgerAndIsOfferedBackOnItsRefund()
        Dim arrCalls As New Concurrent.ConcurrentQueue(Of String)
        Dim szURL As String = Nothing
        Dim objServer As Net.HttpListener = SoapService("http://poslinkledgerdepositservice.example/", arrCalls, szURL,
            "GetLedgerDepositList", "<m_arrRecords><cLedgerDepositListRec><m_bEnabledOnPOS>true</m_bEnabledOnPOS><m_dTotalCredits>50</m_dTotalCredits>" &
            "<m_dTotalDebits>0</m_dTotalDebits><m_lCustomerNo>789</m_lCustomerNo><m_lRef>1234</m_lRef><m_szDescription>Party</m_szDescription><m_szEmail></m_szEmail>" &
            "<m_szForename>Ann</m_szForename><m_szSurname>Lee</m_szSurname><m_szTitle></m_szTitle></cLedgerDepositListRec></m_arrRecords><m_eErrorCode>eNone</m_eErrorCode>",
            "AddNewLedgerDeposit", "<m_eErrorCode>eNone</m_eErrorCode><m_iBalType>1</m_iBalType><m_lDetID>56</m_lDetID><m_lRef>1234</m_lRef>")
        Dim arrOld() As Object = WebServices(szURL)
        Dim szLedgerFiles As String = Path.Combine(m_objTill.AppPath, "LoyaltyDataToSend")
        ' Terminal 1 (a terminal numbered 0 sends no ledger files) and deposit media 22 (eNumMediaTypes.DepositMedia).
        Dim iEcrNo As Integer = gblOptions.cThisECR.EcrNo
        gblOptions.cThisECR.EcrNo = 1
        AddRow("Medias", "MediaNo", 22, "Description", "Deposit", "MediaType", CInt(cMediaRec.eNumMediaTypes.DepositMedia), "OpensDrawerNo", 0)
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            Day.Press(m_objTill, "FunctionBar", "Payment Screen")
            Assert.False(PressMedia(22))
            Dim objDeposits As frmStockNetSelectLedgerDeposit = m_objTill.Dialog(Of frmStockNetSelectLedgerDeposit)()
            Dim objList As RoundedListview = CType(objDeposits.Controls.Find("RoundedListview1", True)(0), RoundedListview)
            m_objTill.OnUi(Sub() objList.SelectItemFromItem(CType(objList.GetItems()(0), RoundedListview.RoundedListViewItem)))
            m_objTill.OnUi(Sub() CType(objDeposits.Controls.Find("btnOK", True)(0), Button).PerformClick())
            Assert.StartsWith("Use Deposit Of 4.30", Day.Answer(m_objTill, "OK"))
            Assert.Equal("Coffee 2.50; Tea 1.80; SUBTOTAL 4.30; Deposit 4.30 = 0.00", JournalWhenPaid())
            ' The sale went to the ledger with its deposit (ledger ref 1234, detail 56, balance type 1, customer 789) and its items.
            Dim szDepositFile As String = Assert.Single(Directory.GetFiles(szLedgerFiles, "*.DEP"))
            Dim szDeposit As String = File.ReadAllText(szDepositFile)
            Assert.Contains("H" & ChrW(31) & "1234" & ChrW(31) & "56" & ChrW(31) & "1" & ChrW(31) & "789" & ChrW(31), szDeposit)
            Assert.Contains("D" & ChrW(31) & CInt(cTransItem.eLineTypes.PLU) & ChrW(31) & "101" & ChrW(31) & "1" & ChrW(31) & "2.5" & ChrW(31), szDeposit)

            ' Its refund by transaction holds the sale's media as the refund screen gives them (the type from the media record):
            ' the deposit is offered back.
            Day.Press(m_objTill, "FunctionBar", "Refund")
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            With gblOptions.objCurrentTransaction.RefundFlags
                .AddMedia(22, "Deposit", 0, String.Empty, 4.3, 4.3, 0, cTransItem.eLineTypes.eMedia, String.Empty, "1234", String.Empty, New cMedia().FindCache(22).MediaType)
                .m_bRefundnByTransaction = True
            End With
            Day.Press(m_objTill, "FunctionBar", "Payment Screen")
            Assert.False(PressMedia(22))
            Assert.StartsWith("Use Deposit Of -4.30", Day.Answer(m_objTill, "OK"))
            Assert.EndsWith("Deposit -4.30 = 0.00", JournalWhenPaid())
            Assert.Matches("(?m)^AddNewLedgerDeposit .*<m_lRef>1234</m_lRef>.*<bRefund>true</bRefund>", String.Join(vbLf, arrCalls))
            ' The refund's ledger file holds its lines refunded (quantity, value and tax below nothing): they balance its deposit.
            Dim arrFiles() As String = Directory.GetFiles(szLedgerFiles, "*.DEP")
            Assert.Equal(2, arrFiles.Length)
            Dim szRefund As String = File.ReadAllText(If(arrFiles(0) = szDepositFile, arrFiles(1), arrFiles(0)))
            Assert.Contains(String.Join(ChrW(31), "D", CInt(cTransItem.eLineTypes.PLU), "101", "-1", "-2.5", "-0.42", ""), szRefund)
            Assert.Contains(String.Join(ChrW(31), "D", CInt(cTransItem.eLineTypes.PLU), "102", "-1", "-1.8", "-0.3", ""), szRefund)
            Assert.DoesNotMatch("(?m)^O\x1F", szRefund)
        Finally
            WebServices(arrOld)
            objServer.Stop()
            gblOptions.cThisECR.EcrNo = iEcrNo
            DeleteRows("Medias", "MediaNo = 22")
            For Each szFile As String In Directory.GetFiles(szLedgerFiles, "*.DEP")
                File.Delete(szFile)
            Next
        End Try

        ' On the till's own terminal again, in refund mode a discount takes off the refund; the refund goes against its items'
        ' and the cash's sales.
        cEposEngine.WaitForPendingSalesWrite(30)
        Dim arrBefore() As Decimal = {SalesTotal(cReportTotals.eNumReports.Plu, 102), SalesTotal(cReportTotals.eNumReports.Cash, 1)}
        Day.Press(m_objTill, "FunctionBar", "Refund")
        Day.Press(m_objTill, "MainKeyboard", "Tea")
        Day.Press(m_objTill, "MainKeyboard", "Cake")
        Day.Press(m_objTill, "FunctionBar", "10% Off")
        Assert.Equal("Tea 1.80; Cake 3.20; 10% Off -0.50 = -4.50", Day.Journal(m_objTill))
        Day.PayCash(m_objTill, String.Empty)
        cEposEngine.WaitForPendingSalesWrite(30)
        Assert.Equal({arrBefore(0) - 1.8D, arrBefore(1) - 4.5D}, {SalesTotal(cReportTotals.eNumReports.Plu, 102), SalesTotal(cReportTotals.eNumReports.Cash, 1)})
    End Sub

    ''' <summary>
    ''' A ledger settlement item (PLU 9120, eCreditType.eLedgerSettlement) at 10.00 on a ledger in credit (sales 20.00, settlements
    ''' 50.00) has no balance to settle: it is refused and nothing goes on the sale.
    ''' </summary>
    <Fact>
    Public Sub ALedgerInCreditHasNoBalanceToSettle()
        Dim arrCalls As New Concurrent.ConcurrentQueue(Of String)
        Dim szURL As String = Nothing
        Dim objServer As Net.HttpListener = SoapService("http://poslinkledgerdepositservice.example/", arrCalls, szURL,
            "GetLedgerDepositList", "<m_arrRecords><cLedgerDepositListRec><m_bEnabledOnPOS>true</m_bEnabledOnPOS><m_dTotalCredits>50</m_dTotalCredits>" &
            "<m_dTotalDebits>20</m_dTotalDebits><m_lCustomerNo>789</m_lCustomerNo><m_lRef>1234</m_lRef><m_szDescription>Party</m_szDescription><m_szEmail></m_szEmail>" &
            "<m_szForename>Ann</m_szForename><m_szSurname>Lee</m_szSurname><m_szTitle></m_szTitle></cLedgerDepositListRec></m_arrRecords><m_eErrorCode>eNone</m_eErrorCode>")
        Dim arrOld() As Object = WebServices(szURL)
        AddRow("PLUS", "PLUNo", 9120, "Description", "Settle", "CreditPluType", CInt(cTransItem.eCreditType.eLedgerSettlement))
        AddRow("PluPrices", "PLUNo", 9120, "Price", 10.0, "PriceLevel", 1, "ModifierNo", 1)
        Call New cPlu().RemoveCacheRec(Nothing)
        Try
            Dim szJournal As String = Day.Journal(m_objTill)
            Assert.False(m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.PLU, .KeyOffset = 9120}, 3000))
            Dim objLedgers As frmStockNetSelectLedgerDeposit = m_objTill.Dialog(Of frmStockNetSelectLedgerDeposit)()
            Dim objList As RoundedListview = CType(objLedgers.Controls.Find("RoundedListview1", True)(0), RoundedListview)
            m_objTill.OnUi(Sub() objList.SelectItemFromItem(CType(objList.GetItems()(0), RoundedListview.RoundedListViewItem)))
            m_objTill.OnUi(Sub() CType(objLedgers.Controls.Find("btnOK", True)(0), Button).PerformClick(), 3000)
            Assert.Equal("No Balance Available", Day.Answer(m_objTill, "OK"))
            Assert.Equal(szJournal, Day.Journal(m_objTill))
        Finally
            WebServices(arrOld)
            objServer.Stop()
            DeleteRows("PLUS", "PLUNo = 9120")
            DeleteRows("PluPrices", "PLUNo = 9120")
            Call New cPlu().RemoveCacheRec(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' An employee on the sale as the employee look-up adds them (10.00 to spend): Deduct Employee Balance, 1.00 keyed, posts the
    ''' employee transaction to the loyalty service and pays 1.00 on its media; Show Employee Rewards finds the employee, who has none.
    ''' </summary>
    <Fact>
    Public Sub DeductEmployeeBalancePostsTheEmployeesTransactionAndPaysOnItsMedia()
        Dim arrCalls As New Concurrent.ConcurrentQueue(Of String)
        Dim szURL As String = Nothing
        Dim objServer As Net.HttpListener = SoapService("http://poslinkloyaltywebservice.example/", arrCalls, szURL,
            "AddEmployeeTransaction", "<m_bError>false</m_bError><m_szGUID>G42</m_szGUID>")
        Dim arrOld() As Object = WebServices(szURL)
        ' Media 25, a plain tender (eNumMediaTypes.Cheque), is the function's media (DropDownValue1).
        AddRow("Medias", "MediaNo", 25, "Description", "Staff", "MediaType", CInt(cMediaRec.eNumMediaTypes.Cheque), "OpensDrawerNo", 0)
        Dim lDeduct As Long = m_objTill.AddFunction(cFunctions.FunctionKey.eDeductEmployeeBalance)
        Assert.True(New cRecordset().Open("UPDATE Functions SET DropDownValue1 = 25 WHERE FunctionNo = @p0", False, lDeduct))
        Call New cFunctions().RemoveCacheRec(Nothing)
        Dim objJournal As CustomJournal = CType(m_objTill.Ctl("CustomJournal1"), CustomJournal)
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Dim objTrans As cTransaction = gblOptions.objCurrentTransaction
            m_objTill.OnUi(Sub() objTrans.AddEmployee(objJournal, String.Empty, "E100", "Ann Lee", gblOptions.cThisECR, gblOptions.objCurrentClerk, Nothing, Nothing, False, False, Nothing,
                                                      Nothing, False, 3, False, False, 0, False, "E100", 10, 0, 0, 0, String.Empty, False, False, Date.MinValue, Date.MinValue, True,
                                                      Nothing, Nothing, Nothing, "Points", "Cash"))
            Day.Keypad(m_objTill, "100")
            If Not m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = lDeduct}, 5000) Then
                Assert.Fail(Day.Answer(m_objTill, "OK"))
            End If
            Assert.Matches("^Coffee 2\.50; Ann Lee 0\.00; SUBTOTAL 2\.50; Staff 1\.00 = 1\.50$", Day.Journal(m_objTill))
            Assert.Matches("(?m)^AddEmployeeTransaction .*<szEmployeeID>E100</szEmployeeID>.*<iSchemeNo>3</iSchemeNo>.*<dTransValue>1</dTransValue>", String.Join(vbLf, arrCalls))

            Assert.False(m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey,
                                                                                                          .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eShowEmployeeRewards)}, 3000))
            Assert.Equal("No Employee Rewards", Refusal("OK"))
            Day.PayCash(m_objTill, String.Empty)
        Finally
            WebServices(arrOld)
            objServer.Stop()
            DeleteRows("Medias", "MediaNo = 25")
        End Try
    End Sub

    <Fact>
    Public Sub AMediaKeyRunsTheTenderChecks()
        ' Media 23 refuses over-tendering and takes 3.00 at most; media 24 asks prompt group 1, 'Card signed?', whose Stop cancels.
        AddRow("Medias", "MediaNo", 23, "Description", "Exact Only", "MediaType", CInt(cMediaRec.eNumMediaTypes.Cheque), "OpensDrawerNo", 0, "InhibitOverTendering", True, "MaxTenderValue", 3)
        AddRow("Medias", "MediaNo", 24, "Description", "Signed", "MediaType", CInt(cMediaRec.eNumMediaTypes.Cheque), "OpensDrawerNo", 0, "PromptGroup", 1)
        AddRow("MediaPromptGroupsHead", "PromptGroupNo", 1, "Description", "Signed", "DialogPrompt", "Card signed?")
        AddRow("MediaPromptGroupsDetail", "PromptGroupNo", 1, "LineNum", 1, "ButtonType", CInt(cMediaPrompGroupsDetail.ePromptType.Cancel), "ButtonText", "Stop")
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            Day.Press(m_objTill, "FunctionBar", "Payment Screen")
            Day.Keypad(m_objTill, "500")
            Assert.False(PressMedia(23))
            Assert.Equal("Over Tendering Not Allowed", Refusal("OK"))
            Day.Keypad(m_objTill, "400")
            Assert.False(PressMedia(23))
            Assert.Equal("Maximum Value Of 3.00 For Media Exact Only", Refusal("OK"))
            Day.Keypad(m_objTill, "200")
            Assert.True(PressMedia(23, 20000))
            Assert.False(PressMedia(24))
            Assert.Equal("Card signed?", Refusal("Stop"))
            Assert.Equal("Coffee 2.50; Tea 1.80; SUBTOTAL 4.30; Exact Only 2.00 = 2.30", Day.Journal(m_objTill))
            Day.PayCash(m_objTill, "500")
            Assert.EndsWith("Cash 5.00; CHANGE 2.70 = 2.70", Day.Journal(m_objTill))
        Finally
            DeleteRows("Medias", "MediaNo IN (23, 24)")
            DeleteRows("MediaPromptGroupsHead", "PromptGroupNo = 1")
            DeleteRows("MediaPromptGroupsDetail", "PromptGroupNo = 1")
        End Try
    End Sub

    ''' <summary>
    ''' Capture Credit Card Details takes a card for the sale on its screen; pressed again it opens that card's details to be
    ''' edited, and the name changed there is kept on the card's line.
    ''' </summary>
    <Fact>
    Public Sub ACapturedCardIsEditedFromItsDetails()
        Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eCaptureCreditCardDetails)}
        Dim arrFields() As String = {"txtCustomerName", "txtCardNo", "txtStartDate", "txtEndDate", "txtToken"}
        Day.Press(m_objTill, "MainKeyboard", "Coffee")
        Assert.False(m_objTill.Press(m_objTill.Ctl("FunctionBar"), objKey, 3000))
        Dim objCapture As frmCaptureCreditCardDetails = m_objTill.Dialog(Of frmCaptureCreditCardDetails)()
        Dim arrValues() As String = {"Ann Lee", "4111111111111111", "0124", "1228", "T1"}
        m_objTill.OnUi(Sub()
                           For iField As Integer = 0 To arrFields.Length - 1
                               objCapture.Controls.Find(arrFields(iField), True)(0).Text = arrValues(iField)
                           Next
                           CType(objCapture.Controls.Find("btnOK", True)(0), Button).PerformClick()
                       End Sub, 3000)
        Assert.True(m_objTill.Closed(objCapture))

        Assert.False(m_objTill.Press(m_objTill.Ctl("FunctionBar"), objKey, 3000))
        Dim objEdit As frmCaptureCreditCardDetails = m_objTill.Dialog(Of frmCaptureCreditCardDetails)()
        Dim szShown As String = Nothing
        m_objTill.OnUi(Sub()
                           szShown = String.Join(", ", arrFields.Select(Function(n) objEdit.Controls.Find(n, True)(0).Text))
                           objEdit.Controls.Find("txtCustomerName", True)(0).Text = "Ann Smith"
                           CType(objEdit.Controls.Find("btnOK", True)(0), Button).PerformClick()
                       End Sub, 3000)
        Assert.True(m_objTill.Closed(objEdit))
        Assert.Equal(String.Join(", ", arrValues), szShown)
        Dim objCard As New cCreditCardDetails
        objCard.DedcodeString(CType(gblOptions.objCurrentTransaction.GetCreditCardDetails(0)(0), cTransItem).StringData1)
        Assert.Equal("Ann Smith", objCard.CardHolderName)
        Assert.Equal("4111111111111111", objCard.CardNumber)
        Day.PayCash(m_objTill, String.Empty)
    End Sub

    ' The day's card terminal made an Ocius one (eEFTSystem.eOcius) at 127.0.0.1: asked on its status link, the till logs on and
    ' sends the sale; a decline is shown, and OK keeps the sale; an approval closes the terminal's screen with the card's payment
    ' on the sale.
    <Fact>
    Public Sub AnOciusTerminalLogsOnAndPaysWhatItApproves()
        Dim arrListeners() As Net.Sockets.TcpListener = OciusService("-90,0,4.30,0,0,,,,,,,,VISA,,,,,DECLINED", "0,0,4.30,0,0,476173******0010,1230,,,,,,VISA,,,123456,,APPROVED")
        CardTerminal(cEFTDevices.eEFTSystem.eOcius)
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            Day.Press(m_objTill, "FunctionBar", "Payment Screen")
            Assert.False(Day.Press(m_objTill, "FunctionBar", "Card", 3000))
            Dim objTerminal As frmChipAndPinProcess = m_objTill.Dialog(Of frmChipAndPinProcess)()
            Assert.StartsWith("DECLINED", Day.Answer(m_objTill, "OK"))
            Assert.True(m_objTill.Closed(objTerminal))
            Assert.Equal("Coffee 2.50; Tea 1.80; SUBTOTAL 4.30 = 4.30", Day.Journal(m_objTill))
            Assert.True(Day.Press(m_objTill, "FunctionBar", "Card"))
            Assert.Equal("Coffee 2.50; Tea 1.80; SUBTOTAL 4.30; Card 4.30 = 0.00", JournalWhenPaid())
        Finally
            For Each objListener As Net.Sockets.TcpListener In arrListeners
                objListener.Stop()
            Next
            CardTerminal(cEFTDevices.eEFTSystem.eeService)
        End Try
    End Sub

    ' An Ocius terminal's answer with nothing in its result field is no approval: the till shows it as an error, and OK keeps the
    ' sale unpaid.
    <Fact>
    Public Sub AnOciusAnswerWithoutAResultPaysNothing()
        Dim arrListeners() As Net.Sockets.TcpListener = OciusService(",0,4.30,0,0,476173******0010,1230,,,,,,VISA,,,123456,,")
        CardTerminal(cEFTDevices.eEFTSystem.eOcius)
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            Day.Press(m_objTill, "FunctionBar", "Payment Screen")
            Assert.False(Day.Press(m_objTill, "FunctionBar", "Card", 3000))
            Dim objTerminal As frmChipAndPinProcess = m_objTill.Dialog(Of frmChipAndPinProcess)()
            Day.Answer(m_objTill, "OK")
            Assert.True(m_objTill.Closed(objTerminal))
            Assert.Equal("Coffee 2.50; Tea 1.80; SUBTOTAL 4.30 = 4.30", Day.Journal(m_objTill))
            Day.PayCash(m_objTill, String.Empty)
        Finally
            For Each objListener As Net.Sockets.TcpListener In arrListeners
                objListener.Stop()
            Next
            CardTerminal(cEFTDevices.eEFTSystem.eeService)
        End Try
    End Sub

    ' A ledger sale (media 26, eNumMediaTypes.LedgerSaleMedia) on the stock system's database (an empty one here) opens the customer
    ' search, whose keyboard shows its Add New key; touched, it opens the new customer's screen.
    <Fact>
    Public Sub ALedgerSalesCustomerSearchShowsAddNewOnItsKeyboard()
        Dim szStockDatabase As String = StockDatabase(String.Empty)
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "FunctionBar", "Payment Screen")
            Assert.False(PressMedia(26))
            Dim objSearch As frmCustomerSearch = m_objTill.Dialog(Of frmCustomerSearch)()
            Assert.False(TouchKey(objSearch, "Add New"))
            Dim objCustomer As frmCustomerAddEdit = m_objTill.Dialog(Of frmCustomerAddEdit)()
            Assert.NotNull(objCustomer)
            m_objTill.OnUi(Sub() objCustomer.CloseForm(DialogResult.Cancel))
            Assert.True(m_objTill.Closed(objCustomer))
            m_objTill.OnUi(Sub() objSearch.CloseForm(DialogResult.Cancel))
            Assert.True(m_objTill.Closed(objSearch))
            Day.PayCash(m_objTill, String.Empty)
        Finally
            EndStockDatabase(szStockDatabase)
        End Try
    End Sub

    ' A ledger sale to a new ledger: customer Ann Lee picked, Add Ledger, a contact entered and OK: the sale is paid and its receipt
    ' shows the ledger; the ledger is written with the sale's total, the next bill reference (1) and the contact, and its Balances row
    ' with that total. A second sale on that ledger, picked from the list, adds to its total.
    <Fact>
    Public Sub ASaleToANewLedgerWritesItAndTheNextSaleAddsToIt()
        Dim szStockDatabase As String = StockDatabase(
            "CREATE TABLE Location (Code, Type); INSERT INTO Location VALUES ('L1', 'M'); CREATE TABLE Control (SeqType, NextNo); " &
            "CREATE TABLE WrbdDates (Location, BusDate, Complete); INSERT INTO WrbdDates VALUES ('L1', '2024-03-04', 0); " &
            "CREATE TABLE Customer (Code, Location, Title, FName, Name, Address, Address2, Address3, Address4, PostCode, Phone, Email, Fax, DOB, CompanyName, Mobile); " &
            "INSERT INTO Customer VALUES (7, 'L1', 'Ms', 'Ann', 'Lee', '', '', '', '', '', '', '', '', '1980-01-01', '', ''); " &
            "CREATE TABLE Ledger (ID INTEGER PRIMARY KEY, Location, Type, CustomerCode, BillRef, BillTotal, ContactName, ContactNum, ContactEMail, ContactFax, " &
            "EntryDate, BookingDate, WCDate, CreatedBy, Complete, Editable, CreditCardNum, ExpiryDate, ValidFromDate, NumberInParty, issueNum, BillOutStanding, PayMethod); " &
            "CREATE TABLE Balances (Location, Invoice, CustCode, LedgerType, BalanceType, Amount, BalDate, PaymentType)")
        Dim objPrinter As LoopbackPrinter = Day.Printer()
        Dim bReceipt As Boolean = m_objTill.Engine.RecieptOn
        If Not bReceipt Then Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            Assert.False(TouchKey(LedgerCustomer(), "Add Ledger"))
            Dim objDetails As frmEnterLedgerDetails = m_objTill.Dialog(Of frmEnterLedgerDetails)()
            m_objTill.OnUi(Sub()
                               objDetails.Controls.Find("txtContactName", True)(0).Text = "Bob Lee"
                               CType(objDetails.Controls.Find("btnOK", True)(0), Button).PerformClick()
                           End Sub)
            Assert.EndsWith("Ledger 4.30 = 0.00", JournalWhenPaid())
            Assert.Matches("Ledger\W+4\.30", objPrinter.Received("Ledger"))
            Assert.Equal("L1 7 1 4.3 Bob Lee; L1 7 1 - 4.3", Ledgers())

            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            ChooseFirst(LedgerCustomer())
            Assert.EndsWith("Ledger 2.50 = 0.00", JournalWhenPaid())
            Assert.Matches("Ledger\W+2\.50", objPrinter.Received("Ledger"))
            Assert.Equal("L1 7 1 6.8 Bob Lee; L1 7 1 - 6.8", Ledgers())
        Finally
            If m_objTill.Engine.RecieptOn <> bReceipt Then Day.Press(m_objTill, "FunctionBar", "Receipt On/Off")
            EndStockDatabase(szStockDatabase)
        End Try
    End Sub

    ''' <summary>Redeem Web Voucher asks for its voucher system's code by the system's name, and for a voucher code when it names none.</summary>
    <Fact>
    Public Sub RedeemWebVoucherAsksForItsSystemsCode()
        AddRow("Functions", "FunctionNo", 192, "Description", "FlyPay", "FunctionType", CInt(cFunctions.FunctionKey.eRedeemWebVoucher),
               "DropDownValue1", CInt(FunctionFlags.cRedeemWebVoucher.enumVoucherSystem.eVoucherSystemFlyPay))
        AddRow("Functions", "FunctionNo", 1920, "Description", "Web Voucher", "FunctionType", CInt(cFunctions.FunctionKey.eRedeemWebVoucher), "DropDownValue1", 0)
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            For Each objTitle As KeyValuePair(Of Long, String) In {New KeyValuePair(Of Long, String)(192, "Enter FlyPay Voucher Code"), New KeyValuePair(Of Long, String)(1920, "Enter Voucher Code")}
                Assert.False(m_objTill.Press(m_objTill.Ctl("FunctionBar"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = objTitle.Key}, 3000))
                Dim objEntry As frmEntry = m_objTill.Dialog(Of frmEntry)()
                Assert.Equal(objTitle.Value, objEntry.Title)
                Dim objExit As Control = objEntry.Controls.Find("btnExit", True)(0)
                m_objTill.OnUi(Sub() objExit.GetType().GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objExit, {EventArgs.Empty}))
                Assert.True(m_objTill.Closed(objEntry))
            Next
            Day.PayCash(m_objTill, String.Empty)
        Finally
            DeleteRows("Functions", "FunctionNo IN (192, 1920)")
        End Try
    End Sub

    ''' <summary>Intelligent Media 'Cash Next 5' on a 4.30 sale pays 5.00 cash, 0.70 change, and the till stays in sales mode as the Cash key leaves it.</summary>
    <Fact>
    Public Sub IntelligentMediaPaysTheNextNoteAndStaysInSalesMode()
        AddRow("Functions", "FunctionNo", 101, "Description", "Cash Next 5", "FunctionType", CInt(cFunctions.FunctionKey.eIntelligentMedia), "DropDownValue1", 1,
               "DropDownValue2", CInt(FunctionFlags.cIntelligentMedia.eIntelligentTypes.Next500))
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            m_objTill.Press(m_objTill.Ctl("FunctionBar"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = 101})
            Assert.EndsWith("Cash 5.00; CHANGE 0.70 = 0.70", Day.Journal(m_objTill))
            Assert.Equal(eMode.eSalesMode, m_objTill.Engine.CurrentMode)
        Finally
            DeleteRows("Functions", "FunctionNo = 101")
        End Try
    End Sub

    ''' <summary>
    ''' A media of another currency, Euro at 1.20 (foreign = base / rate): the Euro key pays a 4.30 sale in full with EUR 3.58; EUR 2.00
    ''' keyed counts 2.40 and leaves 1.90, the journal's EUR sub total 1.58; the Euro's report row holds the base values.
    ''' </summary>
    <Fact>
    Public Sub AnotherCurrencyPaysAtItsRate()
        ' A cash media in euros (eNumMediaTypes.Cash, OtherCurrency).
        AddRow("Medias", "MediaNo", 25, "Description", "Euro", "MediaType", CInt(cMediaRec.eNumMediaTypes.Cash), "OpensDrawerNo", 0,
               "OtherCurrency", True, "ExchRate", 1.2, "OtherCurrencyType", "EUR")
        Day.SalesScreen(m_objTill)
        Dim objJournal As CustomJournal = CType(m_objTill.Ctl("CustomJournal1"), CustomJournal)
        Try
            cEposEngine.WaitForPendingSalesWrite(30)
            Dim dBefore As Decimal = SalesTotal(cReportTotals.eNumReports.Cash, 25)
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            Day.Press(m_objTill, "FunctionBar", "Payment Screen")
            PressMedia(25, 20000)
            Assert.EndsWith("Euro 3.58 = 0.00", JournalWhenPaid())

            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            Day.Press(m_objTill, "FunctionBar", "Payment Screen")
            Day.Keypad(m_objTill, "200")
            PressMedia(25, 20000)
            Assert.EndsWith("Euro 2.00 = 1.90", Day.Journal(m_objTill))
            Dim dAlt As Double = 0
            m_objTill.OnUi(Sub() dAlt = objJournal.AltSubTotal)
            Assert.Equal(1.58, dAlt)
            Day.PayCash(m_objTill, String.Empty)
            cEposEngine.WaitForPendingSalesWrite(30)
            Assert.Equal(dBefore + 6.7D, SalesTotal(cReportTotals.eNumReports.Cash, 25))
        Finally
            DeleteRows("Medias", "MediaNo = 25")
            Day.SalesScreen(m_objTill)
        End Try
    End Sub

    ''' <summary>
    ''' A YOYO wallet payment of 2.50 asked on a till in a culture with a decimal comma goes with a decimal point, and one the
    ''' service completes (status COMPLETED, under a message id of its own) is paid for the amount it authorises.
    ''' </summary>
    <Fact>
    Public Sub AYoyoPaymentTheServiceCompletesIsPaid()
        Dim szRequest As String = String.Empty
        Dim szURL As String = Nothing
        Dim objServer As Net.HttpListener = Day.LoopbackService("yoyo",
            Function(c, szBody)
                szRequest = szBody
                Return "<service><result><status>COMPLETED</status><statusMessage>Payment Taken</statusMessage><messageId>M_230</messageId></result>" &
                       "<detail><amountAuthorised>2.50</amountAuthorised></detail></service>"
            End Function, szURL)
        Dim objCulture As Globalization.CultureInfo = Thread.CurrentThread.CurrentCulture
        Try
            Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Dim objResult As cYOYORequests.cPaymentResult = New cYOYORequests(gblOptions.cThisECR, m_objTill.AppPath, szURL, "key7", "client7", 10, "L1", "C12", "1.0").
                MakePayment(Nothing, Nothing, 2.5, "9900123", "GBP", Nothing, cYOYORequests.eYOYOBarcodeType.ePayment, Nothing)
            Assert.Contains("<basket_total_to_pay>2.5</basket_total_to_pay>", szRequest)
            Assert.False(objResult.m_bError, objResult.m_szError)
            Assert.Equal(2.5, objResult.m_dAuthValue)
        Finally
            Thread.CurrentThread.CurrentCulture = objCulture
            objServer.Stop()
        End Try
    End Sub

    ''' <summary>Pepper check-ins sorted by their check-in time: ascending puts the earlier one first, descending the later one.</summary>
    <Fact>
    Public Sub PepperCheckinsSortByCheckInTimeInTheOrderAsked()
        Dim objEarly As New cPepperRequests.cPepperCheckinRec With {.m_dtCreated = New Date(2026, 1, 5, 9, 40, 0)}
        Dim objLate As New cPepperRequests.cPepperCheckinRec With {.m_dtCreated = New Date(2026, 1, 5, 10, 5, 0)}
        Dim arrCheckins As New ArrayList
        arrCheckins.Add(objLate)
        arrCheckins.Add(objEarly)
        arrCheckins.Sort(New cPepperRequests.cPepperCheckinRec With {.SortOrder = cPepperRequests.cPepperCheckinRec.eSortOrder.eCheckInDateAsc})
        Assert.Same(objEarly, arrCheckins(0))
        arrCheckins.Sort(New cPepperRequests.cPepperCheckinRec With {.SortOrder = cPepperRequests.cPepperCheckinRec.eSortOrder.eCheckInDateDesc})
        Assert.Same(objLate, arrCheckins(0))
    End Sub

    ''' <summary>A bill manager session waiting for a pay manager result with no terminal socket ends, and does not wait for ever.</summary>
    <Fact>
    Public Sub APayManagerResultSessionWithNoTerminalEnds()
        Dim objSession As New cILinkSession(m_objTill.AppPath, Nothing, False, False, gblOptions.cThisECR, False, False, False, 0, False, True, -1, 0, False,
                                            gblOptions.cThisECR.BusinessDate, 0, 30, cILinkSession.eCommsMode.eSocket, gblOptions.cThisECR.BillManagerClerkType, "", False, m_objTill.Engine, 0)
        Dim objWork As New Thread(AddressOf objSession.DoWorkGetPayMgrResult)
        objWork.IsBackground = True
        objWork.Start()
        Assert.True(objWork.Join(10000))
    End Sub

    ''' <summary>
    ''' A pay-at-table bill manager on a terminal set to the track owner clerk gives the clerk who opened the track, not the
    ''' sale's last clerk.
    ''' </summary>
    <Fact>
    Public Sub APayAtTableBillManagerSetToTheTrackOwnerGivesTheOwner()
        m_objTill.AddClerk(2601, 0)
        Dim eOld As cECRRec.eBillMgrClerkType = gblOptions.cThisECR.BillManagerClerkType
        gblOptions.cThisECR.BillManagerClerkType = cECRRec.eBillMgrClerkType.TrackOwnerClerk
        Try
            Dim objBillMgr As New cVerifonePsdkBillMgr
            objBillMgr.InIt(m_objTill.AppPath, gblOptions.cThisECR, "GBP", 1, 2, False, False, 1)
            Dim objTrans As New cTransaction With {.LastActiveClerk = New cClerk().FindCache(1)}
            Dim objTrack As New cTrackMasterRec With {.m_lFirstClerkSoldItem = 2601}
            Assert.Equal(2601L, objBillMgr.GetClerkForTrans(objTrans, objTrack, cLog.eLogType.VerifonePsdkBillManager).ClerkID)
        Finally
            gblOptions.cThisECR.BillManagerClerkType = eOld
        End Try
    End Sub

    ''' <summary>
    ''' A card refund of 12.50 by a clerk and on a terminal whose names hold an ampersand and angle brackets goes to the gateway
    ''' as a request that reads as XML with those names; its void, asked twice of the same refund (as after a failed first void),
    ''' sends 12.50 both times, with the names again.
    ''' </summary>
    <Fact>
    Public Sub AGatewayRefundByAClerkNamedWithAnAmpersandIsSentAndVoidedForItsAmountEachTime()
        Dim arrCalls As New Concurrent.ConcurrentQueue(Of String)
        Dim szURL As String = Nothing
        Dim objServer As Net.HttpListener = SoapService(SoapApis.SoapApis.cMercuryPaymentsSoapRequests.NS, arrCalls, szURL, "CreditTransaction",
            Security.SecurityElement.Escape("<RStream><CmdResponse><CmdStatus>Approved</CmdStatus><TextResponse>AP</TextResponse></CmdResponse><TranResponse>" &
                                            "<RecordNo>R7</RecordNo><OperatorID>Tom &amp; Jerry</OperatorID><Amount><Authorize>12.50</Authorize></Amount></TranResponse></RStream>"))
        Try
            Dim objGateway As New cMercuryPaymentsAPI(gblOptions.cThisECR, m_objTill.AppPath, szURL)
            Dim objRefund As cMercuryPaymentsAPI.cCreditTransactionResult = objGateway.CreditTransaction("1.0", New cClerkRec With {.Description = "Tom & Jerry"}, -12.5D, "pw", "M1", 7,
                "4000000000000002", "1229", cMercuryPaymentsAPI.eMercuryEntryType.eManual, New cECRRec With {.EcrNo = 3, .Description = "<Bar & Grill>"}, "", "", "",
                cMercuryPaymentsAPI.eNumTransType.eRefund, cMercuryPaymentsAPI.eNumCardType.eCredit)
            Assert.False(objRefund.m_bError, objRefund.m_szError)
            Assert.False(objGateway.ReverseTransaction(objRefund).m_bError)
            Assert.False(objGateway.ReverseTransaction(objRefund).m_bError)
            Dim arrSent As New List(Of String)
            For Each szCall As String In arrCalls
                Dim objEnvelope As New Xml.XmlDocument
                objEnvelope.LoadXml(szCall.Substring(szCall.IndexOf(" "c) + 1))
                Dim objTran As New Xml.XmlDocument
                objTran.LoadXml(objEnvelope.GetElementsByTagName("tran")(0).InnerText)
                arrSent.Add(objTran.SelectSingleNode("//TranCode").InnerText & " " & objTran.SelectSingleNode("//Purchase").InnerText & " " &
                            objTran.SelectSingleNode("//TerminalName").InnerText & " " & objTran.SelectSingleNode("//OperatorID").InnerText)
            Next
            Assert.Equal({"Return 12.50 <Bar & Grill> Tom & Jerry", "VoidReturnByRecordNo 12.50 <Bar & Grill> Tom & Jerry",
                          "VoidReturnByRecordNo 12.50 <Bar & Grill> Tom & Jerry"}, arrSent)
        Finally
            objServer.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' The stock system's database (an empty one, or one made with szSql) in the options, and a Ledger media (26, LedgerSaleMedia);
    ''' the database path the options had.
    ''' </summary>
    Private Function StockDatabase(ByVal szSql As String) As String
        Dim objOptions As cOptionsRec = cGlobalOptions.GetOption
        Dim szOld As String = objOptions.StockLinkDataBasePath
        objOptions.StockLinkDataBasePath = Path.Combine(m_objTill.AppPath, "Stock.db")
        File.WriteAllBytes(objOptions.StockLinkDataBasePath, New Byte() {})
        If szSql.Length > 0 Then Assert.True(New cStockLinkRecordSet(objOptions.StockLinkDataBasePath, "", "", "", True).Execute(szSql))
        AddRow("Medias", "MediaNo", 26, "Description", "Ledger", "MediaType", CInt(cMediaRec.eNumMediaTypes.LedgerSaleMedia), "OpensDrawerNo", 0)
        Return szOld
    End Function

    ''' <summary>The stock database closed and deleted, the options' path szOld again, and the Ledger media taken off.</summary>
    Private Shared Sub EndStockDatabase(ByVal szOld As String)
        cStockLinkRecordSet.CloseConnection()
        File.Delete(cGlobalOptions.GetOption.StockLinkDataBasePath)
        cGlobalOptions.GetOption.StockLinkDataBasePath = szOld
        DeleteRows("Medias", "MediaNo = 26")
    End Sub

    ''' <summary>The payment screen's Ledger media pressed and the customer search's first customer chosen: the ledgers' screen.</summary>
    Private Function LedgerCustomer() As frmSelectLedger
        Day.Press(m_objTill, "FunctionBar", "Payment Screen")
        Assert.False(PressMedia(26))
        ChooseFirst(m_objTill.Dialog(Of frmCustomerSearch)())
        Return m_objTill.Dialog(Of frmSelectLedger)()
    End Function

    ''' <summary>The first row of a popup's list chosen with its keyboard's Enter.</summary>
    Private Sub ChooseFirst(ByVal objForm As Form)
        m_objTill.OnUi(Sub() CType(objForm.Controls.Find("RoundedListview1", True)(0), RoundedListview).SelectedIndex = 0)
        TouchKey(objForm, "Enter")
    End Sub

    ''' <summary>The key szText of a popup's on-screen keyboard touched; False while a dialog it opened is open.</summary>
    Private Function TouchKey(ByVal objForm As Form, ByVal szText As String) As Boolean
        Dim objKeys As OnScreenKeyboard = CType(objForm.Controls.Find("InputKeyboard1", True)(0), OnScreenKeyboard)
        Dim objKeyRects As List(Of KeyValuePair(Of OnScreenKeyboard.sKeyDef, Rectangle)) = Nothing
        m_objTill.OnUi(Sub() objKeyRects = CType(GetType(OnScreenKeyboard).GetMethod("KeyRects", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objKeys, Nothing),
                                                 List(Of KeyValuePair(Of OnScreenKeyboard.sKeyDef, Rectangle))))
        Dim objKey As Rectangle = objKeyRects.FirstOrDefault(Function(k) k.Key.m_szKeyText = szText).Value
        Assert.False(objKey.IsEmpty, szText & " is not shown")
        Return m_objTill.OnUi(Sub() ProgrammingTests.Touch(objKeys, objKey), 3000)
    End Function

    ''' <summary>The stock database's ledgers (location, customer, bill reference, total, contact), then its Balances rows (location, customer, invoice, type, amount).</summary>
    Private Shared Function Ledgers() As String
        Dim objRows As New cStockLinkRecordSet(cGlobalOptions.GetOption.StockLinkDataBasePath, "", "", "", False)
        Assert.True(objRows.Open("SELECT (SELECT group_concat(Location || ' ' || CustomerCode || ' ' || BillRef || ' ' || BillTotal || ' ' || ContactName, '; ') FROM Ledger) || '; ' || " &
                                 "(SELECT group_concat(Location || ' ' || CustCode || ' ' || Invoice || ' ' || BalanceType || ' ' || Amount, '; ') FROM Balances) AS Rows"))
        Dim szRows As String = objRows.StringValue("Rows")
        objRows.Close()
        Return szRows
    End Function

    ''' <summary>The prompt a key refused with, answered by its key szKey, once the key has gone on to its end.</summary>
    Private Function Refusal(ByVal szKey As String) As String
        Dim objMessage As frmPopupBase = m_objTill.Dialog(Of frmPopupBase)()
        Dim szPrompt As String = Day.Answer(m_objTill, szKey)
        Assert.True(m_objTill.Closed(objMessage))
        Return szPrompt
    End Function

    ''' <summary>The journal once the sale on it is paid (what a media key went on to do is done), or after 20 seconds.</summary>
    Private Function JournalWhenPaid() As String
        Dim dtUntil As Date = Date.Now.AddSeconds(20)
        Dim szJournal As String = Day.Journal(m_objTill)
        Do While Not szJournal.EndsWith(" = 0.00") AndAlso Date.Now < dtUntil
            Thread.Sleep(200)
            szJournal = Day.Journal(m_objTill)
        Loop
        Return szJournal
    End Function

    ''' <summary>Presses media key lMediaNo on the function bar; False while a dialog it opened is open.</summary>
    Private Function PressMedia(ByVal lMediaNo As Long, Optional ByVal iTimeOutMs As Integer = 3000) As Boolean
        Return m_objTill.Press(m_objTill.Ctl("FunctionBar"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.eMedia, .KeyOffset = lMediaNo}, iTimeOutMs)
    End Function

    ''' <summary>What the X report (level 1) holds of a report's row.</summary>
    Private Function SalesTotal(ByVal eReport As cReportTotals.eNumReports, ByVal lOffset As Long) As Decimal
        Return Math.Round(New cReportTotals().GetSalesTotal(-1, eReport, lOffset, -1, -1, 1), 2)
    End Function

    ''' <summary>Adds a row (column, value, column, value ...) to szTable, as its program screen saves one; the caches read it again.</summary>
    Private Shared Sub AddRow(ByVal szTable As String, ByVal ParamArray arrFields() As Object)
        Dim objRs As New cRecordset
        Assert.True(objRs.Open("SELECT * FROM " & szTable & " WHERE 0 = 1", False))
        objRs.AddNew()
        For iField As Integer = 0 To arrFields.Length - 1 Step 2
            objRs.SetFields(CStr(arrFields(iField)), arrFields(iField + 1))
        Next
        Assert.True(objRs.Update())
        objRs.Close()
        RemoveCaches()
    End Sub

    Private Shared Sub DeleteRows(ByVal szTable As String, ByVal szWhere As String)
        Assert.True(New cRecordset().Execute("DELETE FROM " & szTable & " WHERE " & szWhere))
        RemoveCaches()
    End Sub

    Private Shared Sub RemoveCaches()
        Call New cMedia().RemoveCacheRec(Nothing)
        Call New cFunctions().RemoveCacheRec(Nothing)
        Call New cReasonCodes().RemoveCacheRec(Nothing)
        Call New cRoomSiteIdsDetail().RemoveCacheRec(Nothing)
        Call New cMediaPrompGroupsHead().RemoveCacheRec(Nothing)
        Call New cMagCardConfig().RemoveCacheRec(Nothing)
        Call New cEFTDevices().RemoveCacheRec(Nothing)
    End Sub

    ''' <summary>
    ''' Points the company's web services (URL, company and location code, time-out) at arrSettings (a URL alone: this
    ''' test's, for company C12 at L1); the settings they had.
    ''' </summary>
    Private Shared Function WebServices(ByVal ParamArray arrSettings() As Object) As Object()
        Dim objOptions As cOptionsRec = cGlobalOptions.GetOption
        Dim arrOld() As Object = {objOptions.LoyaltyWebServiceURL, objOptions.CompanyCode, objOptions.LocationCode, objOptions.LoyaltyWebServiceTimeout}
        If arrSettings.Length = 1 Then arrSettings = {arrSettings(0), "C12", "L1", 10}
        objOptions.LoyaltyWebServiceURL = CStr(arrSettings(0))
        objOptions.CompanyCode = CStr(arrSettings(1))
        objOptions.LocationCode = CStr(arrSettings(2))
        objOptions.LoyaltyWebServiceTimeout = CInt(arrSettings(3))
        Return arrOld
    End Function

    ''' <summary>
    ''' A SOAP service on 127.0.0.1 (its URL in szURL) in szNamespace: each action of arrAnswers (the action, then its
    ''' result's XML) answers so; any other is refused. Each request goes to arrCalls as its action and body.
    ''' </summary>
    Private Shared Function SoapService(ByVal szNamespace As String, ByVal arrCalls As Concurrent.ConcurrentQueue(Of String), ByRef szURL As String,
                                        ByVal ParamArray arrAnswers() As String) As Net.HttpListener
        Return Day.LoopbackService("ws",
            Function(c, szBody)
                Dim szAction As String = Day.SoapAction(c.Request)
                arrCalls.Enqueue(szAction & " " & szBody)
                Dim iAnswer As Integer = Array.IndexOf(arrAnswers, szAction)
                If iAnswer < 0 OrElse iAnswer Mod 2 <> 0 Then
                    c.Response.StatusCode = 500
                    Return String.Empty
                End If
                Return Day.SoapResponse(szAction, szNamespace, arrAnswers(iAnswer + 1))
            End Function, szURL)
    End Function

    ''' <summary>The Como interface's URL (empty: none) and API key, as its settings screen saves them.</summary>
    Private Shared Sub ComoInterface(ByVal szURL As String)
        Dim objRs As New cRecordset
        If objRs.Open("SELECT * FROM Interfaces WHERE InterfaceType=@p0", False, CInt(cInterfaces.eInterfaceType.eComo)) AndAlso Not objRs.EOF Then
            objRs.Edit()
        Else
            objRs.AddNew()
            objRs.SetFields("InterfaceType", CInt(cInterfaces.eInterfaceType.eComo))
        End If
        objRs.SetFields("StringVal1", szURL)
        objRs.SetFields("StringVal2", "key39")
        objRs.SetFields("Combo1", 10)
        Assert.True(objRs.Update())
        objRs.Close()
    End Sub

    ''' <summary>Como on 127.0.0.1: a payment with a verification code is authorised for the amount asked; the benefits asked for are the deal 10% Off, 0.50 off the first line; anything else is answered ok. Each request goes to arrCalls as its path and body.</summary>
    Private Shared Function ComoService(Optional ByVal arrCalls As Concurrent.ConcurrentQueue(Of String) = Nothing) As Net.HttpListener
        Return Day.LoopbackService("como",
            Function(c, szBody)
                If arrCalls IsNot Nothing Then arrCalls.Enqueue(c.Request.Url.PathAndQuery & " " & szBody)
                c.Response.ContentType = "application/json"
                If c.Request.Url.AbsolutePath.EndsWith("/payment") AndAlso szBody.Contains("""verificationCode""") Then
                    Return "{""status"": ""ok"", ""confirmation"": ""C1"", ""payments"": [{""paymentMethod"": ""meansOfPayment"", ""amount"": -" &
                        Text.RegularExpressions.Regex.Match(szBody, """amount"":\s*(\d+)").Groups(1).Value & "}]}"
                End If
                If c.Request.Url.AbsolutePath.EndsWith("/getBenefits") Then
                    Return "{""deals"": [{""key"": ""D1"", ""name"": ""10% Off"", ""benefits"": [{""type"": ""discount"", ""sum"": -50, ""extendedData"": [{""item"": {""lineId"": ""1""}, ""discount"": 50}]}]}]}"
                End If
                Return "{""status"": ""ok""}"
            End Function)
    End Function

    ''' <summary>The day's card terminal (device 1, at 127.0.0.1) on the card system eSystem, as its screen saves it, with no logon kept.</summary>
    Private Shared Sub CardTerminal(ByVal eSystem As cEFTDevices.eEFTSystem)
        Dim objDevices As New cEFTDevices
        Assert.True(objDevices.Open("SELECT * FROM EFTDevices WHERE EFTNo=@p0", False, 1))
        objDevices.Edit()
        objDevices.SetFields("EFTSystem", CInt(eSystem))
        objDevices.SetFields("LastLoggedInUser", String.Empty)
        objDevices.SetFields("LastLoggedInPass", String.Empty)
        Assert.True(objDevices.Update())
        objDevices.Close()
        RemoveCaches()
    End Sub

    ''' <summary>
    ''' Ocius's integration service on 127.0.0.1 as the till's records read it (status port 25001, transaction port 25000): each
    ''' status link is asked to log on; a logon is acknowledged, then answered logged on, and the status link told Ready; a T record
    ''' is acknowledged, then answered with the next of arrResults. Its listeners, to stop.
    ''' </summary>
    Private Shared Function OciusService(ByVal ParamArray arrResults() As String) As Net.Sockets.TcpListener()
        Dim objResults As New Concurrent.ConcurrentQueue(Of String)(arrResults)
        Dim objStatusLink As Net.Sockets.NetworkStream = Nothing
        Dim fnSend As Action(Of Net.Sockets.NetworkStream, String) = Sub(s, szText) s.Write(Text.Encoding.ASCII.GetBytes(szText), 0, szText.Length)
        Dim objStatus As Net.Sockets.TcpListener = Serve(frmChipAndPinProcess.OCIUS_STATUS_PORT,
            Sub(s)
                objStatusLink = s
                fnSend(s, "Login Required" & vbCrLf)
            End Sub)
        Dim objTransaction As Net.Sockets.TcpListener = Serve(frmChipAndPinProcess.OCIUS_TRANS_PORT,
            Sub(s)
                Dim objReader As New StreamReader(s, Text.Encoding.ASCII)
                Dim szLine As String = objReader.ReadLine()
                Do While szLine IsNot Nothing
                    If szLine.StartsWith("L,") OrElse szLine.StartsWith("T,") Then
                        fnSend(s, ChrW(6))
                        Thread.Sleep(500)
                    End If
                    If szLine.StartsWith("L,") Then
                        fnSend(s, "0,0,,,,,,,,,,,,,,,,Login Successful" & vbCrLf)
                        fnSend(objStatusLink, "Ready" & vbCrLf)
                    ElseIf szLine.StartsWith("T,") Then
                        Dim szResult As String = String.Empty
                        objResults.TryDequeue(szResult)
                        fnSend(s, szResult & vbCrLf)
                    End If
                    szLine = objReader.ReadLine()
                Loop
            End Sub)
        Return {objStatus, objTransaction}
    End Function

    ''' <summary>A listener on 127.0.0.1 port iPort; each link it takes is given to fnLink on a thread of its own.</summary>
    Private Shared Function Serve(ByVal iPort As Integer, ByVal fnLink As Action(Of Net.Sockets.NetworkStream)) As Net.Sockets.TcpListener
        Dim objListener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, iPort)
        objListener.Start()
        Dim objThread As New Thread(
            Sub()
                Try
                    Do
                        Dim objClient As Net.Sockets.TcpClient = objListener.AcceptTcpClient()
                        Dim objLink As New Thread(
                            Sub()
                                Try
                                    fnLink(objClient.GetStream())
                                Catch ex As IOException
                                End Try
                            End Sub) With {.IsBackground = True}
                        objLink.Start()
                    Loop
                Catch ex As Net.Sockets.SocketException
                End Try
            End Sub) With {.IsBackground = True}
        objThread.Start()
        Return objListener
    End Function

    ''' <summary>Sets the date a receipt voucher runs to, as its design screen saves it.</summary>
    Private Shared Sub ExpireVoucher(ByVal lVoucherNo As Long, ByVal dtExpires As Date)
        Dim objVouchers As New cReceiptVoucherHead
        Assert.True(objVouchers.Open("SELECT * FROM ReceiptVoucherHead WHERE VoucherNo=@p0", False, lVoucherNo))
        objVouchers.Edit()
        objVouchers.SetFields("ExpireDate", dtExpires)
        Assert.True(objVouchers.Update())
        objVouchers.Close()
        objVouchers.RemoveCacheRec(Nothing)
    End Sub
End Class
