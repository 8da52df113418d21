''' <summary>
''' End of day through its key on a site whose day is closed by hand (ManualEOD.txt), with the site's comms
''' service (stubs/CommsService) beside the till on a loopback address that the terminal file gives this till.
''' </summary>
<Collection("Till")>
Public Class EndOfDayTests
    Private ReadOnly m_objTill As TillFixture

    Public Sub New(ByVal objTill As TillFixture)
        m_objTill = objTill
        Day.SignedOn(objTill)
    End Sub

    <Fact>
    Public Sub EndOfDayKeyClosesYesterday()
        Dim dtYesterday As Date = Date.Today.AddDays(-1)
        Assert.Equal("EOD Complete For " & dtYesterday.ToString("dd/MM/yy"), CloseDay(0))
        Assert.Equal(Date.Today, gblOptions.cThisECR.BusinessDate.Date)
        Assert.NotEmpty(Directory.GetFiles(m_objTill.AppPath & "SalesDataToSend", dtYesterday.ToString("yyyyMMdd") & "*"))
    End Sub

    <Fact>
    Public Sub TableOpensStoresAndIsPaidOffThroughTheMastersService()
        ' The master (terminal 99) is the service beside this till, on its database; table tracking floats through it.
        ' Every shared setting the test changes is given back in the Finally.
        Dim objService As Net.Sockets.TcpListener = StartService(99, True)
        Dim bLocalMode As Boolean = cTransaction.LocalMode
        Dim bFloat As Boolean = gblOptions.cThisECR.GetFlag1(cECRRec.eFlags1.kFTSTableEnable)
        cTransaction.LocalMode = False
        gblOptions.cThisECR.SetFlag1(cECRRec.eFlags1.kFTSTableEnable, True)
        cTracking.m_objMasterTerminal = Nothing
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
            ' The table on screen (the empty table 8, or where a failure left one) is stored on the master.
            If gblOptions.objCurrentTransaction IsNot Nothing AndAlso gblOptions.objCurrentTransaction.TrackType = cTransaction.eTrackType.ekTable Then Day.Press(m_objTill, "FunctionBar", "Store")
            gblOptions.cThisECR.SetFlag1(cECRRec.eFlags1.kFTSTableEnable, bFloat)
            cTransaction.LocalMode = bLocalMode
            ' The master leaves the terminal file before the till looks for it again.
            StopService(objService, 99)
            cTracking.m_objMasterTerminal = Nothing
            ' Table 8's tracks (the empty one stored last, or what a failure left) go.
            objTracks.Close()
            objTracks.Open("SELECT * FROM TrackingMaster WHERE Offset=@p0 AND TrackType=@p1", True, 8, CInt(cTransaction.eTrackType.ekTable))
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

        Dim objService As Net.Sockets.TcpListener = StartService(gblOptions.cThisECR.EcrNo, False)
        File.WriteAllText(m_objTill.AppPath & "ManualEOD.txt", String.Empty)
        Dim objTerminal As New cTerminalConfig
        objTerminal.Find(String.Empty, False)
        objTerminal.Edit()
        objTerminal.SetFields("BusinessDay", Date.Today.AddDays(-1))
        Assert.True(objTerminal.Update())
        objTerminal.LoadEcrRec(m_objTill.AppPath, gblOptions.cThisECR)
        objTerminal.Close()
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
            StopService(objService, gblOptions.cThisECR.EcrNo)
            File.Delete(m_objTill.AppPath & "ManualEOD.txt")
        End Try
    End Function

    ''' <summary>Presses a function key on the sales keyboard and waits (up to a minute) until its function has ended.</summary>
    Private Sub PressFunctionKey(ByVal objKey As Object)
        m_objTill.Press(m_objTill.Ctl("MainKeyboard"), objKey, 60000)
    End Sub

    ''' <summary>The comms service on a loopback address, and terminal iEcrNo (the master when asked) in the terminal file there.</summary>
    Private Function StartService(ByVal iEcrNo As Integer, ByVal bMaster As Boolean) As Net.Sockets.TcpListener
        Dim objService As Net.Sockets.TcpListener = Nothing
        Dim objRandom As New Random
        Do While objService Is Nothing
            Try
                objService = CommsService.CommsService.Start(m_objTill.AppPath, "127." & objRandom.Next(1, 255) & "." & objRandom.Next(1, 255) & "." & objRandom.Next(2, 255), CommsService.CommsService.SERVICE_PORT)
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

    Private Sub StopService(ByVal objService As Net.Sockets.TcpListener, ByVal iEcrNo As Integer)
        objService.Stop()
        Dim objIRC As New cIRCFile
        objIRC.RemoveTerminal(iEcrNo)
    End Sub
End Class
