''' <summary>
''' The day's till: DaySeed.sql, what a till's owner programs, loaded once on the
''' tests' till, and its keys pressed by their text through the keyboards' own presses.
''' </summary>
Friend Module Day
    Private m_bSeeded As Boolean

    ''' <summary>Seeds the till once (its caches and terminal read again) and lays the sales screen out from the seeded keyboards.</summary>
    Friend Sub Seed(ByVal objTill As TillFixture)
        If m_bSeeded Then Return
        m_bSeeded = True
        Assert.True(New cRecordset().Execute(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DaySeed.sql"))))
        For Each objType As Type In gblOptions.arrDataBaseTypes
            CType(Activator.CreateInstance(objType), cRecordset).RemoveCacheRec(Nothing)
        Next
        Dim objTerminal As New cTerminalConfig
        objTerminal.Find(String.Empty, True)
        objTerminal.LoadEcrRec(objTill.AppPath, gblOptions.cThisECR)
        objTerminal.Close()
        SalesScreen(objTill)
    End Sub

    ''' <summary>The terminal's row given yesterday's business day (a day that has ended), and the terminal read from it again.</summary>
    Friend Sub BusinessDayYesterday(ByVal objTill As TillFixture)
        Dim objTerminal As New cTerminalConfig
        objTerminal.Find(String.Empty, False)
        objTerminal.Edit()
        objTerminal.SetFields("BusinessDay", Date.Today.AddDays(-1))
        Assert.True(objTerminal.Update())
        objTerminal.LoadEcrRec(objTill.AppPath, gblOptions.cThisECR)
        objTerminal.Close()
    End Sub

    ''' <summary>Lays the sales screen out as the main menu's Sales option does (a test before may have left another mode).</summary>
    Friend Sub SalesScreen(ByVal objTill As TillFixture)
        objTill.OnUi(Sub()
                         objTill.Engine.CurrentMode = eMode.eSalesMode
                         objTill.Engine.SafeDoLayout(eMode.eMenu, gblOptions.objCurrentTransaction)
                     End Sub)
    End Sub

    ''' <summary>
    ''' Seeds the till and signs clerk 1 on by number when clerk 1 is not on, on the sales screen; a sale
    ''' left open on the clerk (by a test before) is paid off exactly, so the test's sale is its own.
    ''' </summary>
    Friend Sub SignedOn(ByVal objTill As TillFixture)
        Seed(objTill)
        SalesScreen(objTill)
        If gblOptions.objCurrentClerk Is Nothing OrElse gblOptions.objCurrentClerk.ClerkID <> 1 Then
            Keypad(objTill, "1")
            Press(objTill, "FunctionBar", "Clerk Logon")
        End If
        ' A clerk signed off with no sale gets back a sale holding only its Stored By line, which a zero balance can't pay:
        ' a tea goes on it, to be paid off with it.
        If gblOptions.objCurrentTransaction IsNot Nothing AndAlso gblOptions.objCurrentTransaction.AllTransItemsCount = 0 AndAlso
            Not Journal(objTill).StartsWith(" = ") Then Press(objTill, "MainKeyboard", "Tea")
        If gblOptions.objCurrentTransaction IsNot Nothing AndAlso gblOptions.objCurrentTransaction.TotalToPay() <> 0 Then PayCash(objTill, String.Empty)
    End Sub

    ''' <summary>Presses the key showing szText on keyboard szControl; False while a dialog it opened is open.</summary>
    Friend Function Press(ByVal objTill As TillFixture, ByVal szControl As String, ByVal szText As String, Optional ByVal iTimeOutMs As Integer = 20000) As Boolean
        Dim objKeyboard As KeyboardControl = CType(objTill.Ctl(szControl), KeyboardControl)
        Dim objKey As KeyboardControl.cButton = Nothing
        objTill.OnUi(Sub() objKey = objKeyboard.GetKeys(objKeyboard.CurrentPage).Values.Cast(Of KeyboardControl.cButton).FirstOrDefault(Function(k) k.KeyText = szText))
        Assert.True(objKey IsNot Nothing, "no key " & szText & " on " & szControl)
        Return objTill.Press(objKeyboard, objKey, iTimeOutMs)
    End Function

    Friend Sub Keypad(ByVal objTill As TillFixture, ByVal szDigits As String)
        For Each chDigit As Char In szDigits
            Press(objTill, "NumericKeyboard", chDigit)
        Next
    End Sub

    ''' <summary>
    ''' The prompt of the message box or entry on show (frmMsgBox, frmClerkEntry, frmEntry ...) whose keypad has
    ''' the first of szKeys (a popup another test left open has other keys), answered by pressing its keys szKeys.
    ''' </summary>
    Friend Function Answer(ByVal objTill As TillFixture, ByVal ParamArray szKeys() As String) As String
        Dim szPrompt As String = Nothing
        Dim objPad As Keypad = Popup(objTill, If(szKeys.Length > 0, szKeys(0), Nothing), 15000, szPrompt)
        For Each szKey As String In szKeys
            Dim objKey As Keypad.Keypadkey = objPad.GetKeys().Values.Cast(Of Keypad.Keypadkey).First(Function(k) k.Text = szKey)
            objTill.Press(objPad, objKey, 3000)
        Next
        Return szPrompt
    End Function

    ''' <summary>Answers with its key szKey each popup that shows one (a report's warnings, one after another); how many.</summary>
    Friend Function AnswerEach(ByVal objTill As TillFixture, ByVal szKey As String) As Integer
        Dim iAnswered As Integer = 0
        Do
            Dim objPad As Keypad = Popup(objTill, szKey, If(iAnswered = 0, 15000, 2000), Nothing)
            If objPad Is Nothing Then Return iAnswered
            objTill.Press(objPad, objPad.GetKeys().Values.Cast(Of Keypad.Keypadkey).First(Function(k) k.Text = szKey), 3000)
            iAnswered += 1
        Loop
    End Function

    ''' <summary>The keypad of the latest popup on show with a key szKey (any key when Nothing), waited for up to iWaitMs; its prompt in szPrompt.</summary>
    Private Function Popup(ByVal objTill As TillFixture, ByVal szKey As String, ByVal iWaitMs As Integer, ByRef szPrompt As String) As Keypad
        Dim objPad As Keypad = Nothing
        Dim szFound As String = Nothing
        Dim dtStop As Date = Date.Now.AddMilliseconds(iWaitMs)
        Do
            objTill.OnUi(Sub()
                             For Each objForm As frmPopupBase In Application.OpenForms.OfType(Of frmPopupBase).Where(Function(f) f.Visible AndAlso Not f.IsDisposed).Reverse()
                                 Dim objFound As Keypad = objForm.Controls.Find("KeyPadControl1", True).OfType(Of Keypad).FirstOrDefault()
                                 If objFound Is Nothing OrElse (szKey IsNot Nothing AndAlso Not objFound.GetKeys().Values.Cast(Of Keypad.Keypadkey).Any(Function(k) k.Text = szKey)) Then Continue For
                                 szFound = objForm.Prompt
                                 objPad = objFound
                                 Exit For
                             Next
                         End Sub)
            If objPad IsNot Nothing OrElse Date.Now > dtStop Then Exit Do
            Thread.Sleep(200)
        Loop
        szPrompt = szFound
        Return objPad
    End Function

    ''' <summary>Touches line iLine (from 0) of a journal as a click on it does (below its lines, its empty area): the line is selected and the engine told.</summary>
    Friend Sub TouchLine(ByVal objTill As TillFixture, ByVal iLine As Integer, Optional ByVal szJournal As String = "CustomJournal1")
        Const NONPUBLIC As System.Reflection.BindingFlags = System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance
        Dim objJournal As CustomJournal = CType(objTill.Ctl(szJournal), CustomJournal)
        objTill.OnUi(Sub()
                         Dim objArea As Rectangle = CType(GetType(CustomJournal).GetProperty("LinesArea", NONPUBLIC).GetValue(objJournal), Rectangle)
                         Dim iHeight As Integer = CInt(GetType(CustomJournal).GetProperty("LineHeight", NONPUBLIC).GetValue(objJournal))
                         GetType(CustomJournal).GetMethod("OnMouseClick", NONPUBLIC).Invoke(objJournal, {New MouseEventArgs(MouseButtons.Left, 1, objArea.Left + 5, objArea.Top + iLine * iHeight + iHeight \ 2, 0)})
                     End Sub)
    End Sub

    ''' <summary>
    ''' Splits the table on screen (Coffee and Tea) into two bills with Split Bill: the table's lines stay on their bill beside a new,
    ''' empty one, Tea goes over to it (all chosen, Coffee taken off) and is finalised, to be paid first.
    ''' </summary>
    Friend Sub SplitTeaOff(ByVal objTill As TillFixture)
        Assert.False(Press(objTill, "FunctionBar", "Split Bill", 3000))
        Answer(objTill, "2", "Enter")
        ' The split screen fills its journals once it shows: the full one is the one that has the table's lines.
        WaitFor(objTill, "Journal1")
        Dim szFull As String = "Journal0"
        For iTry As Integer = 1 To 150
            If CType(objTill.Ctl("Journal1"), CustomJournal).ItemCount > 0 Then szFull = "Journal1"
            If szFull = "Journal1" OrElse CType(objTill.Ctl("Journal0"), CustomJournal).ItemCount > 0 Then Exit For
            Thread.Sleep(200)
        Next
        Dim szNew As String = If(szFull = "Journal1", "Journal0", "Journal1")
        JournalKey(objTill, szFull, "Select All")
        TouchLine(objTill, 0, szFull)
        TouchLine(objTill, 9, szNew)
        JournalKey(objTill, szNew, "Finalise")
        Assert.StartsWith("Tea 1.80", Journal(objTill))
    End Sub

    ''' <summary>The first of the calls a loopback service took that starts with szStart, once the till has made it (up to iSeconds); empty when none came.</summary>
    Friend Function CallTo(ByVal arrCalls As IEnumerable(Of String), ByVal szStart As String, ByVal iSeconds As Integer) As String
        Dim dtUntil As Date = Date.Now.AddSeconds(iSeconds)
        Do While Date.Now < dtUntil
            For Each szCall As String In arrCalls
                If szCall.StartsWith(szStart) Then Return szCall
            Next
            Thread.Sleep(200)
        Loop
        Return String.Empty
    End Function

    ''' <summary>A control of the till once it shows (up to 30 seconds).</summary>
    Private Function WaitFor(ByVal objTill As TillFixture, ByVal szName As String) As Control
        For iTry As Integer = 1 To 150
            If objTill.Ctl(szName) IsNot Nothing Then Exit For
            Thread.Sleep(200)
        Next
        Return objTill.Ctl(szName)
    End Function

    ''' <summary>Presses a key under a journal (a split bill's Finalise, Select All ...) as a click on it does.</summary>
    Private Sub JournalKey(ByVal objTill As TillFixture, ByVal szJournal As String, ByVal szKey As String)
        Const NONPUBLIC As System.Reflection.BindingFlags = System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance
        Dim objJournal As CustomJournal = CType(objTill.Ctl(szJournal), CustomJournal)
        objTill.OnUi(Sub()
                         Dim objRect As Rectangle = CType(GetType(CustomJournal).GetMethod("FooterKeyRects", NONPUBLIC).Invoke(objJournal, Nothing), IEnumerable).Cast(Of KeyValuePair(Of Object, Rectangle)) _
                             .First(Function(p) Not TypeOf p.Key Is String AndAlso CStr(p.Key.m_szText) = szKey).Value
                         GetType(CustomJournal).GetMethod("OnMouseClick", NONPUBLIC).Invoke(objJournal, {New MouseEventArgs(MouseButtons.Left, 1, objRect.Left + 2, objRect.Top + 2, 0)})
                     End Sub)
    End Sub

    ''' <summary>
    ''' The table plan's key pressed with a plan (level 1, the one the key shows) holding table lTableNo, and the table picked on it once
    ''' the plan shows its track, as a touch picks it; the floor plan level the key keeps on the terminal, for ClosePlan to give back.
    ''' </summary>
    Friend Function ShowPlan(ByVal objTill As TillFixture, ByVal lTableNo As Long) As Integer
        Dim iLevel As Integer = gblOptions.cThisECR.DefaultFloorPlanLevel
        Assert.True(New cRecordset().Open("INSERT INTO TablePlanHead (LevelNo, Description, ScreenHeight, ScreenWidth) VALUES (1, 'Floor', 600, 800); " &
                                          "INSERT INTO TablePlanDet (LevelNo, TableNo, Description, xPos, yPos, Width, Height, SeatsAccross, SeatsDown) VALUES (1, @p0, 'T', 50, 50, 100, 100, 1, 1)", False, lTableNo))
        gblOptions.cThisECR.DefaultFloorPlanLevel = 0
        objTill.Press(objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = objTill.AddFunction(cFunctions.FunctionKey.eTablePlan)})
        Dim objPlan As TablePlan = CType(objTill.Ctl("TablePlan1"), TablePlan)
        For iTry As Integer = 1 To 100
            Dim bShown As Boolean = False
            objTill.OnUi(Sub()
                             Dim objTable As TablePlanDetRec = objPlan.Table(1, lTableNo, 0)
                             bShown = objTable IsNot Nothing AndAlso objTable.StatusInfo.Cast(Of cTablePlanStatusInfo).Any(Function(o) o.FileName.Length > 0)
                             If bShown Then objPlan.SelectedTableNo(lTableNo)
                         End Sub)
            If bShown Then Exit For
            Thread.Sleep(200)
        Next
        Assert.NotNull(objPlan.SelectedTable)
        Return iLevel
    End Function

    ''' <summary>The plan taken away, the sales screen back, and the terminal's floor plan level given back.</summary>
    Friend Sub ClosePlan(ByVal objTill As TillFixture, ByVal iLevel As Integer)
        Assert.True(New cRecordset().Execute("DELETE FROM TablePlanDet WHERE LevelNo = 1; DELETE FROM TablePlanHead WHERE LevelNo = 1"))
        gblOptions.cThisECR.DefaultFloorPlanLevel = iLevel
        SalesScreen(objTill)
    End Sub

    ''' <summary>Tenders szPence of cash on the payment screen's subtotal; the sale is paid and stored.</summary>
    Friend Sub PayCash(ByVal objTill As TillFixture, ByVal szPence As String)
        Press(objTill, "FunctionBar", "Payment Screen")
        Keypad(objTill, szPence)
        Press(objTill, "FunctionBar", "Cash")
    End Sub

    Private m_objPrinter As LoopbackPrinter

    ''' <summary>The receipt printer, listening on loopback; the printer record points at it.</summary>
    Friend Function Printer() As LoopbackPrinter
        If m_objPrinter Is Nothing Then m_objPrinter = New LoopbackPrinter
        Return m_objPrinter
    End Function

    ''' <summary>Runs the main menu's option eOption as its menu pad does.</summary>
    Friend Sub Menu(ByVal objTill As TillFixture, ByVal eOption As eNumMainMenuOptions)
        objTill.OnUi(Sub() GetType(frmBase).GetMethod("HandleMenuSelection", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance).Invoke(
                             objTill.Form, {eOption, gblOptions.objCurrentTransaction}))
    End Sub

    ''' <summary>The journal's lines as "description value" (" voided" after a corrected one), then " = " and its subtotal.</summary>
    Friend Function Journal(ByVal objTill As TillFixture) As String
        Dim objJournal As CustomJournal = CType(objTill.Ctl("CustomJournal1"), CustomJournal)
        Dim szLines As String = Nothing
        objTill.OnUi(Sub() szLines = String.Join("; ", objJournal.Items.Cast(Of CustomJournal.CJournalItem).Select(
            Function(o) o.Description & " " & o.Items.Values.Cast(Of CustomJournal.CJournalItem.cItem).Where(Function(i) Not i.ErrorCorrected).Sum(Function(i) Val(i.Value)).ToString("0.00") &
                        If(o.Items.Values.Cast(Of CustomJournal.CJournalItem.cItem).All(Function(i) i.ErrorCorrected), " voided", ""))) &
                                     " = " & objJournal.SubTotal.ToString("0.00"))
        Return szLines
    End Function

    ''' <summary>The loyalty web service options (company C12, location L1, 10 s) pointed at szURL; what they held, for GiveBackLoyaltyService.</summary>
    Friend Function LoyaltyService(ByVal szURL As String) As Object()
        Dim objOptions As cOptionsRec = cGlobalOptions.GetOption
        Dim arrWas() As Object = {objOptions.CompanyCode, objOptions.LocationCode, objOptions.LoyaltyWebServiceURL, objOptions.LoyaltyWebServiceTimeout}
        objOptions.CompanyCode = "C12" : objOptions.LocationCode = "L1" : objOptions.LoyaltyWebServiceURL = szURL : objOptions.LoyaltyWebServiceTimeout = 10
        Return arrWas
    End Function

    Friend Sub GiveBackLoyaltyService(ByVal arrWas() As Object)
        Dim objOptions As cOptionsRec = cGlobalOptions.GetOption
        objOptions.CompanyCode = CStr(arrWas(0)) : objOptions.LocationCode = CStr(arrWas(1)) : objOptions.LoyaltyWebServiceURL = CStr(arrWas(2)) : objOptions.LoyaltyWebServiceTimeout = CInt(arrWas(3))
    End Sub

    ''' <summary>
    ''' An HTTP service on 127.0.0.1, on a free port under /szPath/ (its URL in szURL): each request is answered by fnAnswer
    ''' from the request and its body, as XML unless fnAnswer sets the content type or status.
    ''' </summary>
    Friend Function LoopbackService(ByVal szPath As String, ByVal fnAnswer As Func(Of Net.HttpListenerContext, String, String), Optional ByRef szURL As String = Nothing) As Net.HttpListener
        Dim objFree As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        objFree.Start()
        szURL = "http://127.0.0.1:" & CType(objFree.LocalEndpoint, Net.IPEndPoint).Port & "/" & szPath & "/"
        objFree.Stop()
        Dim objServer As New Net.HttpListener
        objServer.Prefixes.Add(szURL)
        objServer.Start()
        Dim objThread As New Thread(
            Sub()
                While objServer.IsListening
                    Try
                        Dim c As Net.HttpListenerContext = objServer.GetContext()
                        c.Response.ContentType = "text/xml; charset=utf-8"
                        Dim arrBytes As Byte() = Text.Encoding.UTF8.GetBytes(fnAnswer(c, New StreamReader(c.Request.InputStream).ReadToEnd()))
                        c.Response.OutputStream.Write(arrBytes, 0, arrBytes.Length)
                        c.Response.Close()
                    Catch ex As ObjectDisposedException
                        ' Closed: Mono's IsListening stays True after Close, so the loop ends here.
                        Exit While
                    Catch ex As Exception
                    End Try
                End While
            End Sub) With {.IsBackground = True}
        objThread.Start()
        Return objServer
    End Function

    ''' <summary>The SOAP action a request asks for (the last part of its SOAPAction header; empty when it has none).</summary>
    Friend Function SoapAction(ByVal objRequest As Net.HttpListenerRequest) As String
        Dim szAction As String = (objRequest.Headers("SOAPAction") & "").Trim(""""c)
        Return szAction.Substring(szAction.LastIndexOf("/"c) + 1)
    End Function

    ''' <summary>The SOAP answer to szAction in szNamespace, its result holding szResult.</summary>
    Friend Function SoapResponse(ByVal szAction As String, ByVal szNamespace As String, ByVal szResult As String) As String
        Return "<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body><" & szAction & "Response xmlns=""" & szNamespace & """><" &
               szAction & "Result>" & szResult & "</" & szAction & "Result></" & szAction & "Response></soap:Body></soap:Envelope>"
    End Function

    ''' <summary>The comms service on a loopback address, and terminal iEcrNo (the master when asked) in the terminal file there.</summary>
    Friend Function StartService(ByVal objTill As TillFixture, ByVal iEcrNo As Integer, ByVal bMaster As Boolean) As Net.Sockets.TcpListener
        Dim objService As Net.Sockets.TcpListener = Nothing
        Dim objRandom As New Random
        Do While objService Is Nothing
            Try
                objService = CommsService.CommsService.Start(objTill.AppPath, "127." & objRandom.Next(1, 255) & "." & objRandom.Next(1, 255) & "." & objRandom.Next(2, 255), CommsService.CommsService.SERVICE_PORT)
            Catch ex As Net.Sockets.SocketException
            End Try
        Loop
        Dim objIRC As New cIRCFile
        objIRC.Find(iEcrNo, False)
        objIRC.AddNew()
        objIRC.SetFields("EcrNo", iEcrNo)
        objIRC.SetFields("Description", "Till")
        objIRC.SetFields("IpAddress", CType(objService.LocalEndpoint, Net.IPEndPoint).Address.ToString())
        objIRC.SetFields("EcrOnLine", True)
        objIRC.SetFields("IsMaster", bMaster)
        objIRC.SetFields("Location", 0)
        objIRC.SetFields("VLanNo", gblOptions.cThisECR.VLan)
        Assert.True(objIRC.Update())
        objIRC.Close()
        objIRC.RemoveCacheRec(Nothing)
        Return objService
    End Function

    Friend Sub StopService(ByVal objService As Net.Sockets.TcpListener, ByVal iEcrNo As Integer)
        objService.Stop()
        Dim objIRC As New cIRCFile
        objIRC.RemoveTerminal(iEcrNo)
    End Sub
End Module

''' <summary>
''' A receipt printer on this machine: port 9100, the raw printing port the till always connects to, at a
''' loopback address that is free here; the receipt printer's record is pointed at it. It keeps what it is sent.
''' </summary>
Friend Class LoopbackPrinter
    Private ReadOnly m_objListener As Net.Sockets.TcpListener
    Private ReadOnly m_objReceived As New Text.StringBuilder

    Public Sub New()
        Dim objRandom As New Random
        Do
            Dim szAddress As String = "127." & objRandom.Next(1, 255) & "." & objRandom.Next(1, 255) & "." & objRandom.Next(2, 255)
            Try
                m_objListener = New Net.Sockets.TcpListener(Net.IPAddress.Parse(szAddress), 9100)
                m_objListener.Start()
                Exit Do
            Catch ex As Net.Sockets.SocketException
            End Try
        Loop
        Dim objThread As New Thread(Sub()
                                        Do
                                            Using objClient As Net.Sockets.TcpClient = m_objListener.AcceptTcpClient()
                                                Dim szText As String = New StreamReader(objClient.GetStream(), Text.Encoding.GetEncoding(28591)).ReadToEnd()
                                                SyncLock m_objReceived
                                                    m_objReceived.Append(szText)
                                                End SyncLock
                                            End Using
                                        Loop
                                    End Sub) With {.IsBackground = True}
        objThread.Start()
        Dim objPrinters As New cPrinters
        Assert.True(objPrinters.Open("SELECT * FROM Printers WHERE PrinterNo=@p0", False, 1))
        objPrinters.Edit()
        objPrinters.SetFields("IPAddress", CType(m_objListener.LocalEndpoint, Net.IPEndPoint).Address.ToString())
        Assert.True(objPrinters.Update())
        objPrinters.Close()
        objPrinters.RemoveCacheRec(Nothing)
    End Sub

    ''' <summary>What the printer has received since the last call, once it holds szLast (or 20 seconds have passed).</summary>
    Public Function Received(ByVal szLast As String) As String
        Dim dtStop As Date = Date.Now.AddSeconds(20)
        Do
            SyncLock m_objReceived
                Dim szText As String = m_objReceived.ToString()
                If szText.Contains(szLast) OrElse Date.Now > dtStop Then
                    m_objReceived.Clear()
                    Return szText
                End If
            End SyncLock
            Thread.Sleep(200)
        Loop
    End Function
End Class
