' Starts and checks the local payment-terminal helper programs, registers devices for
' pay-at-table, and reads framed replies from terminal links over sockets and serial ports.
' LoadApp picks a strategy for each eEFTSystem value. It asks whether the helper's window exists,
' launches the helper if not, and then can poll a TCP port until it accepts a connection. Progress
' goes through SafeUpdateLabel and the outcome comes back as a cLoadAppResult. Once a link is up,
' callers open it with ConnectSocket or ConnectPort, send with SendTCPData or WriteTCPData, and
' read with one of the GetReply variants; each reader appends received bytes with AddToArray until
' its own end-of-message rule is met or the wait runs out. cWorldPayConfig reads per-instance port
' settings from an XML configuration file and falls back to the three port constants.
Imports System.Net.Sockets
Imports EposComms
Imports EposDatabase

Public Class cChipAndPin
    ''' <summary>
    ''' Default ports. GetInstanceRec substitutes these three when a configured port is 1 or less.
    ''' LoadApp's WorldPayPosDriver branch uses WORLDPAY_TRANSPORT when the device record has no
    ''' port set.
    ''' </summary>
    Public Const WORLDPAY_TRANSPORT As Integer = 10000
    Public Const WORLDPAY_MSGPORT As Integer = 8000
    Public Const WORLDPAY_RECTPORT As Integer = 20000

    ''' <summary>
    ''' The signature mirrors SafeUpdateLabel, so the method can hand itself to Control.Invoke and
    ''' rerun on the form's UI thread.
    ''' </summary>
    Private Delegate Sub DelegateUpdateLabel(ByVal frm As frmChipAndPinProcess, ByVal szTitle As String, ByVal szText As String)

    ''' <summary>
    ''' Sets the progress form's Title and Prompt from any thread. Off the UI thread it calls itself
    ''' through Invoke, which blocks until the UI thread has run the update; on the UI thread it
    ''' assigns directly. A Nothing form makes it a no-op, so callers may pass no form. Every caller
    ''' in this class passes String.Empty as the title, so each progress message also clears the
    ''' title.
    ''' </summary>
    Public Shared Sub SafeUpdateLabel(ByVal frm As frmChipAndPinProcess, ByVal szTitle As String, ByVal szText As String)

        If frm Is Nothing = False Then

            If frm.InvokeRequired = True Then
                ' A Nothing prompt becomes empty here, so the Length test and the marshalled call
                ' both see a string.
                If szText Is Nothing = True Then szText = String.Empty
                If szTitle.Length = 0 And szText.Length = 0 Then

                End If
                Dim d As New DelegateUpdateLabel(AddressOf SafeUpdateLabel)
                ' Any failure of Invoke, for example on a form already closed or disposed, is
                ' swallowed, so progress reporting never aborts the load or payment work.
                Try
                    frm.Invoke(d, New Object() {frm, szTitle, szText})
                Catch ex As Exception

                End Try
            Else
                If szText Is Nothing = True Then szText = String.Empty
                If szTitle.Length = 0 And szText.Length = 0 Then

                End If
                frm.Title = szTitle
                frm.Prompt = szText
            End If
        End If

    End Sub
    ''' <summary>
    ''' Outcome of RegisterDeviceForPayAtTable. m_bError False with an empty m_szError means the
    ''' registration was accepted.
    ''' </summary>
    Public Class cRegisterDeviceForPayAtTableResult
        Public m_bError As Boolean
        Public m_szError As String = String.Empty
    End Class
    ''' <summary>
    ''' Asks the helper program listening on the terminal's address to register this device for
    ''' pay-at-table. Only ePaySense devices are handled; every other system returns m_bError with
    ''' "Not Supported" and never touches the network. The steps are connect, send one record, read
    ''' one reply and decode it. Any failed step records its own message and skips the rest, and the
    ''' socket is closed on all ePaySense paths, including a failed connect.
    ''' </summary>
    Public Shared Function RegisterDeviceForPayAtTable(ByVal objDevice As cEFTDeviceRec, ByVal szTillIP As String, ByVal iPos As Integer) As cRegisterDeviceForPayAtTableResult
        Dim objRes As New cRegisterDeviceForPayAtTableResult
        Dim iPort As Integer = 0
        Dim objClient As cSocket = Nothing

        Dim objPaySense As New cPayScenseRecord

        Select Case objDevice.m_eEftSystem
            Case cEFTDevices.eEFTSystem.ePaySense
                ' A fixed port on the device's address; the socket gives up after 10 seconds.
                iPort = 17000
                If objClient Is Nothing Then
                    objClient = New cSocket
                    objClient.TimeOutSeconds = 10
                End If
                ' The record is only filled and sent after the connection succeeds.
                If objClient.Connect(objDevice.IPAddressLocalIfNone, iPort) = True Then
                    objPaySense.ReportType = cPayScenseRecord.eNumReportType.eRegisterForPAT
                    objPaySense.TerminalID = objDevice.TerminalID
                    objPaySense.TerminalType = objDevice.PaySenseTerminalType
                    objPaySense.CommsType = objDevice.CommsType
                    objPaySense.TillIP = szTillIP
                    objPaySense.DevicePOS = iPos
                    objPaySense.EftDeviceNo = objDevice.m_EFTNo
                    ' The listening port given to the device when its record has none is 18100
                    ' plus the EFT number, so EFT number 3 gets 18103. A stored non-zero PortNo
                    ' always wins.
                    Dim iDefaultEftConnectPort As Integer = 18100 + objDevice.m_EFTNo

                    If objDevice.PortNo = 0 Then
                        'New device
                        objPaySense.PortNo = iDefaultEftConnectPort
                    Else
                        objPaySense.PortNo = objDevice.PortNo
                    End If

                    If objClient.Send(objPaySense.SendString) = True Then
                        'rf got...
                        Dim TcpGot As cSocket.cReadResult = objClient.Read(10, System.Text.ASCIIEncoding.ASCII.GetBytes(vbCrLf)(0), vbNullChar)
                        ' The reply is read through cSocket.Read, passing 10 and the first byte of
                        ' vbCrLf (the carriage return). Only an eOK read is decoded; any other
                        ' code is reported as no reply.
                        If TcpGot.m_eErrorCode = cSocket.eErrorCodes.eOK Then
                            Dim chipPacket As New cGetPayScenceResult.cRegisterPATMessge
                            ' The decoded message decides the outcome: its m_bError and m_szError
                            ' are copied onto the result, and a message without the error flag
                            ' leaves the result as success.
                            chipPacket.DecodeMsg(TcpGot.m_szData)
                            If chipPacket.m_bError = True Then
                                'yup, offline...
                                objRes.m_bError = True
                                objRes.m_szError = chipPacket.m_szError
                            End If
                        Else
                            'cant get reply...
                            objRes.m_bError = True
                            objRes.m_szError = "Failed To Get Reply From EftConnect"
                        End If

                    Else
                        'cant send..
                        objRes.m_bError = True
                        objRes.m_szError = "Failed To Send To EftConnect"
                    End If
                Else
                    'cant connect
                    objRes.m_bError = True
                    objRes.m_szError = "Failed To Connect To EftConnect"
                End If

                ' Close runs after every connect attempt, successful or not, so the socket is not
                ' left open between calls.
                objClient.Close()
                objClient = Nothing

            Case Else
                objRes.m_bError = True
                objRes.m_szError = "Not Supported"
        End Select

        Return objRes
    End Function
    ''' <summary>
    ''' Outcome of LoadApp and LoadEftConnectV3. m_szAppName is the display name used in messages.
    ''' m_szError only matters when m_bLoaded is False, and it can be empty even then.
    ''' </summary>
    Public Class cLoadAppResult
        Public m_bLoaded As Boolean
        Public m_szError As String = ""
        Public m_szAppName As String = ""
    End Class
    ''' <summary>
    ''' Makes sure the EFTConnectV3 executable in gblOptions.szAppPath is running. If
    ''' cSendMessage.WindowOpen reports it open, the result is loaded at once with no port check.
    ''' Otherwise it launches the executable and, when iCheckPort is positive, tries up to 15 times
    ''' to connect to that port on the loopback address, pausing 500 ms between attempts: about 7.5
    ''' seconds of sleeping plus whatever each Connect waits. szAppPath is only handed to cTCP; the
    ''' executable path comes from gblOptions.szAppPath.
    ''' </summary>
    Public Shared Function LoadEftConnectV3(szAppPath As String, frm As frmChipAndPinProcess, iCheckPort As Integer) As cLoadAppResult
        Dim objRes As New cLoadAppResult
        Dim szAppFullPath As String = gblOptions.szAppPath & "EFTConnectV3.exe"
        ' A missing executable fails immediately, before any progress message is shown.
        If cUtilities.FileExists(szAppFullPath) = False Then
            objRes.m_szError = "File " & szAppFullPath & " Does Not Exist"
            objRes.m_bLoaded = False
        Else
            objRes.m_szAppName = "EFTConnectV3"
            SafeUpdateLabel(frm, String.Empty, cUsrTxt.Txt("Checking EFTConnectV3 Running Status"))
            If cSendMessage.WindowOpen("EFTConnectV3") = False Then
                Dim iCount As Integer
                SafeUpdateLabel(frm, String.Empty, cUsrTxt.Txt("Loading EFTConnectV3"))
                'start it !!
                If objRes.m_bLoaded = False Then

                    If cUtilities.FileExists(szAppFullPath) = True Then
                        Try

                            ' Shell only starts the process and returns. m_bLoaded is set as soon
                            ' as it does not throw, and the port check below is what confirms the
                            ' program is listening.
                            Shell(szAppFullPath, AppWinStyle.NormalFocus)
                            objRes.m_bLoaded = True
                        Catch ex As Exception
                            objRes.m_szError = ex.Message
                        End Try
                        If objRes.m_bLoaded = True Then
                            ' With iCheckPort of zero or less, the launch alone counts as success.
                            If iCheckPort > 0 Then
                                Dim objTCP As New cTCP(False, szAppPath, cLog.eLogType.All)
                                objTCP.Port = iCheckPort
                                objTCP.EnableEvents = False
                                objTCP.PushOnNoData = True
                                Dim bIsLoaded As Boolean = False
                                ' Each attempt is a fresh Connect with a 5 argument. The first
                                ' success disconnects straight away and ends the loop, since only
                                ' reachability matters here.
                                For iCount = 1 To 15
                                    'on loading - it needs to connect to another and wait a bit.....
                                    If objTCP.Connect(iCheckPort, "127.0.0.1", 5) = True Then
                                        objTCP.Disconnect()
                                        bIsLoaded = True
                                        Exit For
                                    End If
                                    System.Threading.Thread.Sleep(500)
                                Next
                                ' Disconnect is called again after the loop, so the check leaves
                                ' no connection behind whichever way the loop ended.
                                objTCP.Disconnect()
                                If bIsLoaded = False Then
                                    'didnt load....
                                    objRes.m_bLoaded = False
                                    objRes.m_szError = "Failed To Connect To EftConnectV3"
                                End If
                            End If
                        End If
                    Else
                        objRes.m_szError = "File " + gblOptions.szAppPath & "EFTConnectV3.exe Does Not Exist"
                        objRes.m_bLoaded = False
                    End If
                End If
            Else
                'already loaded
                objRes.m_bLoaded = True
            End If

        End If

        Return objRes
    End Function
    ''' <summary>
    ''' Makes sure whatever local program the device's payment system needs is running and
    ''' reachable, with one branch for each eEFTSystem value. Most branches follow one pattern: ask
    ''' cSendMessage whether the program's window exists, launch it if not, then optionally confirm
    ''' that a TCP port accepts connections. Systems with no local program simply report loaded.
    ''' These are the cloud and PayStation values and any unlisted system. The method blocks through
    ''' its sleeps and connect waits, and SafeUpdateLabel marshals its progress messages onto the
    ''' form's thread.
    ''' </summary>
    Public Shared Function LoadApp(ByVal frm As frmChipAndPinProcess, ByVal objDeviceRec As cEFTDeviceRec, ByVal iCheckPort As Integer, ByVal szAppPath As String) As cLoadAppResult
        Dim objRes As New cLoadAppResult
        objRes.m_szError = String.Empty
        Select Case objDeviceRec.m_eEftSystem
            ' These four systems share one helper executable, so each delegates to
            ' LoadEftConnectV3 and returns its result unchanged.
            Case cEFTDevices.eEFTSystem.ePaySense
                objRes = LoadEftConnectV3(szAppPath, frm, iCheckPort)
                Return objRes
            Case cEFTDevices.eEFTSystem.eDigitalRiverSS30
                objRes = LoadEftConnectV3(szAppPath, frm, iCheckPort)
                Return objRes
            Case cEFTDevices.eEFTSystem.eCyberShildTRX3
                objRes = LoadEftConnectV3(szAppPath, frm, iCheckPort)
                Return objRes
            Case cEFTDevices.eEFTSystem.eOTTEmvSpectre
                objRes = LoadEftConnectV3(szAppPath, frm, iCheckPort)
                Return objRes
            ' Uses the same launch-then-probe sequence as LoadEftConnectV3. Here the executable
            ' comes from the szAppPath argument, and the port is probed on the device's
            ' IPAddressLocalIfNone rather than the loopback address.
            Case cEFTDevices.eEFTSystem.eEFTConnect
                objRes.m_szAppName = "EFTConnect"
                SafeUpdateLabel(frm, String.Empty, cUsrTxt.Txt("Checking EFTConnect Running Status"))
                If cSendMessage.WindowOpen("EFTConnect") = False Then
                    Dim iCount As Integer

                    SafeUpdateLabel(frm, String.Empty, cUsrTxt.Txt("Loading EFTConnect"))
                    'start it !!
                    If objRes.m_bLoaded = False Then
                        Dim szFullAppPath As String = szAppPath & "EFTConnect.exe"
                        If cUtilities.FileExists(szFullAppPath) = True Then
                            Try

                                Shell(szFullAppPath, AppWinStyle.NormalFocus)
                                objRes.m_bLoaded = True
                            Catch ex As Exception
                                objRes.m_szError = ex.Message
                            End Try
                            If objRes.m_bLoaded = True Then
                                If iCheckPort > 0 Then
                                    Dim objTCP As New cTCP(False, szAppPath, cLog.eLogType.All)
                                    objTCP.Port = iCheckPort
                                    objTCP.EnableEvents = False
                                    objTCP.PushOnNoData = True
                                    Dim bIsLoaded As Boolean = False
                                    For iCount = 1 To 15
                                        'on loading - it needs to connect to another and wait a bit.....
                                        If objTCP.Connect(iCheckPort, objDeviceRec.IPAddressLocalIfNone, 5) = True Then
                                            objTCP.Disconnect()
                                            bIsLoaded = True
                                            Exit For
                                        End If
                                        System.Threading.Thread.Sleep(500)
                                    Next
                                    objTCP.Disconnect()
                                    If bIsLoaded = False Then
                                        'didnt load....
                                        objRes.m_bLoaded = False
                                        objRes.m_szError = "Failed To Connect To EftConnect"
                                    End If
                                End If
                            End If
                        Else
                            ' A missing executable leaves m_bLoaded False with this message.
                            objRes.m_szError = "File Does Not Exist"
                        End If
                    End If
                Else
                    'already loaded
                    objRes.m_bLoaded = True
                End If
            ' Tries two install folders in order and launches from the first whose directory
            ' exists and whose Shell call succeeds; the second is only tried if the first did not
            ' load. There is no port check. If neither folder exists, the result is not loaded and
            ' m_szError is empty.
            Case cEFTDevices.eEFTSystem.eOcius
                objRes.m_szAppName = "Ocius For PC"
                SafeUpdateLabel(frm, String.Empty, cUsrTxt.Txt("Checking Ocius For PC Running Status"))
                If cSendMessage.WindowOpen("Ocius4pc") = False Then
                    'start it !!
                    SafeUpdateLabel(frm, String.Empty, cUsrTxt.Txt("Loading Ocius For PC"))

                    If objRes.m_bLoaded = False Then
                        If cUtilities.DirectoryExists("C:\Program Files\VeriFone\Ocius For PC") = True Then
                            Try
                                Shell("C:\Program Files\VeriFone\Ocius For PC\OCIUS4PC.exe", AppWinStyle.NormalFocus)
                                objRes.m_bLoaded = True
                            Catch ex As Exception
                                objRes.m_szError = ex.Message
                            End Try
                        End If
                    End If
                    If objRes.m_bLoaded = False Then
                        If cUtilities.DirectoryExists("C:\Program Files\Commidea\Ocius For PC") = True Then
                            Try
                                Shell("C:\Program Files\Commidea\Ocius For PC\OCIUS4PC.exe", AppWinStyle.NormalFocus)
                                objRes.m_bLoaded = True
                            Catch ex As Exception
                                objRes.m_szError = ex.Message
                            End Try
                        End If
                    End If
                Else
                    'already loaded
                    objRes.m_bLoaded = True
                End If
            ' Works like the eOcius branch but with three candidate folders, tried in order. It
            ' then runs the same 15-attempt port probe as the other branches, aimed at the
            ' device's IP. If no folder produced a launch, the message goes through cUsrTxt.Txt
            ' like the on-screen texts.
            Case cEFTDevices.eEFTSystem.eSentinel
                objRes.m_szAppName = "Sentinel"
                SafeUpdateLabel(frm, String.Empty, cUsrTxt.Txt("Checking Sentinel Running Status"))
                If cSendMessage.WindowOpen("Sentinel") = False Then
                    SafeUpdateLabel(frm, String.Empty, cUsrTxt.Txt("Loading Sentinel"))
                    If objRes.m_bLoaded = False Then
                        If cUtilities.DirectoryExists("C:\Program Files\VeriFone\PAYWare Ocius Sentinel") = True Then
                            Try
                                Shell("C:\Program Files\VeriFone\PAYWare Ocius Sentinel\OciusSentinel.exe", AppWinStyle.NormalFocus)
                                objRes.m_bLoaded = True
                            Catch ex As Exception
                                objRes.m_szError = ex.Message
                            End Try
                        End If
                    End If
                    If objRes.m_bLoaded = False Then
                        If cUtilities.DirectoryExists("C:\Program Files\VeriFone\Ocius Sentinel") = True Then
                            Try
                                Shell("C:\Program Files\VeriFone\Ocius Sentinel\OciusSentinel.exe", AppWinStyle.NormalFocus)
                                objRes.m_bLoaded = True
                            Catch ex As Exception
                                objRes.m_szError = ex.Message
                            End Try
                        End If
                    End If

                    If objRes.m_bLoaded = False Then
                        If cUtilities.DirectoryExists("C:\Program Files\Commidea\Ocius Sentinel\") = True Then
                            Try
                                Shell("C:\Program Files\Commidea\Ocius Sentinel\OciusSentinel.exe", AppWinStyle.NormalFocus)
                                objRes.m_bLoaded = True
                            Catch ex As Exception
                                objRes.m_szError = ex.Message
                            End Try
                        End If
                    End If

                    ' Only a launch made in this call is probed; the already-running case further
                    ' down is accepted without a port check.
                    If objRes.m_bLoaded = True Then

                        'check connection ok....

                        If iCheckPort > 0 Then
                            Dim iCount As Integer
                            Dim objTCP As New cTCP(False, szAppPath, cLog.eLogType.All)
                            objTCP.Port = iCheckPort
                            objTCP.EnableEvents = False
                            objTCP.PushOnNoData = True
                            Dim bIsLoaded As Boolean = False
                            For iCount = 1 To 15
                                'on loading - it needs to connect to another and wait a bit.....
                                If objTCP.Connect(iCheckPort, objDeviceRec.IP, 5) = True Then
                                    objTCP.Disconnect()
                                    bIsLoaded = True
                                    Exit For
                                End If
                                System.Threading.Thread.Sleep(500)
                            Next
                            objTCP.Disconnect()
                            If bIsLoaded = False Then
                                'didnt load....
                                objRes.m_bLoaded = False
                                objRes.m_szError = "Failed To Connect To Sentinel"

                            End If
                        End If

                    Else
                        objRes.m_szError = cUsrTxt.Txt("Sentinal Not Installed")
                    End If
                Else
                    'already loaded
                    objRes.m_bLoaded = True
                End If
            Case cEFTDevices.eEFTSystem.WorldPayPosDriver
                objRes.m_szAppName = "WorldPay Hospitality"
                Dim objTCP As cTCP = Nothing
                Dim iPort As Integer = objDeviceRec.PortNo
                Dim szIP As String = objDeviceRec.IP
                If iPort < 1 Then iPort = WORLDPAY_TRANSPORT
                If szIP.Length = 0 Then szIP = "127.0.0.1"

                If objTCP Is Nothing Then
                    objTCP = New cTCP(False, szAppPath, cLog.eLogType.All)
                End If
                If objTCP.IsConnected = False Then
                    SafeUpdateLabel(frm, String.Empty, cUsrTxt.Txt("Connecting To WorldPay Hospitality"))
                    'bugfix - didnt have a poll...
                    objTCP.Connect(iPort, szIP, 6)
                End If
                ' ConnectedWithPoll decides the outcome, not the Connect return value. The
                ' connection is dropped straight after because it is only a probe.
                Dim bIsOK As Boolean = objTCP.ConnectedWithPoll
                objTCP.Disconnect()
                If bIsOK = False Then

                    ' A server is only started when the target is this machine, meaning the
                    ' loopback address or this till's own IP. Any other address is a remote server
                    ' that cannot be launched from here, and it is accepted as loaded even though
                    ' the probe failed.
                    Dim bStart As Boolean = False
                    If szIP = "127.0.0.1" Then bStart = True
                    If szIP = gblOptions.cThisECR.IPAddress Then bStart = True

                    If bStart = True Then
                        If cUtilities.DirectoryExists("C:\YESEFT") = True Then
                            'bugfix - wince2 wont start with vb started lower case..its ok with standalone
                            If cSendMessage.WindowTitleOpen("Hospitality Server") = False Then

                                ' Reached only when no window titled "Hospitality Server" exists.
                                ' If that window is already up but did not answer the probe,
                                ' nothing is started and the result keeps m_bLoaded False with no
                                ' message.
                                Dim szStartFile As String = "C:\YESEFT\StartHospitalityServer.bat"
                                Dim objParam As New cRunProgram()

                                ' The batch file runs minimised with C:\YESEFT as its working
                                ' directory. Reachability is still checked after m_bOK.
                                Dim objProgRes As cRunProgram.cRunProgramResult = objParam.RunProgram(szAppPath, szStartFile, String.Empty, Nothing, cRunProgram.eWindowStyle.Minimized, "C:\YESEFT", False, False)
                                If objProgRes.m_bOK = True Then
                                    SafeUpdateLabel(frm, String.Empty, cUsrTxt.Txt("#1 Loaded", objRes.m_szAppName))
                                    ' Pauses one second, then probes again with a 15 connect
                                    ' argument. If that fails but the server window has appeared,
                                    ' it waits one more second and probes a final time, so at most
                                    ' two probes follow a launch.
                                    System.Threading.Thread.Sleep(1000)
                                    SafeUpdateLabel(frm, String.Empty, cUsrTxt.Txt("Connecting To WorldPay Hospitality On: " & szIP & ":" & iPort))
                                    objTCP.Connect(iPort, szIP, 15)
                                    bIsOK = objTCP.ConnectedWithPoll()
                                    objTCP.Disconnect()
                                    If bIsOK = False Then
                                        If cSendMessage.WindowTitleOpen("Hospitality Server") = True Then
                                            System.Threading.Thread.Sleep(1000)
                                            objTCP.Connect(iPort, szIP, 15)
                                            bIsOK = objTCP.ConnectedWithPoll()
                                            objTCP.Disconnect()
                                            If bIsOK = False Then
                                                objRes.m_szError = "Failed To Connect To " + szIP + ":" + iPort.ToString
                                            Else
                                                objRes.m_bLoaded = True
                                            End If
                                        Else
                                            objRes.m_szError = "Cant Find Hospitality Server"
                                        End If
                                    Else
                                        objRes.m_bLoaded = True
                                    End If

                                    'minimize it

                                    Dim hCode As IntPtr = cSendMessage.WindowHandle("Hospitality Server")
                                    ' Both server windows are minimised whether or not the probes
                                    ' succeeded. A zero handle means the window was not found, and
                                    ' that window is skipped.
                                    If hCode <> IntPtr.Zero Then
                                        NativeMethods.ShowWindow(hCode, NativeMethods.SHOW_WINDOW.SW_MINIMIZE)
                                    End If
                                    hCode = cSendMessage.WindowHandle("EVT-Interface Server")
                                    If hCode <> IntPtr.Zero Then
                                        NativeMethods.ShowWindow(hCode, NativeMethods.SHOW_WINDOW.SW_MINIMIZE)
                                    End If

                                Else
                                    objRes.m_szError = objProgRes.m_szError
                                End If
                            Else
                                'already open....
                            End If
                        Else
                            objRes.m_szError = "Folder c:\YESEFT Does Not Exist"
                        End If
                    Else
                        'ip address is different - either live/test
                        objRes.m_bLoaded = True
                    End If

                Else
                    'already connected...
                    objRes.m_bLoaded = True
                End If

            ' The interface counts as running when cSendMessage finds any window named conHost,
            ' java or javaw, checked in that order, with the first match ending the search.
            ' Otherwise it runs StartPOSServer.bat from C:\YESEFT. If iCheckPort is positive, it
            ' then probes the device IP with the same 15-attempt loop as the other branches.
            Case cEFTDevices.eEFTSystem.eWorldPay
                objRes.m_szAppName = "YES Eft Interface"

                'hospitality, pos or file interface.....

                SafeUpdateLabel(frm, String.Empty, cUsrTxt.Txt("Checking WorldPay Interface Running Status"))
                Dim comArr As New ArrayList
                comArr.Add("conHost")
                comArr.Add("java")
                comArr.Add("javaw")
                'need to check for pop windows
                'can also get caption for hospitality..
                Dim bOpen As Boolean = False
                For Each szCom As String In comArr
                    If cSendMessage.WindowOpen(szCom) = True Then
                        bOpen = True
                        Exit For
                    End If
                Next


                If bOpen = False Then
                    SafeUpdateLabel(frm, String.Empty, cUsrTxt.Txt("Loading WorldPay Interface"))
                    Dim bStarted As Boolean

                    If objRes.m_bLoaded = False Then
                        If cUtilities.DirectoryExists("C:\YESEFT") = True Then
                            Dim szStartFile As String = "C:\YESEFT\StartPOSServer.bat"
                            Dim objParam As New cRunProgram()


                            ' The batch file runs in a normal window from C:\YESEFT. Unlike the
                            ' WorldPayPosDriver branch, no windows are minimised afterwards.
                            Dim objProgRes As cRunProgram.cRunProgramResult = objParam.RunProgram(szAppPath, szStartFile, String.Empty, Nothing, cRunProgram.eWindowStyle.Normal, "C:\YESEFT", False, False)
                            If objProgRes.m_bOK = True Then
                                bStarted = True
                            End If
                        End If
                    End If
                    ' bStarted stays False when the folder is missing or RunProgram fails. In that
                    ' case the result is not loaded and m_szError is left empty.
                    If bStarted = True Then
                        objRes.m_bLoaded = True

                        If iCheckPort > 0 Then
                            Dim iCount As Integer
                            Dim objTCP As New cTCP(False, szAppPath, cLog.eLogType.All)
                            objTCP.Port = iCheckPort
                            objTCP.EnableEvents = False
                            objTCP.PushOnNoData = True
                            Dim bIsLoaded As Boolean = False
                            For iCount = 1 To 15
                                'on loading - it needs to connect to another and wait a bit.....
                                If objTCP.Connect(iCheckPort, objDeviceRec.IP, 5) = True Then
                                    objTCP.Disconnect()
                                    bIsLoaded = True
                                    Exit For
                                End If
                                System.Threading.Thread.Sleep(500)
                            Next
                            objTCP.Disconnect()
                            If bIsLoaded = False Then
                                'didnt load....
                                objRes.m_bLoaded = False
                                objRes.m_szError = "Failed To Connect To WorldPay"

                            End If
                        End If
                    End If

                Else
                    ' Already running: the app name is passed to cUsrTxt.Txt with the "#1 Loaded"
                    ' text, and no port check is made.
                    SafeUpdateLabel(frm, String.Empty, cUsrTxt.Txt("#1 Loaded", objRes.m_szAppName))
                    'already loaded
                    objRes.m_bLoaded = True
                End If

            ' These systems need no local program, so they report loaded without any check. The
            ' Case Else does the same for every system not listed above.
            Case cEFTDevices.eEFTSystem.ePayWareCloud
                objRes.m_bLoaded = True
            Case cEFTDevices.eEFTSystem.ePayWareCloudUk
                objRes.m_bLoaded = True
            Case cEFTDevices.eEFTSystem.ePayStation
                objRes.m_bLoaded = True
            Case Else
                objRes.m_bLoaded = True
        End Select

        Return objRes
    End Function
    ''' <summary>
    ''' Sends the whole buffer in one Socket.Send call and returns True only when the count sent
    ''' equals the buffer length. A Nothing socket or buffer returns False at once. A send exception
    ''' becomes -1, so it can never match the length. A disconnected socket skips the send.
    ''' </summary>
    Public Shared Function WriteTCPData(ByRef objSocket As System.Net.Sockets.Socket, ByVal arrSendBuff As System.Array) As Boolean
        Dim iSent As Integer = 0

        If objSocket Is Nothing = True Then Return False
        If arrSendBuff Is Nothing = True Then Return False

        If objSocket.Connected = True Then
            Try
                iSent = objSocket.Send(arrSendBuff, 0, arrSendBuff.Length, SocketFlags.None)
            Catch ex As Exception
                iSent = -1
            End Try
        End If

        If iSent = arrSendBuff.Length Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Turns a string into bytes for sending. With bDefaultEncode, Encoding.Default is used and the
    ''' byte count may differ from the character count. Otherwise each character becomes one byte
    ''' from Asc, so "A1" gives {65, 49} and the result has exactly one byte per character. An empty
    ''' string gives an empty array in both modes.
    ''' </summary>
    Public Shared Function ConvertStringToByteArray(ByVal stringToConvert As String, ByVal bDefaultEncode As Boolean) As Byte()
        If bDefaultEncode = True Then
            Return (System.Text.Encoding.Default.GetBytes(stringToConvert))

        Else
            ' Sized from the character count, so the loop below fills every slot exactly once.
            Dim barrRes(stringToConvert.Length - 1) As Byte
            Dim i As Char, iCount As Long = 0
            For Each i In stringToConvert
                barrRes(iCount) = Asc(i)
                iCount += 1
            Next
            Return barrRes
        End If
    End Function
    ''' <summary>
    ''' Opens a serial port, creating the object when the caller passes Nothing and handing it back
    ''' through ByRef. A port that is already open returns True untouched, so settings passed on a
    ''' later call are ignored while it stays open. Otherwise the port is set to COM plus the number
    ''' (3 gives COM3), the given baud rate, 8 data bits, no parity, one stop bit, no handshake and
    ''' 5000 ms read and write timeouts, then opened. A port number or baud rate of zero or less
    ''' skips configuration and returns the port's current state, which is False for a new port.
    ''' </summary>
    Public Shared Function ConnectPort(ByRef objPort As System.IO.Ports.SerialPort, ByVal iComPort As Integer, ByVal iBaudRate As Integer) As Boolean
        If objPort Is Nothing Then
            objPort = New System.IO.Ports.SerialPort
        End If
        If objPort.IsOpen = True Then
            Return True
        Else
            If objPort Is Nothing = False Then
                If iBaudRate > 0 And iComPort > 0 Then
                    Try
                        ' Each setting sits in its own Try, so an invalid value is ignored and
                        ' Open is still attempted; success is judged only by IsOpen afterwards.
                        objPort.PortName = "COM" & iComPort
                    Catch ex As Exception
                    End Try

                    Try
                        objPort.BaudRate = iBaudRate
                    Catch ex As Exception
                    End Try

                    Try
                        objPort.Handshake = IO.Ports.Handshake.None
                        objPort.ReadTimeout = 5000
                        objPort.WriteTimeout = 5000
                        objPort.Parity = IO.Ports.Parity.None
                        objPort.StopBits = IO.Ports.StopBits.One
                        objPort.DataBits = 8

                        ''aopen it.......
                        objPort.Open()
                    Catch ex As Exception
                    End Try
                End If
                ' Reflects whether Open succeeded. Every exception from configuration or Open is
                ' hidden, so False is the only failure signal.
                Return objPort.IsOpen
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Collects one LF-terminated reply into objRes. Bytes accumulate in m_arrBytes, and
    ''' PacketComplete marks that an LF was seen. Data holds the text before the first LF; the LF
    ''' and any later bytes stay only in m_arrBytes. The lTimeOut wait restarts for every chunk, so
    ''' a slow but steady sender is never timed out. The method returns on a complete packet and
    ''' otherwise exits with eSocketClosed, eTimeOut or eException. If no LF has arrived, Data holds
    ''' all the text received so far.
    ''' </summary>
    Public Shared Sub GetReplyPayScense(ByRef objRes As cGetPayScenceResult, ByVal objSock As Socket, ByVal lTimeOut As Integer)
        'used for getting laser info back
        'detects \n as ending cahr... \n will be deleted from string....

        Dim dtTimeOut As DateTime
        Dim barrData(60000) As Byte
        Dim lGot As Long
        Dim bErrorFlag As Boolean

        'dont worry abour the local one - will load direct into the object

        bErrorFlag = False
        ' The result is reset first, so earlier contents of a reused objRes never mix into this
        ' reply.
        objRes.PacketComplete = False
        objRes.m_arrBytes = Nothing
        objRes.Data = String.Empty
        objRes.ErrorCode = cGetPayScenceResult.eTCPErrorCodes.eNOERROR

        Do While bErrorFlag = False

            dtTimeOut = Now.AddSeconds(lTimeOut)

            ' A Nothing socket only sets the code here. IsConnected then returns False for it, and
            ' the method leaves at the next check.
            If objSock Is Nothing = True Then
                objRes.ErrorCode = cGetPayScenceResult.eTCPErrorCodes.eSocketClosed
            End If

            If IsConnected(objSock) = False Then
                objRes.ErrorCode = cGetPayScenceResult.eTCPErrorCodes.eSocketClosed
                Exit Sub
            End If

            Try
                ' Polls every millisecond until data is available, the deadline passes or the
                ' socket drops. Each inner exit only leaves this inner loop, and the Available
                ' test below decides what happens next.
                Do While Available(objSock) = 0
                    If Now > dtTimeOut = True Then
                        objRes.ErrorCode = cGetPayScenceResult.eTCPErrorCodes.eTimeOut
                        Exit Do
                    Else
                        If IsConnected(objSock) = False Then
                            objRes.ErrorCode = cGetPayScenceResult.eTCPErrorCodes.eSocketClosed
                            Exit Do
                        Else
                            If Available(objSock) >= 1 Then Exit Do
                            System.Threading.Thread.Sleep(1)
                        End If
                    End If
                Loop
            Catch ex As Exception
            End Try
            ' No data after the wait means a timeout, unless a closed socket was already recorded,
            ' in which case eSocketClosed is kept.
            Dim iAvail As Integer = Available(objSock)
            lGot = 0
            If iAvail < 1 Then
                If objRes.ErrorCode <> cGetPayScenceResult.eTCPErrorCodes.eSocketClosed Then objRes.ErrorCode = cGetPayScenceResult.eTCPErrorCodes.eTimeOut
                Exit Sub
            Else
                barrData.Initialize()
                Try
                    lGot = objSock.Receive(barrData, 0, barrData.Length, SocketFlags.None)
                Catch ex As Exception
                    lGot = -1
                    objRes.ErrorCode = cGetPayScenceResult.eTCPErrorCodes.eException
                    Exit Do
                End Try

                If lGot > 0 Then
                    'got something
                    AddToArray(barrData, objRes.m_arrBytes, lGot)
                    Dim szGot As String = String.Empty
                    If lGot > 0 Then
                        'we have data
                        Dim iNewLinePos As Integer = -1
                        Dim iT As Integer
                        ' The LF search runs over all bytes accumulated so far, not just this
                        ' chunk, so a terminator split from its data across receives is still
                        ' found. Example: bytes "OK", then a chunk "X", LF, "Y", give Data "OKX"
                        ' once the second chunk arrives.
                        For iT = 0 To objRes.m_arrBytes.Length - 1
                            If objRes.m_arrBytes(iT) = Asc(vbLf) Then
                                iNewLinePos = iT
                                Exit For
                            End If
                        Next
                        'search for  code..
                        If iNewLinePos <> -1 Then
                            Dim lGotIncEnd = lGot
                            Dim lGotExcEnd As Long = iNewLinePos + 1

                            szGot = System.Text.Encoding.Default.GetString(objRes.m_arrBytes, 0, iNewLinePos)
                            objRes.PacketComplete = True
                        Else
                            'no eom....
                            szGot = System.Text.Encoding.Default.GetString(objRes.m_arrBytes, 0, objRes.m_arrBytes.Length)
                        End If

                        objRes.Data = szGot
                    End If

                    ' Without an LF the loop goes back for more, and the next chunk is appended to
                    ' the same m_arrBytes.
                    If objRes.PacketComplete = True Then
                        Return
                    End If
                End If
            End If

        Loop

    End Sub
    ''' <summary>
    ''' Reads a line from a serial port one character at a time. Every character received pushes the
    ''' deadline lTimeOut seconds further out, so the limit is on silence between characters, not on
    ''' the whole reply. On LF, every LF and CR is stripped from the text collected and the rest is
    ''' returned in Data. A closed port gives eSocketClosed with Data "Disconnected"; running out of
    ''' time gives eTimeOut with Data "Timeout".
    ''' </summary>
    Public Shared Function GetReply(ByRef objPort As System.IO.Ports.SerialPort, ByVal lTimeOut As Integer) As TCP_REPLY_STRUCT
        Dim objRes As TCP_REPLY_STRUCT
        objRes.Data = String.Empty
        Dim iBytesRead As Integer
        Dim barrData(60000) As Byte
        Dim dtTimeOut As DateTime
        Dim carrData() As Char
        Dim szGot As String = String.Empty
        Dim bTimeOut As Boolean = False

        If objPort Is Nothing Then
            objRes.eErrorCode = eTCPErrorCodes.eSocketClosed
            objRes.Data = "Disconnected"
            Return objRes
        End If

        dtTimeOut = Now.AddSeconds(lTimeOut)

        Do While bTimeOut = False

            If objPort Is Nothing = True Then
                objRes.eErrorCode = eTCPErrorCodes.eSocketClosed
                objRes.Data = "Disconnected"
                Return objRes
            End If

            If objPort.IsOpen = False Then
                objRes.eErrorCode = eTCPErrorCodes.eSocketClosed
                objRes.Data = "Disconnected"
                Exit Do
            End If

            If Now > dtTimeOut = True Then
                bTimeOut = True
                Exit Do
            End If

            carrData = New Char(0) {}

            Try
                ' A Read that throws counts as no data, and that includes a timeout from the
                ' port's ReadTimeout. That timeout is 5000 ms when the port was opened by
                ' ConnectPort, so one pass can block that long and the overall wait can overrun
                ' lTimeOut by up to that amount.
                iBytesRead = objPort.Read(carrData, 0, 1)
            Catch ex As Exception
                iBytesRead = -1
                System.Threading.Thread.Sleep(1)
            End Try
            If iBytesRead > 0 Then
                dtTimeOut = Now.AddSeconds(lTimeOut)
                szGot += New String(carrData)
                ' Example: the characters "O", "K", CR, LF yield Data "OK". CR and LF are removed
                ' wherever they appear, not only at the end.
                If New String(carrData) = vbLf Then
                    Dim iPos As Integer
                    Do
                        iPos = szGot.IndexOf(ControlChars.Lf)
                        If iPos > -1 Then
                            szGot = szGot.Remove(iPos, 1)
                        Else
                            Exit Do
                        End If
                    Loop
                    Do
                        iPos = szGot.IndexOf(Chr(13))
                        If iPos > -1 Then
                            szGot = szGot.Remove(iPos, 1)
                        Else
                            Exit Do
                        End If
                    Loop
                    objRes.Data = szGot
                    Exit Do
                End If
            End If

            If objPort.IsOpen = False Then
                objRes.eErrorCode = eTCPErrorCodes.eSocketClosed
                objRes.Data = "Disconnected"
                Exit Do
            End If

        Loop

        If bTimeOut = True Then
            objRes.eErrorCode = eTCPErrorCodes.eTimeOut
            objRes.Data = "Timeout"
        End If

        Return objRes
    End Function
    ''' <summary>
    ''' Collects a socket reply until a shape rule is met. With iCommaCount above zero, it stops
    ''' when the accumulated bytes contain exactly that many commas. With zero, it stops once any
    ''' accumulated byte equals 6. A negative count has no stop rule, so the read ends only on
    ''' timeout, closure or an exception. Data always holds all text received so far and m_lCommas
    ''' the comma count; the wait restarts after each chunk.
    ''' </summary>
    Public Shared Function GetReply(ByVal objSock As Socket, ByVal iCommaCount As Integer, ByVal lTimeOut As Integer) As TCP_REPLY_STRUCT
        Dim objRes As TCP_REPLY_STRUCT
        objRes.Data = String.Empty
        Dim lGot As Long
        Dim barrData(60000) As Byte
        Dim dtTimeOut As DateTime

        Do
            'Change12/1/6 - timeout has to be after each read - else it can be lost bec its was firing off
            dtTimeOut = Now.AddSeconds(lTimeOut)

            If objSock Is Nothing = True Then
                objRes.eErrorCode = eTCPErrorCodes.eSocketClosed
                objRes.Data = "Disconnected"
                Return objRes
            End If
            If IsConnected(objSock) = False Then
                objRes.eErrorCode = eTCPErrorCodes.eSocketClosed
                objRes.Data = "Disconnected"
                Exit Do
            End If

            Try
                ' Unlike the other readers, this one makes the deadline part of the loop
                ' condition, so an expired wait falls straight through to the Available check
                ' below.
                Do While Available(objSock) = 0 And Now < dtTimeOut
                    If IsConnected(objSock) = False Then
                        objRes.eErrorCode = eTCPErrorCodes.eSocketClosed
                        objRes.Data = "Disconnected"
                        Exit Do
                    End If
                    If Available(objSock) >= 1 Then Exit Do
                    System.Threading.Thread.Sleep(1)
                Loop
            Catch ex As Exception
            End Try
            Dim iAvail As Integer = Available(objSock)
            lGot = 0
            If iAvail < 1 Then
                ' A closed socket already recorded keeps eSocketClosed and "Disconnected";
                ' otherwise the empty wait is reported as a timeout.
                If objRes.eErrorCode <> eTCPErrorCodes.eSocketClosed Then
                    objRes.eErrorCode = eTCPErrorCodes.eTimeOut
                    objRes.Data = "Timeout"
                End If
                Exit Do
            Else
                'Always led me to believe that a class, once declared, i.e. dim barrData
                'thrugh in the previous loop would be initialized before this loop runs again. 
                'Apparently this is not the case.

                'Then I want to be sure that the array is blank before receiving.
                barrData.Initialize()

                Try
                    lGot = objSock.Receive(barrData, 0, barrData.Length, SocketFlags.None)
                Catch ex As Exception
                    lGot = -1
                    objRes.eErrorCode = eTCPErrorCodes.eException
                    objRes.Data = ex.Message
                    Exit Do
                End Try
                If lGot > 0 Then
                    'got something
                    AddToArray(barrData, objRes.m_arrBytes, lGot)

                    Dim szGot As String = System.Text.Encoding.Default.GetString(objRes.m_arrBytes, 0, objRes.m_arrBytes.Length)
                    Dim lComma As Integer = 0
                    objRes.Data = szGot
                    For Each bData As Byte In objRes.m_arrBytes
                        If ChrW(bData) = "," Then lComma += 1
                    Next
                    objRes.m_lCommas = lComma
                    ' The match must be exact. Asking for 3 commas, the chunks "a,b" and ",c,"
                    ' stop after the second; if a chunk takes the total to 4, reading goes on
                    ' until timeout or closure.
                    If iCommaCount > 0 And lComma = iCommaCount Then
                        Exit Do
                    End If
                    If iCommaCount = 0 Then
                        'look for \6
                        For Each bData As Byte In objRes.m_arrBytes
                            If bData = 6 Then
                                Exit Do
                            End If
                        Next
                    End If
                End If
            End If
        Loop

        Return objRes
    End Function
    ''' <summary>
    ''' Uses the same read loop as GetReply, but the reply is complete once the accumulated text
    ''' contains "99=0" and is longer than three characters. The completed reply is logged under
    ''' eLogType.WorldPay. Until then it keeps reading, with the lTimeOut wait restarting after each
    ''' chunk. If reading stops early, it returns whatever arrived with eTimeOut, eSocketClosed or
    ''' eException.
    ''' </summary>
    Public Shared Function GetReplyWorldPay(ByVal objSock As Socket, ByVal lTimeOut As Integer) As TCP_REPLY_STRUCT
        Dim objRes As TCP_REPLY_STRUCT
        objRes.Data = String.Empty
        Dim lGot As Long
        Dim barrData(60000) As Byte
        Dim dtTimeOut As DateTime


        Dim bTimeOut As Boolean = False
        Do While bTimeOut = False
            'Change12/1/6 - timeout has to be after each read - else it can be lost bec its was firing off
            dtTimeOut = Now.AddSeconds(lTimeOut)

            If objSock Is Nothing = True Then
                objRes.eErrorCode = eTCPErrorCodes.eSocketClosed
                objRes.Data = "Disconnected"
                Return objRes
            End If
            If IsConnected(objSock) = False Then
                objRes.eErrorCode = eTCPErrorCodes.eSocketClosed
                objRes.Data = "Disconnected"
                Exit Do
            End If

            Try
                Do While Available(objSock) = 0
                    If Now > dtTimeOut = True Then
                        bTimeOut = True
                        Exit Do
                    Else
                        If IsConnected(objSock) = False Then
                            objRes.eErrorCode = eTCPErrorCodes.eSocketClosed
                            objRes.Data = "Disconnected"
                            Exit Do
                        Else
                            If Available(objSock) >= 1 Then Exit Do
                            System.Threading.Thread.Sleep(1)
                        End If
                    End If
                Loop
            Catch ex As Exception
            End Try
            Dim iAvail As Integer = Available(objSock)
            lGot = 0
            If iAvail < 1 Then
                If objRes.eErrorCode <> eTCPErrorCodes.eSocketClosed Then
                    objRes.eErrorCode = eTCPErrorCodes.eTimeOut
                    objRes.Data = "Timeout"
                End If
                Exit Do
            Else
                'Always led me to believe that a class, once declared, i.e. dim barrData
                'thrugh in the previous loop would be initialized before this loop runs again. 
                'Apparently this is not the case.

                'Then I want to be sure that the array is blank before receiving.
                barrData.Initialize()

                Try
                    lGot = objSock.Receive(barrData, 0, barrData.Length, SocketFlags.None)
                Catch ex As Exception
                    lGot = -1
                    objRes.eErrorCode = eTCPErrorCodes.eException
                    objRes.Data = ex.Message
                    Exit Do
                End Try
                If lGot > 0 Then
                    'got something
                    AddToArray(barrData, objRes.m_arrBytes, lGot)

                    Dim szGot As String = System.Text.Encoding.Default.GetString(objRes.m_arrBytes, 0, objRes.m_arrBytes.Length)
                    Dim bGotFull As Boolean = False

                    ' The marker can arrive anywhere, even split across chunks, because the test
                    ' runs on all text accumulated so far.
                    If szGot.IndexOf("99=0") > -1 And szGot.Length > 3 Then bGotFull = True


                    objRes.Data = szGot
                    If bGotFull = True Then
                        cLog.Log(gblOptions.szAppPath, cLog.eLogType.WorldPay, "GOT: " + objRes.Data)
                        Exit Do
                    End If

                End If
            End If
        Loop

        Return objRes
    End Function
    ''' <summary>
    ''' Reads until either a carriage return appears or the reply holds the expected number of
    ''' commas. A CR in text longer than two characters completes the reply, and then every CR and
    ''' LF is removed from Data. Failing that, exactly 17 commas complete it, or 11 when eMainMode
    ''' is eSendZCode. Timeouts, closures and exceptions are reported as in GetReply.
    ''' </summary>
    Public Shared Function GetReplyCRLF(ByVal objSock As Socket, ByVal eMainMode As enumChipPinMode, ByVal lTimeOut As Integer) As TCP_REPLY_STRUCT
        Dim objRes As TCP_REPLY_STRUCT
        objRes.Data = String.Empty
        Dim lGot As Long
        Dim barrData(60000) As Byte
        Dim dtTimeOut As DateTime

        Dim bTimeOut As Boolean = False
        Do While bTimeOut = False
            'Change12/1/6 - timeout has to be after each read - else it can be lost bec its was firing off
            dtTimeOut = Now.AddSeconds(lTimeOut)

            If objSock Is Nothing = True Then
                objRes.eErrorCode = eTCPErrorCodes.eSocketClosed
                objRes.Data = "Disconnected"
                Return objRes
            End If
            If IsConnected(objSock) = False Then
                objRes.eErrorCode = eTCPErrorCodes.eSocketClosed
                objRes.Data = "Disconnected"
                Exit Do
            End If

            Try
                Do While Available(objSock) = 0
                    If Now > dtTimeOut = True Then
                        bTimeOut = True
                        Exit Do
                    Else
                        If IsConnected(objSock) = False Then
                            objRes.eErrorCode = eTCPErrorCodes.eSocketClosed
                            objRes.Data = "Disconnected"
                            Exit Do
                        Else
                            If Available(objSock) >= 1 Then Exit Do
                            System.Threading.Thread.Sleep(1)
                            If bTimeOut = True Then Exit Do
                        End If
                    End If
                Loop
            Catch ex As Exception
            End Try
            Dim iAvail As Integer = Available(objSock)
            lGot = 0
            If iAvail < 1 Then
                If objRes.eErrorCode <> eTCPErrorCodes.eSocketClosed Then
                    objRes.eErrorCode = eTCPErrorCodes.eTimeOut
                    objRes.Data = "Timeout"
                End If
                Exit Do
            Else
                'Always led me to believe that a class, once declared, i.e. dim barrData
                'thrugh in the previous loop would be initialized before this loop runs again. 
                'Apparently this is not the case.

                'Then I want to be sure that the array is blank before receiving.
                barrData.Initialize()

                Try
                    lGot = objSock.Receive(barrData, 0, barrData.Length, SocketFlags.None)
                Catch ex As Exception
                    lGot = -1
                    objRes.eErrorCode = eTCPErrorCodes.eException
                    objRes.Data = ex.Message
                    Exit Do
                End Try
                If lGot > 0 Then
                    'got something

                    For iLoop As Integer = 0 To lGot - 1
                        Dim VAL As Byte = barrData(iLoop)
                    Next
                    AddToArray(barrData, objRes.m_arrBytes, lGot)

                    Dim szGot As String = System.Text.Encoding.Default.GetString(objRes.m_arrBytes, 0, objRes.m_arrBytes.Length)
                    Dim bGotFull As Boolean = False


                    ' Example: "A,B" followed by CR and LF gives Data "A,B" and ends the read. The
                    ' comma count below is taken on the stripped text, so a reply without a CR can
                    ' still finish on its count alone.
                    If szGot.IndexOf(ControlChars.Cr) > -1 And szGot.Length > 2 Then
                        bGotFull = True
                        Do
                            Dim iPos As Integer = szGot.IndexOf(ControlChars.Lf)
                            If iPos > -1 Then
                                szGot = szGot.Remove(iPos, 1)
                            Else
                                Exit Do
                            End If
                        Loop
                        Do
                            Dim iPos As Integer = szGot.IndexOf(ControlChars.Cr)
                            If iPos > -1 Then
                                szGot = szGot.Remove(iPos, 1)
                            Else
                                Exit Do
                            End If
                        Loop
                    End If

                    objRes.Data = szGot
                    Dim iCount As Integer = 0
                    For Each c As Char In objRes.Data
                        If c = ",".ToString Then iCount += 1
                    Next
                    ' The count must match exactly. In eSendZCode mode, a reply with 11 commas
                    ' finishes here even without a CR.
                    Dim iWanted As Integer = 17
                    If eMainMode = enumChipPinMode.eSendZCode Then iWanted = 11
                    If iCount = iWanted Then bGotFull = True
                    If bGotFull = True Then
                        Exit Do
                    End If

                End If
            End If
        Loop

        Return objRes
    End Function
    ''' <summary>
    ''' Opens a TCP connection through cTCPTimeoutConnect with a 5 argument, using the loopback
    ''' address when szIP is empty. Success is read back from IsConnected on the caller's socket. On
    ''' failure, CloseSocket shuts the socket down and sets the caller's variable to Nothing through
    ''' ByRef.
    ''' </summary>
    Public Shared Function ConnectSocket(ByRef objSock As Socket, ByVal iPort As Integer, ByVal szIP As String) As Boolean
        Dim bOK As Boolean = False
        If szIP.Length = 0 Then szIP = "127.0.0.1"

        Dim objTCP As New cTCPTimeoutConnect(objSock, 5, szIP, iPort)
        objTCP.Connect()

        If IsConnected(objSock) = True Then
            'worked ok - so connected...
            bOK = True
        Else
            'didnt.....
            CloseSocket(objSock)
        End If
        Return bOK
    End Function
    ''' <summary>
    ''' Returns the bytes waiting to be read, or 0 for a Nothing socket or when the property throws
    ''' (for example on a disposed socket), so the polling loops can call it without their own
    ''' checks.
    ''' </summary>
    Public Shared Function Available(ByVal objSock As Socket) As Integer
        Dim iAvailable As Integer = 0
        If objSock Is Nothing = False Then
            Try
                iAvailable = objSock.Available
            Catch ex As Exception
                iAvailable = 0
            End Try
        End If
        Return iAvailable
    End Function
    ''' <summary>
    ''' Shuts down both directions only while connected, because Shutdown on an unconnected socket
    ''' throws. It then closes the socket and clears the caller's reference through ByRef. Every
    ''' error is swallowed, so it can be called on a socket in any state; a Nothing socket is left
    ''' alone.
    ''' </summary>
    Public Shared Sub CloseSocket(ByRef objSocket As Socket)

        If objSocket Is Nothing = False Then
            If IsConnected(objSocket) = True Then
                Try
                    objSocket.Shutdown(SocketShutdown.Both)
                Catch ex As Exception
                End Try
            End If
            Try
                objSocket.Close()
            Catch ex As Exception
            End Try
            objSocket = Nothing
        End If


    End Sub
    ''' <summary>
    ''' Reports Socket.Connected and treats a Nothing socket or an exception as not connected.
    ''' Connected reflects the last send or receive, so a peer that has gone away may still show
    ''' True until an operation fails.
    ''' </summary>
    Public Shared Function IsConnected(ByVal objSock As Socket) As Boolean
        Dim bConnected As Boolean = False
        If objSock Is Nothing = False Then
            Try
                bConnected = objSock.Connected
            Catch ex As Exception
                bConnected = False
            End Try
        End If
        Return bConnected
    End Function
    ''' <summary>
    ''' Logs, converts and sends szData, then optionally waits for a single reply byte. With
    ''' bWaitFor1Byte, it polls every 2 ms for up to iTimeOutSeconds until at least one byte is
    ''' available, reads exactly one byte and logs it. The result is False when the send was
    ''' incomplete, when the socket dropped during the wait, or when nothing arrived in time. The
    ''' byte read is consumed from the socket, so later readers do not see it.
    ''' </summary>
    Public Shared Function SendTCPData(ByVal szData As String, ByVal objClient As Socket, ByVal bWaitFor1Byte As Boolean, ByVal iTimeOutSeconds As Integer, ByVal bUseDefaultEncoding As Boolean, ByVal eLogID As cLog.eLogType) As Boolean

        If objClient Is Nothing = True Then Return False
        If objClient Is Nothing = True Then Return False

        ' The payload's length is written to the log before it is sent.
        cLog.Log(gblOptions.szAppPath, eLogID, "Sending: " & szData.Length & " bytes")
        Dim arrData() As Byte = ConvertStringToByteArray(szData, bUseDefaultEncoding)
        Dim bSent As Boolean = WriteTCPData(objClient, arrData)
        If bSent = True Then
            If bWaitFor1Byte = True Then
                cLog.Log(gblOptions.szAppPath, eLogID, "Waiting For Data")
                Dim dtTimeout As DateTime = DateTime.Now.AddSeconds(iTimeOutSeconds)
                ' The loop also exits early when the socket disconnects, which marks the send as
                ' failed.
                Do While objClient.Available < 1 And Date.Compare(Now, dtTimeout) < 0
                    If objClient.Connected = False Then
                        bSent = False
                        Exit Do
                    End If
                    If objClient.Available >= 1 Then Exit Do
                    System.Threading.Thread.Sleep(2)
                Loop


                Dim iAvailable As Integer
                Try
                    iAvailable = objClient.Available
                Catch ex As Exception
                    iAvailable = 0
                End Try
                Dim iRead As Integer = 0
                Dim barrByte(0) As Byte
                If iAvailable < 1 Then
                    'nothing there
                    bSent = False
                Else
                    Try
                        ' Only one byte is read even if more are waiting; the rest stay queued for
                        ' the next reader.
                        iRead = objClient.Receive(barrByte, 0, barrByte.Length, SocketFlags.None)
                    Catch ex As Exception
                        iRead = -1
                    End Try

                End If

                If iRead > 0 Then
                    Dim szData1 As String = System.Text.Encoding.Default.GetString(barrByte, 0, barrByte.Length)
                    cLog.Log(gblOptions.szAppPath, eLogID, "GOT Bytes: " & iRead & " Data: " & szData1)
                End If
            End If
        End If
        Return bSent
    End Function
    ''' <summary>
    ''' Appends the first lBytesToAdd bytes of arrToAdd to arrMain, creating arrMain when it is
    ''' Nothing. ReDim Preserve reallocates the whole array on each call. Example: an arrMain of 10
    ''' bytes plus 4 new bytes becomes 14 bytes, with the new ones copied in at index 10. Adding
    ''' zero bytes to Nothing yields an empty array.
    ''' </summary>
    Public Shared Sub AddToArray(ByVal arrToAdd() As Byte, ByRef arrMain() As Byte, ByVal lBytesToAdd As Long)
        Dim lStart As Long

        If arrMain Is Nothing = False Then
            lStart = arrMain.Length
            ReDim Preserve arrMain(lStart + lBytesToAdd - 1)
        Else
            ReDim arrMain(lBytesToAdd - 1)
        End If
        Array.Copy(arrToAdd, 0, arrMain, lStart, lBytesToAdd)
    End Sub
    ''' <summary>
    ''' szRootPath is a drive letter without the colon, so "C" reads from C:\YESEFT. Decode runs
    ''' immediately, so the returned object already holds whatever instances the file yielded,
    ''' possibly none.
    ''' </summary>
    Public Shared Function GetWorldPayConfig(ByVal szRootPath As String) As cWorldPayConfig
        Dim objConf As New cWorldPayConfig
        objConf.m_szYesEFTFolder = szRootPath & ":\YESEFT"
        objConf.Decode()
        Return objConf
    End Function
    ''' <summary>
    ''' Per-instance settings read from an XML configuration file, held in m_arrInstances and keyed
    ''' by instance id.
    ''' </summary>
    Public Class cWorldPayConfig

        Public m_arrInstances As New Collections.Hashtable
        Public m_szYesEFTFolder As String = String.Empty
        ''' <summary>
        ''' Returns the stored record for iInstance, or a new one with m_bFound False when the id
        ''' was not in the file. Ports of 1 or less are replaced by the class defaults. Because the
        ''' stored record is a class instance, that replacement and m_bFound are also written into
        ''' the record held in the table. Example: an instance with port 0 comes back with
        ''' m_lTransPort 10000.
        ''' </summary>
        Public Function GetInstanceRec(ByVal iInstance As Integer) As cWorldPaySettingsRec
            Dim objRec As cWorldPaySettingsRec
            If m_arrInstances.ContainsKey(iInstance) = True Then
                objRec = CType(m_arrInstances(iInstance), cWorldPaySettingsRec)
                objRec.m_bFound = True
            Else
                objRec = New cWorldPaySettingsRec
                objRec.m_bFound = False
            End If
            If objRec.m_lStatusPort <= 1 Then
                objRec.m_lStatusPort = WORLDPAY_MSGPORT
            End If
            If objRec.m_lTransPort <= 1 Then
                objRec.m_lTransPort = WORLDPAY_TRANSPORT
            End If
            If objRec.m_lReceiptPort <= 1 Then
                objRec.m_lReceiptPort = WORLDPAY_RECTPORT
            End If
            Return objRec
        End Function
        ''' <summary>
        ''' Reads conf\YESEFTConfiguration.xml under m_szYesEFTFolder; a missing or unloadable file
        ''' leaves m_arrInstances empty. Only elements named instanceconfiguration (in any case)
        ''' exactly three levels below the document node are read. Each is mapped into a
        ''' cWorldPaySettingsRec by its child element names, and unrecognised children are ignored.
        ''' </summary>
        Public Sub Decode()
            If cUtilities.FileExists(m_szYesEFTFolder & "\conf\YESEFTConfiguration.xml") = True Then
                Dim xmldoc As New System.Xml.XmlDocument
                ' With no resolver, XmlDocument does not fetch external DTDs or entities that the
                ' file references.
                xmldoc.XmlResolver = Nothing
                Try
                    xmldoc.Load(m_szYesEFTFolder & "\conf\YESEFTConfiguration.xml")
                Catch ex As Exception
                    xmldoc = Nothing
                End Try
                If xmldoc Is Nothing = False Then
                    For Each T As System.Xml.XmlNode In xmldoc.ChildNodes
                        For Each t1 As System.Xml.XmlNode In T.ChildNodes
                            For Each t2 As System.Xml.XmlNode In t1.ChildNodes
                                Select Case t2.Name.ToLower
                                    Case "instanceconfiguration"

                                        Dim objDesired As New cWorldPaySettingsRec
                                        For Each Conf As System.Xml.XmlNode In t2.ChildNodes
                                            Select Case Conf.Name.ToLower
                                                Case "instanceid"
                                                    ' An instance with no instanceid child keeps id 0.
                                                    objDesired.m_iInstanceNo = cUtilities.StringToInt(Conf.InnerText)
                                                Case "eposreceiptinterface"
                                                    objDesired.m_bEposReceiptInterface = cUtilities.StringToBool(Conf.InnerText)
                                                Case "eposreceiptport"
                                                    objDesired.m_lEposReceiptPort = cUtilities.StringToLong(Conf.InnerText)
                                                Case "receiptport"
                                                    objDesired.m_lReceiptPort = cUtilities.StringToLong(Conf.InnerText)
                                                Case "sendreceipt"
                                                    objDesired.m_bSendReceipt = cUtilities.StringToBool(Conf.InnerText)
                                                Case "receiptdir"
                                                    objDesired.m_szReceiptDir = cUtilities.StringtoString(Conf.InnerText)
                                                Case "port"
                                                    objDesired.m_lTransPort = cUtilities.StringToLong(Conf.InnerText)
                                                Case "ishostedevt"
                                                    objDesired.m_bHosted = cUtilities.StringToBool(Conf.InnerText)
                                                Case "intramessageport"
                                                    objDesired.m_lStatusPort = cUtilities.StringToLong(Conf.InnerText)
                                                Case "intramessageflag"
                                                    objDesired.m_bIntraMessageEnabled = cUtilities.StringToBool(Conf.InnerText)
                                            End Select
                                        Next
                                        ' When two instance blocks share an id, the first one read
                                        ' is kept and later ones are dropped.
                                        If m_arrInstances.ContainsKey(objDesired.m_iInstanceNo) = False Then
                                            m_arrInstances.Add(objDesired.m_iInstanceNo, objDesired)
                                        End If

                                End Select
                            Next
                        Next
                    Next
                End If
            End If
        End Sub
        ''' <summary>
        ''' Settings for one instance. Ports start at 0 and are filled by Decode from the matching
        ''' elements, and GetInstanceRec fills any still at 1 or less with defaults. m_bFound is
        ''' only set by GetInstanceRec.
        ''' </summary>
        Public Class cWorldPaySettingsRec
            Public m_iInstanceNo As Integer
            Public m_bFound As Boolean
            Public m_lReceiptPort As Long
            Public m_lEposReceiptPort As Long    'If different, or 0, use m_l
            Public m_bEposReceiptInterface As Boolean
            Public m_bSendReceipt As Boolean
            Public m_szReceiptDir As String = String.Empty
            Public m_lTransPort As Long
            Public m_lStatusPort As Long
            Public m_bHosted As Boolean 'If true, then can not do split payments
            Public m_bIntraMessageEnabled As Boolean
        End Class
    End Class
    ''' <summary>
    ''' Operation modes. The later aliases share values with earlier members: ChipAndPinGo is 0,
    ''' ePreAuth is 7, eOffLine is 3, eEFTDLL is 4 and ePrintLastReceipt is 11. Code testing the
    ''' value therefore cannot tell an alias from its original, and ToString on such a value may
    ''' give either name. None, Idle and eChipPinSetup continue the numbering at 14, 15 and 16.
    ''' </summary>
    Public Enum enumChipPinMode As Integer
        eTransaction = 0
        eSendOffLineTransactions = 1
        eEFTReport = 2
        eOciusSetOffLineMode = 3
        eOciusCheckForUpdate = 4
        ''' <summary>
        ''' GetReplyCRLF uses this mode to expect 11 commas instead of 17.
        ''' </summary>
        eSendZCode = 5
        eGetCardDetails = 6
        eGetTokenWithValue = 7
        eGetEFTInfo = 8
        eGetTokenVerificationOnly = 9
        eLogout = 10
        eReprintEFTReceipt = 11
        eIncrementPreAuth = 12
        eEndOfDay = 13
        ChipAndPinGo = eTransaction
        ePreAuth = eGetTokenWithValue
        eOffLine = eOciusSetOffLineMode
        eEFTDLL = eOciusCheckForUpdate
        ePrintLastReceipt = eReprintEFTReceipt
        None = 14
        Idle = 15
        eChipPinSetup = 16
    End Enum

End Class
