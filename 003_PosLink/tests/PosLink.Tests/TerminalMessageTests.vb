''' <summary>
''' Terminal messages: what another till sends over loopback UDP (cEposEngine.RunUDPJob,
''' as the other till's record) reaches this till's UDP server and is acted on.
''' </summary>
<Collection("Till")>
Public Class TerminalMessageTests
    Private ReadOnly m_objTill As TillFixture
    Private ReadOnly m_objOtherTill As New cECRRec With {.EcrNo = 2, .Description = "Other Till", .IPAddress = "127.0.0.1"}

    Public Sub New(ByVal objTill As TillFixture)
        m_objTill = objTill
        ' The till under test as the other tills know it: at this machine's loopback address.
        Call New cIRCFile().SaveEcrRec(New cECRRec With {.EcrNo = 1, .Description = "Till", .IPAddress = "127.0.0.1"}, True)
    End Sub

    <Fact>
    Public Sub HelpCallFromAnotherTillIsShownUntilItIsCancelled()
        Send(m_objOtherTill, EposComms.cUDPSender.eIRCJobTypes.eHelpCall, String.Join(vbLf, "G-11", "Request From Terminal 2", "Assistance Required", "0", "False", "0"))
        Assert.True(WaitFor(Function() HelpAlertShown("Request From Terminal 2")))
        Send(m_objOtherTill, EposComms.cUDPSender.eIRCJobTypes.eHelpCallCancel, "G-11" & vbLf)
        Assert.True(WaitFor(Function() Not HelpAlertShown("Request From Terminal 2")))
    End Sub

    ' Two tills call for help and the first cancels while the second's alert is open over its
    ' own: the screen open under both (a message box, answered meanwhile) gets its turn back.
    <Fact>
    Public Sub HelpCallsCancelledOutOfTurnGiveTheScreenUnderThemItsTurnBack()
        Dim objAnswered As New ManualResetEvent(False)
        m_objTill.OnUi(Sub()
                           m_objTill.Engine.SafeShowMsgBox("Till", "Under The Alerts", 0)
                           objAnswered.Set()
                       End Sub, 500)
        Receive(m_objOtherTill, EposComms.cUDPSender.eIRCJobTypes.eHelpCall, String.Join(vbLf, "G-21", "Request From Terminal 2", "Assistance Required", "0", "False", "0"))
        Receive(New cECRRec With {.EcrNo = 3}, EposComms.cUDPSender.eIRCJobTypes.eHelpCall, String.Join(vbLf, "G-22", "Request From Terminal 3", "Assistance Required", "0", "False", "0"))
        Assert.True(WaitFor(Function() HelpAlertShown("Request From Terminal 3")))
        Dim objBox As frmMsgBox = m_objTill.Dialog(Of frmMsgBox)()
        m_objTill.OnUi(Sub() objBox.CloseForm(DialogResult.OK))
        Receive(m_objOtherTill, EposComms.cUDPSender.eIRCJobTypes.eHelpCallCancel, "G-21" & vbLf)
        Receive(m_objOtherTill, EposComms.cUDPSender.eIRCJobTypes.eHelpCallCancel, "G-22" & vbLf)
        Assert.True(objAnswered.WaitOne(15000))
    End Sub

    <Fact>
    Public Sub StockSoldOnAnotherTillIsDeductedHereButThisTillsOwnIsNotDeductedTwice()
        Dim objStock As New cPluStockRec With {.m_lOffset = 9101, .m_eType = cPluStockRec.eNumCountDownType.ePLu, .m_bEnablePluCountdown = True, .PluCountDownQty = 10}
        objStock.SetDate(Date.Now)
        Call New cPluStock().UpdateRec(objStock)
        ' This till's own sale comes back to it first (already deducted when sold), then another till's.
        Send(gblOptions.cThisECR, EposComms.cUDPSender.eIRCJobTypes.PluStockUpdate, StockUpdate(5))
        Send(m_objOtherTill, EposComms.cUDPSender.eIRCJobTypes.PluStockUpdate, StockUpdate(2))
        Assert.True(WaitFor(Function() New cPluStock().GetStockRec(cPluStockRec.eNumCountDownType.ePLu, 9101).PluCountDownQty <> 10))
        Assert.Equal(8.0, New cPluStock().GetStockRec(cPluStockRec.eNumCountDownType.ePLu, 9101).PluCountDownQty)
    End Sub

    ' Another till disables Latte (PLU 105): its key here is drawn disabled and refused; the enable job gives it back.
    <Fact>
    Public Sub AnItemDisabledFromAnotherTillIsRefusedHereUntilItIsEnabledAgain()
        Day.SignedOn(m_objTill)
        Receive(m_objOtherTill, EposComms.cUDPSender.eIRCJobTypes.DisableEnableItem, ItemJob(EnumPluSelectMode.DisableItem))
        Assert.True(LatteDisabled())
        Assert.False(Day.Press(m_objTill, "MainKeyboard", "Latte", 3000))
        Assert.Equal("105 - Latte" & vbNewLine & "Disabled", Day.Answer(m_objTill, "OK"))
        Receive(m_objOtherTill, EposComms.cUDPSender.eIRCJobTypes.DisableEnableItem, ItemJob(EnumPluSelectMode.EnableItem))
        Assert.False(LatteDisabled())
    End Sub

    ' Another till disables happy hour (a timed event: Select Price Level, level 2, all day) for the business day, then enables
    ' it again, during a sale here: the enable job clears the day here too, so the next sale's latte sells at happy hour.
    <Fact>
    Public Sub ATimedEventEnabledFromAnotherTillPricesTheNextSaleHere()
        Day.SignedOn(m_objTill)
        Assert.True(New cRecordset().Open("INSERT INTO TimedEvents (EventNo, EventType, Description, Offset1, Offset2, StartTime, EndTime) VALUES (2, @p0, 'Happy Hour', 2, 0, @p1, @p2)",
                                          False, CInt(cTimedEventRec.eEventTypes.SelectPriceLevel), Date.Today, Date.Today.AddDays(1).AddSeconds(-1)))
        Call New cTimedEvent().RemoveCacheRec(Nothing)
        Dim dtDay As Date = gblOptions.cThisECR.BusinessDate
        Try
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            Receive(m_objOtherTill, EposComms.cUDPSender.eIRCJobTypes.eToggleTimedEvent, String.Join(vbLf, 2, 1, dtDay.Day, dtDay.Month, dtDay.Year))
            Receive(m_objOtherTill, EposComms.cUDPSender.eIRCJobTypes.eToggleTimedEvent, String.Join(vbLf, 2, 0, dtDay.Day, dtDay.Month, dtDay.Year))
            Day.PayCash(m_objTill, String.Empty)
            Day.Press(m_objTill, "MainKeyboard", "Latte")
            Day.Press(m_objTill, "MainKeyboard", "Oat Milk")
            Assert.Equal("Latte 2.40; Oat Milk 0.30 = 2.70", Day.Journal(m_objTill))
            ' Disabled again, so the sale after this one starts at level 1.
            Receive(m_objOtherTill, EposComms.cUDPSender.eIRCJobTypes.eToggleTimedEvent, String.Join(vbLf, 2, 1, dtDay.Day, dtDay.Month, dtDay.Year))
            Day.PayCash(m_objTill, String.Empty)
        Finally
            Assert.True(New cRecordset().Execute("DELETE FROM TimedEvents WHERE EventNo = 2"))
            Call New cTimedEvent().RemoveCacheRec(Nothing)
        End Try
    End Sub

    ' This till's start marked every other till off line; till 2 starts and says so (BroadCastOnLine's job, sent without
    ' data as it sends it): till 2 is on line here, and program send and program get list it.
    <Fact>
    Public Sub AnotherTillsStartPutsItOnLineForProgramSendAndGet()
        Day.SignedOn(m_objTill)
        Try
            Send(m_objOtherTill, EposComms.cUDPSender.eIRCJobTypes.BroadCast, String.Empty)
            Assert.True(WaitFor(Function() New cIRCFile().GetAllIRCCache(True).ContainsKey(2L)))
            ' Each key's dialog is read, then closed (a message box in its place too).
            For Each eKey As KeyboardControl.cButton.enumKeyTypes In {KeyboardControl.cButton.enumKeyTypes.SendDataToPOS, KeyboardControl.cButton.enumKeyTypes.GetDataFromPOS}
                m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = eKey, .KeyOffset = cProgramItems.enumProgramOptions.PLU}, 3000)
                Dim objDialog As frmPopupBase = m_objTill.Dialog(Of frmPopupBase)()
                Dim arrLists() As Control = objDialog.Controls.Find("RoundedListview1", True)
                m_objTill.OnUi(Sub() objDialog.CloseForm(DialogResult.Cancel))
                Assert.True(m_objTill.Closed(objDialog))
                Assert.Contains(2, CType(Assert.Single(arrLists), RoundedListview).GetItems().Cast(Of RoundedListview.RoundedListViewItem).Select(Function(i) CInt(i.ItemData)))
            Next
        Finally
            Call New cIRCFile().RemoveTerminal(2)
        End Try
    End Sub

    ''' <summary>The job's data for PLU 105: the mode, the offset, the countdown kind (a PLU).</summary>
    Private Shared Function ItemJob(ByVal eMode As EnumPluSelectMode) As String
        Return String.Join(vbLf, CInt(eMode), 105, CInt(cPluStockRec.eNumCountDownType.ePLu))
    End Function

    Private Function LatteDisabled() As Boolean
        Dim objKeyboard As KeyboardControl = CType(m_objTill.Ctl("MainKeyboard"), KeyboardControl)
        Dim bDisabled As Boolean
        m_objTill.OnUi(Sub() bDisabled = objKeyboard.GetKeys(1).Values.Cast(Of KeyboardControl.cButton).First(Function(k) k.KeyText = "Latte").KeyDisabled)
        Return bDisabled
    End Function

    ''' <summary>A sale's deduction of PLU 9101 as cDeductThread sends it.</summary>
    Private Shared Function StockUpdate(ByVal dQty As Double) As String
        Dim dtNow As Date = Date.Now
        Return EposComms.cUDPSender.FormatSetPLUStockData(4, 9101, dQty, True, False, 0, 0, dtNow.Day, dtNow.Month, dtNow.Year, dtNow.Hour, dtNow.Minute, dtNow.Second, False)
    End Function

    ''' <summary>The job sent from objFrom to the tills it knows, one by one (no broadcast).</summary>
    Private Shared Sub Send(ByVal objFrom As cECRRec, ByVal eJob As EposComms.cUDPSender.eIRCJobTypes, ByVal szData As String)
        cEposEngine.RunUDPJob(gblOptions.szAppPath, eJob, szData, objFrom, True, False)
    End Sub

    ''' <summary>
    ''' The job as this till's UDP server hands a packet from objFrom on (on its own thread), so no
    ''' other till on this machine's port takes it.
    ''' </summary>
    Private Sub Receive(ByVal objFrom As cECRRec, ByVal eJob As EposComms.cUDPSender.eIRCJobTypes, ByVal szData As String)
        Dim objPacket As New EposComms.cUDPDataBuffer2
        objPacket.AddData(New EposComms.cUDPDataBuffer2(eJob, szData, objFrom).ToBytes())
        Dim objServer As New Thread(Sub() m_objTill.Engine.HandleUDPPacket(gblOptions.objCurrentTransaction, objPacket, New Net.IPEndPoint(Net.IPAddress.Loopback, 11000)))
        objServer.Start()
        objServer.Join()
    End Sub

    Private Function HelpAlertShown(ByVal szPrompt As String) As Boolean
        Dim bShown As Boolean
        m_objTill.OnUi(Sub() bShown = Application.OpenForms.OfType(Of frmHelpCall)().Any(Function(f) f.Prompt = szPrompt))
        Return bShown
    End Function

    Private Shared Function WaitFor(ByVal fnDone As Func(Of Boolean)) As Boolean
        Dim dtStop As Date = Date.Now.AddSeconds(15)
        Do Until fnDone()
            If Date.Now > dtStop Then Return False
            Thread.Sleep(200)
        Loop
        Return True
    End Function
End Class
