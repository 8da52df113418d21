' Drives the till's eService card link against a fake terminal: a TcpListener on a loopback port
' the system picks, whose accepted socket the test reads and writes as newline-ended text. The
' first test connects the link itself and leaves the terminal silent. The second points EFT device
' 1's row at the listener, and a background thread plays the terminal through one approved sale
' while the till is driven by its keys.
Imports System.Net
Imports System.Net.Sockets

''' <summary>The eService card terminal's link.</summary>
<Collection("Till")>
Public Class EServiceTests
    Private ReadOnly m_objTill As TillFixture

    Public Sub New(ByVal objTill As TillFixture)
        m_objTill = objTill
    End Sub

    ' A terminal that answers nothing: the sale's read gives up as a lost link (the card screen then
    ' offers Retry and Abort), and Close, as the screen closes, ends the link.
    <Fact>
    Public Sub ASilentTerminalIsALostLinkAndCloseEndsIt()
        ' Port 0 lets the system pick a free port, read back from LocalEndpoint for Connect and
        ' for the device row.
        Dim objListener As New TcpListener(IPAddress.Loopback, 0)
        objListener.Start()
        Dim objEft As New ceServiceEFT With {.CommsType = ceServiceEFT.eCommsType.eTCPIP}
        Dim objLost As New ManualResetEvent(False)
        Dim szError As String = Nothing
        ' The handler may run off the test thread, so the event lets the test wait for the error.
        AddHandler objEft.OnTransactionError, Sub(sender, e)
                                                  szError = e.TransactionResultError
                                                  objLost.Set()
                                              End Sub
        ' The listener's backlog holds the link's connection until AcceptTcpClient below takes it.
        Assert.False(objEft.Connect("127.0.0.1", CType(objListener.LocalEndpoint, IPEndPoint).Port, 1, m_objTill.AppPath, Nothing).m_bError)
        Using objTerminal As TcpClient = objListener.AcceptTcpClient()
            ' The amount goes out in hundredths: 5 is sent as SALE|500.
            Assert.False(objEft.DoTransaction(5, False).m_bError)
            Assert.True(objLost.WaitOne(90000))
            Assert.Equal(cUsrTxt.Txt("Lost Connection To Terminal"), szError)

            objEft.Close()
            ' After Close, a link still open makes the reads fail within 5 s instead of hanging
            ' the test.
            objTerminal.ReceiveTimeout = 5000
            Dim objReader As New StreamReader(objTerminal.GetStream())
            Assert.Equal("SALE|500", objReader.ReadLine())
            ' ReadLine gives Nothing only at end of stream, which here means the till closed its
            ' end.
            Assert.Null(objReader.ReadLine())
        End Using
        objListener.Stop()
    End Sub

    ' An approved card sale: the terminal's receipt reaches the receipt printer, the terminal is told PRINTED before it
    ' ends the sale, and the sale is stored with the terminal's auth code.
    <Fact>
    Public Sub ApprovedSalesReceiptIsPrintedAndTheSaleStoredWithItsAuthCode()
        ' A clerk with no rights beyond selling, signed on and then off (the tests after these find such a clerk last).
        Day.Seed(m_objTill)
        Day.SalesScreen(m_objTill)
        m_objTill.AddClerk(2504, 0)
        Day.Keypad(m_objTill, "2504")
        Day.Press(m_objTill, "FunctionBar", "Clerk Logon")
        Day.SalesScreen(m_objTill)
        Dim objPrinter As LoopbackPrinter = Day.Printer()
        Dim objListener As New TcpListener(IPAddress.Loopback, 0)
        objListener.Start()
        Dim objDevices As New cEFTDevices
        ' Row EFTNo 1 is repointed to the listener's port, so the Card key reaches this fake
        ' terminal.
        Assert.True(objDevices.Open("SELECT * FROM EFTDevices WHERE EFTNo=@p0", False, 1))
        objDevices.Edit()
        objDevices.SetFields("PortNo", CType(objListener.LocalEndpoint, IPEndPoint).Port)
        Assert.True(objDevices.Update())
        objDevices.Close()
        Dim szAsked As String = Nothing
        Dim szAfterPrint As String = Nothing
        ' IsBackground keeps a thread still blocked in AcceptTcpClient from holding the test run
        ' open if the till never connects.
        Dim objTerminal As New Thread(Sub()
                                          Using objClient As TcpClient = objListener.AcceptTcpClient()
                                              Dim objReader As New StreamReader(objClient.GetStream())
                                              ' AutoFlush sends each line at once; the till's
                                              ' reads see lines ended by a bare LF.
                                              Dim objWriter As New StreamWriter(objClient.GetStream()) With {.AutoFlush = True, .NewLine = vbLf}
                                              szAsked = objReader.ReadLine()
                                              Dim szSale As String = "TransactionType=eSale~AuthCode=AB1234~TransactionAmount=2.50~CardNo=************1234~CardScheme=VISA"
                                              ' The sale's fields are joined by ~; the till prints
                                              ' them and answers with a line read next.
                                              objWriter.WriteLine("PRINT|CUSTOMER|" & szSale)
                                              szAfterPrint = objReader.ReadLine()
                                              objWriter.WriteLine("END|" & szSale)
                                          End Using
                                      End Sub) With {.IsBackground = True}
        objTerminal.Start()
        ' Files already stored are taken before the sale, so Except later leaves only this sale's
        ' file.
        Dim arrStored() As String = Directory.GetFiles(m_objTill.AppPath & "TodaysTransactions")

        Try
            Day.Press(m_objTill, "MainKeyboard", "Coffee")
            Day.Press(m_objTill, "FunctionBar", "Payment Screen")
            Assert.True(Day.Press(m_objTill, "FunctionBar", "Card", 30000))
        Finally
            ' The clerk is signed off even when the sale fails, so the tests after these find a
            ' clerk as expected.
            Day.Press(m_objTill, "FunctionBar", "Clerk Logon")
        End Try

        ' Coffee at 2.50 is asked for as SALE|250.
        Assert.Equal("SALE|250", szAsked)
        Assert.Contains("Authorisation code: ()AB1234", objPrinter.Received("AB1234"))
        Assert.Equal("PRINTED", szAfterPrint)
        Dim arrNew() As String = Directory.GetFiles(m_objTill.AppPath & "TodaysTransactions").Except(arrStored).ToArray()
        Assert.Single(arrNew)
        Assert.Contains("""AuthCode"":""AB1234""", File.ReadAllText(arrNew(0)))
        objListener.Stop()
    End Sub
End Class
