''' <summary>Outside services: the till's web-orders poller against a head office on 127.0.0.1; Get Updates against the file import service there; a kept new customer sent to the loyalty service there; a non-room sale posted to a hotel on TCP there, kept while one of its media totals fails; a guest voucher check, the stock service's status, play area bookings and a reservation service's setup and table move, each when its service fails or answers oddly.</summary>
<Collection("Till")>
Public Class OutsideServicesTests
    ''' <summary>
    ''' The one till shared by every test of the "Till" collection; each test drives it through this
    ''' fixture, so any option, row or file a test changes is put back in that test's Finally.
    ''' </summary>
    Private ReadOnly m_objTill As TillFixture

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test; it only keeps the
    ''' shared fixture and adds nothing to the till.
    ''' </summary>
    Public Sub New(ByVal objTill As TillFixture)
        m_objTill = objTill
    End Sub

    ''' <summary>
    ''' With the web orders URL set, the engine's poller asks for new orders, keeps the order it is
    ''' given and tells the service it has it; the status answer carries no error object.
    ''' </summary>
    <Fact>
    Public Sub PolledWebOrderIsKeptAndMarkedPickedOnTill()
        ' Each request the handler sees is kept as "path action body", so the asserts at the end
        ' can check the calls the poller made. It is a concurrent queue because the handler adds
        ' to it while the test thread reads it.
        Dim arrCalls As New Concurrent.ConcurrentQueue(Of String)
        ' Starts as Nothing and is handed to Day.LoopbackService; from then on it is used as the
        ' address of the web orders service.
        Dim szURL As String = Nothing
        Dim objServer As System.Net.HttpListener = Day.LoopbackService("weborders",
            Function(c, szBody)
                ' An empty action marks a request that is not a SOAP call; such requests fall
                ' through the If chain below to the plain JSON answer.
                Dim szAction As String = Day.SoapAction(c.Request)
                arrCalls.Enqueue(c.Request.Url.AbsolutePath & " " & szAction & " " & szBody)
                ' Only POST gets 200; any other method gets 404, even though a body is still
                ' returned below.
                c.Response.StatusCode = If(c.Request.HttpMethod = "POST", 200, 404)
                ' The poll answer holds one order, number 501 for customer 77, status New_Order,
                ' for collection; the wait loop below looks for exactly that number and customer
                ' pair.
                If szAction = "PollWebOrders" Then
                    Return Day.SoapResponse(szAction, "http://webordersapi.example/", "<m_arrRecs><cWebOrderRec><m_lOrderNo>501</m_lOrderNo><m_lCustomerID>77</m_lCustomerID><m_eNumOrderStatus>New_Order</m_eNumOrderStatus>" &
                               "<m_eNumOrderType>eCollect</m_eNumOrderType><m_dtDeliveryDate>2030-01-01T12:00:00</m_dtDeliveryDate></cWebOrderRec></m_arrRecs>")
                ElseIf szAction = "UpdateWebOrdersStatus" Then
                    ' An active accept status tells the till the status change was taken; the
                    ' till's change to Picked_On_Till is checked at the end.
                    Return Day.SoapResponse(szAction, "http://webordersapi.example/", "<m_eNumAcceptStatus>eActive</m_eNumAcceptStatus>")
                ElseIf szAction.Length > 0 Then
                    ' Any other SOAP action, SetOrdersPolled among them, gets the quoted token
                    ' text as its result.
                    Return Day.SoapResponse(szAction, "http://webordersapi.example/", """token-12""")
                End If
                ' A request with no SOAP action gets the bare JSON string token-12; the poll body
                ' must carry that same token, which the assert on the PollWebOrders call checks.
                c.Response.ContentType = "application/json"
                Return """token-12"""
            End Function, szURL)

        ' The options record whose web orders fields are set below; the Finally puts the poll
        ' type, master flag and URL back so the poller stops for later tests.
        Dim objOptions As cOptionsRec = cGlobalOptions.GetOption
        Try
            ' Company, location and credentials for the web service calls; location L1 is the
            ' value the poll body must carry.
            objOptions.CompanyCode = "C12" : objOptions.LocationCode = "L1" : objOptions.WebServiceUserName = "till" : objOptions.WebServicePassword = "pw"
            ' Timeout for the web orders API calls; it is left at this value after the test, since
            ' the Finally does not reset it.
            objOptions.WebOrdersAPIWebServiceTimeout = 10
            ' Poll terminal 0: the master polls, and this till is made the master for the test.
            objOptions.WebOrdersPollTerminal = 0
            ' Put back to False in the Finally, so this till stops acting as the master that
            ' polls.
            gblOptions.cThisECR.IsMaster = True
            ' Collection orders are asked for; the Finally sets eNone so the poller asks for none
            ' once the test ends.
            objOptions.WebOrdersPollType = cOptionsRec.eWebOrdersType.eCollection
            ' The URL is set last, after all the settings the poll needs are in place.
            objOptions.WebOrdersServiceURL = szURL

            ' Waits up to 60 seconds, checking twice a second, for the till's copy of order 501 to
            ' reach Picked_On_Till; -1 means the order has not been seen yet.
            Dim dtUntil As Date = Now.AddSeconds(60)
            Dim iStatus As Integer = -1
            Do While Now < dtUntil AndAlso iStatus <> SoapApis.WebOrdersReference.eOrderStatus.Picked_On_Till
                Thread.Sleep(500)
                Dim objHead As New cRecordset
                ' The whole header table is read again on each pass, since the poller may write
                ' the row at any time between passes.
                If objHead.Open("Select OrderNo, Customer, OrderStatus From WebOrdersHeader", True) Then
                    Do While Not objHead.EOF
                        ' Only the row for order 501 and customer 77 counts: if it still shows
                        ' New_Order the loop goes on, and once the till marks it Picked_On_Till
                        ' the loop ends.
                        If objHead.LongValue("OrderNo") = 501 AndAlso objHead.LongValue("Customer") = 77 Then iStatus = objHead.IntValue("OrderStatus")
                        objHead.MoveNext()
                    Loop
                End If
                objHead.Close()
            Loop

            ' After a timeout iStatus holds the last status seen, or -1 if the order was never
            ' kept, and that value shows in the failed assert.
            Assert.Equal(SoapApis.WebOrdersReference.eOrderStatus.Picked_On_Till, CType(iStatus, SoapApis.WebOrdersReference.eOrderStatus))
            ' The poll must reach WebOrdersAPI.asmx carrying location L1, this till's terminal
            ' number and the token the JSON call returned.
            Assert.Contains(arrCalls, Function(s) s.StartsWith("/weborders/WebOrdersAPI.asmx PollWebOrders ") AndAlso s.Contains("<sLocation>L1</sLocation>") AndAlso
                                          s.Contains("<iTerminalNo>" & gblOptions.cThisECR.EcrNo & "</iTerminalNo>") AndAlso s.Contains("<szToken>token-12</szToken>"))
            ' SetOrdersPolled with id 501 is how the till tells the service it has the order.
            Assert.Contains(arrCalls, Function(s) s.Contains(" SetOrdersPolled ") AndAlso s.Contains("<szIDNos>501</szIDNos>"))
            ' The till then reports order 501's new status as Picked_On_Till.
            Assert.Contains(arrCalls, Function(s) s.Contains(" UpdateWebOrdersStatus ") AndAlso s.Contains("<lOrderNo>501</lOrderNo>") AndAlso s.Contains(">Picked_On_Till<"))
        Finally
            ' Poll type none, master flag off and URL empty stop the poller, so it sends nothing
            ' to a closed server in later tests.
            objOptions.WebOrdersPollType = cOptionsRec.eWebOrdersType.eNone
            gblOptions.cThisECR.IsMaster = False
            objOptions.WebOrdersServiceURL = String.Empty
            objServer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' An order moved on from Sent To Kitchen to Ready For Collection on the web orders screen stays so in the till's copy
    ''' when the screen fetches the orders again (its timer), as the service now gives it.
    ''' </summary>
    <Fact>
    Public Sub WebOrderMovedToReadyKeepsItsStatusWhenTheScreenRefreshes()
        ' Signed on so the function key that opens the web orders screen can be used.
        Day.SignedOn(m_objTill)
        ' The order's status as the service holds it; GetWebOrders reads it and an
        ' UpdateWebOrdersStatus call for order 601 rewrites it. The handler thread and the test
        ' thread both use it.
        Dim szStatus As String = "eSentToKP"
        ' Counts the GetWebOrders answers given after the status became eReadyForCollection; it is
        ' changed with Interlocked because the handler runs apart from the test thread.
        Dim iFetchedReady As Integer = 0
        Dim szURL As String = Nothing
        Dim objServer As System.Net.HttpListener = Day.LoopbackService("weborders",
            Function(c, szBody)
                Dim szAction As String = Day.SoapAction(c.Request)
                ' The token is the default answer, used for the token request and for any call not
                ' handled below.
                Dim szAnswer As String = """token-41"""
                If szAction = "GetWebOrders" Then
                    ' The single order 601 is built with the current szStatus, so each fetch gives
                    ' the status as the service now holds it.
                    szAnswer = "<m_arrRecs><cWebOrderRec><m_lOrderNo>601</m_lOrderNo><m_lCustomerID>88</m_lCustomerID><m_szName>Bob</m_szName><m_eNumOrderStatus>" &
                               szStatus & "</m_eNumOrderStatus><m_eNumOrderType>ePickUp</m_eNumOrderType></cWebOrderRec></m_arrRecs>"
                    ' Counting only fetches made after the change proves the screen fetched the
                    ' orders again after the order was moved on.
                    If szStatus = "eReadyForCollection" Then Interlocked.Increment(iFetchedReady)
                ElseIf szAction = "UpdateWebOrdersStatus" AndAlso szBody.Contains("<lOrderNo>601<") Then
                    ' Order 601's alone: a poll the test before left running may still mark its own order picked.
                    szStatus = Text.RegularExpressions.Regex.Match(szBody, "<eNewOrderStatus>(\w+)<").Groups(1).Value
                    ' The status change is accepted, so the till keeps the new status.
                    szAnswer = "<m_eNumAcceptStatus>eActive</m_eNumAcceptStatus>"
                End If
                ' SOAP calls get the answer wrapped as a SOAP response; other requests get it as
                ' bare JSON.
                If szAction.Length > 0 Then Return Day.SoapResponse(szAction, "http://webordersapi.example/", szAnswer)
                c.Response.ContentType = "application/json"
                Return szAnswer
            End Function, szURL)

        ' Same settings as the poll test; the Finally resets only the poll type and URL.
        Dim objOptions As cOptionsRec = cGlobalOptions.GetOption
        Try
            objOptions.CompanyCode = "C12" : objOptions.LocationCode = "L1" : objOptions.WebServiceUserName = "till" : objOptions.WebServicePassword = "pw"
            objOptions.WebOrdersAPIWebServiceTimeout = 10
            ' Poll type collection is set; the Finally sets eNone again.
            objOptions.WebOrdersPollType = cOptionsRec.eWebOrdersType.eCollection
            objOptions.WebOrdersServiceURL = szURL
            ' AddFunction gives the key offset of a web orders function key; pressing it on the
            ' function bar opens the frmWebOrders screen found next.
            Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eShowWebOrders)}
            m_objTill.Press(m_objTill.Ctl("FunctionBar"), objKey)
            ' The screen is found by its name among the till's controls.
            Dim objScreen As Control = m_objTill.Ctl("frmWebOrders")
            Dim objList As RoundedListview = CType(objScreen.Controls.Find("RoundedListview1", True)(0), RoundedListview)
            ' WinForms controls may only be touched on the thread that made them, so the first
            ' order is selected through OnUi.
            m_objTill.OnUi(Sub() objList.SelectItemFromItem(CType(objList.Items(0), RoundedListview.RoundedListViewItem)))
            ' The status button is clicked on the form's thread; the new status it sends is what
            ' the handler stores in szStatus.
            m_objTill.OnUi(Sub() CType(objScreen.Controls.Find("btnStatus", True)(0), Button).PerformClick())

            ' The screen's timer fetches the orders every 5 seconds; the fetch is kept on the form's thread.
            Dim dtUntil As Date = Now.AddSeconds(30)
            ' Waits up to 30 seconds, checking every 200 ms, until the screen's timer has fetched
            ' the orders after the change.
            Do While iFetchedReady = 0 AndAlso Now < dtUntil
                Thread.Sleep(200)
            Loop
            ' An empty call on the form's thread returns only once that thread has handled what
            ' came before it, such as keeping the fetched order, so the table read below sees the
            ' result.
            m_objTill.OnUi(Sub()
                           End Sub)
            ' The service must have been told the order is ready for collection.
            Assert.Equal("eReadyForCollection", szStatus)
            Assert.True(iFetchedReady > 0)
            Dim objHead As New cRecordset
            ' The till's own copy of order 601 for customer 88 must still show eReadyForCollection
            ' after the fetch.
            Assert.True(objHead.Open("Select OrderStatus From WebOrdersHeader Where OrderNo=601 And Customer=88", True))
            Assert.Equal(SoapApis.WebOrdersReference.eOrderStatus.eReadyForCollection, CType(objHead.IntValue("OrderStatus"), SoapApis.WebOrdersReference.eOrderStatus))
            objHead.Close()
            ' CANCEL closes the web orders screen so the next test starts from the sales screen;
            ' it is only reached when every assert above passed.
            m_objTill.Press(objList, "CANCEL")
        Finally
            ' Poll type none and an empty URL stop the screen's fetching from reaching the closed
            ' server.
            objOptions.WebOrdersPollType = cOptionsRec.eWebOrdersType.eNone
            objOptions.WebOrdersServiceURL = String.Empty
            objServer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A receipt printed status the web orders service takes is kept as the order's printed status; its order status stays.
    ''' </summary>
    <Fact>
    Public Sub ReceiptPrintedStatusLeavesTheOrderStatusAsItWas()
        ' Only UpdateReceiptPrintedStatus gets an accept status; every other SOAP call gets the
        ' token, and plain requests get it as JSON.
        Dim szURL As String = Nothing
        Dim objServer As System.Net.HttpListener = Day.LoopbackService("weborders",
            Function(c, szBody)
                Dim szAction As String = Day.SoapAction(c.Request)
                If szAction = "UpdateReceiptPrintedStatus" Then Return Day.SoapResponse(szAction, "http://webordersapi.example/", "<m_eNumAcceptStatus>eActive</m_eNumAcceptStatus>")
                If szAction.Length > 0 Then Return Day.SoapResponse(szAction, "http://webordersapi.example/", """token-12""")
                c.Response.ContentType = "application/json"
                Return """token-12"""
            End Function, szURL)
        Dim objOptions As cOptionsRec = cGlobalOptions.GetOption
        ' The six options changed below are kept as Objects and put back in the Finally, cast back
        ' to their types with CStr and CInt.
        Dim arrWas() As Object = {objOptions.CompanyCode, objOptions.LocationCode, objOptions.WebServiceUserName, objOptions.WebServicePassword, objOptions.WebOrdersAPIWebServiceTimeout, objOptions.WebOrdersServiceURL}
        Try
            objOptions.CompanyCode = "C12" : objOptions.LocationCode = "L1" : objOptions.WebServiceUserName = "till" : objOptions.WebServicePassword = "pw"
            objOptions.WebOrdersAPIWebServiceTimeout = 10
            objOptions.WebOrdersServiceURL = szURL
            ' The order exists only in memory; its status starts at eSentToKP so any change to it
            ' would show.
            Dim objOrder As New SoapApis.WebOrdersReference.cWebOrderRec With {.m_lOrderNo = 701, .m_lCustomerID = 99, .m_eNumOrderStatus = SoapApis.WebOrdersReference.eOrderStatus.eSentToKP}
            ' The shared engine method is called directly, with no screen, and its result must
            ' carry no error.
            Assert.False(cEposEngine.UpdateReceiptPrintedStatus(objOrder, SoapApis.WebOrdersReference.ePrintOrderStatus.ePrinted).m_objError.m_bError)
            ' The printed status must not overwrite the order status.
            Assert.Equal(SoapApis.WebOrdersReference.eOrderStatus.eSentToKP, objOrder.m_eNumOrderStatus)
            ' The status passed in is kept on the order object that was handed to the method.
            Assert.Equal(SoapApis.WebOrdersReference.ePrintOrderStatus.ePrinted, objOrder.m_eReceiptPrintedStatus)
        Finally
            ' Each saved value goes back to the option it came from, in the same order as arrWas
            ' was built.
            objOptions.CompanyCode = CStr(arrWas(0)) : objOptions.LocationCode = CStr(arrWas(1)) : objOptions.WebServiceUserName = CStr(arrWas(2)) : objOptions.WebServicePassword = CStr(arrWas(3))
            objOptions.WebOrdersAPIWebServiceTimeout = CInt(arrWas(4)) : objOptions.WebOrdersServiceURL = CStr(arrWas(5))
            objServer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A ThankQ member (card 1234 keyed, then Add Member) on a sale of Coffee and Tea paid 4.30: the transaction the till's
    ''' sender posts to ThankQ carries both items and the sale's total.
    ''' </summary>
    <Fact>
    Public Sub AThankQMembersSaleIsPostedWithItsItemsAndTotal()
        ' Signed on so the sale can be rung and paid.
        Day.SignedOn(m_objTill)
        ' Holds each POST as "path body"; only POSTs are kept, so the member lookup does not show
        ' up here.
        Dim arrPosted As New Concurrent.ConcurrentQueue(Of String)
        Dim szURL As String = Nothing
        Dim objServer As System.Net.HttpListener = Day.LoopbackService("thankq",
            Function(c, szBody)
                ' Every answer of the member service is JSON.
                c.Response.ContentType = "application/json"
                If c.Request.HttpMethod = "POST" Then arrPosted.Enqueue(c.Request.Url.AbsolutePath & " " & szBody)
                ' Only the lookup of member 1234 returns a member record; any other path gets an
                ' empty object.
                If c.Request.Url.AbsolutePath.EndsWith("/members/1234") Then Return "{""membershipCardNumber"": ""1234"", ""firstName"": ""Ann"", ""lastName"": ""Lee"", ""serialNumber"": ""S1"", ""schemeId"": ""G1""}"
                Return "{}"
            End Function, szURL)
        ' A query that matches no rows opens the Interfaces table with its columns, so AddNew can
        ' add a row without reading the existing ones.
        Dim objInterface As New cRecordset
        Assert.True(objInterface.Open("SELECT * FROM Interfaces WHERE 0 = 1", False))
        objInterface.AddNew()
        objInterface.SetFields("InterfaceType", CInt(cInterfaces.eInterfaceType.eThankQ))
        ' The member service's URL goes in StringVal1 and its key in StringVal4.
        objInterface.SetFields("StringVal1", szURL)
        objInterface.SetFields("StringVal4", "key82")
        objInterface.SetFields("Combo1", 10)
        Assert.True(objInterface.Update())
        objInterface.Close()
        ' A function key for Add Member is added; its offset is also its FunctionNo, used to
        ' update and later delete the row.
        Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eAddMember)}
        ' DropDownValue1 sets which member system the Add Member key uses.
        Assert.True(New cRecordset().Open("UPDATE Functions SET DropDownValue1=@p0 WHERE FunctionNo=@p1", False, CInt(FunctionFlags.cAddMember.eMemberTypes.eThankQ), objKey.KeyOffset))
        ' The cache call follows the change to the Functions row, and the Finally repeats it after
        ' the row is deleted.
        Call New cFunctions().RemoveCacheRec(Nothing)
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            ' The card number is keyed on the keypad first, so the Add Member key finds member
            ' 1234.
            Day.Keypad(m_objTill, "1234")
            ' Press returns False while a dialog waits; then Day.Answer takes the dialog's text,
            ' which becomes the failure message.
            If Not m_objTill.Press(m_objTill.Ctl("FunctionBar"), objKey, 5000) Then Assert.Fail(Day.Answer(m_objTill, "OK"))
            ' Exactly one member line, not error corrected, must be on the sale.
            Assert.Equal(1, gblOptions.objCurrentTransaction.GetLineItemsNotCorrected(cTransItem.eLineTypes.eThankQCustomer).Count)
            Day.PayCash(m_objTill, String.Empty)

            ' Waits for the POST to the transactions path and returns its body.
            Dim szPosted As String = Day.CallTo(arrPosted, "/thankq/transactions ", 60)
            Assert.Contains("""membershipCardNumber"":""1234""", szPosted)
            ' Coffee must come before Tea; the character class also spans line breaks in the JSON.
            Assert.Matches("""name"":""Coffee""[\s\S]*""name"":""Tea""", szPosted)
            ' The total is 4.3 or 4.30 followed by a comma or brace: "4.3," and "4.30}" match,
            ' while "4.31" or "4.305" do not.
            Assert.Matches("""total"":4\.30?[,}]", szPosted)
        Finally
            ' The Finally removes the interface row and the function row added above, so no other
            ' test sees this member service.
            Assert.True(New cRecordset().Open("DELETE FROM Interfaces WHERE InterfaceType=@p0", False, CInt(cInterfaces.eInterfaceType.eThankQ)))
            Assert.True(New cRecordset().Open("DELETE FROM Functions WHERE FunctionNo=@p0", False, objKey.KeyOffset))
            Call New cFunctions().RemoveCacheRec(Nothing)
            objServer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Check Gift Card Balance of the guest voucher system for card 1234 keyed: the voucher service, which reads its requests as
    ''' strict JSON, is asked for voucher 1234 ({"voucherNumber": "1234"}, no comma before the brace) and the balance it gives is
    ''' shown and printed.
    ''' </summary>
    <Fact>
    Public Sub AGuestVoucherBalanceIsAskedInJsonTheServiceReadsAndShown()
        ' Signed on so the balance key can be used and its slip printed.
        Day.SignedOn(m_objTill)
        ' The printer keeps what the till prints, so the slip can be checked.
        Dim objPrinter As LoopbackPrinter = Day.Printer()
        ' Anchored at both ends, it takes only a body holding voucherNumber 1234 and nothing else:
        ' {"voucherNumber": "1234"} matches, while {"voucherNumber": "1234",} does not and gets a
        ' 400.
        Dim objStrict As New Text.RegularExpressions.Regex("^\{\s*""voucherNumber""\s*:\s*""1234""\s*\}$")
        Dim arrPosted As New Concurrent.ConcurrentQueue(Of String)
        Dim szURL As String = Nothing
        Dim objServer As System.Net.HttpListener = Day.LoopbackService("vouchers",
            Function(c, szBody)
                c.Response.ContentType = "application/json"
                ' The GET that reads the check's outcome returns success with a balance of 12.5.
                If c.Request.HttpMethod = "GET" Then Return "{""id"": ""1234"", ""status"": ""success"", ""balance"": 12.5, ""type"": ""monetary""}"
                ' Only requests that are not GETs are kept, so the queue holds the check request
                ' alone.
                arrPosted.Enqueue(c.Request.Url.AbsolutePath & " " & szBody)
                ' A body the strict pattern takes gets a request id to poll; any other body is
                ' refused with 400 and an error message.
                If objStrict.IsMatch(szBody) Then Return "{""requestId"": ""R1""}"
                c.Response.StatusCode = 400
                Return "{""message"": ""Invalid JSON""}"
            End Function, szURL)
        ' The voucher interface row: the service URL, key7 and site S1; the site shows up in the
        ' request path checked below.
        Assert.True(New cRecordset().Open("INSERT INTO Interfaces (InterfaceType, StringVal1, StringVal2, StringVal3, Combo1) VALUES (@p0, @p1, 'key7', 'S1', 10)", False,
                                          CInt(cInterfaces.eInterfaceType.eGuestVoucher), szURL))
        Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eCheckGiftCardBalance)}
        ' DropDownValue1 sets the Check Gift Card Balance key to the guest voucher system.
        Assert.True(New cRecordset().Open("UPDATE Functions SET DropDownValue1=@p0 WHERE FunctionNo=@p1", False, CInt(FunctionFlags.cCheckGiftCardBalance.eGiftCardSystem.eGiftGuestVoucher), objKey.KeyOffset))
        Call New cFunctions().RemoveCacheRec(Nothing)
        Try
            Day.Keypad(m_objTill, "1234")
            ' The balance message box waits after the press, so Press returns False.
            Assert.False(m_objTill.Press(m_objTill.Ctl("FunctionBar"), objKey, 3000))
            ' The message box's text is kept and the box closed with OK.
            Dim szShown As String = Day.Answer(m_objTill, "OK")
            ' Path and body must be exactly these, with the site S1 in the path.
            Assert.Equal("/vouchers/guestvoucherapi/S1/vouchers/check {""voucherNumber"": ""1234""}", Day.CallTo(arrPosted, "/vouchers/", 15))
            ' \D* lets the balance carry a currency sign; 12.5 must be shown with two decimals as
            ' 12.50.
            Assert.Matches("Balance: \D*12\.50", szShown)
            ' The printed slip that holds APPROVED must carry the same balance.
            Assert.Matches("Gift Balance: \D*12\.50", objPrinter.Received("APPROVED"))
        Finally
            Assert.True(New cRecordset().Open("DELETE FROM Interfaces WHERE InterfaceType=@p0", False, CInt(cInterfaces.eInterfaceType.eGuestVoucher)))
            Assert.True(New cRecordset().Open("DELETE FROM Functions WHERE FunctionNo=@p0", False, objKey.KeyOffset))
            Call New cFunctions().RemoveCacheRec(Nothing)
            objServer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Buzz Pager for pager 7 on a network transmitter (PlusPaging, system 3), a stand-in on the transmitter's port 3700 at a
    ''' loopback address: the till logs on to the service the transmitter offers, pages pager 7, reads the transmitter's answer
    ''' to that page (ret 0 taken, ret 1 refused) and hangs up.
    ''' </summary>
    <Theory>
    <InlineData("0")>
    <InlineData("1")>
    Public Sub BuzzPagerPagesItsPagerThroughTheTransmitter(ByVal szRet As String)
        ' Signed on so the Buzz Pager key can be used.
        Day.SignedOn(m_objTill)
        Dim objTransmitter As Net.Sockets.TcpListener = Nothing
        ' Addresses are picked at random inside 127/8, so the fixed port 3700 can be bound even
        ' when one address already holds it.
        Dim objRandom As New Random
        Do
            ' Octets start at 1, and the last at 2, so no address of the form 127.0.0.x is picked;
            ' each try builds a new listener.
            objTransmitter = New Net.Sockets.TcpListener(Net.IPAddress.Parse("127." & objRandom.Next(1, 255) & "." & objRandom.Next(1, 255) & "." & objRandom.Next(2, 255)), 3700)
            Try
                ' Start throws SocketException when the address and port are already taken; the
                ' loop then tries another address.
                objTransmitter.Start()
                Exit Do
            Catch ex As Net.Sockets.SocketException
            End Try
        Loop
        ' The transmitter offers its service, takes a log-on to it, then answers a page by its id; it keeps what it hears,
        ' and "closed" once the till hangs up.
        Dim arrHeard As New List(Of String)
        ' Set when the transmitter thread ends, whether it finished the exchange or hit an
        ' exception.
        Dim objDone As New ManualResetEvent(False)
        Dim objThread As New Thread(
            Sub()
                Try
                    ' One connection is accepted; the test expects the till's whole exchange on
                    ' it.
                    Using objClient As Net.Sockets.TcpClient = objTransmitter.AcceptTcpClient()
                        Dim objReader As New StreamReader(objClient.GetStream(), Text.Encoding.ASCII)
                        ' Lines go out ending in LF, and AutoFlush sends each one as soon as it is
                        ' written.
                        Dim objWriter As New StreamWriter(objClient.GetStream(), Text.Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbLf}
                        ' The welcome offers the paging service the till must log on to.
                        objWriter.WriteLine("<Welcome services=""paging"" />")
                        ' The first line heard should be the till's log-on.
                        arrHeard.Add(HeardLine(objReader))
                        objWriter.WriteLine("<LoginReply ret=""0"" />")
                        ' The page request, or Nothing if the till hung up after logging on.
                        Dim szPage As String = HeardLine(objReader)
                        arrHeard.Add(szPage)
                        If szPage IsNot Nothing Then
                            ' The reply takes the id from the request and the ret of this run, for
                            ' example id="12" ret="1" for a refused page.
                            objWriter.WriteLine("<PageReply id=""" & Text.RegularExpressions.Regex.Match(szPage, "id=""(\d+)""").Groups(1).Value & """ ret=""" & szRet & """ />")
                            ' After the reply, a read that gives Nothing means the till closed the
                            ' connection, kept as "closed".
                            If HeardLine(objReader) Is Nothing Then arrHeard.Add("closed")
                        End If
                    End Using
                Catch ex As Exception
                End Try
                objDone.Set()
            End Sub) With {.IsBackground = True}
        objThread.Start()
        ' The address the listener was bound to, stored on the pager type so the till dials this
        ' transmitter.
        Dim szAddress As String = CType(objTransmitter.LocalEndpoint, Net.IPEndPoint).Address.ToString()
        ' Pager type 1 is a network transmitter at that address with system 3, and pager 7 belongs
        ' to type 1.
        Assert.True(New cRecordset().Open("INSERT INTO PagerTypes (PagerTypeOffset, Description, DeviceType, CommsType, IPAddress, SystemID) VALUES (1, 'Transmitter', @p0, @p1, @p2, 3); " &
                                          "INSERT INTO Pagers (PagerOffset, PagerID, PagerDeviceType, Description) VALUES (7, 7, 1, 'Pager 7')", False,
                                          CInt(cPagerTypes.ePagerDeviceType.PlusPaging), CInt(cPagerTypes.ePagerCommsType.Network), szAddress))
        Call New cPagers().RemoveCacheRec(Nothing)
        Call New cPagerTypes().RemoveCacheRec(Nothing)
        Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eBuzzPager)}
        ' DropDownValue1 set to 7 makes the key page pager 7.
        Assert.True(New cRecordset().Open("UPDATE Functions SET DropDownValue1=7 WHERE FunctionNo=@p0", False, objKey.KeyOffset))
        Call New cFunctions().RemoveCacheRec(Nothing)
        Try
            ' Press returns True whether the transmitter takes the page (ret 0) or refuses it (ret
            ' 1).
            Assert.True(m_objTill.Press(m_objTill.Ctl("FunctionBar"), objKey))
            ' The transmitter thread must finish within 40 seconds.
            Assert.True(objDone.WaitOne(40000))
            ' The heard lines joined with | must be the log-on, the page of pager 7 of type Star
            ' with system 3, and "closed"; the same holds for both rets.
            Assert.Matches("^<Login services=""paging"" />\|<PageRequest id=""\d+""><Pager Type=""Star"" SystemID=""3"" ID=""7""/></PageRequest>\|closed$", String.Join("|", arrHeard))
        Finally
            ' Pagers, pager types and the function row are removed and their caches called again,
            ' so later tests see none of them.
            Assert.True(New cRecordset().Execute("DELETE FROM Pagers WHERE PagerOffset = 7; DELETE FROM PagerTypes WHERE PagerTypeOffset = 1"))
            Call New cPagers().RemoveCacheRec(Nothing)
            Call New cPagerTypes().RemoveCacheRec(Nothing)
            Assert.True(New cRecordset().Open("DELETE FROM Functions WHERE FunctionNo=@p0", False, objKey.KeyOffset))
            Call New cFunctions().RemoveCacheRec(Nothing)
            ' Stopping the listener frees the address and port.
            objTransmitter.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' A sale of Coffee and Tea paid 1.00 on Gift Voucher and the rest in cash, left to post to the hotel (an Opera site on TCP at
    ''' a loopback address) as a non-room sale: the hotel hangs up on the first posting and takes each one after. The file is kept
    ''' for the next pass, so both media totals reach the hotel before it is deleted.
    ''' </summary>
    <Fact>
    Public Sub ANonRoomSaleIsKeptUntilEachOfItsMediaTotalsIsPosted()
        ' Signed on so the sale can be rung and paid.
        Day.SignedOn(m_objTill)
        ' Port 0 takes any free port; the port picked is stored on the site row below.
        Dim objHotel As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        objHotel.Start()
        ' The media numbers of the postings the hotel took.
        Dim arrPosted As New Concurrent.ConcurrentQueue(Of String)
        ' The hotel thread counts its connections: the first is closed unread, and each later one
        ' is read and answered.
        Dim objThread As New Thread(
            Sub()
                Try
                    Dim iCalls As Integer = 0
                    Do
                        Using objClient As Net.Sockets.TcpClient = objHotel.AcceptTcpClient()
                            iCalls += 1
                            ' Continue Do leaves the Using block, so the first client is disposed
                            ' unread; the till sees a failed posting.
                            If iCalls = 1 Then Continue Do
                            Dim objStream As Net.Sockets.NetworkStream = objClient.GetStream()
                            Dim szRequest As String = String.Empty
                            ' Bytes are read one at a time up to the end-of-text byte 3, or until
                            ' the stream ends (-1).
                            Dim iByte As Integer = objStream.ReadByte()
                            Do While iByte >= 0 AndAlso iByte <> 3
                                szRequest &= ChrW(iByte)
                                iByte = objStream.ReadByte()
                            Loop
                            ' Only the MediaNo of the posting is kept, such as "1" or "2".
                            arrPosted.Enqueue(Text.RegularExpressions.Regex.Match(szRequest, "MediaNo=""(\d+)""").Groups(1).Value)
                            ' The reply is framed by bytes 2 and 3, with the connection count as
                            ' its reference, for example R2 for the first posting taken.
                            Dim arrReply() As Byte = Text.Encoding.ASCII.GetBytes(ChrW(2) & "<PostReply Reference=""R" & iCalls & """ />" & ChrW(3))
                            objStream.Write(arrReply, 0, arrReply.Length)
                        End Using
                    Loop
                Catch ex As Exception
                End Try
            End Sub) With {.IsBackground = True}
        objThread.Start()
        ' Site 7 is the hotel on the loopback host at the listener's port with a timeout of 5, and
        ' non-room posting code 7 carries item data H1.
        Assert.True(New cRecordset().Open("INSERT INTO RoomSiteIdDetail (SiteId, Interface, CommsMode, ConnectedToEcr, URL, IPPort, TimeOut) VALUES (7, @p0, @p1, 0, '127.0.0.1', @p2, 5); " &
                                          "INSERT INTO ReasonCodes (ReasonType, ReasonNo, Description, ItemData, Disabled) VALUES (@p3, 7, 'Hotel', 'H1', 0)", False,
                                          CInt(cRoomSiteIdsDetail.enumRoomsSystem.eOpera), CInt(cRoomSiteIdsDetail.enumCommsMode.DriverPassThrough),
                                          CType(objHotel.LocalEndpoint, Net.IPEndPoint).Port, CInt(cReasonCodes.eReasonCodes.eNonRoomSalesPostingCode)))
        Call New cRoomSiteIdsDetail().RemoveCacheRec(Nothing)
        Call New cReasonCodes().RemoveCacheRec(Nothing)
        Dim objOptions As cOptionsRec = cGlobalOptions.GetOption
        ' The non-room site id is put back in the Finally.
        Dim lSiteWas As Long = objOptions.m_lNonRoomSalesSiteId
        ' The non-room sale's file; the wait below treats its deletion as the sign that each
        ' posting is done.
        Dim szFile As String = m_objTill.AppPath & "NoneRoomsSales" & Path.DirectorySeparatorChar & "1.trn"
        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            Day.Press(m_objTill, "FunctionBar", "Payment Screen")
            ' 100 keyed is the 1.00 paid on media 2; Cash then pays the rest.
            Day.Keypad(m_objTill, "100")
            m_objTill.Press(m_objTill.Ctl("FunctionBar"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.eMedia, .KeyOffset = 2})
            Day.Press(m_objTill, "FunctionBar", "Cash")
            ' The stored sale (the newest of today's) is the non-room sale's file; the posting starts once the file is whole.
            Dim szStored As String = String.Empty
            ' The newest .Bin of today's transactions is taken as this sale, by last write time.
            For Each szSale As String In Directory.GetFiles(Path.Combine(m_objTill.AppPath, "TodaysTransactions"), "*.Bin")
                If szStored.Length = 0 OrElse File.GetLastWriteTime(szSale) > File.GetLastWriteTime(szStored) Then szStored = szSale
            Next
            ' The sale is copied in whole before the site id is set.
            File.Copy(szStored, szFile)
            objOptions.m_lNonRoomSalesSiteId = 7

            ' Waits up to 60 seconds, checking every 200 ms, for the file to be deleted.
            Dim dtUntil As Date = Now.AddSeconds(60)
            Do While File.Exists(szFile) AndAlso Now < dtUntil
                Thread.Sleep(200)
            Loop
            Assert.False(File.Exists(szFile))
            ' Both media must have been posted; since the first connection was dropped, one of
            ' them was sent again on a later pass.
            Assert.Contains("1", arrPosted)
            Assert.Contains("2", arrPosted)
        Finally
            objOptions.m_lNonRoomSalesSiteId = lSiteWas
            ' Stopping the hotel ends its thread and frees the port before the rows are deleted.
            objHotel.Stop()
            Assert.True(New cRecordset().Open("DELETE FROM RoomSiteIdDetail WHERE SiteId = 7; DELETE FROM ReasonCodes WHERE ReasonType = @p0 AND ReasonNo = 7", False,
                                              CInt(cReasonCodes.eReasonCodes.eNonRoomSalesPostingCode)))
            Call New cRoomSiteIdsDetail().RemoveCacheRec(Nothing)
            Call New cReasonCodes().RemoveCacheRec(Nothing)
            ' Deletes the file in case it was never posted.
            File.Delete(szFile)
        End Try
    End Sub

    ''' <summary>The next line the till sends the transmitter that holds something (its lines end in LF and CR); Nothing once it hangs up.</summary>
    Private Shared Function HeardLine(ByVal objReader As StreamReader) As String
        ' The till's lines end in LF then CR, so after "<Login ... />" is read up to the LF, the
        ' lone CR reads as an empty line; those are skipped.
        Dim szLine As String
        Do
            ' ReadLine ends a line at CR, LF or CR LF and gives Nothing at the end of the stream.
            szLine = objReader.ReadLine()
        Loop While szLine IsNot Nothing AndAlso szLine.Length = 0
        Return szLine
    End Function

    ''' <summary>
    ''' Get Updates on terminal 1, answered Yes, with the file import service listing two backdrop images: the one to delete
    ''' (old.png, in the till's folder) is deleted, the one to update is fetched as the till's backdrop (scrnsave.png), and
    ''' the background is read again (its in-use copy made); the service is told of both.
    ''' </summary>
    <Fact>
    Public Sub GetUpdatesDeletesAndFetchesTheBackdropsTheServiceLists()
        ' Signed on so the Get Updates key can be used.
        Day.SignedOn(m_objTill)
        ' Holds each request as its path and query plus its SOAP action, for the update-complete
        ' asserts.
        Dim arrCalls As New Concurrent.ConcurrentQueue(Of String)
        Dim arrPicture() As Byte
        ' A 2 by 2 PNG is both the old file written below and the content of the backdrop served.
        Using objPicture As New Bitmap(2, 2), objStream As New MemoryStream
            objPicture.Save(objStream, Imaging.ImageFormat.Png)
            arrPicture = objStream.ToArray()
        End Using
        Dim szURL As String = Nothing
        Dim objServer As System.Net.HttpListener = Day.LoopbackService("fileimport",
            Function(c, szBody)
                Dim szAction As String = Day.SoapAction(c.Request)
                ' PathAndQuery keeps the query, where the file name and image type of each
                ' update-complete call are.
                arrCalls.Enqueue(c.Request.Url.PathAndQuery & " " & szAction)
                ' The check lists two backdrops: old.png to delete and new.png to update.
                If szAction = "CheckForImageUpdates" Then
                    Return Day.SoapResponse(szAction, "http://www.jalnodex.co.uk/FileImportService", "<m_arrFiles>" &
                        "<ImageFileInfo><m_eImageType>Backdrop</m_eImageType><m_eUpdateType>Delete</m_eUpdateType><m_lFileSize>70</m_lFileSize><m_szCheckSum>a1</m_szCheckSum><m_szFileName>old.png</m_szFileName></ImageFileInfo>" &
                        "<ImageFileInfo><m_eImageType>Backdrop</m_eImageType><m_eUpdateType>Update</m_eUpdateType><m_lFileSize>70</m_lFileSize><m_szCheckSum>b2</m_szCheckSum><m_szFileName>new.png</m_szFileName></ImageFileInfo>" &
                        "</m_arrFiles><m_bError>false</m_bError>")
                ElseIf szAction.Length > 0 Then
                    ' Any other SOAP call reports no error.
                    Return Day.SoapResponse(szAction, "http://www.jalnodex.co.uk/FileImportService", "<m_bError>false</m_bError>")
                End If
                c.Response.ContentType = "application/json"
                ' The update file is served as base64 data with its length in bytes.
                If c.Request.Url.AbsolutePath.Contains("/images/getupdatefile/") Then Return "{""IsError"": false, ""Data"": """ & Convert.ToBase64String(arrPicture) & """, ""Length"": " & arrPicture.Length & "}"
                ' A token request gets the token as a JSON string.
                If c.Request.Url.AbsolutePath.EndsWith("/token") Then Return """token-85"""
                If c.Request.Url.AbsolutePath.Contains("/images/updatecomplete/") Then Return "{""IsError"": false}"
                ' Anything not handled above gets 404 and an empty body.
                c.Response.StatusCode = 404
                Return String.Empty
            End Function, szURL)

        Dim objOptions As cOptionsRec = cGlobalOptions.GetOption
        ' Six options are saved here and put back in the Finally.
        Dim arrWas() As Object = {objOptions.CompanyCode, objOptions.LocationCode, objOptions.WebServiceUserName, objOptions.WebServicePassword, objOptions.FileImportServiceURL, objOptions.FileImportServiceTimeout}
        ' The terminal number is saved; it is set to 1 below and shows as the last path segment in
        ' each update-complete call.
        Dim iEcrNo As Integer = gblOptions.cThisECR.EcrNo
        Dim szOld As String = m_objTill.AppPath & "old.png"
        ' old.png is written in the till's folder so its deletion can be seen.
        File.WriteAllBytes(szOld, arrPicture)
        Try
            objOptions.CompanyCode = "C12" : objOptions.LocationCode = "L1" : objOptions.WebServiceUserName = "updates" : objOptions.WebServicePassword = "pw"
            objOptions.FileImportServiceURL = szURL
            objOptions.FileImportServiceTimeout = 10
            gblOptions.cThisECR.EcrNo = 1
            Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eGetStockNetTillUpdates)}
            ' The confirm question waits after the press, so Press returns False.
            Assert.False(m_objTill.Press(m_objTill.Ctl("FunctionBar"), objKey, 3000))
            ' The question's text, answered Yes.
            Assert.Equal("Check For Updates Now", Day.Answer(m_objTill, "Yes"))
            Dim objUpdates As frmGetStockLinkUpdates = m_objTill.Dialog(Of frmGetStockLinkUpdates)()
            Dim dtUntil As Date = Now.AddSeconds(60)
            ' Waits up to 60 seconds for InUse_scrnsave.png, the copy made when the background is
            ' read again.
            Do While Not File.Exists(m_objTill.AppPath & "InUse_scrnsave.png") AndAlso Now < dtUntil
                Thread.Sleep(200)
            Loop
            Assert.False(File.Exists(szOld))
            ' The backdrop fetched must be byte for byte the PNG the service gave.
            Assert.Equal(arrPicture, File.ReadAllBytes(m_objTill.AppPath & "scrnsave.png"))
            Assert.Equal(arrPicture, File.ReadAllBytes(m_objTill.AppPath & "InUse_scrnsave.png"))
            ' The update-complete call for the deleted file: company C12, location L1, terminal 1,
            ' file old.png, with the backdrop image type as a number.
            Assert.Contains(arrCalls, Function(s) s.Contains("/images/updatecomplete/C12/L1/1?file=old.png&imagetype=" & CInt(cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.Backdrop)))
            ' The same call for new.png, the file fetched.
            Assert.Contains(arrCalls, Function(s) s.Contains("/images/updatecomplete/C12/L1/1?file=new.png&imagetype=" & CInt(cEPOSFileImportRequests.ImageUpdateFileRec.PosImageType.Backdrop)))
            ' OK closes the last message so the updates form can close.
            Day.Answer(m_objTill, "OK")
            Assert.True(m_objTill.Closed(objUpdates))
        Finally
            gblOptions.cThisECR.EcrNo = iEcrNo
            objOptions.CompanyCode = CStr(arrWas(0)) : objOptions.LocationCode = CStr(arrWas(1)) : objOptions.WebServiceUserName = CStr(arrWas(2)) : objOptions.WebServicePassword = CStr(arrWas(3))
            objOptions.FileImportServiceURL = CStr(arrWas(4)) : objOptions.FileImportServiceTimeout = CInt(arrWas(5))
            objServer.Close()
            ' Removes old.png, if still there, and both backdrop files, so later tests start
            ' without them.
            For Each szFile As String In {szOld, m_objTill.AppPath & "scrnsave.png", m_objTill.AppPath & "InUse_scrnsave.png"}
                File.Delete(szFile)
            Next
        End Try
    End Sub

    ''' <summary>
    ''' Get Updates first applies an update file left in StockNetUpdates: an add line after a second header, for a table the
    ''' till doesn't have, goes nowhere, not into the media table the header before named.
    ''' </summary>
    <Fact>
    Public Sub GetUpdatesAddsNoLineOfAnUnknownTableToTheTableBefore()
        ' Signed on so the Get Updates key can be used.
        Day.SignedOn(m_objTill)
        Dim szURL As String = Nothing
        Dim objServer As System.Net.HttpListener = Day.LoopbackService("fileimport",
            Function(c, szBody) Day.SoapResponse(Day.SoapAction(c.Request), "http://www.jalnodex.co.uk/FileImportService", "<m_bError>false</m_bError>"), szURL)
        Dim objOptions As cOptionsRec = cGlobalOptions.GetOption
        Dim arrWas() As Object = {objOptions.CompanyCode, objOptions.LocationCode, objOptions.WebServiceUserName, objOptions.WebServicePassword, objOptions.FileImportServiceURL, objOptions.FileImportServiceTimeout}
        Dim iEcrNo As Integer = gblOptions.cThisECR.EcrNo
        ' The update file left in StockNetUpdates for Get Updates to apply first.
        Dim szFile As String = m_objTill.AppPath & "StockNetUpdates" & Path.DirectorySeparatorChar & "1.upd"
        Directory.CreateDirectory(Path.GetDirectoryName(szFile))
        ' Fields are separated by the unit separator character (31).
        Dim szUs As String = ChrW(31)
        ' Header lines start with "H" and name a table and its columns; the last line puts 99 and
        ' Ghost under the second header's columns.
        File.WriteAllText(szFile, String.Join(vbCrLf, "H" & szUs & "Medias" & szUs & "MediaNo" & szUs & "Description",
                                              "H" & szUs & "NoSuchTable" & szUs & "MediaNo" & szUs & "Description", "3" & szUs & "99" & szUs & "Ghost"))
        Try
            objOptions.CompanyCode = "C12" : objOptions.LocationCode = "L1" : objOptions.WebServiceUserName = "updates" : objOptions.WebServicePassword = "pw"
            objOptions.FileImportServiceURL = szURL
            objOptions.FileImportServiceTimeout = 10
            gblOptions.cThisECR.EcrNo = 1
            Dim objKey As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eGetStockNetTillUpdates)}
            Assert.False(m_objTill.Press(m_objTill.Ctl("FunctionBar"), objKey, 3000))
            Assert.Equal("Check For Updates Now", Day.Answer(m_objTill, "Yes"))
            Dim objUpdates As frmGetStockLinkUpdates = m_objTill.Dialog(Of frmGetStockLinkUpdates)()
            Dim dtUntil As Date = Now.AddSeconds(60)
            ' Waits up to 60 seconds for the file to go, the sign that it was applied.
            Do While File.Exists(szFile) AndAlso Now < dtUntil
                Thread.Sleep(200)
            Loop
            Assert.False(File.Exists(szFile), "the update file was not applied")
            Dim objMedias As New cRecordset
            ' MediaNo 99 must not be found in Medias after the update file is applied.
            Assert.True(objMedias.Open("SELECT * FROM Medias WHERE MediaNo = 99", True))
            Assert.True(objMedias.EOF, "the unknown table's line went into Medias")
            objMedias.Close()
            Day.Answer(m_objTill, "OK")
            Assert.True(m_objTill.Closed(objUpdates))
        Finally
            gblOptions.cThisECR.EcrNo = iEcrNo
            objOptions.CompanyCode = CStr(arrWas(0)) : objOptions.LocationCode = CStr(arrWas(1)) : objOptions.WebServiceUserName = CStr(arrWas(2)) : objOptions.WebServicePassword = CStr(arrWas(3))
            objOptions.FileImportServiceURL = CStr(arrWas(4)) : objOptions.FileImportServiceTimeout = CInt(arrWas(5))
            objServer.Close()
            File.Delete(szFile)
            ' Removes media 99 in case the line did go into Medias.
            Assert.True(New cRecordset().Execute("DELETE FROM Medias WHERE MediaNo = 99"))
        End Try
    End Sub

    ''' <summary>
    ''' A new customer kept to be sent, as the customer screen writes one while the loyalty service can't be reached (location,
    ''' number, title, first name, surname, addresses, post code, phone, email, fax, birth date, company, mobile ...), reaches the
    ''' loyalty service with the surname, phone and mobile each in its own field.
    ''' </summary>
    <Fact>
    Public Sub AKeptNewCustomerReachesTheLoyaltyServiceWithItsSurnamePhoneAndMobile()
        ' Holds each body the loyalty service receives.
        Dim arrCalls As New Concurrent.ConcurrentQueue(Of String)
        Dim szURL As String = Nothing
        Dim objServer As System.Net.HttpListener = Day.LoopbackService("loyalty",
            Function(c, szBody)
                arrCalls.Enqueue(szBody)
                ' Every call reports no error and customer number 7.
                Return Day.SoapResponse(Day.SoapAction(c.Request), "http://poslinkloyaltywebservice.example/", "<m_bError>false</m_bError><m_lCustomerNo>7</m_lCustomerNo>")
            End Function, szURL)
        ' Writes the new-customers file as the till would, with its business date and terminal
        ' number, so the engine's sender finds it.
        Dim objFile As New cSalesFileWriter(cSalesFileWriter.eNumType.NewCustomers, m_objTill.AppPath, gblOptions.cThisECR.BusinessDate, gblOptions.cThisECR.EcrNo, 0, "CUS")
        Assert.True(objFile.OpenFile())
        ' Fields are joined by character 31, with one more at the end; the surname, phone and
        ' mobile are the fields checked below.
        objFile.WriteLine(String.Join(ChrW(31), "L1", "-1", "Ms", "Ann", "Lee", "1 High St", "", "", "", "AB1 2CD", "01632 960000", "ann@example.com", "", "1", "1", "1980",
                                      "", "07700 900000", "0", "0", "1", "1", "1900", "", "1", "", "1", "4", "3", "2024", "") & ChrW(31))
        ' The file must close well before it can be sent.
        Assert.True(objFile.CloseFile())
        ' Points the loyalty settings at szURL and returns the old ones, given back in the
        ' Finally.
        Dim arrWas() As Object = Day.LoyaltyService(szURL)
        Try
            ' The engine's private instance method is called by reflection and must return True.
            Assert.True(CBool(GetType(cEposEngine).GetMethod("SendLoyaltyFilesV2", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(m_objTill.Engine, Nothing)))
            ' The new customer must reach the service in exactly one call.
            Dim szSent As String = Assert.Single(arrCalls)
            ' Each value must sit in its own element, for example the mobile in m_szMobileNo and
            ' not in m_szTelephoneNo.
            For Each szField As String In {"<m_szForename>Ann</m_szForename>", "<m_szSurname>Lee</m_szSurname>", "<m_szTelephoneNo>01632 960000</m_szTelephoneNo>", "<m_szMobileNo>07700 900000</m_szMobileNo>"}
                Assert.Contains(szField, szSent)
            Next
        Finally
            Day.GiveBackLoyaltyService(arrWas)
            objServer.Close()
            ' The file is found by the writer's folder and the name it used, and deleted.
            File.Delete(Path.Combine(m_objTill.AppPath, cSalesFileWriter.GetFolder(cSalesFileWriter.eNumType.NewCustomers), objFile.FileNameUsed()))
        End Try
    End Sub

    ''' <summary>
    ''' The guest voucher service takes a check of voucher 1234 and then answers its polls with no status: the check ends as
    ''' an error that says so, and does not poll on for ever.
    ''' </summary>
    <Fact>
    Public Sub AGuestVoucherCheckWhosePollGivesNoStatusEndsAsAnError()
        ' Counts the polls, shown in the message if the check does not end.
        Dim iPolls As Integer = 0
        Dim szURL As String = Nothing
        Dim objServer As System.Net.HttpListener = Day.LoopbackService("vouchers",
            Function(c, szBody)
                c.Response.ContentType = "application/json"
                ' The POST starts the check and gets request id R1; every later request is a poll
                ' answered with no status field.
                If c.Request.HttpMethod = "POST" Then Return "{""requestId"": ""R1""}"
                Interlocked.Increment(iPolls)
                Return "{""id"": ""1234""}"
            End Function, szURL)
        Dim objResult As cGuestVoucherRequests.CheckVoucherResult = Nothing
        ' The check runs on a background thread so one that never ends cannot hold the test;
        ' objResult is set when it returns.
        Dim objCheck As New Thread(Sub() objResult = New cGuestVoucherRequests(gblOptions.cThisECR, m_objTill.AppPath, szURL, 10, "key7", "S1", "C12", "1").CheckVoucher("1234")) With {.IsBackground = True}
        Try
            objCheck.Start()
            ' The check must end within 15 seconds.
            Assert.True(objCheck.Join(15000), "still polling after " & iPolls & " polls")
            Assert.True(objResult.m_bError)
            ' The error text ends after the colon, where the missing status would be.
            Assert.Equal("Unknown Status: ", objResult.m_szError)
        Finally
            objServer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The guest voucher service takes a check of experience voucher 1234, answers its first poll pending and its second
    ''' success, each with the voucher's one experience: the check holds that experience once.
    ''' </summary>
    <Fact>
    Public Sub AnExperienceVoucherCheckPolledPendingHoldsEachExperienceOnce()
        Dim iPolls As Integer = 0
        Dim szURL As String = Nothing
        Dim objServer As System.Net.HttpListener = Day.LoopbackService("vouchers",
            Function(c, szBody)
                c.Response.ContentType = "application/json"
                If c.Request.HttpMethod = "POST" Then Return "{""requestId"": ""R1""}"
                ' Interlocked.Increment returns the new count, so the first poll gets pending and
                ' every later one success.
                Dim szStatus As String = If(Interlocked.Increment(iPolls) = 1, "pending", "success")
                ' Each answer holds the same single experience, id 5.
                Return "{""id"": ""1234"", ""status"": """ & szStatus & """, ""type"": ""experience"", ""experiences"": [{""id"": 5, ""name"": ""Spa"", ""mappingCode"": ""SPA"", ""price"": 40}]}"
            End Function, szURL)
        Try
            ' The check runs on the test thread; it ends once a poll answers success.
            Dim objResult As cGuestVoucherRequests.CheckVoucherResult = New cGuestVoucherRequests(gblOptions.cThisECR, m_objTill.AppPath, szURL, 10, "key7", "S1", "C12", "1").CheckVoucher("1234")
            Assert.False(objResult.m_bError)
            ' One experience with id 5; one kept from both polls would make two and fail Single.
            Assert.Equal(5L, Assert.Single(objResult.m_arrExperences).m_lid)
        Finally
            objServer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The stock service's status call for company code "C&1" at location "L 1#2": the service reads the codes back whole,
    ''' each in its own query value.
    ''' </summary>
    <Fact>
    Public Sub TheStockServiceGetsCodesWithAnAmpersandSpaceOrHashWhole()
        ' Holds the decoded query values of each request.
        Dim arrQueries As New Concurrent.ConcurrentQueue(Of Collections.Specialized.NameValueCollection)
        Dim szURL As String = Nothing
        Dim objServer As System.Net.HttpListener = Day.LoopbackService("stocknet",
            Function(c, szBody)
                arrQueries.Enqueue(c.Request.QueryString)
                c.Response.ContentType = "application/json"
                Return "{""isError"": false}"
            End Function, szURL)
        Try
            ' The company and location codes hold &, space and #, the characters that would break
            ' a query value left unescaped.
            Dim objRequests As New cStockNetAPIRequests(gblOptions.cThisECR, m_objTill.AppPath, szURL, 10, False, False, "till", "pw", "C&1", "L 1#2")
            ' The status call must report no error.
            Assert.False(objRequests.Status("", "").m_bError)
            ' Exactly one request must have been made.
            Dim objQuery As Collections.Specialized.NameValueCollection = Assert.Single(arrQueries)
            ' Unescaped, companyCode=C&1 would read as "C" plus an empty key 1, and a # would cut
            ' off everything after it; read back whole, the codes were escaped.
            Assert.Equal("C&1", objQuery("companyCode"))
            Assert.Equal("L 1#2", objQuery("location"))
            Assert.Equal("pw", objQuery("password"))
        Finally
            objServer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The play area booking screen asks for the bookings of area 1 today, then of area 2, which the booking service fails to
    ''' give: area 2 gets the failure, not area 1's bookings as its own.
    ''' </summary>
    <Fact>
    Public Sub PlayAreaBookingsThatFailForAnotherAreaAreNotTheAreaBefore()
        Dim szURL As String = Nothing
        Dim objServer As System.Net.HttpListener = Day.LoopbackService("playlink",
            Function(c, szBody)
                ' Only the request for area 1 gets a booking, ref 5, and no error.
                If szBody.Contains("<iBookingArea>1<") Then
                    Return Day.SoapResponse("GetPlayLinkBookings", "http://poslinkplaylinkwebservice.example/",
                                            "<m_arrBookings><cPlayLinkBookingHeadRec><m_lBookingRef>5</m_lBookingRef></cPlayLinkBookingHeadRec></m_arrBookings><m_eErrorCode>eNoError</m_eErrorCode>")
                End If
                ' Every other request gets 500 with an empty body.
                c.Response.StatusCode = 500
                Return String.Empty
            End Function, szURL)
        Dim objForm As frmPlayLinkBookingAvailability = Nothing
        ' Points the service settings at szURL and returns the old ones, given back in the
        ' Finally.
        Dim arrWas() As Object = Day.LoyaltyService(szURL)
        Try
            ' The form is made on the form's thread, for today, with no booking header.
            m_objTill.OnUi(Sub() objForm = New frmPlayLinkBookingAvailability(Today, Nothing, Today, New SortedList, 1, CType(m_objTill.Ctl("CustomJournal1"), CustomJournal),
                                                                               CType(m_objTill.Ctl("MainKeyboard"), KeyboardControl)))
            ' Called directly, for area 1 today.
            Dim objArea1 As SoapApis.PlayLinkReference.cGetPlayLinkBookingsResult = objForm.GetBookingsForDayArea(1, Today)
            Assert.Equal(SoapApis.PlayLinkReference.eNumErrorStatus.eNoError, objArea1.m_eErrorCode)
            ' Area 1's one booking is ref 5.
            Assert.Equal(5L, objArea1.m_arrBookings(0).m_lBookingRef)
            ' Area 2's failed request must give an error code, not area 1's result again.
            Assert.NotEqual(SoapApis.PlayLinkReference.eNumErrorStatus.eNoError, objForm.GetBookingsForDayArea(2, Today).m_eErrorCode)
        Finally
            Day.GiveBackLoyaltyService(arrWas)
            ' The form is disposed on its own thread, and only if it was made.
            If objForm IsNot Nothing Then m_objTill.OnUi(Sub() objForm.Dispose())
            objServer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A saved play area booking opened again whose second line was error corrected (kept as an info line with its units and
    ''' value): the admissions and the total are those of the first line alone.
    ''' </summary>
    <Fact>
    Public Sub AReopenedPlayAreaBookingCountsNoErrorCorrectedLine()
        Dim szURL As String = Nothing
        Dim szLines As String = String.Empty
        ' Two detail lines, a PLU line and an info line, each quantity 1, 2 units and value 10.
        For Each eType As EposDatabase.cTransItem.eLineTypes In {EposDatabase.cTransItem.eLineTypes.ePlu, EposDatabase.cTransItem.eLineTypes.eInfoString}
            szLines &= "<cPlayLinkBookingDetRec><m_iItemType>" & CInt(eType) & "</m_iItemType><m_iQty>1</m_iQty><m_iUnits>2</m_iUnits><m_dValue>10</m_dValue></cPlayLinkBookingDetRec>"
        Next
        Dim objServer As System.Net.HttpListener = Day.LoopbackService("playlink",
            Function(c, szBody) Day.SoapResponse("GetPlayLinkBookingsDetail", "http://poslinkplaylinkwebservice.example/",
                                                 "<m_arrBookingDetail>" & szLines & "</m_arrBookingDetail><m_eErrorCode>eNoError</m_eErrorCode>"), szURL)
        Dim objForm As frmPlayLinkBookingAvailability = Nothing
        Dim arrWas() As Object = Day.LoyaltyService(szURL)
        Try
            ' The saved booking being reopened, ref and id 5.
            Dim objHeader As New SoapApis.PlayLinkReference.cPlayLinkBookingHeadRec With {.m_lBookingRef = 5, .m_lID = 5}
            Dim eResult As SoapApis.PlayLinkReference.eNumErrorStatus
            ' The form is made and the booking loaded on the form's thread, where InitBooking
            ' fetches the booking's lines.
            m_objTill.OnUi(Sub()
                               objForm = New frmPlayLinkBookingAvailability(Today, objHeader, Today, New SortedList, 1, CType(m_objTill.Ctl("CustomJournal1"), CustomJournal),
                                                                            CType(m_objTill.Ctl("MainKeyboard"), KeyboardControl))
                               eResult = objForm.InitBooking().m_eErrorCode
                           End Sub)
            Assert.Equal(SoapApis.PlayLinkReference.eNumErrorStatus.eNoError, eResult)
            ' 2 is the units of the PLU line alone; counting the info line too would give 4.
            Assert.Equal(2, objForm.Quantity)
            ' The journal's subtotal is the PLU line's 10; both lines would give 20.
            Assert.Equal(10.0, CType(objForm.Controls.Find("CustomJournal1", True)(0), CustomJournal).SubTotal)
        Finally
            Day.GiveBackLoyaltyService(arrWas)
            If objForm IsNot Nothing Then m_objTill.OnUi(Sub() objForm.Dispose())
            objServer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A play area booking opened from the bookings list and deleted there (the edit form's Abort) while the booking service
    ''' refuses the update: the till shows the service's error.
    ''' </summary>
    <Fact>
    Public Sub APlayAreaBookingTheServiceRefusesToDeleteShowsTheError()
        Day.SignedOn(m_objTill)
        Dim szURL As String = Nothing
        Dim objServer As System.Net.HttpListener = Day.LoopbackService("playlink",
            Function(c, szBody)
                ' The answer is chosen by SOAP action; any action not handled below reports no
                ' error.
                Dim szAction As String = Day.SoapAction(c.Request)
                Dim szResult As String = "<m_eErrorCode>eNoError</m_eErrorCode>"
                If szAction = "GetPlayLinkBookings" Then
                    ' One booking today arriving at 10:00, ref and id 5, its dates written in the
                    ' sortable "s" format.
                    szResult = "<m_arrBookings><cPlayLinkBookingHeadRec><m_dtArriveTime>" & Today.AddHours(10).ToString("s") & "</m_dtArriveTime><m_dtBusDate>" & Today.ToString("s") &
                               "</m_dtBusDate><m_lBookingRef>5</m_lBookingRef><m_lID>5</m_lID></cPlayLinkBookingHeadRec></m_arrBookings>" & szResult
                ElseIf szAction = "UpdatePlayLinkBooking" Then
                    ' The update that would delete the booking is refused with its error text.
                    szResult = "<m_eErrorCode>eNumError</m_eErrorCode><m_szError>Booking 5 is locked</m_szError>"
                End If
                Return Day.SoapResponse(szAction, "http://poslinkplaylinkwebservice.example/", szResult)
            End Function, szURL)
        ' Binding flags for the forms' private instance methods called below by reflection.
        Const NONPUBLIC As System.Reflection.BindingFlags = System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance
        Dim arrWas() As Object = Day.LoyaltyService(szURL)
        Try
            ' A play area is added for the booking screen; it is deleted in the Finally.
            Assert.True(New cRecordset().Open("INSERT INTO PlayLinkAreas (Offset, Description) VALUES (91, 'Soft Play')", False))
            ' The bookings key is pressed on the main keyboard; its list form then waits as a
            ' dialog.
            m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.ePlayLinkTimeBookings)}, 3000)
            Dim objList As frmPlayLinkBooking = m_objTill.Dialog(Of frmPlayLinkBooking)()
            ' The list's private double-click handler is called with the first booking, which
            ' opens its edit form.
            m_objTill.OnUi(Sub() GetType(frmPlayLinkBooking).GetMethod("lstBookings_OnItemDoubleClicked", NONPUBLIC).Invoke(objList, {Nothing, New RoundedListview.RoundedListviewEventArgs With {
                               .Item = CType(CType(objList.Controls.Find("lstBookings", True)(0), RoundedListview).Items(0), RoundedListview.RoundedListViewItem)}}), 3000)
            Dim objEdit As frmPlayLinkBookingAvailability = m_objTill.Dialog(Of frmPlayLinkBookingAvailability)()
            ' The edit form's private delete handler is called on the form's thread.
            m_objTill.OnUi(Sub() GetType(frmPlayLinkBookingAvailability).GetMethod("OnDelete", NONPUBLIC).Invoke(objEdit, Nothing), 3000)
            ' The delete is confirmed with Yes.
            Day.Answer(m_objTill, "Yes")
            ' The message shown must be the service's own error text.
            Assert.Equal("Booking 5 is locked", Day.Answer(m_objTill, "OK"))
        Finally
            Day.GiveBackLoyaltyService(arrWas)
            ' The function row is deleted by the ePlayLinkTimeBookings number, along with the play
            ' area.
            Assert.True(New cRecordset().Open("DELETE FROM PlayLinkAreas WHERE Offset = 91; DELETE FROM Functions WHERE FunctionNo=@p0", False, CInt(cFunctions.FunctionKey.ePlayLinkTimeBookings)))
            Call New cFunctions().RemoveCacheRec(Nothing)
            objServer.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The reservation diary's web link (eResDiaryWeb) opened while its setup download is not setup data: the setup saved
    ''' from the last good download stays as it was, and the link opens from it.
    ''' </summary>
    <Fact>
    Public Sub AResDiarySetupDownloadThatIsNotXmlLeavesTheSavedSetupToOpenFrom()
        Dim szURL As String = Nothing
        Dim objServer As System.Net.HttpListener = Day.LoopbackService("resdiary",
            Function(c, szBody)
                ' A POST gets a token; every other request gets plain text that is not setup data.
                c.Response.ContentType = "application/json"
                If c.Request.HttpMethod = "POST" Then Return "{""access_token"": ""t1"", ""expires_in"": 3600}"
                Return "Service busy"
            End Function, szURL)
        ' A new folder in the temp path, with a GUID name, so no other run uses it.
        Dim szDir As String = Path.Combine(Path.GetTempPath(), "ressetup" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(szDir)
        Dim szSetup As String = "<Restaurant><TimeZone>GMT</TimeZone><Segments><Segment><Name>All Day</Name><SegmentId>1</SegmentId>" &
                                "<Areas><Area><AreaId>3</AreaId><Description>Bar</Description></Area></Areas></Segment></Segments></Restaurant>"
        ' The setup saved from the last good download, which the link must open from.
        File.WriteAllText(szDir & "ResSetup.XML", szSetup)
        Try
            ' The table reservation interface record passed to OpenInterface.
            Dim objRec As cInterfaces.cTableResInterface = CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eTableReservation), cInterfaces.cTableResInterface)
            ' Opens the web link from szDir with szURL, where the setup download gives plain text.
            Dim objReply As cResTableInterface.cResult = New cResTableInterface(szDir, "1").OpenInterface(szDir, "C12", cInterfaces.cTableResInterface.enumReservationInterface.eResDiaryWeb, 0,
                                                                                                      szURL, "1234", "second", "app", "L1", objRec, "1")
            ' The saved setup must stay byte for byte as written.
            Assert.Equal(szSetup, File.ReadAllText(szDir & "ResSetup.XML"))
            ' The link must open with no error.
            Assert.Equal(cResTableInterface.eNumErrorState.eNoError, objReply.ErrorState)
        Finally
            objServer.Close()
            ' The folder and everything in it are deleted.
            Directory.Delete(szDir, True)
        End Try
    End Sub

    ''' <summary>
    ''' A booking moved with its bill from table 1 to table 2 on the reservation service (PARS_TS) whose fetch of the booking
    ''' fails: the move reports the error, so the booking is not taken as moved.
    ''' </summary>
    <Fact>
    Public Sub ABookingMoveWhoseBookingFetchFailsReportsTheError()
        ' The table reservation interface record passed to OpenInterface.
        Dim objRec As cInterfaces.cTableResInterface = CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eTableReservation), cInterfaces.cTableResInterface)
        Dim objInterface As New cResTableInterface(m_objTill.AppPath, "1")
        ' Opened on the till's folder with the PARS_TS interface and a loopback URL on port 9,
        ' where the test sets up no service.
        objInterface.OpenInterface(m_objTill.AppPath, "C12", cInterfaces.cTableResInterface.enumReservationInterface.PARS_TS, 0, "http://127.0.0.1:9/", "1234", "second", "app", "L1", objRec, "1")
        ' A booking with only its check id and guest name set.
        Dim objBooking As New cResTableInterface.cResult With {.ResCheckID = "B1", .GuestName = "Ann"}
        ' Moving from table 1 to table 2 must report eError.
        Assert.Equal(cResTableInterface.eNumErrorState.eError, objInterface.MoveTable(objBooking, 1, 2, 0, Nothing).ErrorState)
    End Sub

    ''' <summary>
    ''' A booking moved with its bill from table 1 to table 2 on DesignMyNight, whose venue has no table 2: nothing is sent
    ''' and the move reports the error, so the booking is not taken as moved.
    ''' </summary>
    <Fact>
    Public Sub ABookingMoveToATableTheVenueLacksReportsTheError()
        Dim objRec As cInterfaces.cTableResInterface = CType(New cInterfaces().GetInterFace(cInterfaces.eInterfaceType.eTableReservation), cInterfaces.cTableResInterface)
        Dim objInterface As New cResTableInterface(m_objTill.AppPath, "1")
        ' Opened with the DESIGNMYNIGHT interface and venue V1, whose tables have no table 2.
        objInterface.OpenInterface(m_objTill.AppPath, "C12", cInterfaces.cTableResInterface.enumReservationInterface.DESIGNMYNIGHT, 0, "http://127.0.0.1:9/", "V1", "second", "app", "V1", objRec, "1")
        Dim objBooking As New cResTableInterface.cResult With {.ResCheckID = "B1", .GuestName = "Ann"}
        ' Moving to table 2 must report eError.
        Assert.Equal(cResTableInterface.eNumErrorState.eError, objInterface.MoveTable(objBooking, 1, 2, 0, Nothing).ErrorState)
    End Sub
End Class
