' Opens cash drawers through several routes: USB devices, drawers wired to a receipt printer, OPOS
' drivers, serial ports, an external program, and native vendor driver DLLs. Each public method
' builds a fresh cOpenDrawerResult, setting DrawerOpened on success and ErrorDescription with the
' reason on failure. Every route except the external program then records the device under its
' PortKey in that route's own fired-drawers collection, adding a key only when it is absent. The
' USB and serial routes share the same parsing of slash-separated decimal command strings into
' bytes. The native DLL routes check for a 64-bit operating system first, and pair each claim or
' init call with a release call.
Option Explicit On
Option Strict On

Imports System.Threading
Imports System.IO.Ports

Partial Public Class cCashDraw2

#Region "Members"

#End Region

  ''' <summary>
  ''' Fires a drawer over USB by trying each device in arrDrawers until OpenUSBPort succeeds, then
  ''' writing a command to that one device and returning at once. Later devices in the list are
  ''' never tried after the first one opens. If none opens, or the list is Nothing or empty, objRes
  ''' and iOpenCount are left exactly as the caller passed them. Both are ByRef, so success adds one
  ''' to the caller's running count and overwrites the caller's result.
  ''' </summary>
  Private Sub DoUSBDrawerProc(ByVal arrDrawers As Microsoft.VisualBasic.Collection, ByVal objDevRec As EposDatabase.cExternalDevicesRec, ByRef objRes As cCashDraw2.cOpenDrawerResult, ByRef iOpenCount As Integer, ByVal objUSBPort As EposDatabase.cUSB)

    If Not arrDrawers Is Nothing Then
      If arrDrawers.Count > 0 Then

        For Each objDeviceInfo As EposDatabase.cUSB.cDeviceInfo In arrDrawers
          Dim bResult As Boolean = OpenUSBPort(objUSBPort, objDeviceInfo, 6)
          If bResult = True Then
            Dim bytToSend() As Byte = Nothing
            Dim szCodeToFireDrawer As String = String.Empty
            ' The command string is chosen by the device record's drawer type. Any other type
            ' leaves the string empty, so the default bytes chosen further down by USB device type
            ' are used.
            If objDevRec.m_eDeviceType = EposDatabase.cExternalDevicesRec.eDeviceType.eSerialCashDr1 Then
              szCodeToFireDrawer = SerialSendCommandPort1
            End If
            If objDevRec.m_eDeviceType = EposDatabase.cExternalDevicesRec.eDeviceType.eSerialCashDr2 Then
              szCodeToFireDrawer = SerialSendCommandPort2
            End If
            If szCodeToFireDrawer.Length > 0 Then
              ' Each slash-separated token becomes one byte. Empty tokens, non-numeric tokens and
              ' values outside 0 to 255 are skipped without an error. For example, "7//x/300/9"
              ' yields the two bytes 7 and 9.
              Dim arr() As String = szCodeToFireDrawer.Split(CChar("/"))
              Dim szError As String = String.Empty
              Dim iCount As Integer
              Dim bytByte As Byte
              For Each szByte As String In arr
                If Not szByte Is Nothing Then
                  If szByte.Length > 0 Then
                    szError = String.Empty
                    Try
                      ' CInt rejects text that is not a number, and CByte rejects values outside 0
                      ' to 255. Either exception only marks the token as skipped.
                      bytByte = CByte(CInt(szByte))
                    Catch exCCA As Exception
                      szError = exCCA.Message()
                    End Try
                    If szError.Length = 0 Then
                      If Not bytToSend Is Nothing Then
                        iCount = bytToSend.Length
                      Else
                        iCount = 0
                      End If
                      ' The array grows by one slot per accepted byte. iCount is the old length,
                      ' so it indexes the new last slot: the first byte goes to index 0 when the
                      ' array is still Nothing.
                      ReDim Preserve bytToSend(iCount)
                      bytToSend(iCount) = bytByte
                    End If
                  End If
                End If
              Next
            End If
            ' Default bytes are used only when no token parsed. They depend on the USB port's
            ' device type, not on the drawer record. Other device types leave nothing to send, so
            ' no write happens and the port is just closed.
            If bytToSend Is Nothing Then
              Select Case objUSBPort.DeviceType
                Case EposDatabase.cUSB.cDeviceInfo.eNumDeviceType.eEpsonReceiptPrinter
                  ReDim bytToSend(4)
                  'Epson Receipt Printer (See the ESC/POS Generic manual)
                  bytToSend(0) = 27 '<ESC>
                  ' AscW returns the character code, which fits in a Byte here because the three
                  ' characters are plain ASCII.
                  bytToSend(1) = AscW("p"c)
                  bytToSend(2) = AscW("0"c)
                  bytToSend(3) = AscW("2"c)
                  bytToSend(4) = 200
                Case EposDatabase.cUSB.cDeviceInfo.eNumDeviceType.eCashDrawer
                  ' The plain USB cash drawer gets a fixed three-byte command instead of the
                  ' printer escape sequence.
                  ReDim bytToSend(2)
                  bytToSend(0) = 0
                  bytToSend(1) = 255
                  bytToSend(2) = 0
              End Select
            End If
            If Not bytToSend Is Nothing Then
              ' A failed write leaves DrawerOpened as it was on entry and only sets the error
              ' text. A True result from an earlier call therefore survives a later failure.
              Dim bResultToSend As Boolean = objUSBPort.Write(bytToSend, 0, bytToSend.Length)
              If bResultToSend Then
                iOpenCount += 1
                objRes.DrawerOpened = True
                objRes.ErrorDescription = String.Empty
                ' Checking the key first records each PortKey once, even when the same drawer is
                ' fired many times.
                If Not m_collUSBDrawersFired.ContainsKey(objDevRec.PortKey) Then
                  m_collUSBDrawersFired.Add(objDevRec.PortKey, objDevRec)
                End If
              Else
                objRes.ErrorDescription = "Failed Send USB Data"
              End If
            End If
            ' The port is closed whether or not a write was attempted or succeeded. The sub then
            ' exits, which ends the device loop.
            objUSBPort.ClosePort()
            Exit Sub
          End If
        Next

      End If
    End If

  End Sub

  ''' <summary>
  ''' Fires a drawer that is attached to a printer: the printer record is looked up in the cache and
  ''' cPrintDocument sends the fire request. A printer number outside the Integer range makes CInt
  ''' throw, and that is not caught here. On success the printer record, not the device record, is
  ''' stored under the device's PortKey.
  ''' </summary>
  Public Function OpenPrinterDrawer(ByVal objDeviceRec As EposDatabase.cExternalDevicesRec, ByVal lPrinterNo As Long) As cOpenDrawerResult

    Dim res As New cOpenDrawerResult
    Dim objPrinter As EposDatabase.cPrintersRec
    objPrinter = (New EposDatabase.cPrinters).FindCache(CInt(lPrinterNo))
    If Not objPrinter Is Nothing Then
      Dim objDocument As New cPrintDocument()
      If (objDocument.FireCashDrawer(gblOptions.szAppPath, gblOptions.cThisECR, objPrinter)) Then
        res.DrawerOpened = True
        If Not m_collPrinterDrawersFired.ContainsKey(objDeviceRec.PortKey) Then
          m_collPrinterDrawersFired.Add(objDeviceRec.PortKey, objPrinter)
        End If
      Else
        res.ErrorDescription = "Failed To Fire Drawer"
      End If
    Else
      res.ErrorDescription = "Failed To Find Printer " & lPrinterNo
    End If
    Return (res)

  End Function

  ''' <summary>
  ''' Fires a drawer through OPOS: it opens the configured OPOS port as a cash drawer device, then
  ''' asks the driver to open the drawer. DrawerOpened copies what the driver reports, so a call can
  ''' succeed while DrawerOpened stays False with no error text.
  ''' </summary>
  Public Function OposOpenDrawer(ByVal objDevRec As EposDatabase.cExternalDevicesRec) As cOpenDrawerResult

    Dim res As New cOpenDrawerResult()
    Dim objOPOS As New EposDatabase.cOpos()
    res.DrawerOpened = False
    Dim pResult As EposDatabase.cOpos.cOPOSResult = objOPOS.OpenPort(m_szAppPath, EposDatabase.cOpos.cOposDevice.eOposDeviceType.eCashDraw, objDevRec.OPOSPort)
    If pResult.m_bOK Then
      Dim dResult As EposDatabase.cOpos.cOPOSDrawerResult = objOPOS.OpenDrawer()
      If dResult.m_bOK Then
        res.DrawerOpened = dResult.m_bDrawerOpened
      Else
        res.ErrorDescription = dResult.m_szError
      End If
    Else
      res.ErrorDescription = pResult.m_szError
    End If

    ' The port is closed on every path, including when OpenPort failed.
    objOPOS.ClosePort()
    If res.DrawerOpened Then
      ' The caller is blocked for DelayOnDrawerFire only after a successful fire, before the
      ' drawer is recorded and the result returned.
      Thread.Sleep(DelayOnDrawerFire)
      If Not m_collOPOSDrawersFired.ContainsKey(objDevRec.PortKey) Then
        m_collOPOSDrawersFired.Add(objDevRec.PortKey, objDevRec)
      End If
    End If
    Return res

  End Function

  'Note current version only handles 1 serial port per drawer
  Public Function OpenDrawerSerial(ByVal objDeviceRec As EposDatabase.cExternalDevicesRec, ByVal objRearDisplay As EposDatabase.cRearDisplay) As cOpenDrawerResult

    ' Fires a drawer by writing raw bytes to COM port m_iComPort. It reuses the rear display's
    ' open port when both share the port name, and otherwise opens, configures and then disposes
    ' its own port. A port number of zero or less returns not-opened with no error text.
    Dim res As New cOpenDrawerResult
    Dim bytByte As Byte
    If objDeviceRec.m_iComPort > 0 Then
      Dim szSerialPort As String = "COM" & objDeviceRec.m_iComPort
      'Is Port used by rear display
      Dim szRDPort As String = String.Empty
      ' The rear display port name is only looked up on the eVivaClassic till model. On other
      ' models szRDPort stays empty, can never equal "COMn", and a separate port is always
      ' created.
      If m_eTillModel = EposDatabase.cECRRec.eTillModels.eVivaClassic Then
        If Not objRearDisplay Is Nothing Then
          szRDPort = objRearDisplay.SerialPortName
        End If
      End If
      Dim bytToSend() As Byte = Nothing
      ' StringData1 on the device record takes priority. The drawer-type defaults are used only
      ' when StringData1 is empty.
      Dim szCodeToFireDrawer As String = objDeviceRec.StringData1
      'If cash drawer command settings not overriden by serial port settings
      If szCodeToFireDrawer.Length = 0 Then
        Select Case objDeviceRec.m_eDeviceType
          Case EposDatabase.cExternalDevicesRec.eDeviceType.eSerialCashDr1
            szCodeToFireDrawer = SerialSendCommandPort1
          Case EposDatabase.cExternalDevicesRec.eDeviceType.eSerialCashDr2
            szCodeToFireDrawer = SerialSendCommandPort2
        End Select
      End If
      If szCodeToFireDrawer.Length > 0 Then
        'split the string into bytes
        Dim arr() As String = szCodeToFireDrawer.Split(CChar("/"))
        Dim szError As String = String.Empty
        If Not arr Is Nothing Then
          If arr.Length > 0 Then
            Dim iCount As Integer
            For Each szByte As String In arr
              If Not szByte Is Nothing Then
                If szByte.Length > 0 Then
                  szError = String.Empty
                  Try
                    ' Same token rules as the USB route: bad or out-of-range tokens are dropped,
                    ' so "10/abc/20" sends the two bytes 10 and 20.
                    bytByte = CByte(CInt(szByte))
                  Catch exCCA As Exception
                    szError = exCCA.Message()
                  End Try
                  If szError.Length = 0 Then
                    If Not bytToSend Is Nothing Then
                      iCount = bytToSend.Length
                    Else
                      iCount = 0
                    End If
                    ReDim Preserve bytToSend(iCount)
                    bytToSend(iCount) = bytByte
                  End If
                End If
              End If
            Next
          End If
        End If
        ' A command string made only of bad tokens, such as "abc/999", leaves bytToSend Nothing
        ' and reports "No Bytes To Send".
        If Not bytToSend Is Nothing Then
          If bytToSend.Length > 0 Then
            Dim bIsOpen As Boolean = False
            Dim spCD As EposDatabase.cSerialPortEx = Nothing
            Dim bClosePort As Boolean = False
            ' The rear display's port object is shared, already configured and owned by the
            ' display. bClosePort stays False so that it is neither reconfigured nor closed here,
            ' and the display keeps its connection.
            If szRDPort = szSerialPort Then
              spCD = objRearDisplay.SerialPortObject
            Else
              spCD = New EposDatabase.cSerialPortEx("cCashDrawer2.OpenDrawerSerial", m_szAppPath)
              bClosePort = True
              ' Each setting has its own Try so that one bad value does not stop the rest from
              ' being applied. ErrorDescription keeps only the last message. None of these
              ' failures clears DrawerOpened by itself; the outcome is decided later by IsOpen and
              ' Write. A successful fire can therefore return with a non-empty ErrorDescription.
              Try
                spCD.PortName = "COM" & objDeviceRec.m_iComPort
              Catch exSet As Exception
                res.ErrorDescription = exSet.Message()
              End Try
              'get an error here caused by duplicating a till and opening the till program on a server
              Try
                spCD.BaudRate = objDeviceRec.m_iBaudRate
              Catch exSet As Exception
                res.ErrorDescription = exSet.Message()
                'drawer fired OK on client till even though it has a baud setting of 9600
              End Try
              Try
                spCD.Parity = objDeviceRec.m_eParity
              Catch exSet As Exception
                res.ErrorDescription = exSet.Message()
              End Try
              Try
                spCD.StopBits = objDeviceRec.m_eStopBits
              Catch exSet As Exception
                res.ErrorDescription = exSet.Message()
              End Try
              Try
                spCD.DataBits = objDeviceRec.m_iDataBits
              Catch exSet As Exception
                res.ErrorDescription = exSet.Message()
              End Try
              Try
                ' Write and read each give up after 2000 ms. A write that blocks longer throws,
                ' and that exception is reported as the failure below.
                spCD.WriteTimeout = 2000
              Catch exSet As Exception
                res.ErrorDescription = exSet.Message()
              End Try
              Try
                spCD.ReadTimeout = 2000
              Catch exSet As Exception
                res.ErrorDescription = exSet.Message()
              End Try
              Try
                spCD.DtrEnable = objDeviceRec.m_bDTREnable
              Catch exSet As Exception
                res.ErrorDescription = exSet.Message()
              End Try
              Try
                spCD.RtsEnable = objDeviceRec.m_bRTSEnable
              Catch exSet As Exception
                res.ErrorDescription = exSet.Message()
              End Try
              Try
                spCD.Open()
              Catch exOpn As Exception
                res.ErrorDescription = exOpn.Message()
              End Try
            End If
            If Not spCD Is Nothing Then
              bIsOpen = False
              Try
                ' IsOpen is read inside a Try, and any exception counts as not open. A failed Open
                ' call above therefore leads here to DrawerOpened False, with the open error text
                ' kept.
                bIsOpen = spCD.IsOpen
              Catch exIO As Exception
                bIsOpen = False
              End Try
              If bIsOpen Then
                Try
                  spCD.Write(bytToSend, 0, bytToSend.Length)
                  ' Success means the bytes were handed to the port without an exception. No reply
                  ' from the drawer is read.
                  res.DrawerOpened = True
                Catch exWr As Exception
                  res.DrawerOpened = False
                  res.ErrorDescription = exWr.Message()
                End Try
              Else
                res.DrawerOpened = False
              End If
              ' Only ports created by this method are cleaned up. The buffers are discarded and
              ' the port closed only if it opened, but Dispose always runs. Each step swallows its
              ' own exception so the later steps still run.
              If bClosePort Then
                If bIsOpen Then
                  Try
                    spCD.DiscardInBuffer()
                  Catch exDis As Exception
                  End Try
                  Try
                    spCD.DiscardOutBuffer()
                  Catch exDis As Exception
                  End Try
                  Try
                    spCD.Close()
                  Catch exDis As Exception
                  End Try
                End If
                Try
                  spCD.Dispose()
                Catch exDis As Exception
                End Try
                spCD = Nothing
              End If
            End If
          Else
            res.DrawerOpened = False
          End If
        Else
          res.DrawerOpened = False
          res.ErrorDescription = "No Bytes To Send"
        End If
      Else
        res.ErrorDescription = "No Command To Send"
      End If
    Else
      res.DrawerOpened = False
    End If

    ' Recording is shared by all the branches above, so only a successful write reaches the serial
    ' fired collection.
    If res.DrawerOpened Then
      If Not m_collSerialDrawersFired.ContainsKey(objDeviceRec.PortKey) Then
        m_collSerialDrawersFired.Add(objDeviceRec.PortKey, objDeviceRec)
      End If
    End If
    Return (res)

  End Function

  ''' <summary>
  ''' Treats StringData1 as the path of a program whose run opens the drawer. Any running instance
  ''' of that program is killed first, then it is started hidden. Success depends only on the run
  ''' result; this route keeps no fired-drawer record.
  ''' </summary>
  Public Function OpenExecutableFile(ByVal objDeviceRec As EposDatabase.cExternalDevicesRec) As cOpenDrawerResult

    Dim res As New cOpenDrawerResult

    m_szLastWriteError = String.Empty

    If objDeviceRec.StringData1.Length > 0 Then
      If EposDatabase.cUtilities.FileExists(objDeviceRec.StringData1) Then
        Dim objRunProgram As New cRunProgram
        Dim szWorkingDirectory As String
        Try
          ' If GetDirectoryName throws, the directory becomes empty and the check below falls back
          ' to gblOptions.szAppPath as the working directory.
          szWorkingDirectory = System.IO.Path.GetDirectoryName(objDeviceRec.StringData1)
        Catch ex As Exception
          szWorkingDirectory = String.Empty
        End Try
        If szWorkingDirectory.Length = 0 Then
          szWorkingDirectory = gblOptions.szAppPath
        End If
        'kill any previous open instances of the file 
        objRunProgram.KillProcess(objDeviceRec.StringData1)
        'run the file
        Dim runResult As cRunProgram.cRunProgramResult = objRunProgram.RunProgram(m_szAppPath,
                                                                                  objDeviceRec.StringData1,
                                                                                  String.Empty,
                                                                                  Nothing,
                                                                                  cRunProgram.eWindowStyle.Hidden,
                                                                                  szWorkingDirectory,
                                                                                  True,
                                                                                  False)
        ' DrawerOpened reflects only whether RunProgram reported success, not any exit status of
        ' the program about the drawer.
        If runResult.m_bOK = True Then
          res.DrawerOpened = True
        Else
          res.ErrorDescription = runResult.m_szError
        End If
      Else
        res.ErrorDescription = "File Does Not Exist: " & objDeviceRec.StringData1()
      End If
    Else
      res.ErrorDescription = "No Application"
    End If
    Return (res)

  End Function

  ''' <summary>
  ''' Fires the drawer through the 32-bit native Sharp driver call, passing m_iCDPort. On a 64-bit
  ''' operating system, or with a port of zero or less, it returns "Not Supported" without calling
  ''' the driver.
  ''' </summary>
  Public Function OpenPortSharpXSeriesCashDrawerDriver(ByVal objDeviceRec As EposDatabase.cExternalDevicesRec) As cOpenDrawerResult

    Dim res As New cOpenDrawerResult()
    Dim iSerialPort = objDeviceRec.m_iCDPort
    m_szLastWriteError = String.Empty
    Dim b64Bit As Boolean

    b64Bit = NativeMethods.Is64BitOperatingSystem()

    If iSerialPort > 0 Then
      Dim iError = 0
      If Not b64Bit Then
        Try
          iError = NativeMethods.Win32.OpenSharpXSeriesDrawer(iSerialPort)
          ' The driver reports success with a positive code. Zero or a negative code is returned
          ' in the text, for example "Result Code: 0".
          If iError > 0 Then
            res.DrawerOpened = True
          Else
            res.DrawerOpened = False
            res.ErrorDescription = "Result Code: " & iError
          End If
        Catch e As Exception
          res.DrawerOpened = False
          res.ErrorDescription = e.Message
        End Try
      Else
        '64 bit Operating Sytem
        res.DrawerOpened = False
        res.ErrorDescription = "Not Supported"
      End If
    Else
      res.DrawerOpened = False
      res.ErrorDescription = "Not Supported"
    End If

    If res.DrawerOpened Then
      If Not m_collSharpXSeriesDLLDrawersFired.ContainsKey(objDeviceRec.PortKey) Then
        m_collSharpXSeriesDLLDrawersFired.Add(objDeviceRec.PortKey, objDeviceRec)
      End If
    End If
    Return (res)

  End Function

  ''' <summary>
  ''' Pulses a drawer through the G615 DLL that matches the operating system's bitness, and it must
  ''' be in m_szAppPath. The sequence is init, set the drawer line on, wait 500 ms, set it off, then
  ''' release. Only ports 1 and 2 are handled. Every failure is also written to the log.
  ''' </summary>
  Public Function OpenDataVanCashDrawerDriver(ByVal objDeviceRec As EposDatabase.cExternalDevicesRec) As cOpenDrawerResult

    Dim res As New cOpenDrawerResult
    Dim iSerialPort = objDeviceRec.m_iCDPort
    m_szLastWriteError = String.Empty
    Dim bOpen As Boolean = True
    Dim b64Bit As Boolean

    b64Bit = NativeMethods.Is64BitOperatingSystem()

    If iSerialPort > 0 Then
      Dim iError As Short
      Dim szFileName As String = String.Empty
      If Not b64Bit Then

        'Using G615-CD-Interface.dll
        szFileName = m_szAppPath & "G615-CD-Interface.dll"
        If EposDatabase.cUtilities.FileExists(szFileName) Then
          Try
            ' Init returns 0 for success, and a positive value is reported as not initialized. -1
            ' is set by this code for a missing DLL or an exception, so that the fire step below
            ' is skipped.
            iError = NativeMethods.Win32.InitG516Drawer()
            If iError > 0 Then
              res.DrawerOpened = False
              res.ErrorDescription = "Drawer Did Not Initialize"
            End If
          Catch e As Exception
            iError = -1
            res.DrawerOpened = False
            res.ErrorDescription = e.Message
          End Try
        Else
          iError = -1
          res.DrawerOpened = False
          res.ErrorDescription = "DLL Does Not Exist: " & szFileName
        End If

        ' The fire is attempted only when init returned exactly 0. The release call below runs in
        ' either case.
        If iError = 0 Then
          Try
            bOpen = True
            Select Case iSerialPort
              Case 1
                ' The driver returns 0 for failure, and any other value counts as the drawer
                ' opening.
                If NativeMethods.Win32.SetC615CD_CashDrawer1(bOpen) = 0 Then
                  res.DrawerOpened = False
                  res.ErrorDescription = "Failed To Open Drawer " & iSerialPort
                Else
                  res.DrawerOpened = True
                End If
              Case 2
                If NativeMethods.Win32.SetC615CD_CashDrawer2(bOpen) = 0 Then
                  res.DrawerOpened = False
                  res.ErrorDescription = "Failed To Open Drawer " & iSerialPort
                Else
                  res.DrawerOpened = True
                End If
              Case Else
                res.DrawerOpened = False
                res.ErrorDescription = "Port Not Supported"
            End Select
          Catch e As Exception
            res.DrawerOpened = False
            res.ErrorDescription = e.Message
          End Try

          'Sleep a short while
          Thread.Sleep(500)

          ' This second call drops the drawer line set above, which makes the fire a 500 ms pulse.
          ' Its return value is ignored, but an exception here turns an earlier success into a
          ' failure.
          Try
            bOpen = False
            Select Case iSerialPort
              Case 1
                NativeMethods.Win32.SetC615CD_CashDrawer1(bOpen)
              Case 2
                NativeMethods.Win32.SetC615CD_CashDrawer2(bOpen)
              Case Else
                res.DrawerOpened = False
                res.ErrorDescription = "Port Not Supported"
            End Select
          Catch e As Exception
            res.DrawerOpened = False
            res.ErrorDescription = e.Message
          End Try
        End If

        Try
          ' Release runs even after a failed init or fire, and its errors are ignored so the
          ' method still returns a result.
          NativeMethods.Win32.ReleaseG516Drawer()
        Catch e As Exception
        End Try

      Else
        '64 bit Operating Sytem

        'Using G615-CD-Interface.64.DLL
        szFileName = m_szAppPath & "G615-CD-Interface.64.DLL"
        If EposDatabase.cUtilities.FileExists(szFileName) Then
          Try
            ' The 64-bit branch repeats the 32-bit sequence exactly, against the Win64 entry
            ' points of the 64-bit DLL.
            iError = NativeMethods.Win64.InitG516Drawer()
            If iError > 0 Then
              res.DrawerOpened = False
              res.ErrorDescription = "Drawer Did Not Initialize"
            End If
          Catch e As Exception
            iError = -1
            res.DrawerOpened = False
            res.ErrorDescription = e.Message
          End Try
        Else
          iError = -1
          res.DrawerOpened = False
          res.ErrorDescription = "DLL Does Not Exist: " & szFileName
        End If

        If iError = 0 Then
          Try
            bOpen = True
            Select Case iSerialPort
              Case 1
                ' A return of 0 is failure, as in the 32-bit branch. Any other value marks the
                ' drawer opened.
                If NativeMethods.Win64.SetC615CD_CashDrawer1(bOpen) = 0 Then
                  res.DrawerOpened = False
                  res.ErrorDescription = "Failed To Open Drawer " & iSerialPort
                Else
                  res.DrawerOpened = True
                End If
              Case 2
                If NativeMethods.Win64.SetC615CD_CashDrawer2(bOpen) = 0 Then
                  res.DrawerOpened = False
                  res.ErrorDescription = "Failed To Open Drawer " & iSerialPort
                Else
                  res.DrawerOpened = True
                End If
              Case Else
                res.DrawerOpened = False
                res.ErrorDescription = "Port Not Supported"
            End Select
          Catch e As Exception
            res.DrawerOpened = False
            res.ErrorDescription = e.Message
          End Try

          'Sleep a short while
          Thread.Sleep(500)

          ' The off call ends the 500 ms pulse. An exception here overrides an earlier success.
          Try
            bOpen = False
            Select Case iSerialPort
              Case 1
                NativeMethods.Win64.SetC615CD_CashDrawer1(bOpen)
              Case 2
                NativeMethods.Win64.SetC615CD_CashDrawer2(bOpen)
              Case Else
                res.DrawerOpened = False
                res.ErrorDescription = "Port Not Supported"
            End Select
          Catch e As Exception
            res.DrawerOpened = False
            res.ErrorDescription = e.Message
          End Try
        End If

        Try
          NativeMethods.Win64.ReleaseG516Drawer()
        Catch e As Exception
        End Try

      End If
    Else
      res.DrawerOpened = False
      res.ErrorDescription = "Not Supported"
    End If

    If res.DrawerOpened Then
      If Not m_collDatavanDLLDrawersFired.ContainsKey(objDeviceRec.PortKey) Then
        m_collDatavanDLLDrawersFired.Add(objDeviceRec.PortKey, objDeviceRec)
      End If
    Else
      ' Failures are logged with whatever error text the steps above left behind.
      EposDatabase.cLog.Log(m_szAppPath, EposDatabase.cLog.eLogType.eOtherError, "Datavan Drawer Error: " & res.ErrorDescription)
    End If
    Return (res)

  End Function

  ''' <summary>
  ''' Opens one of two drawers through cMicrosComms: drawer 1 for eSerialCashDr1 and drawer 2 for
  ''' eSerialCashDr2. The comms object is created if the field is empty and opened if it is not
  ''' already open. It is always closed and cleared at the end, so each call starts with a fresh
  ''' object.
  ''' </summary>
  Public Function OpenMicrosWS6DrawerDriver(ByVal objDeviceRec As EposDatabase.cExternalDevicesRec) As cOpenDrawerResult

    Dim res As New cOpenDrawerResult
    m_szLastWriteError = String.Empty

    If m_objMicrosComms Is Nothing Then
      m_objMicrosComms = New EposDatabase.cMicrosComms()
    End If
    Dim oResult As EposDatabase.cMicrosComms.cOpenResult

    If Not m_objMicrosComms.PortOpen Then
      oResult = m_objMicrosComms.Open(m_szAppPath, False)
    Else
      ' When the port is already open, a success result is built by hand so that the shared check
      ' below goes straight on to OpenDrawer.
      oResult = New EposDatabase.cMicrosComms.cOpenResult
      oResult.m_bError = False
      oResult.m_szError = String.Empty
    End If

    If Not oResult.m_bError Then
      ' PortOpen is checked again because Open can return without an error while still leaving the
      ' port closed.
      If m_objMicrosComms.PortOpen Then
        Dim oTResult As EposDatabase.cMicrosComms.OpenDrawerResult
        Select Case objDeviceRec.m_eDeviceType
          Case EposDatabase.cExternalDevicesRec.eDeviceType.eSerialCashDr1
            oTResult = m_objMicrosComms.OpenDrawer(1)
            If Not oTResult.m_bError Then
              res.DrawerOpened = True
            Else
              res.ErrorDescription = oTResult.m_szError
            End If

          Case EposDatabase.cExternalDevicesRec.eDeviceType.eSerialCashDr2
            oTResult = m_objMicrosComms.OpenDrawer(2)
            If Not oTResult.m_bError Then
              res.DrawerOpened = True
            Else
              res.ErrorDescription = oTResult.m_szError
            End If
          Case Else
            res.ErrorDescription = "Drawer Not Supported"
        End Select
      Else
        res.ErrorDescription = "Port Not Open"
      End If

      If res.DrawerOpened Then
        If Not m_collMicrosWS6DrawersFired.ContainsKey(objDeviceRec.PortKey) Then
          m_collMicrosWS6DrawersFired.Add(objDeviceRec.PortKey, objDeviceRec)
        End If
      End If
    Else
      res.ErrorDescription = oResult.m_szError
    End If
    ' Closing here runs on both the success and the failure path, which keeps the port from being
    ' left open between calls.
    If Not m_objMicrosComms Is Nothing Then
      m_objMicrosComms.Close()
      m_objMicrosComms = Nothing
    End If
    Return (res)

  End Function

  ''' <summary>
  ''' Opens the drawer through the 32-bit i71dll.dll in m_szAppPath with a claim, open and release
  ''' sequence, always using drawer number 3. A 64-bit operating system is reported as "Not
  ''' Supported".
  ''' </summary>
  Public Function OpenZonali700DriverDrawerDriver(ByVal objDeviceRec As EposDatabase.cExternalDevicesRec) As cOpenDrawerResult

    Dim res As New cOpenDrawerResult
    m_szLastWriteError = String.Empty
    Dim b64Bit As Boolean

    Dim szFileName As String = String.Empty

    b64Bit = NativeMethods.Is64BitOperatingSystem()

    If b64Bit Then
      res.DrawerOpened = False
      res.ErrorDescription = "Not Supported"
    Else
      szFileName = m_szAppPath & "i71dll.dll"
      If EposDatabase.cUtilities.FileExists(szFileName) Then
        Dim iError As Integer
        Dim iDrawerNumber As Integer = 3

        Try
          ' The claim result is overwritten by the open call and never checked. Only the open call
          ' decides success.
          iError = NativeMethods.Win32.claimCashDrawer()
        Catch exDA As Exception
        End Try
        Try
          iError = NativeMethods.Win32.openCashDrawer(iDrawerNumber)
        Catch exODR As Exception
          ' An exception from the open call is mapped to 0, which the check below treats as
          ' failure.
          iError = 0
        End Try
        ' Only a return of exactly 1 counts as opened. Any other value leaves DrawerOpened False
        ' with no error text.
        If iError = 1 Then
          res.DrawerOpened = True
        End If
        Try
          ' Release always runs once the DLL exists, and both its result and its errors are
          ' ignored.
          iError = NativeMethods.Win32.releaseCashDrawer()
        Catch exRD As Exception
        End Try

      Else
        res.DrawerOpened = False
        res.ErrorDescription = "Missing DLL " & szFileName
      End If
    End If

    If res.DrawerOpened Then
      If Not m_collOtherCashDrawerDLLDrawersFired.ContainsKey(objDeviceRec.PortKey) Then
        m_collOtherCashDrawerDLLDrawersFired.Add(objDeviceRec.PortKey, objDeviceRec)
      End If
    End If
    Return (res)

  End Function

End Class
