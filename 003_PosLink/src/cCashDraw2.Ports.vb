Imports System.Runtime.InteropServices
Imports System.Threading
Imports EposDatabase

Partial Public Class cCashDraw2

#Region "Port drivers"
    ''' <summary>
    ''' The write side of the port drivers whose read side ReadPortChar uses through NativeMethods,
    ''' the physical-address calls of the 64-bit driver and the PT cash drawer DLL's fire call.
    ''' A missing driver throws, and the callers turn that into an error.
    ''' </summary>
    Private Class PortDrivers
        <DllImport("inpout32.dll", EntryPoint:="Out32")> Public Shared Sub Out32(ByVal iPort As Short, ByVal iValue As Short)
        End Sub
        <DllImport("inpoutx64.dll", EntryPoint:="Out32")> Public Shared Sub Out32_x64(ByVal iPort As Short, ByVal iValue As Short)
        End Sub
        <DllImport("dlportio.dll")> Public Shared Sub DlPortWritePortUchar(ByVal iPort As Integer, ByVal bValue As Byte)
        End Sub
        <DllImport("inpout32.dll", EntryPoint:="GetPhysLong")> Public Shared Function GetPhysLong(ByVal pbPhysAddr As IntPtr, ByRef iPhysVal As UInteger) As Boolean
        End Function
        <DllImport("inpout32.dll", EntryPoint:="SetPhysLong")> Public Shared Function SetPhysLong(ByVal pbPhysAddr As IntPtr, ByVal iPhysVal As UInteger) As Boolean
        End Function
        <DllImport("inpoutx64.dll", EntryPoint:="GetPhysLong")> Public Shared Function GetPhysLong_x64(ByVal pbPhysAddr As IntPtr, ByRef iPhysVal As UInteger) As Boolean
        End Function
        <DllImport("inpoutx64.dll", EntryPoint:="SetPhysLong")> Public Shared Function SetPhysLong_x64(ByVal pbPhysAddr As IntPtr, ByVal iPhysVal As UInteger) As Boolean
        End Function
        <DllImport("Cash_Drawer_DLL_32.dll", EntryPoint:="OpenCash")> Public Shared Function OpenCash(ByVal arrPort() As Char) As Integer
        End Function
        <DllImport("Cash_Drawer_DLL_64.dll", EntryPoint:="OpenCash")> Public Shared Function OpenCash_x64(ByVal arrPort() As Char) As Integer
        End Function
    End Class
#End Region

#Region "Members"
    Private m_objReadStatusThread As Thread
#End Region

    Public Sub New()
        ReDim m_szDrawOutputAddress(MAX_DRAWERS)
        ReDim m_iBeforeFireDecimalValue(MAX_DRAWERS)
        ReDim m_iAfterFireDecimalValue(MAX_DRAWERS)
        ReDim m_bSupportsPortDriver(MAX_DRAWERS)
        ReDim m_objFireDrawerBits(MAX_DRAWERS)
        ReDim m_objDrawerClosedBits(MAX_DRAWERS)
        For i As Integer = 0 To MAX_DRAWERS
            m_szDrawOutputAddress(i) = String.Empty
            m_objFireDrawerBits(i) = New cBitMask
            m_objDrawerClosedBits(i) = New cBitMask
        Next
        m_szDrawInputAddress = String.Empty
        m_arrWinbondCommands = New ArrayList
        m_lDelayOnDrawerFire = 250
        m_bSendResetDrawerValue = True
        m_eLogId = cLog.eLogType.eOtherError
        m_collPortIODrawersFired = New Hashtable
        m_collPrinterDrawersFired = New Hashtable
        m_collUSBDrawersFired = New Hashtable
        m_collSerialDrawersFired = New Hashtable
        m_collOPOSDrawersFired = New Hashtable
        m_collPTCashDrawerDLLDrawersFired = New Hashtable
        m_collSharpXSeriesDLLDrawersFired = New Hashtable
        m_collDatavanDLLDrawersFired = New Hashtable
        m_collOtherCashDrawerDLLDrawersFired = New Hashtable
        m_collMicrosWS6DrawersFired = New Hashtable
    End Sub

#Region "Drawer settings"
    ''' <summary>The bits written to fire drawer 1 to 3.</summary>
    Public ReadOnly Property FireDrawerBits(ByVal iDrawer As Integer) As cBitMask
        Get
            Return m_objFireDrawerBits(iDrawer)
        End Get
    End Property

    ''' <summary>The bits of the input port that read as drawer 1 to 3 closed.</summary>
    Public ReadOnly Property DrawerClosedBits(ByVal iDrawer As Integer) As cBitMask
        Get
            Return m_objDrawerClosedBits(iDrawer)
        End Get
    End Property

    ''' <summary>Hex address, without prefix, of the port that fires the drawer.</summary>
    Public ReadOnly Property DrawOutPutAddress(ByVal iDrawer As Integer) As String
        Get
            Return m_szDrawOutputAddress(iDrawer)
        End Get
    End Property

    Public Sub SetDrawOutPutAddress(ByVal iDrawer As Integer, ByVal szAddress As String)
        m_szDrawOutputAddress(iDrawer) = szAddress
    End Sub

    ''' <summary>Hex address, without prefix, of the port that reads the drawers' state.</summary>
    Public Property DrawInPutAddress() As String
        Get
            Return m_szDrawInputAddress
        End Get
        Set(ByVal value As String)
            m_szDrawInputAddress = value
        End Set
    End Property

    Public ReadOnly Property SupportsPortDriver(ByVal iDrawer As Integer) As Boolean
        Get
            Return m_bSupportsPortDriver(iDrawer)
        End Get
    End Property

    Public Sub SetSupportsPortDriver(ByVal iDrawer As Integer, ByVal bSupported As Boolean)
        m_bSupportsPortDriver(iDrawer) = bSupported
    End Sub

    ''' <summary>Written to the drawer's port just before its fire bits (0: nothing written).</summary>
    Public Sub SetBeforeFireDecimalValue(ByVal iDrawer As Integer, ByVal iValue As Byte)
        m_iBeforeFireDecimalValue(iDrawer) = iValue
    End Sub

    ''' <summary>Written to the drawer's port after the fire delay (0: nothing written).</summary>
    Public Sub SetAfterFireDecimalValue(ByVal iDrawer As Integer, ByVal iValue As Byte)
        m_iAfterFireDecimalValue(iDrawer) = iValue
    End Sub

    ''' <summary>Written to the output port after firing, when SendResetDrawerValue is set.</summary>
    Public Property ResetDrawerValue() As Byte
        Get
            Return m_lResetDrawerValue
        End Get
        Set(ByVal value As Byte)
            m_lResetDrawerValue = value
        End Set
    End Property

    ''' <summary>The reset writes back what the output port held before firing instead of ResetDrawerValue.</summary>
    Public Property ResetDrawerValueIsPreviousValue() As Boolean
        Get
            Return m_bResetDrawerValueIsPreviousValue
        End Get
        Set(ByVal value As Boolean)
            m_bResetDrawerValueIsPreviousValue = value
        End Set
    End Property

    ''' <summary>Written to the output port before each status read (0: nothing written).</summary>
    Public Property ValueToSendToGetStatus() As Byte
        Get
            Return m_lValueToSendToGetStatus
        End Get
        Set(ByVal value As Byte)
            m_lValueToSendToGetStatus = value
        End Set
    End Property

    ''' <summary>Milliseconds the fire bits are held before the port is reset.</summary>
    Public Property DelayOnDrawerFire() As Integer
        Get
            Return m_lDelayOnDrawerFire
        End Get
        Set(ByVal value As Integer)
            m_lDelayOnDrawerFire = value
        End Set
    End Property

    ''' <summary>A read of 255 from the input port is taken as the closed value.</summary>
    Public Property Read255IsFaulty() As Boolean
        Get
            Return m_bRead255IsFaulty
        End Get
        Set(ByVal value As Boolean)
            m_bRead255IsFaulty = value
        End Set
    End Property

    ''' <summary>Seconds a drawer may stay open before the alarm sounds.</summary>
    Public Property DrawerAlarmTime() As Integer
        Get
            Return m_iAlarmAfterSeconds
        End Get
        Set(ByVal value As Integer)
            m_iAlarmAfterSeconds = value
        End Set
    End Property

    ''' <summary>Seconds after the alarm time until the wait times out (0: never).</summary>
    Public Property DrawerAlarmTimeOut() As Integer
        Get
            Return m_iDrawerAlarmTimeOut
        End Get
        Set(ByVal value As Integer)
            m_iDrawerAlarmTimeOut = value
        End Set
    End Property

    Private Property TimeoutEventRaised() As Boolean
        Get
            Return m_bTimeoutEventRaised
        End Get
        Set(ByVal value As Boolean)
            m_bTimeoutEventRaised = value
        End Set
    End Property
#End Region

#Region "Drawers fired"
    Private ReadOnly Property PortIODrawersFired() As Integer
        Get
            Return m_collPortIODrawersFired.Count
        End Get
    End Property

    Private ReadOnly Property OPOSDrawersFired() As Integer
        Get
            Return m_collOPOSDrawersFired.Count
        End Get
    End Property

    Private ReadOnly Property PrinterDrawersFired() As Integer
        Get
            Return m_collPrinterDrawersFired.Count
        End Get
    End Property

    Private ReadOnly Property USBDrawersFired() As Integer
        Get
            Return m_collUSBDrawersFired.Count
        End Get
    End Property

    Private ReadOnly Property SerialDrawersFired() As Integer
        Get
            Return m_collSerialDrawersFired.Count
        End Get
    End Property

    Private ReadOnly Property PTCashDrawerDLLDrawersFired() As Integer
        Get
            Return m_collPTCashDrawerDLLDrawersFired.Count
        End Get
    End Property

    Private ReadOnly Property DatavanIODrawersFired() As Integer
        Get
            Return m_collDatavanDLLDrawersFired.Count
        End Get
    End Property

    Private ReadOnly Property MicrosWS6DrawersFired() As Integer
        Get
            Return m_collMicrosWS6DrawersFired.Count
        End Get
    End Property

    Private ReadOnly Property OtherCashDrawerDLLDrawersFired() As Integer
        Get
            Return m_collOtherCashDrawerDLLDrawersFired.Count
        End Get
    End Property

    ''' <summary>Forgets every drawer fired so far, so nothing is waited on.</summary>
    Public Sub ResetDrawersFired()
        m_collPortIODrawersFired.Clear()
        m_collPrinterDrawersFired.Clear()
        m_collUSBDrawersFired.Clear()
        m_collSerialDrawersFired.Clear()
        m_collOPOSDrawersFired.Clear()
        m_collPTCashDrawerDLLDrawersFired.Clear()
        m_collSharpXSeriesDLLDrawersFired.Clear()
        m_collDatavanDLLDrawersFired.Clear()
        m_collOtherCashDrawerDLLDrawersFired.Clear()
        m_collMicrosWS6DrawersFired.Clear()
    End Sub
#End Region

#Region "Port IO"
    ''' <summary>
    ''' Writes one byte to an I/O port through the same driver ReadPortChar reads with. A failure
    ''' is kept in LastWriteError and gives False.
    ''' </summary>
    Private Function WritePortChar(ByVal iOutputPort As Integer, ByVal bValue As Byte) As Boolean
        Try
            If NativeMethods.Is64BitOperatingSystem() Then
                If m_bX64 Then
                    PortDrivers.Out32_x64(CShort(iOutputPort), bValue)
                Else
                    PortDrivers.Out32(CShort(iOutputPort), bValue)
                End If
            ElseIf UseInpout32Driver Then
                PortDrivers.Out32(CShort(iOutputPort), bValue)
            Else
                PortDrivers.DlPortWritePortUchar(iOutputPort, bValue)
            End If
            m_szLastWriteError = String.Empty
            Return True
        Catch ex As Exception
            m_szLastWriteError = ex.Message
            cLog.Log(m_szAppPath, m_eLogId, "WritePortChar: Port: " & Hex(iOutputPort) & " ex: " & ex.Message, cLog.SeverityLevel.Error)
            Return False
        End Try
    End Function

    ''' <summary>One byte read from an I/O port (0 when it can't be read).</summary>
    Public Function ReadPort(ByVal iInputPort As Integer) As Byte
        Return ReadPortChar(iInputPort, 0)
    End Function

    ''' <summary>Reads the 32-bit value at a physical address (the eV3 board's drawer register).</summary>
    Private Function WinIOGetPhysLong(ByVal lAddress As Long, ByRef lValue As Long, ByRef szError As String) As Boolean
        Dim iValue As UInteger
        Dim bOK As Boolean
        Try
            If m_bX64 Then
                bOK = PortDrivers.GetPhysLong_x64(New IntPtr(lAddress), iValue)
            Else
                bOK = PortDrivers.GetPhysLong(New IntPtr(lAddress), iValue)
            End If
        Catch ex As Exception
            szError = ex.Message
            Return False
        End Try
        If bOK Then
            lValue = iValue
        Else
            szError = "GetPhysLong Failed: " & Hex(lAddress)
        End If
        Return bOK
    End Function

    Private Function WinIOSetPhysLong(ByVal lAddress As Long, ByVal lValue As Long, ByRef szError As String) As Boolean
        Dim bOK As Boolean
        Try
            If m_bX64 Then
                bOK = PortDrivers.SetPhysLong_x64(New IntPtr(lAddress), CUInt(lValue And &HFFFFFFFFL))
            Else
                bOK = PortDrivers.SetPhysLong(New IntPtr(lAddress), CUInt(lValue And &HFFFFFFFFL))
            End If
        Catch ex As Exception
            szError = ex.Message
            Return False
        End Try
        If Not bOK Then szError = "SetPhysLong Failed: " & Hex(lAddress)
        Return bOK
    End Function

    ''' <summary>
    ''' The Super I/O chip's configuration port for the Winbond driver version (0: none is used).
    ''' </summary>
    Private Function WinBondConfigPort() As Integer
        Select Case m_eWinbondDriver
            Case eWinBondVer.eV1, eWinBondVer.eWatchDog1
                Return Superio_Config_Port
            Case eWinBondVer.eV2
                Return Superio_Config_Port2
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Puts the Winbond Super I/O chip in its extended function mode (the key &amp;H87 written
    ''' twice to its configuration port) and sends the model's commands, each an index written to
    ''' the configuration port and its value to the port after it. ExitWinBond leaves the mode.
    ''' </summary>
    Private Function InitWinBond() As cInitWinBondResult
        Dim objRet As New cInitWinBondResult
        Dim iConfigPort As Integer = WinBondConfigPort()
        If iConfigPort > 0 Then
            SyncLock _WinBondLock
                Dim bOK As Boolean = WritePortChar(iConfigPort, &H87) AndAlso WritePortChar(iConfigPort, &H87)
                For Each objCommand As cIOByte In m_arrWinbondCommands
                    If Not bOK Then Exit For
                    bOK = WritePortChar(iConfigPort, objCommand.m_byte1) AndAlso WritePortChar(iConfigPort + 1, objCommand.m_byte2)
                Next
                If Not bOK Then
                    objRet.m_bError = True
                    objRet.m_szError = "WinBond: " & m_szLastWriteError
                End If
            End SyncLock
        End If
        Return objRet
    End Function

    Private Sub ExitWinBond()
        Dim iConfigPort As Integer = WinBondConfigPort()
        If iConfigPort > 0 Then
            SyncLock _WinBondLock
                WritePortChar(iConfigPort, &HAA)
            End SyncLock
        End If
    End Sub

    ''' <summary>The closed bits of the drawers waited on, in one byte.</summary>
    Private Function MergeBits(ByVal objBits1 As cBitMask, ByVal objBits2 As cBitMask, ByVal objBits3 As cBitMask,
                               ByVal bUse1 As Boolean, ByVal bUse2 As Boolean, ByVal bUse3 As Boolean) As Byte
        Dim iVal As Byte = 0
        If bUse1 Then iVal = iVal Or objBits1.GetBitValue()
        If bUse2 Then iVal = iVal Or objBits2.GetBitValue()
        If bUse3 Then iVal = iVal Or objBits3.GetBitValue()
        Return iVal
    End Function

    ''' <summary>
    ''' The UPX500's drawer is taken as closed unless bWaitForStatus asks for drawer 1's input bits
    ''' to be polled.
    ''' </summary>
    Private Function WaitForUPX500Drawer(ByVal bWaitForStatus As Boolean) As Boolean
        If Not bWaitForStatus Then Return True
        Dim bRet As Boolean = False
        Dim bDrawer1Closed, bDrawer2Closed, bDrawer3Closed As Boolean
        bDrawer2Closed = True
        bDrawer3Closed = True
        WaitFor32BitAddressClosed(DrawerClosedBits(1).GetBitValue(), bRet, bDrawer1Closed, bDrawer2Closed, bDrawer3Closed, New Boolean() {False, True, False, False})
        Return bRet
    End Function
#End Region

#Region "Open drawer"
    ''' <summary>
    ''' Fires the drawer m_iCDPort (1 to 3) through its output port: the value before firing, the
    ''' fire bits held for DelayOnDrawerFire ms, the value after firing and then the reset value.
    ''' An eV3 board's register is a physical address instead of a port.
    ''' </summary>
    Public Function OpenPortIODrawer(ByVal objDevRec As cExternalDevicesRec) As cOpenDrawerResult
        Dim objRet As New cOpenDrawerResult
        Dim iDrawer As Integer = objDevRec.m_iCDPort
        If iDrawer < 1 OrElse iDrawer > MAX_DRAWERS OrElse Not m_bSupportsPortDriver(iDrawer) Then
            objRet.NotSupported = True
            objRet.ErrorDescription = "Not Supported"
            Return objRet
        End If

        Dim lOutPort As Long
        Try
            lOutPort = CLng("&H" & m_szDrawOutputAddress(iDrawer))
        Catch ex As Exception
            objRet.ErrorDescription = "Invalid Output Address: " & m_szDrawOutputAddress(iDrawer)
            Return objRet
        End Try

        Dim objWinBond As cInitWinBondResult = InitWinBond()
        If objWinBond.m_bError Then
            objRet.ErrorDescription = objWinBond.m_szError
        Else
            Dim iFire As Byte = m_objFireDrawerBits(iDrawer).GetBitValue()
            Dim szError As String = String.Empty
            If m_eWinbondDriver = eWinBondVer.eV3 Then
                Dim lPrevious As Long
                If WinIOGetPhysLong(lOutPort, lPrevious, szError) AndAlso WinIOSetPhysLong(lOutPort, lPrevious Or iFire, szError) Then
                    Thread.Sleep(m_lDelayOnDrawerFire)
                    If m_bSendResetDrawerValue Then
                        If m_bResetDrawerValueIsPreviousValue Then
                            WinIOSetPhysLong(lOutPort, lPrevious, szError)
                        Else
                            WinIOSetPhysLong(lOutPort, (lPrevious And Not &HFFL) Or m_lResetDrawerValue, szError)
                        End If
                    End If
                    objRet.DrawerOpened = True
                Else
                    objRet.ErrorDescription = szError
                End If
            Else
                Dim iOutPort As Integer = CInt(lOutPort)
                Dim iPrevious As Byte = ReadPortChar(iOutPort, m_lResetDrawerValue)
                If m_iBeforeFireDecimalValue(iDrawer) > 0 Then WritePortChar(iOutPort, m_iBeforeFireDecimalValue(iDrawer))
                If WritePortChar(iOutPort, iFire) Then
                    Thread.Sleep(m_lDelayOnDrawerFire)
                    If m_iAfterFireDecimalValue(iDrawer) > 0 Then WritePortChar(iOutPort, m_iAfterFireDecimalValue(iDrawer))
                    If m_bSendResetDrawerValue Then
                        WritePortChar(iOutPort, If(m_bResetDrawerValueIsPreviousValue, iPrevious, m_lResetDrawerValue))
                    End If
                    objRet.DrawerOpened = True
                Else
                    objRet.ErrorDescription = m_szLastWriteError
                End If
            End If
        End If
        ExitWinBond()

        If objRet.DrawerOpened Then
            If Not m_collPortIODrawersFired.ContainsKey("CD" & iDrawer) Then
                m_collPortIODrawersFired.Add("CD" & iDrawer, objDevRec)
            End If
        End If
        Return objRet
    End Function

    ''' <summary>
    ''' Fires a drawer through the PT cash drawer DLL on the port named in OPOSPort, the port its
    ''' wait reads the state from.
    ''' </summary>
    Public Function OpenPortPTCashDrawerDriver(ByVal objDeviceRec As cExternalDevicesRec) As cOpenDrawerResult
        Dim res As New cOpenDrawerResult
        Dim b64Bit As Boolean = NativeMethods.Is64BitOperatingSystem()
        Dim szFileName As String = m_szAppPath & If(b64Bit, "Cash_Drawer_DLL_64.dll", "Cash_Drawer_DLL_32.dll")
        m_szLastWriteError = String.Empty

        If objDeviceRec.OPOSPort.Length = 0 Then
            res.ErrorDescription = "No Port"
        ElseIf Not cUtilities.FileExists(szFileName) Then
            res.ErrorDescription = "DLL Does Not Exist: " & szFileName
        Else
            Try
                Dim iRet As Integer
                If b64Bit Then
                    iRet = PortDrivers.OpenCash_x64(objDeviceRec.OPOSPort.ToCharArray())
                Else
                    iRet = PortDrivers.OpenCash(objDeviceRec.OPOSPort.ToCharArray())
                End If
                If iRet > 0 Then
                    res.DrawerOpened = True
                Else
                    res.ErrorDescription = "Result Code: " & iRet
                End If
            Catch ex As Exception
                res.ErrorDescription = ex.Message
            End Try
        End If

        If res.DrawerOpened Then
            If Not m_collPTCashDrawerDLLDrawersFired.ContainsKey(objDeviceRec.PortKey) Then
                m_collPTCashDrawerDLLDrawersFired.Add(objDeviceRec.PortKey, objDeviceRec)
            End If
        End If
        Return res
    End Function
#End Region

#Region "Status reading"
    ''' <summary>
    ''' Polls the input port on a thread, raising OnDataRecieved with the byte and the drawers'
    ''' closed states each time the byte changes, until StopReadStatus.
    ''' </summary>
    Public Sub StartReadStatus()
        StopReadStatus()
        m_bStatusReadingEnabled = True
        m_objReadStatusThread = New Thread(AddressOf ReadStatusProc)
        m_objReadStatusThread.IsBackground = True
        m_objReadStatusThread.Name = "cCashDraw2.ReadStatus"
        m_objReadStatusThread.Start()
    End Sub

    Public Sub StopReadStatus()
        m_bStatusReadingEnabled = False
        If m_objReadStatusThread IsNot Nothing Then
            m_objReadStatusThread.Join(2000)
            m_objReadStatusThread = Nothing
        End If
    End Sub

    Private Sub ReadStatusProc()
        Dim iInPort, iOutPort As Integer
        Try
            iInPort = CInt("&H" & DrawInPutAddress)
        Catch ex As Exception
            Exit Sub
        End Try
        Try
            iOutPort = CInt("&H" & DrawOutPutAddress(1))
        Catch ex As Exception
            iOutPort = 0
        End Try

        Dim bFirst As Boolean = True
        While m_bStatusReadingEnabled
            If ValueToSendToGetStatus > 0 AndAlso iOutPort > 0 Then
                WritePortChar(iOutPort, ValueToSendToGetStatus)
                Thread.Sleep(DelayOnDrawerFire)
            End If
            Dim iVal As Byte = ReadPortChar(iInPort, 0)
            If bFirst OrElse iVal <> m_lLastReadData Then
                bFirst = False
                m_lLastReadData = iVal
                RaiseEvent OnDataRecieved(Me, New CashDrawerEventArgs(m_objCurrentClerk, iVal, DrawerClosedBits(1).IsClosed(iVal),
                                                                      DrawerClosedBits(2).IsClosed(iVal), DrawerClosedBits(3).IsClosed(iVal)))
            End If
            Thread.Sleep(250)
        End While
    End Sub
#End Region

End Class
