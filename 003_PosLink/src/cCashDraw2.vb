' Opens cash drawers by dispatching each device record to an open routine chosen by its comms
' mode, and reads hardware ports through native drivers. OpenDrawer returns the routine's
' cOpenDrawerResult and, on success, adds the device's port key to a hashtable the caller passes
' in. The class also holds drawer configuration: serial command strings, a list of Winbond byte
' pairs, reset and status bytes, and per-drawer bit masks. ResetBits puts that configuration back
' to its defaults. ReadPortChar picks one of three native read paths from the OS bitness and two
' flags.
Imports EposDatabase
Imports EposComms
Imports CustomControl


Partial Public Class cCashDraw2


    Public Event OnCashDrawAlarm As OnCashDrawAlarmEventHandler
    Public Event OnCashDrawClosed As OnCashDrawClosedEventHandler
    Public Event OnCashDrawAlarmTimeOut As OnCashDrawAlarmTimeOutEventHandler
    Public Event OnDataRecieved As OnDataRecievedEventHandler

    Public Event OnTimeout As OnTimeoutEventHandler

#Region "declarations"

    Private Const MAX_DRAWERS As Integer = 3

    ''' <summary>
    ''' These values match the Win32 file access, sharing, creation and attribute flags;
    ''' INVALID_HANDLE_VALUE is the -1 that a failed handle open returns.
    ''' </summary>
    Private Const GENERIC_READ As Long = &H80000000
    Private Const GENERIC_WRITE As Integer = &H40000000
    Private Const FILE_SHARE_READ As Integer = &H1
    Private Const FILE_SHARE_WRITE As Integer = &H2
    Private Const OPEN_EXISTING As Integer = 3
    Private Const INVALID_HANDLE_VALUE As Integer = -1
    Private Const FILE_ATTRIBUTE_NORMAL As Short = &H80
    Private Const Superio_Config_Port As Integer = &H2E
    Private Const Superio_Config_Port2 As Integer = &H251

    ''' <summary>
    ''' On a 64-bit OS this flag selects Inp32_x64 instead of Inp32 in ReadPortChar, and Is64Bit
    ''' returns it. It is not a check of the OS bitness itself.
    ''' </summary>
    Private m_bX64 As Boolean

    Private m_eLogId As cLog.eLogType
    Private m_objMicrosComms As cMicrosComms

    Private m_szDrawOutputAddress() As String

    ''' <summary>
    ''' Per-drawer byte arrays, indexed by drawer.
    ''' </summary>
    Private m_iBeforeFireDecimalValue() As Byte
    Private m_iAfterFireDecimalValue() As Byte
    ''' <summary>
    ''' SupportsPortIO reads these per-drawer flags, and ResetBits sets every element back to False.
    ''' </summary>
    Private m_bSupportsPortDriver() As Boolean


    ''' <summary>
    ''' Only matters on a 32-bit OS: when set, ReadPortChar calls Win32.Inp, and otherwise it calls
    ''' DlPortReadPortUchar. On a 64-bit OS it is ignored.
    ''' </summary>
    Private m_bUseInpout32_dll As Boolean
    Private m_szDrawInputAddress As String
    Private m_bResetDrawerValueIsPreviousValue As Boolean

    Private m_eTillModel As cECRRec.eTillModels
    Private m_szAppPath As String
    Private m_objCurrentClerk As cClerkRec

    Private m_eWinbondDriver As eWinBondVer


    Private m_szLastWriteError As String


    ''' <summary>
    ''' Holds the cIOByte pairs added by AddWinBondCommand and is emptied by ResetBits. Neither
    ''' method creates the list, so it must already exist before either one is called.
    ''' </summary>
    Private m_arrWinbondCommands As ArrayList

    Private m_szSerialSendCommandPort1 As String
    Private m_szSerialSendCommandPort2 As String

    Private m_szSerialDrawClosedCommandPort1 As String

    Private m_iAlarmAfterSeconds As Integer
    Private m_objRearDisplay As cRearDisplay
    Private m_iDrawerAlarmTimeOut As Integer
    Private m_bTimeoutEventRaised As Boolean
    Private m_bIgnoreTimeout As Boolean
    Private m_bCancelWait As Boolean
    ''' <summary>
    ''' ResetBits sets both bytes to 0 through their properties.
    ''' </summary>
    Private m_lResetDrawerValue As Byte
    Private m_lValueToSendToGetStatus As Byte
    ''' <summary>
    ''' ResetBits sets this to 250.
    ''' </summary>
    Private m_lDelayOnDrawerFire As Integer
    Private m_bSendResetDrawerValue As Boolean
    ''' <summary>
    ''' Per-drawer masks. Entries may be Nothing, which is why ResetBits checks each one before
    ''' calling Reset.
    ''' </summary>
    Private m_objFireDrawerBits() As cBitMask
    Private m_objDrawerClosedBits() As cBitMask
    Private m_lLastReadData As Byte

    Private m_bRead255IsFaulty As Boolean
    Private m_bStatusReadingEnabled As Boolean
    ''' <summary>
    ''' Sets of port keys for each drive type. OpenDrawer only writes to the table it receives as
    ''' collPortsFired, so the caller decides which of these gets filled.
    ''' </summary>
    Private m_collPortIODrawersFired As Hashtable
    Private m_collPrinterDrawersFired As Hashtable
    Private m_collUSBDrawersFired As Hashtable
    Private m_collSerialDrawersFired As Hashtable
    Private m_collOPOSDrawersFired As Hashtable
    Private m_collPTCashDrawerDLLDrawersFired As Hashtable
    Private m_collSharpXSeriesDLLDrawersFired As Hashtable
    Private m_collDatavanDLLDrawersFired As Hashtable
    Private m_collOtherCashDrawerDLLDrawersFired As Hashtable
    Private m_collMicrosWS6DrawersFired As Hashtable

    ''' <summary>
    ''' The lock is Shared, so any code that locks on it serialises across every cCashDraw2
    ''' instance, not just this one.
    ''' </summary>
    Private Shared _WinBondLock As Object = New Object

#End Region
#Region "properties"

    Public Property IgnoreTimeout() As Boolean
        Get
            Return m_bIgnoreTimeout
        End Get
        Set(ByVal value As Boolean)
            m_bIgnoreTimeout = value
        End Set
    End Property

    Public Property CancelWait() As Boolean
        Get
            Return m_bCancelWait
        End Get
        Set(ByVal value As Boolean)
            m_bCancelWait = value
        End Set
    End Property

    Public ReadOnly Property LastWriteError() As String
        Get
            Return m_szLastWriteError
        End Get
    End Property

    ''' <summary>
    ''' The getter turns Nothing into an empty string. ReadPortChar, however, passes the raw
    ''' m_szAppPath field to cLog, so it can still receive Nothing there.
    ''' </summary>
    Public Property AppPath() As String
        Get
            If m_szAppPath Is Nothing Then
                Return String.Empty
            Else
                Return m_szAppPath
            End If
        End Get
        Set(ByVal value As String)
            m_szAppPath = value
        End Set
    End Property

    ''' <summary>
    ''' Like the other serial command properties, this never returns Nothing. ResetBits clears it to
    ''' an empty string through the setter.
    ''' </summary>
    Public Property SerialSendCommandPort1() As String
        Get
            If m_szSerialSendCommandPort1 Is Nothing Then
                Return String.Empty
            Else
                Return m_szSerialSendCommandPort1
            End If
        End Get
        Set(ByVal value As String)
            m_szSerialSendCommandPort1 = value
        End Set
    End Property


    Public Property SerialDrawClosedCommandPort1() As String
        Get
            If m_szSerialDrawClosedCommandPort1 Is Nothing Then
                Return String.Empty
            Else
                Return m_szSerialDrawClosedCommandPort1
            End If
        End Get
        Set(ByVal value As String)
            m_szSerialDrawClosedCommandPort1 = value
        End Set
    End Property

    Public Property SerialSendCommandPort2() As String
        Get
            If m_szSerialSendCommandPort2 Is Nothing Then
                Return String.Empty
            Else
                Return m_szSerialSendCommandPort2
            End If
        End Get
        Set(ByVal value As String)
            m_szSerialSendCommandPort2 = value
        End Set
    End Property

    ''' <summary>
    ''' Each call appends one new pair, keeping the order of the calls. Duplicate pairs are kept.
    ''' The list is only emptied by ResetBits.
    ''' </summary>
    Public Sub AddWinBondCommand(ByVal b1 As Byte, ByVal b2 As Byte)
        Dim obj As New cIOByte(b1, b2)
        m_arrWinbondCommands.Add(obj)
    End Sub


    ''' <summary>
    ''' The setter only assigns when the value differs, which ends with the same stored value as a
    ''' plain assignment.
    ''' </summary>
    Public Property UseWinbondDriver() As eWinBondVer
        Get
            Return m_eWinbondDriver
        End Get
        Set(ByVal value As eWinBondVer)
            If value <> m_eWinbondDriver Then
                m_eWinbondDriver = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' ResetBits turns this back on.
    ''' </summary>
    Public Property SendResetDrawerValue() As Boolean
        Get
            Return m_bSendResetDrawerValue
        End Get
        Set(value As Boolean)
            m_bSendResetDrawerValue = value
        End Set
    End Property

    Public Property UseInpout32Driver() As Boolean
        Get
            Return m_bUseInpout32_dll
        End Get
        Set(ByVal value As Boolean)
            m_bUseInpout32_dll = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Routes the device to its mode-specific open routine and returns that routine's result
    ''' unchanged. A port key is recorded in collPortsFired only when DrawerOpened is True, and the
    ''' hashtable's values are always Nothing, so it works as a set. objRearDisplay is only passed
    ''' on in the SERIAL case.
    ''' </summary>
    Public Function OpenDrawer(ByVal objDeviceRec As EposDatabase.cExternalDevicesRec, ByRef collPortsFired As Hashtable, ByRef objRearDisplay As EposDatabase.cRearDisplay) As cOpenDrawerResult

        Dim objResult As cOpenDrawerResult = Nothing

        Select Case objDeviceRec.m_eCommsMode
            Case cExternalDevicesRec.eCommsMode.OPOS
                objResult = OposOpenDrawer(objDeviceRec)
                ' Hashtable.Add throws on a key that is already present. The ContainsKey check in
                ' this and every other case means firing the same port twice leaves one entry
                ' rather than raising an exception.
                If objResult.DrawerOpened Then
                    'Mark the output port as requiring to be written to on Press Finish
                    If collPortsFired.ContainsKey(objDeviceRec.PortKey) = False Then
                        collPortsFired.Add(objDeviceRec.PortKey, Nothing)
                    End If
                End If
            Case cExternalDevicesRec.eCommsMode.PortIO
                objResult = OpenPortIODrawer(objDeviceRec)
                If objResult.DrawerOpened Then
                    'Mark the output port as requiring to be written to on Press Finish
                    If collPortsFired.ContainsKey(objDeviceRec.PortKey) = False Then
                        collPortsFired.Add(objDeviceRec.PortKey, Nothing)
                    End If
                End If

            Case cExternalDevicesRec.eCommsMode.PTCashDrawerDriver
                objResult = OpenPortPTCashDrawerDriver(objDeviceRec)
                If objResult.DrawerOpened Then
                    'Mark the output port as requiring to be written to on Press Finish
                    If collPortsFired.ContainsKey(objDeviceRec.PortKey) = False Then
                        collPortsFired.Add(objDeviceRec.PortKey, Nothing)
                    End If
                End If

            Case cExternalDevicesRec.eCommsMode.MicrosWS6Driver
                objResult = OpenMicrosWS6DrawerDriver(objDeviceRec)
                If objResult.DrawerOpened Then
                    'Mark the output port as requiring to be written to on Press Finish
                    If collPortsFired.ContainsKey(objDeviceRec.PortKey) = False Then
                        collPortsFired.Add(objDeviceRec.PortKey, Nothing)
                    End If
                End If

            Case cExternalDevicesRec.eCommsMode.VPOS700Driver
                objResult = OpenZonali700DriverDrawerDriver(objDeviceRec)
                If objResult.DrawerOpened Then
                    'Mark the output port as requiring to be written to on Press Finish
                    If collPortsFired.ContainsKey(objDeviceRec.PortKey) = False Then
                        collPortsFired.Add(objDeviceRec.PortKey, Nothing)
                    End If
                End If

            Case cExternalDevicesRec.eCommsMode.ASRockDriver
                objResult = OpenDIODrawer(objDeviceRec)
                If objResult.DrawerOpened Then
                    'Mark the output port as requiring to be written to on Press Finish
                    If collPortsFired.ContainsKey(objDeviceRec.PortKey) = False Then
                        collPortsFired.Add(objDeviceRec.PortKey, Nothing)
                    End If
                End If

            Case cExternalDevicesRec.eCommsMode.SharpXSeriesDriver
                objResult = OpenPortSharpXSeriesCashDrawerDriver(objDeviceRec)
                If objResult.DrawerOpened Then
                    'Mark the output port as requiring to be written to on Press Finish
                    If collPortsFired.ContainsKey(objDeviceRec.PortKey) = False Then
                        collPortsFired.Add(objDeviceRec.PortKey, Nothing)
                    End If
                End If

            Case cExternalDevicesRec.eCommsMode.DataVanDriver
                objResult = OpenDataVanCashDrawerDriver(objDeviceRec)
                If objResult.DrawerOpened Then
                    'Mark the output port as requiring to be written to on Press Finish
                    If collPortsFired.ContainsKey(objDeviceRec.PortKey) = False Then
                        collPortsFired.Add(objDeviceRec.PortKey, Nothing)
                    End If
                End If

            Case cExternalDevicesRec.eCommsMode.SpecificDriverExe
                objResult = OpenExecutableFile(objDeviceRec)
                If objResult.DrawerOpened Then
                    'Mark the output port as requiring to be written to on Press Finish
                    If collPortsFired.ContainsKey(objDeviceRec.PortKey) = False Then
                        collPortsFired.Add(objDeviceRec.PortKey, Nothing)
                    End If
                End If

            ' The only mode that also receives the rear display reference.
            Case cExternalDevicesRec.eCommsMode.SERIAL
                objResult = OpenDrawerSerial(objDeviceRec, objRearDisplay)
                If objResult.DrawerOpened Then
                    'Mark the output port as requiring to be written to on Press Finish
                    If collPortsFired.ContainsKey(objDeviceRec.PortKey) = False Then
                        collPortsFired.Add(objDeviceRec.PortKey, Nothing)
                    End If
                End If
            Case cExternalDevicesRec.eCommsMode.Printer
                ' If ReceiptPrinter is 0 or less, nothing is attempted and objResult stays
                ' Nothing. OpenDrawer then returns Nothing, so callers must check for it before
                ' reading DrawerOpened.
                If gblOptions.cThisECR.ReceiptPrinter > 0 Then
                    objResult = OpenPrinterDrawer(objDeviceRec, gblOptions.cThisECR.ReceiptPrinter)
                    If objResult.DrawerOpened Then
                        'Mark the output port as requiring to be written to on Press Finish
                        If collPortsFired.ContainsKey(objDeviceRec.PortKey) = False Then
                            collPortsFired.Add(objDeviceRec.PortKey, Nothing)
                        End If
                    End If
                End If

            Case cExternalDevicesRec.eCommsMode.UsbPort
                objResult = OpenUSBPortDrawer(objDeviceRec)
                If objResult.DrawerOpened Then
                    'Mark the output port as requiring to be written to on Press Finish
                    If collPortsFired.ContainsKey(objDeviceRec.PortKey) = False Then
                        collPortsFired.Add(objDeviceRec.PortKey, Nothing)
                    End If
                End If
            ' Any mode not listed gets a new result with NotSupported set, and nothing is added to
            ' collPortsFired.
            Case Else
                objResult = New cOpenDrawerResult
                objResult.NotSupported = True
        End Select

        Return objResult
    End Function

    ''' <summary>
    ''' Restores the drawer configuration to defaults: reset sending on, a fire delay of 250, status
    ''' and reset bytes of 0, no Winbond commands, and empty serial strings. It then resets every
    ''' mask that exists and clears each port-driver flag, so SupportsPortIO reports False
    ''' afterwards.
    ''' </summary>
    Public Sub ResetBits()
        SendResetDrawerValue = True
        m_lDelayOnDrawerFire = 250
        ValueToSendToGetStatus = 0
        ResetDrawerValue = 0
        m_arrWinbondCommands.Clear()
        SerialSendCommandPort1 = String.Empty
        SerialSendCommandPort2 = String.Empty
        SerialDrawClosedCommandPort1 = String.Empty

        Dim i As Integer
        ' The mask arrays themselves must exist; only their individual entries are allowed to be
        ' Nothing.
        For i = 0 To m_objDrawerClosedBits.Length - 1
            If m_objDrawerClosedBits(i) IsNot Nothing Then
                m_objDrawerClosedBits(i).Reset()
            End If
        Next
        For i = 0 To m_objFireDrawerBits.Length - 1
            If m_objFireDrawerBits(i) IsNot Nothing Then
                m_objFireDrawerBits(i).Reset()
            End If
        Next
        For i = 0 To m_bSupportsPortDriver.Length - 1
            m_bSupportsPortDriver(i) = False
        Next
    End Sub

    ''' <summary>
    ''' Returns True as soon as any drawer's flag is set. An all-False or empty array gives False.
    ''' For example, flags {False, True, False} return True at index 1.
    ''' </summary>
    Public ReadOnly Property SupportsPortIO() As Boolean
        Get
            For i As Integer = 0 To m_bSupportsPortDriver.Length - 1
                If m_bSupportsPortDriver(i) Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Reads one byte from a hardware port. On a 64-bit OS the port number is narrowed to Short and
    ''' passed to Inp32_x64 or Inp32, chosen by m_bX64. On a 32-bit OS it uses Win32.Inp when the
    ''' Inpout32 flag is set, and DlPortReadPortUchar otherwise. Any exception in a driver call,
    ''' including CByte overflowing on a result above 255, returns iNoneReadValue instead. So a
    ''' failing Inp32 call with iNoneReadValue 255 gives 255.
    ''' </summary>
    Private Function ReadPortChar(ByVal iInputPort As Integer, ByVal iNoneReadValue As Byte) As Byte
        Dim bValue As Byte = iNoneReadValue
        If NativeMethods.Is64BitOperatingSystem() Then
            Dim iPort As Short = CShort(iInputPort)
            ' Only the Inp32_x64 path logs, recording both successful reads and errors. The other
            ' three paths fail silently.
            If m_bX64 Then
                Try
                    bValue = CByte(NativeMethods.Win64.Inp32_x64(iPort))
                    cLog.Log(m_szAppPath, m_eLogId, "Inp32_x64:  Port: " & CStr(iPort) & " Got Value: " & CStr(bValue))
                Catch ex As Exception
                    cLog.Log(m_szAppPath, m_eLogId, "Inp32_x64: ex: " & ex.Message, cLog.SeverityLevel.Error)
                    bValue = iNoneReadValue
                End Try
            Else
                Try
                    bValue = CByte(NativeMethods.Win64.Inp32(iPort))
                Catch ex As Exception
                    bValue = iNoneReadValue
                End Try
            End If
        ElseIf UseInpout32Driver Then
            Try
                bValue = CByte(NativeMethods.Win32.Inp(iInputPort))
            Catch ex As Exception
                bValue = iNoneReadValue
            End Try
        Else
            Try
                bValue = NativeMethods.DlPortReadPortUchar(iInputPort)
            Catch ex As Exception
                bValue = iNoneReadValue
            End Try
        End If
        Return bValue
    End Function

    ''' <summary>
    ''' Returns the driver-selection flag, not a test of the running OS.
    ''' </summary>
    Public ReadOnly Property Is64Bit() As Boolean
        Get
            Return m_bX64
        End Get
    End Property

    ''' <summary>
    ''' Clearing the items first means repeated calls don't add duplicate entries. The five items
    ''' carry the values 0 to 4 in order, so each item's index equals its stored value.
    ''' </summary>
    Public Shared Sub InitWinBondComobo(ByRef comWinBond As ComboBoxEx)
        comWinBond.Items.Clear()
        comWinBond.Items.Add(New ComboBoxExItem("None", 0))
        comWinBond.Items.Add(New ComboBoxExItem("V1", 1))
        comWinBond.Items.Add(New ComboBoxExItem("V2", 2))
        comWinBond.Items.Add(New ComboBoxExItem("V3", 3))
        comWinBond.Items.Add(New ComboBoxExItem("WatchDog 1", 4))
    End Sub

End Class
