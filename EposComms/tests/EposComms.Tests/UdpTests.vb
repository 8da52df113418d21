''' <summary>Terminal messages over loopback UDP, through cUDPSender and cUDPServer.</summary>
Public Class UdpTests

    ''' <summary>A port no one holds now, as the system gives one.</summary>
    Private Shared Function FreePort() As Integer
        ' Port 0 makes the system pick an unused port; its number is read back, and the probe
        ' socket closes when the Using block ends, so the port is free for the test.
        Using objProbe As New UdpClient(0)
            Return CType(objProbe.Client.LocalEndPoint, IPEndPoint).Port
        End Using
    End Function

    <Fact>
    Public Sub JobSentToATerminalReachesItsServerAndItsAnswerComesBack()
        ' A new folder name under the temp directory for each run keeps this test's log output
        ' apart from other runs.
        Dim szAppPath As String = Path.Combine(Path.GetTempPath(), "EposCommsTests-" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Dim iPort As Integer = FreePort()
        Dim objServerEcr As New cECRRec With {.EcrNo = 7, .Description = "Server Till", .IPAddress = "127.0.0.1"}
        ' The server only stores its base object, so Nothing is enough here.
        Dim objServer As New EposComms.cUDPServer(Nothing)
        Dim objReceived As EposComms.cUDPDataBuffer2 = Nothing
        Dim objDone As New ManualResetEvent(False)
        ' The handler runs on the server's listen thread, so the test waits on objDone before it
        ' reads objReceived.
        AddHandler objServer.DataRecieved, Sub(sender, e)
                                               objReceived = e.Packet
                                               objDone.Set()
                                           End Sub
        ' False as the last argument makes the server raise DataRecieved at once instead of
        ' queueing the packet.
        Assert.True(objServer.StartServer(szAppPath, iPort, objServerEcr, False))
        Dim objSender As New EposComms.cUDPSender(szAppPath, EposComms.cUDPSender.eIRCJobTypes.BroadCast, "Till 3 Online", New cECRRec With {.EcrNo = 3}, True, iPort, FreePort())
        Try
            Assert.True(objSender.RunJob(objServerEcr))
            Assert.True(objDone.WaitOne(5000))
            Assert.Equal(3, objReceived.FromEcr)
            Assert.Equal("Till 3 Online", objReceived.DataString)
            ' HandlePacket answers a BroadCast job with ThisEcr.TCPSendString, sent under the
            ' server's own record, which is why the reply carries ECR 7.
            Dim objReply As EposComms.cUDPDataBuffer2 = CType(objSender.ReplyData(0), EposComms.cUDPDataBuffer2)
            Assert.Equal(7, objReply.FromEcr)
            Assert.Equal(objServerEcr.TCPSendString, objReply.DataString)
        Finally
            objSender.CloseSocket()
            objServer.StopServer()
        End Try
    End Sub
End Class
