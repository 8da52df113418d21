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
        Dim objListener As New TcpListener(IPAddress.Loopback, 0)
        objListener.Start()
        Dim objEft As New ceServiceEFT With {.CommsType = ceServiceEFT.eCommsType.eTCPIP}
        Dim objLost As New ManualResetEvent(False)
        Dim szError As String = Nothing
        AddHandler objEft.OnTransactionError, Sub(sender, e)
                                                  szError = e.TransactionResultError
                                                  objLost.Set()
                                              End Sub
        Assert.False(objEft.Connect("127.0.0.1", CType(objListener.LocalEndpoint, IPEndPoint).Port, 1, m_objTill.AppPath, Nothing).m_bError)
        Using objTerminal As TcpClient = objListener.AcceptTcpClient()
            Assert.False(objEft.DoTransaction(5, False).m_bError)
            Assert.True(objLost.WaitOne(45000))
            Assert.Equal(cUsrTxt.Txt("Lost Connection To Terminal"), szError)

            objEft.Close()
            objTerminal.ReceiveTimeout = 5000
            Dim objReader As New StreamReader(objTerminal.GetStream())
            Assert.Equal("SALE|500", objReader.ReadLine())
            Assert.Null(objReader.ReadLine())
        End Using
        objListener.Stop()
    End Sub
End Class
