''' <summary>
''' End of day through its key on a site whose day is closed by hand (ManualEOD.txt), with the site's comms
''' service (stubs/CommsService) beside the till on a loopback address that the terminal file gives this till.
''' </summary>
<Collection("Till")>
Public Class EndOfDayTests
    Private ReadOnly m_objTill As TillFixture
    ' The master's service, and the settings StartMaster gives back.
    Private m_objMaster As Net.Sockets.TcpListener
    Private m_bFloat As Boolean

    Public Sub New(ByVal objTill As TillFixture)
        m_objTill = objTill
        Day.SignedOn(objTill)
    End Sub

    <Fact>
    Public Sub EndOfDayKeyClosesYesterday()
        Dim dtYesterday As Date = Date.Today.AddDays(-1)
        ' A cake sold just before is in the day closed (its sales history), and once every sales file is posted not in today's.
        Day.Press(m_objTill, "MainKeyboard", "Cake")
        Day.PayCash(m_objTill, String.Empty)
        Assert.Equal("EOD Complete For " & dtYesterday.ToString("dd/MM/yy"), CloseDay(0))
        Assert.Equal(Date.Today, gblOptions.cThisECR.BusinessDate.Date)
        Assert.NotEmpty(Directory.GetFiles(m_objTill.AppPath & "SalesDataToSend", dtYesterday.ToString("yyyyMMdd") & "*"))
        Assert.Matches("(?m)^" & CInt(cReportTotals.eNumReports.Plu) & "\x1F\d+\x1F103\x1F", File.ReadAllText(m_objTill.AppPath & "SalesHistory\" & dtYesterday.ToString("yyyyMMdd") & ".txt"))
        Assert.Equal(0, cEposEngine.WaitForPendingSalesWrite(30))
        Assert.Equal(0D, New cReportTotals().GetSalesTotal(-1, cReportTotals.eNumReports.Plu, 103, -1, -1, 1))
    End Sub

    <Fact>
    Public Sub TableOpensStoresAndIsPaidOffThroughTheMastersService()
        StartMaster()
        Dim objTracks As New cTrackingMaster
        Try
            Day.Keypad(m_objTill, "8")
            Day.Press(m_objTill, "FunctionBar", "Open Table")
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "FunctionBar", "Store")
            ' The master's row (a till's own store marks its row LocalTrack), its sale stored with it.
            objTracks.Open("SELECT * FROM TrackingMaster WHERE Offset=@p0 AND TrackType=@p1 AND LocalTrack=0", True, 8, CInt(cTransaction.eTrackType.ekTable))
            Assert.Equal(1L, objTracks.LongValue("ItemCount"))
            Dim szTrack As String = objTracks.StringValue("TrackFileName")
            objTracks.Close()

            Day.Keypad(m_objTill, "8")
            Day.Press(m_objTill, "FunctionBar", "Open Table")
            Assert.StartsWith("Coffee 2.50", Day.Journal(m_objTill))
            Dim iStored As Integer = Directory.GetFiles(m_objTill.AppPath & "TodaysTransactions").Length
            Day.PayCash(m_objTill, String.Empty)
            ' Paid off on the master: its row and file gone, the sale stored, a new sale on screen; table 8 opens empty.
            Assert.False(objTracks.FindTrack(False, szTrack, True, False).m_bFound)
            objTracks.Close()
            Assert.False(File.Exists(m_objTill.AppPath & "TRACKS\" & szTrack & ".Bin"))
            Assert.Equal(iStored + 1, Directory.GetFiles(m_objTill.AppPath & "TodaysTransactions").Length)
            Assert.NotEqual(cTransaction.eTrackType.ekTable, gblOptions.objCurrentTransaction.TrackType)
            Day.Keypad(m_objTill, "8")
            Day.Press(m_objTill, "FunctionBar", "Open Table")
            Assert.Equal(cTransaction.eTrackType.ekTable, gblOptions.objCurrentTransaction.TrackType)
            Assert.Equal(0L, gblOptions.objCurrentTransaction.PluCount(True, True))
        Finally
            objTracks.Close()
            StopMaster()
        End Try
    End Sub

    <Fact>
    Public Sub TableLeftOpenBlocksEndOfDay()
        Day.Keypad(m_objTill, "7")
        Day.Press(m_objTill, "FunctionBar", "Open Table")
        Day.Press(m_objTill, "MainKeyboard", "Coffee")
        Day.Press(m_objTill, "FunctionBar", "Store")
        Assert.Equal("1 Open Tracks End Of Session Cannot Continue", CloseDay(FunctionFlags.cStockNetEOD.Flags.eDontAllowIfOpenTracks))
        Assert.Equal(Date.Today.AddDays(-1), gblOptions.cThisECR.BusinessDate.Date)
        Day.Keypad(m_objTill, "7")
        Day.Press(m_objTill, "FunctionBar", "Open Table")
        Day.PayCash(m_objTill, String.Empty)
    End Sub

    ''' <summary>
    ''' Coffee's price changed here and the PLU program sent to till 2 (Send Data To POS, the till picked, OK) reaches
    ''' till 2's database: its own folder, with its own comms service beside it, started as the README starts it.
    ''' </summary>
    <Fact>
    Public Sub ProgramSentReachesAnotherTill()
        Dim szTill2 As String = Path.Combine(Path.GetTempPath(), "PosLinkTests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(szTill2)
        Dim objService As Process = StartTill2(szTill2)
        Dim dOldPrice As Double = CoffeePrice(2.95)
        Try
            m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.SendDataToPOS, .KeyOffset = cProgramItems.enumProgramOptions.PLU}, 3000)
            Dim objSend As frmSendProgram = m_objTill.Dialog(Of frmSendProgram)()
            Dim objList As RoundedListview = CType(objSend.Controls.Find("RoundedListview1", True)(0), RoundedListview)
            m_objTill.OnUi(Sub()
                               For Each objItem As RoundedListview.RoundedListViewItem In objList.GetItems()
                                   objItem.ToggleState = CInt(objItem.ItemData) = 2
                               Next
                               GetType(RoundedListview).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objList, {New KeyEventArgs(Keys.Enter)})
                           End Sub)
            Assert.True(m_objTill.Closed(objSend))
            Using objConn As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & Path.Combine(szTill2, "PosLink.db") & ";Journal Mode=WAL"),
                  objCmd As New Mono.Data.Sqlite.SqliteCommand("SELECT Price FROM PluPrices WHERE PLUNo = @PluNo AND PriceLevel = @Level AND ModifierNo = @Modifier", objConn)
                objConn.Open()
                objCmd.Parameters.AddWithValue("@PluNo", 101)
                objCmd.Parameters.AddWithValue("@Level", 1)
                objCmd.Parameters.AddWithValue("@Modifier", 1)
                Assert.Equal(2.95, CDbl(objCmd.ExecuteScalar()))
            End Using
        Finally
            CoffeePrice(dOldPrice)
            Call New cIRCFile().RemoveTerminal(2)
            objService.Kill()
            objService.WaitForExit()
            Directory.Delete(szTill2, True)
        End Try
    End Sub

    ''' <summary>Till 2's comms service, started as the README starts it on its folder szTill2, and till 2 on line in the terminal file at its address.</summary>
    Private Function StartTill2(ByVal szTill2 As String) As Process
        Dim objRandom As New Random
        Dim szAddress As String = "127." & objRandom.Next(1, 255) & "." & objRandom.Next(1, 255) & "." & objRandom.Next(2, 255)
        Dim objInfo As New ProcessStartInfo("mono", """" & GetType(CommsService.CommsService).Assembly.Location & """ """ & szTill2 & """ " & szAddress)
        objInfo.UseShellExecute = False
        objInfo.RedirectStandardOutput = True
        Dim objService As Process = Process.Start(objInfo)
        Assert.StartsWith("Comms service for", objService.StandardOutput.ReadLine())
        Assert.True(New cIRCFile().SaveEcrRec(New cECRRec With {.EcrNo = 2, .Description = "Till 2", .IPAddress = szAddress}, True))
        Return objService
    End Function

    ''' <summary>
    ''' Update Rear Images with rear display, screen saver and table plan jpgs in the Images folders of the drive the till is on: till 2's
    ''' comms service (till 2 in its own folder) replaces till 2's images of each kind with them, in the folders till 2 reads them from, and
    ''' the key says how many it sent of each kind.
    ''' </summary>
    <Fact>
    Public Sub UpdateRearImagesReplacesAnotherTillsImages()
        Dim szTill2 As String = Path.Combine(Path.GetTempPath(), "PosLinkTests-" & Guid.NewGuid().ToString("N"))
        Dim szDrive As String = Path.GetPathRoot(m_objTill.AppPath)
        Dim arrKinds() As String = {"RearDisplay", "ScreenSaver", "TablePlan"}
        Dim arrNames() As String = {"Rear Display", "Screen Saver", "Table Plan"}
        Dim szImage As String = Guid.NewGuid().ToString("N") & ".jpg"
        ' The drive's folders this test makes, to be taken away again (a folder that was there stays).
        Dim arrMade As New List(Of String)
        For Each szKind As String In arrKinds
            Directory.CreateDirectory(Path.Combine(szTill2, "Images", szKind))
            File.WriteAllText(Path.Combine(szTill2, "Images", szKind, "old.jpg"), "old")
            If Not Directory.Exists(Path.Combine(szDrive, "Images", szKind)) Then arrMade.Add(Path.Combine(szDrive, "Images", szKind))
            Directory.CreateDirectory(Path.Combine(szDrive, "Images", szKind))
            File.WriteAllText(Path.Combine(szDrive, "Images", szKind, szImage), szKind)
        Next
        Dim objService As Process = StartTill2(szTill2)
        Dim lFunction As Long = m_objTill.AddFunction(cFunctions.FunctionKey.eUpdateRearImages)
        Try
            Assert.False(m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = lFunction}, 3000))
            For i As Integer = 0 To arrKinds.Length - 1
                Dim iCount As Integer = Directory.GetFiles(Path.Combine(szDrive, "Images", arrKinds(i)), "*.jpg").Length
                Assert.Equal("Sent " & iCount & " " & arrNames(i) & " Images From " & szDrive, Day.Answer(m_objTill, "OK"))
            Next
            For Each szKind As String In arrKinds
                Assert.False(File.Exists(Path.Combine(szTill2, "Images", szKind, "old.jpg")))
                Assert.Equal(szKind, File.ReadAllText(Path.Combine(szTill2, "Images", szKind, szImage)))
            Next
        Finally
            Call New cIRCFile().RemoveTerminal(2)
            objService.Kill()
            objService.WaitForExit()
            Directory.Delete(szTill2, True)
            For Each szKind As String In arrKinds
                File.Delete(Path.Combine(szDrive, "Images", szKind, szImage))
            Next
            For Each szFolder As String In arrMade
                Directory.Delete(szFolder)
            Next
            If arrMade.Count = arrKinds.Length AndAlso Directory.GetFileSystemEntries(Path.Combine(szDrive, "Images")).Length = 0 Then Directory.Delete(Path.Combine(szDrive, "Images"))
            Assert.True(New cRecordset().Open("DELETE FROM Functions WHERE FunctionNo=@p0", False, lFunction))
            Call New cFunctions().RemoveCacheRec(Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' View Waiting List (seating area 3) with this till's comms service: a party added (Smith, 4 covers, table 12) is kept in the till's
    ''' WaitingList and listed from it; edited (the party opened, 5 covers, OK), the edit is kept in both; taken off the list (the party
    ''' opened, Delete), it is gone from both.
    ''' </summary>
    <Fact>
    Public Sub WaitingListListsAPartyAddedAndNotOneTakenOff()
        Dim lFunction As Long = m_objTill.AddFunction(cFunctions.FunctionKey.eViewWaitingList)
        Dim objFunctions As New cFunctions
        objFunctions.Open("SELECT * FROM Functions WHERE FunctionNo=@p0", False, lFunction)
        objFunctions.Edit()
        objFunctions.SetFields("DropDownValue2", 3)
        Assert.True(objFunctions.Update())
        objFunctions.Close()
        objFunctions.RemoveCacheRec(Nothing)
        Dim objService As Net.Sockets.TcpListener = Day.StartService(m_objTill, gblOptions.cThisECR.EcrNo, False)
        Dim objWaiting As frmWaitingList = Nothing
        Try
            m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = lFunction})
            objWaiting = m_objTill.Dialog(Of frmWaitingList)()
            Dim objList As RoundedListview = CType(objWaiting.Controls.Find("RoundedListview1", True)(0), RoundedListview)
            Assert.False(m_objTill.OnUi(Sub() CType(objWaiting.Controls.Find("btnAddNew", True)(0), Button).PerformClick(), 3000))
            Dim objAdd As frmAddEditWaitingList = m_objTill.Dialog(Of frmAddEditWaitingList)()
            m_objTill.OnUi(Sub()
                               objAdd.Controls.Find("txtCustomerName", True)(0).Text = "Smith"
                               objAdd.Controls.Find("txtCovers", True)(0).Text = "4"
                               objAdd.Controls.Find("txtTableNo", True)(0).Text = "12"
                               CType(objAdd.Controls.Find("btnOK", True)(0), Button).PerformClick()
                           End Sub)
            Assert.True(m_objTill.Closed(objAdd))
            Dim objRows As New cWaitingList
            Assert.True(objRows.Open("SELECT * FROM WaitingList WHERE CustomerName=@p0 AND AreaNo=@p1", True, "Smith", 3) AndAlso Not objRows.EOF)
            Assert.Equal(4, objRows.IntValue("Covers"))
            Assert.Equal(12L, objRows.LongValue("TableNo"))
            Dim szGUID As String = objRows.StringValue("GUID")
            objRows.Close()
            Dim dtStop As Date = Date.Now.AddSeconds(15)
            Do Until objList.ItemsCount = 1
                Assert.True(Date.Now < dtStop, "the party is not listed")
                Thread.Sleep(100)
            Loop
            Dim objItem As RoundedListview.RoundedListViewItem = CType(objList.Items(0), RoundedListview.RoundedListViewItem)
            Assert.Equal("Smith", CStr(objItem.Item(2, 1)))
            Assert.Equal("4", CStr(objItem.Item(4, 1)))
            Assert.Equal("12", CStr(objItem.Item(5, 1)))

            ' The party opened, 5 covers, OK: the till's row and the list show the edit.
            Dim objEdit As frmAddEditWaitingList = OpenFirstParty(objList)
            m_objTill.OnUi(Sub()
                               objEdit.Controls.Find("txtCovers", True)(0).Text = "5"
                               CType(objEdit.Controls.Find("btnOK", True)(0), Button).PerformClick()
                           End Sub)
            Assert.True(m_objTill.Closed(objEdit))
            Assert.True(objRows.Open("SELECT * FROM WaitingList WHERE GUID=@p0", True, szGUID) AndAlso Not objRows.EOF)
            Assert.Equal(5, objRows.IntValue("Covers"))
            objRows.Close()
            dtStop = Date.Now.AddSeconds(15)
            Do Until CStr(objItem.Item(4, 1)) = "5"
                Assert.True(Date.Now < dtStop, "the party's edit is not listed")
                Thread.Sleep(100)
                m_objTill.OnUi(Sub() objItem = CType(objList.Items(0), RoundedListview.RoundedListViewItem))
            Loop

            ' The party opened and deleted: it leaves the list and the till's rows.
            objEdit = OpenFirstParty(objList)
            m_objTill.OnUi(Sub() CType(objEdit.Controls.Find("btnDelete", True)(0), Button).PerformClick())
            Assert.True(m_objTill.Closed(objEdit))
            dtStop = Date.Now.AddSeconds(15)
            Do Until objList.ItemsCount = 0
                Assert.True(Date.Now < dtStop, "the party taken off is still listed")
                Thread.Sleep(100)
            Loop
            Assert.True(objRows.Open("SELECT * FROM WaitingList WHERE GUID=@p0", True, szGUID) AndAlso objRows.EOF)
            objRows.Close()
        Finally
            ' The list's Exit takes the till back to the sales screen.
            If objWaiting IsNot Nothing Then
                m_objTill.OnUi(Sub() CType(objWaiting.Controls.Find("btnExit", True)(0), Button).PerformClick())
                Assert.True(m_objTill.Closed(objWaiting))
            End If
            Day.StopService(objService, gblOptions.cThisECR.EcrNo)
            Assert.True(New cRecordset().Execute("DELETE FROM WaitingList"))
            Assert.True(New cRecordset().Open("DELETE FROM Functions WHERE FunctionNo=@p0", False, lFunction))
            Call New cFunctions().RemoveCacheRec(Nothing)
        End Try
    End Sub

    ''' <summary>The waiting list's first party double-clicked: its edit form.</summary>
    Private Function OpenFirstParty(ByVal objList As RoundedListview) As frmAddEditWaitingList
        Dim objRow As Rectangle
        m_objTill.OnUi(Sub()
                           objList.HilightFirstItem()
                           objRow = ProgrammingTests.HilightedRow(objList)
                       End Sub)
        Assert.False(m_objTill.OnUi(Sub() GetType(RoundedListview).GetMethod("OnMouseDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(
                           objList, {New MouseEventArgs(MouseButtons.Left, 2, objRow.Left + objRow.Width \ 2, objRow.Top + objRow.Height \ 2, 0)}), 3000))
        Return m_objTill.Dialog(Of frmAddEditWaitingList)()
    End Function

    ''' <summary>
    ''' A wastage sale (Coffee and Cake, finished by the wastage media) leaves its lines in the till's wastage book, which the till's
    ''' comms service hands out: End of Session warns of them; View Wastage Record lists them, its Print prints them under the business
    ''' date, and its OK sends them to the data import service's SavePosLinkWastage, prints and journals the book with the wastage number it gives
    ''' and takes them off the book, so End of Session goes on to its terminal without a warning.
    ''' </summary>
    <Fact>
    Public Sub WastageBookIsListedPostedAndTakenOff()
        Dim objWastage As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eEnterWastage)}
        Dim objMedia As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.eMedia, .KeyOffset = 30}
        Dim objView As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eViewWastageRecord)}
        Dim objSession As New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.eEndOfSession)}
        Assert.True(New cRecordset().Open("INSERT INTO Medias (MediaNo, Description, MediaType, OpensDrawerNo) VALUES (@p0, 'Wastage', @p1, 0); " &
                                          "UPDATE Functions SET Flag1=@p2, DropDownValue2=@p3 WHERE FunctionNo=@p4", False, objMedia.KeyOffset, CInt(cMediaRec.eNumMediaTypes.eWastage),
                                          CLng(FunctionFlags.cStockNetEOS.Flags.eWastage), CInt(FunctionFlags.cStockNetEOS.eTerminalSelection.eNoneSameLocation), objSession.KeyOffset))
        Call New cMedia().RemoveCacheRec(Nothing)
        Call New cFunctions().RemoveCacheRec(Nothing)
        Dim szPosted As String = String.Empty
        Dim szURL As String = Nothing
        Dim objImport As Net.HttpListener = Day.LoopbackService("import",
            Function(c, szBody)
                If Day.SoapAction(c.Request) = "SavePosLinkWastage" Then szPosted = szBody
                Return Day.SoapResponse(Day.SoapAction(c.Request), "http://eposdataimport.example/", "<m_bError>false</m_bError><m_lWastageNo>7</m_lWastageNo>")
            End Function, szURL)
        Dim objOptions As cOptionsRec = cGlobalOptions.GetOption
        Dim arrOld() As Object = {objOptions.CompanyCode, objOptions.LocationCode, objOptions.SalesPostingServiceURL, objOptions.EposDataImportTimeout}
        objOptions.CompanyCode = "C12" : objOptions.LocationCode = "L1" : objOptions.SalesPostingServiceURL = szURL : objOptions.EposDataImportTimeout = 10
        Dim objService As Net.Sockets.TcpListener = Day.StartService(m_objTill, gblOptions.cThisECR.EcrNo, False)
        Try
            m_objTill.Press(m_objTill.Ctl("MainKeyboard"), objWastage)
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "MainKeyboard", "Cake")
            If Not m_objTill.Press(m_objTill.Ctl("FunctionBar"), objMedia, 5000) Then Assert.Fail(Day.Answer(m_objTill, "OK"))
            Day.SignedOn(m_objTill)
            Assert.False(m_objTill.Press(m_objTill.Ctl("MainKeyboard"), objSession, 3000))
            Assert.Equal("You Have Wastage Book Entries Not Yet Posted", Day.Answer(m_objTill, "Cancel"))

            m_objTill.Press(m_objTill.Ctl("MainKeyboard"), objView)
            Dim objBook As frmWastageBook = m_objTill.Dialog(Of frmWastageBook)()
            Dim objList As RoundedListview = CType(objBook.Controls.Find("RoundedListview1", True)(0), RoundedListview)
            Dim dtStop As Date = Date.Now.AddSeconds(15)
            Do Until objList.Visible
                Assert.True(Date.Now < dtStop, "the wastage book is not listed")
                Thread.Sleep(100)
            Loop
            Dim szListed As String = String.Empty
            For Each objItem As RoundedListview.RoundedListViewItem In objList.Items
                szListed &= CStr(objItem.Item(4, 1)) & " " & CStr(objItem.Item(5, 1)) & "; "
            Next
            Assert.Equal("Coffee 1; Cake 1; ", szListed)
            Dim szDate As String = cUtilities.FormatDate(gblOptions.cThisECR.BusinessDate)
            Day.Printer()
            m_objTill.OnUi(Sub() CType(objBook.Controls.Find("btnPrint", True)(0), Button).PerformClick())
            Assert.Matches("Wastage Book\W+" & szDate & "\W+\n *\n1 +Coffee", Day.Printer().Received("Cake"))
            Assert.False(m_objTill.OnUi(Sub() CType(objBook.Controls.Find("btnOK", True)(0), Button).PerformClick(), 3000))
            Assert.Equal("Add Wastage To StockLink", Day.Answer(m_objTill, "Yes"))
            Assert.True(m_objTill.Closed(objBook))
            Assert.Matches("Coffee[\s\S]*Cake", szPosted)
            Dim szJournal As String = m_objTill.AppPath & "Journal\" & gblOptions.cThisECR.BusinessDate.ToString("yyyyMMdd") & ".txt"
            dtStop = Date.Now.AddSeconds(20)
            Do Until cUtilities.ReadFile(szJournal, True).Contains("Wastage No:7")
                Assert.True(Date.Now < dtStop, "the journal of the book has no wastage number")
                Thread.Sleep(200)
            Loop
            Assert.Matches("Wastage Book.*\n.*" & szDate & ".*\n.*Wastage No:7.*\n.*\t +\r\n.*\t1 +Coffee", cUtilities.ReadFile(szJournal, True))
            Assert.Contains("Wastage No:7", Day.Printer().Received("Wastage No:7"))
            Dim objLines As New cWastageBookDet
            Assert.True(objLines.Open("SELECT * FROM WastageBookDet", True) AndAlso objLines.EOF, "the lines posted are still in the book")
            objLines.Close()

            Assert.False(m_objTill.Press(m_objTill.Ctl("MainKeyboard"), objSession, 3000))
            Assert.StartsWith("End Of Session For ", Day.Answer(m_objTill, "Cancel"))
        Finally
            Day.StopService(objService, gblOptions.cThisECR.EcrNo)
            objImport.Stop()
            objOptions.CompanyCode = CStr(arrOld(0)) : objOptions.LocationCode = CStr(arrOld(1)) : objOptions.SalesPostingServiceURL = CStr(arrOld(2)) : objOptions.EposDataImportTimeout = CInt(arrOld(3))
            Assert.True(New cRecordset().Open("DELETE FROM WastageBookDet; DELETE FROM WastageBookHead; DELETE FROM Medias WHERE MediaNo=@p0; " &
                                              "DELETE FROM Functions WHERE FunctionNo IN (@p1, @p2, @p3)", False, objMedia.KeyOffset, objWastage.KeyOffset, objView.KeyOffset, objSession.KeyOffset))
            Call New cMedia().RemoveCacheRec(Nothing)
            Call New cFunctions().RemoveCacheRec(Nothing)
        End Try
    End Sub

    ''' <summary>Sets Coffee's (PLU 101) price at level 1; the price it had.</summary>
    Private Function CoffeePrice(ByVal dPrice As Double) As Double
        Dim objPrices As New cPluPrices
        Assert.True(objPrices.Open("SELECT * FROM PluPrices WHERE PLUNo=@p0 AND PriceLevel=@p1 AND ModifierNo=@p2", False, 101, 1, 1))
        Dim dOld As Double = objPrices.DoubleValue("Price")
        objPrices.Edit()
        objPrices.SetFields("Price", dPrice)
        Assert.True(objPrices.Update())
        objPrices.Close()
        objPrices.RemoveCacheRec(Nothing)
        Return dOld
    End Function

    ''' <summary>
    ''' Puts the business day back to yesterday and presses End of Day (its Z report 2, the flags given), with this till
    ''' in the terminal file at the service's address; answers OK to run it and to what it says, which is returned.
    ''' </summary>
    Private Function CloseDay(ByVal eFlags As FunctionFlags.cStockNetEOD.Flags) As String
        Dim lFunction As Long = m_objTill.AddFunction(cFunctions.FunctionKey.eEndOfDay)
        Dim objFunctions As New cFunctions
        objFunctions.Open("SELECT * FROM Functions WHERE FunctionNo=@p0", False, lFunction)
        objFunctions.Edit()
        objFunctions.SetFields("Flag1", CLng(eFlags))
        objFunctions.SetFields("DropDownValue2", 2)
        Assert.True(objFunctions.Update())
        objFunctions.Close()
        objFunctions.RemoveCacheRec(Nothing)

        Dim objService As Net.Sockets.TcpListener = Day.StartService(m_objTill, gblOptions.cThisECR.EcrNo, False)
        File.WriteAllText(m_objTill.AppPath & "ManualEOD.txt", String.Empty)
        Day.BusinessDayYesterday(m_objTill)
        ' The key is pressed on a thread of its own, which ends with the End of Day function: the work it goes on with
        ' after its answers is done before the service stops and the next test presses keys (a key pressed meanwhile
        ' went to End of Day and was lost).
        Dim objPress As New Thread(AddressOf PressFunctionKey)
        Try
            objPress.Start(New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = lFunction})
            Day.Answer(m_objTill, "OK")
            Return Day.Answer(m_objTill, "OK")
        Finally
            objPress.Join(60000)
            Day.StopService(objService, gblOptions.cThisECR.EcrNo)
            File.Delete(m_objTill.AppPath & "ManualEOD.txt")
        End Try
    End Function

    ''' <summary>Presses a function key on the sales keyboard and waits (up to a minute) until its function has ended.</summary>
    Private Sub PressFunctionKey(ByVal objKey As Object)
        m_objTill.Press(m_objTill.Ctl("MainKeyboard"), objKey, 60000)
    End Sub

    ''' <summary>
    ''' The master (terminal 99) as the service beside this till, on its database; table tracking floats through it.
    ''' StopMaster gives back every shared setting this changes.
    ''' </summary>
    Private Sub StartMaster()
        m_objMaster = Day.StartService(m_objTill, 99, True)
        m_bFloat = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.kFTSTableEnable)
        gblOptions.cThisECR.SetFlag1(cECRRec.eFlags1.kFTSTableEnable, True)
        cTracking.m_objMasterTerminal = Nothing
    End Sub

    ''' <summary>The table on screen is stored, the settings StartMaster changed go back, the master stops, and table 8's and the master's tracks go.</summary>
    Private Sub StopMaster()
        ' The table on screen (an empty table 8, or where a failure left one) is stored on the master.
        If gblOptions.objCurrentTransaction IsNot Nothing AndAlso gblOptions.objCurrentTransaction.TrackType = cTransaction.eTrackType.ekTable Then Day.Press(m_objTill, "FunctionBar", "Store")
        gblOptions.cThisECR.SetFlag1(cECRRec.eFlags1.kFTSTableEnable, m_bFloat)
        ' The master leaves the terminal file before the till looks for it again.
        Day.StopService(m_objMaster, 99)
        cTracking.m_objMasterTerminal = Nothing
        Dim objTracks As New cTrackingMaster
        objTracks.Open("SELECT * FROM TrackingMaster WHERE (Offset=@p0 AND TrackType=@p1) OR LocalTrack=0", True, 8, CInt(cTransaction.eTrackType.ekTable))
        Dim arrTracks As New List(Of String)
        Do While Not objTracks.EOF
            arrTracks.Add(objTracks.StringValue("TrackFileName"))
            objTracks.MoveNext()
        Loop
        objTracks.Close()
        For Each szFile As String In arrTracks
            File.Delete(m_objTill.AppPath & "TRACKS\" & szFile & ".Bin")
            objTracks.DeleteTrack(szFile, True)
        Next
    End Sub

    <Fact>
    Public Sub TableOnTheMasterIsFreedAndClearedByItsKeys()
        StartMaster()
        Dim objTracks As New cTrackingMaster
        Try
            Day.Keypad(m_objTill, "8")
            Day.Press(m_objTill, "FunctionBar", "Open Table")
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "FunctionBar", "Store")
            ' The master's row (a till's own store marks its row LocalTrack), open on another till.
            Assert.True(objTracks.Open("SELECT * FROM TrackingMaster WHERE Offset=@p0 AND TrackType=@p1 AND LocalTrack=0", False, 8, CInt(cTransaction.eTrackType.ekTable)))
            Dim szFileName As String = objTracks.StringValue("TrackFileName")
            objTracks.Edit()
            objTracks.SetFields("OnEcr", 5)
            Assert.True(objTracks.Update())
            PressFunction(cFunctions.FunctionKey.eResetTrackLocks)
            Assert.True(RowAfterKey(szFileName, False))
            PressFunction(cFunctions.FunctionKey.eClearAllTracks)
            Assert.True(RowAfterKey(szFileName, True))
            Assert.False(File.Exists(m_objTill.AppPath & "TRACKS" & Path.DirectorySeparatorChar & szFileName & ".Bin"))
        Finally
            objTracks.Close()
            StopMaster()
        End Try
    End Sub

    ''' <summary>Print Bill on the plan, the master's table 8 picked: the bill prints and the master holds the table, open on no till, with its print time.</summary>
    <Fact>
    Public Sub PrintBillOnThePlanFreesTheMastersTable()
        StartMaster()
        Day.Printer()
        Try
            Day.Keypad(m_objTill, "8")
            Day.Press(m_objTill, "FunctionBar", "Open Table")
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "FunctionBar", "Store")
            Dim iLevel As Integer = Day.ShowPlan(m_objTill, 8)
            Try
                m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(cFunctions.FunctionKey.ePrintBill)})
                Assert.Contains("Table: 8", Day.Printer().Received("Total To Pay"))
            Finally
                Day.ClosePlan(m_objTill, iLevel)
            End Try
            Dim objTracks As New cTrackingMaster
            Assert.True(objTracks.Open("SELECT * FROM TrackingMaster WHERE Offset=@p0 AND TrackType=@p1 AND LocalTrack=0", True, 8, CInt(cTransaction.eTrackType.ekTable)))
            Assert.Equal(0, objTracks.IntValue("OnEcr"))
            Assert.Equal(Date.Today, objTracks.DateValue("TimeBillPrinted").Date)
            objTracks.Close()
        Finally
            StopMaster()
        End Try
    End Sub

    ''' <summary>
    ''' Store To Next Table (table kind) on a clerk's sale the master holds (the till's sales float through it, and table mode needs
    ''' it): the sale is stored on the master as its next table.
    ''' </summary>
    <Fact>
    Public Sub StoreToNextTableStoresTheSaleOnTheMaster()
        StartMaster()
        Dim bSaleFloat As Boolean = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.kFTSEnable)
        Dim bNeedMaster As Boolean = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.eNeedLocationMasterToEnterTableMode)
        gblOptions.cThisECR.SetFlag1(cECRRec.eFlags1.kFTSEnable, True)
        gblOptions.cThisECR.SetFlag1(cECRRec.eFlags1.eNeedLocationMasterToEnterTableMode, True)
        Dim lFunction As Long = m_objTill.AddFunction(cFunctions.FunctionKey.eNextTable)
        Dim objFunctions As New cFunctions
        objFunctions.Open("SELECT * FROM Functions WHERE FunctionNo=@p0", False, lFunction)
        objFunctions.Edit()
        objFunctions.SetFields("DropDownValue1", CInt(cTransaction.eTrackType.ekTable))
        Assert.True(objFunctions.Update())
        objFunctions.Close()
        objFunctions.RemoveCacheRec(Nothing)
        Try
            ' Table 8 stored: the clerk's next sale comes from the master.
            Day.Keypad(m_objTill, "8")
            Day.Press(m_objTill, "FunctionBar", "Open Table")
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "FunctionBar", "Store")
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = lFunction})
            ' The sale is the master's next table (stored there; the till takes its own copy away, here the one row both share), not a
            ' table of this till's own numbering, which would be kept here in local mode.
            Assert.Equal(cTransaction.eTrackType.ekTable, gblOptions.objCurrentTransaction.TrackType)
            Assert.True(gblOptions.objCurrentTransaction.Offset > 8)
            Assert.False(gblOptions.objCurrentTransaction.LocalMode)
            Day.PayCash(m_objTill, String.Empty)
        Finally
            ' The clerk's sale is stored on the master at sign-off; with the master's tracks gone, sign-on gives the clerk a sale of this till's own.
            gblOptions.cThisECR.SetFlag1(cECRRec.eFlags1.kFTSEnable, bSaleFloat)
            gblOptions.cThisECR.SetFlag1(cECRRec.eFlags1.eNeedLocationMasterToEnterTableMode, bNeedMaster)
            Day.Press(m_objTill, "FunctionBar", "Clerk Logon")
            StopMaster()
            Day.SignedOn(m_objTill)
        End Try
    End Sub

    ''' <summary>Table 8, the master's, split in two and its first bill (Tea) paid: the master holds the second bill (Coffee); paying it pays the table off.</summary>
    <Fact>
    Public Sub SplitTablesFirstBillLeavesTheMasterHoldingTheSecond()
        StartMaster()
        Dim objTracks As New cTrackingMaster
        Try
            Day.Keypad(m_objTill, "8")
            Day.Press(m_objTill, "FunctionBar", "Open Table")
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "MainKeyboard", "Tea")
            Day.Press(m_objTill, "FunctionBar", "Store")
            Day.Keypad(m_objTill, "8")
            Day.Press(m_objTill, "FunctionBar", "Open Table")
            Day.SplitTeaOff(m_objTill)
            Day.Keypad(m_objTill, "200")
            Day.Press(m_objTill, "FunctionBar", "Cash")
            Assert.True(objTracks.Open("SELECT * FROM TrackingMaster WHERE Offset=@p0 AND TrackType=@p1 AND LocalTrack=0", True, 8, CInt(cTransaction.eTrackType.ekTable)))
            Assert.Equal(2.5, objTracks.DoubleValue("SubTotal"))
            Dim szTrack As String = objTracks.StringValue("TrackFileName")
            objTracks.Close()
            Day.Keypad(m_objTill, "300")
            Day.Press(m_objTill, "FunctionBar", "Cash")
            Assert.False(objTracks.FindTrack(False, szTrack, True, False).m_bFound)
        Finally
            objTracks.Close()
            StopMaster()
        End Try
    End Sub

    ''' <summary>A sale paid on this till: its receipt reaches the master (sent by the posting thread), which keeps it in its receipt history.</summary>
    <Fact>
    Public Sub PaidSalesReceiptReachesTheMaster()
        StartMaster()
        Try
            Day.Press(m_objTill, "MainKeyboard", "Cake")
            Dim szSale As String = gblOptions.objCurrentTransaction.TransactionGUID
            Day.PayCash(m_objTill, String.Empty)
            Dim objHistory As New cReceiptHistory
            For iTry As Integer = 1 To 150
                If objHistory.Open("SELECT * FROM ReceiptHistory WHERE TransGUID=@p0 AND FileName<>@p0", True, szSale) AndAlso Not objHistory.EOF Then Exit For
                Thread.Sleep(200)
            Next
            Assert.False(objHistory.EOF)
            Assert.Equal(gblOptions.cThisECR.EcrNo, objHistory.IntValue("TerminalNo"))
            Assert.True(File.Exists(Path.Combine(m_objTill.AppPath & "ReceiptHistory", cUtilities.MakeDateString(objHistory.DateValue("SaleDate")), objHistory.StringValue("FileName") & ".txt")))
            objHistory.Close()
        Finally
            StopMaster()
        End Try
    End Sub

    ''' <summary>Presses a function key of that type and answers Yes to its question.</summary>
    Private Sub PressFunction(ByVal eType As cFunctions.FunctionKey)
        m_objTill.Press(m_objTill.Ctl("MainKeyboard"), New KeyboardControl.cButton With {.KeyType = KeyboardControl.cButton.enumKeyTypes.FunctionKey, .KeyOffset = m_objTill.AddFunction(eType)}, 3000)
        Day.Answer(m_objTill, "Yes")
    End Sub

    ''' <summary>Whether the track's row is gone (bGone), else open on no till, within 10 s: the key's job runs on after its answer.</summary>
    Private Function RowAfterKey(ByVal szFileName As String, ByVal bGone As Boolean) As Boolean
        Dim objTracks As New cTrackingMaster
        For i As Integer = 1 To 100
            Dim bFound As Boolean = objTracks.FindTrack(False, szFileName, False, False).m_bFound
            If If(bGone, Not bFound, bFound AndAlso objTracks.IntValue("OnEcr") = 0) Then Return True
            Threading.Thread.Sleep(100)
        Next
        Return False
    End Function
End Class
