' Reads key events from each keyboard separately through the Windows raw input API. Open registers
' a window for all keyboards' input, and the host hands each window message to ProcessMessage.
' ProcessMessage reads the raw header and key, names the device and matches it against the
' AddFilter filters. A filtered device's key downs go through CollectKey into that filter's buffer
' until a terminator character, then out through OnBuffer; every key down is then raised through
' KeyPressed. The filters' buffers and m_IsKeyDown persist across messages. Close stops processing
' and empties the buffers but keeps the filters.
Imports System.Runtime.InteropServices

''' <summary>
''' Tells keyboards apart through the Windows raw input API: the window registered with Open
''' receives WM_INPUT for every key of every keyboard, which ProcessMessage reads. Keys of a device
''' added with AddFilter (by USB vendor and product id) are collected until the filter's terminator
''' and raised as one buffer (a proximity tag, optionally as hex); every key is also raised as a
''' key press. Where the system has no raw input, Open fails and IsOpen stays False.
''' </summary>
Partial Public Class cRawKeyboardInput

    Private Const WM_INPUT As Integer = &HFF
    Private Const RID_INPUT As Integer = &H10000003
    Private Const RIDI_DEVICENAME As Integer = &H20000007
    Private Const RIM_TYPEKEYBOARD As Integer = 1
    ''' <summary>
    ''' With this flag the window receives input even when it is not in the foreground.
    ''' </summary>
    Private Const RIDEV_INPUTSINK As Integer = &H100
    ''' <summary>
    ''' Set in RAWKEYBOARD.Flags on a key release; clear on a key press.
    ''' </summary>
    Private Const RI_KEY_BREAK As Integer = 1

    ''' <summary>
    ''' Each structure mirrors its Win32 layout field by field, so field order and types must not
    ''' change.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Private Structure RAWINPUTDEVICE
        Public usUsagePage As UShort
        Public usUsage As UShort
        Public dwFlags As Integer
        Public hwndTarget As IntPtr
    End Structure

    ''' <summary>
    ''' hDevice and wParam are pointer sized, so the header's size differs between 32-bit and 64-bit
    ''' processes. The key's offset is therefore taken from Marshal.SizeOf at run time, not fixed.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> Private Structure RAWINPUTHEADER
        Public dwType As Integer
        Public dwSize As Integer
        Public hDevice As IntPtr
        Public wParam As IntPtr
    End Structure

    <StructLayout(LayoutKind.Sequential)> Private Structure RAWKEYBOARD
        Public MakeCode As UShort
        Public Flags As UShort
        Public Reserved As UShort
        Public VKey As UShort
        Public Message As Integer
        Public ExtraInformation As Integer
    End Structure

    <DllImport("user32.dll", SetLastError:=True)> Private Shared Function RegisterRawInputDevices(ByVal arrDevices() As RAWINPUTDEVICE, ByVal iCount As Integer, ByVal iSize As Integer) As Boolean
    End Function
    ''' <summary>
    ''' Called twice: once with a null buffer to learn the size, then again to fill the buffer.
    ''' </summary>
    <DllImport("user32.dll")> Private Shared Function GetRawInputData(ByVal hRawInput As IntPtr, ByVal iCommand As Integer, ByVal pData As IntPtr, ByRef iSize As Integer, ByVal iHeaderSize As Integer) As Integer
    End Function
    ''' <summary>
    ''' With RIDI_DEVICENAME the size comes back in characters, hence the doubled allocation in
    ''' DeviceName.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Unicode)> Private Shared Function GetRawInputDeviceInfo(ByVal hDevice As IntPtr, ByVal iCommand As Integer, ByVal pData As IntPtr, ByRef iSize As Integer) As Integer
    End Function
    ''' <summary>
    ''' Map type 2 turns a virtual key into its unshifted character, or 0 when the key has none.
    ''' </summary>
    <DllImport("user32.dll")> Private Shared Function MapVirtualKey(ByVal uCode As Integer, ByVal uMapType As Integer) As Integer
    End Function

    ''' <summary>One key event of one keyboard.</summary>
    Public Class cKeyboardEvent
        Public deviceHandle As IntPtr
        Public deviceName As String = String.Empty
        Public deviceType As String = "KEYBOARD"
        Public Name As String = String.Empty
        Public source As String = String.Empty
        Public vKey As Integer
        Public key As Keys
        Public AsciiVal As Integer
    End Class

    Partial Public Class KeyControlEventArgs
        Public Sub New(ByVal objKeyboard As cKeyboardEvent)
            Keyboard = objKeyboard
        End Sub
        Public ReadOnly Property Keyboard As cKeyboardEvent
    End Class

    Partial Public Class KeyBufferEventArgs
        Public Sub New(ByVal eDeviceType As Integer, ByVal szTrack1 As String)
            DeviceType = eDeviceType
            Track1 = szTrack1
        End Sub
        Public ReadOnly Property DeviceType As Integer
        Public ReadOnly Property Track1 As String
        ''' <summary>
        ''' The constructor sets only Track1; these two always stay empty.
        ''' </summary>
        Public ReadOnly Property Track2 As String = String.Empty
        Public ReadOnly Property Track3 As String = String.Empty
    End Class

    ''' <summary>
    ''' One per filtered device. m_objBuffer holds the characters typed since that device's last
    ''' terminator.
    ''' </summary>
    Private Class cFilter
        Public m_szID As String
        Public m_eReaderType As Integer
        Public m_szTerminator As String
        Public m_bSuppress As Boolean
        Public m_eLogType As cLog.eLogType
        Public m_bHex As Boolean
        Public m_objBuffer As New System.Text.StringBuilder
    End Class

    Private ReadOnly m_arrFilters As New List(Of cFilter)
    Private m_szAppPath As String = String.Empty
    Private m_szName As String = String.Empty

    ''' <summary>True while a key of a filtered device is held down (its key must not reach the form).</summary>
    Public m_IsKeyDown As Boolean

    Public Property IsOpen As Boolean

    ''' <summary>
    ''' For example, "ab12" and "cd34" give "VID_AB12&amp;PID_CD34". The result is upper case so it
    ''' can match the upper-cased device name in ProcessMessage.
    ''' </summary>
    Private Shared Function DeviceID(ByVal szVendor As String, ByVal szProduct As String) As String
        Return ("VID_" & szVendor & "&PID_" & szProduct).ToUpper
    End Function

    ''' <summary>Collects the keys of the device (USB vendor and product id, hex) into buffers ending at szTerminator.</summary>
    Public Sub AddFilter(ByVal szVendor As String, ByVal szProduct As String, ByVal eReaderType As Integer, ByVal szTerminator As String, ByVal bSuppress As Boolean, ByVal eLogType As cLog.eLogType, ByVal bHex As Boolean)
        ' Removing first leaves at most one filter per device. Re-adding a device drops its
        ' unfinished buffer.
        RemoveFilter(szVendor, szProduct)
        m_arrFilters.Add(New cFilter With {.m_szID = DeviceID(szVendor, szProduct), .m_eReaderType = eReaderType, .m_szTerminator = szTerminator, .m_bSuppress = bSuppress, .m_eLogType = eLogType, .m_bHex = bHex})
    End Sub

    Public Sub RemoveFilter(ByVal szVendor As String, ByVal szProduct As String)
        m_arrFilters.RemoveAll(Function(f) f.m_szID = DeviceID(szVendor, szProduct))
    End Sub

    ''' <summary>Registers the window to receive every keyboard's raw input; False where the system has none.</summary>
    Public Function Open(ByVal hWnd As IntPtr, ByVal szName As String, ByVal szAppPath As String) As Boolean
        m_szName = szName
        m_szAppPath = szAppPath
        ' Usage page 1 with usage 6 is the generic desktop keyboard, so this one registration
        ' covers every keyboard attached.
        Dim arrDevice() As RAWINPUTDEVICE = {New RAWINPUTDEVICE With {.usUsagePage = 1, .usUsage = 6, .dwFlags = RIDEV_INPUTSINK, .hwndTarget = hWnd}}
        Try
            ' A refused registration returns False without logging; only an exception, such as a
            ' missing entry point, is logged.
            IsOpen = RegisterRawInputDevices(arrDevice, 1, Marshal.SizeOf(GetType(RAWINPUTDEVICE)))
        Catch ex As Exception
            IsOpen = False
            cLog.Log(szAppPath, cLog.eLogType.Hidkeys, szName & " Raw Input Not Available: " & ex.Message)
        End Try
        Return IsOpen
    End Function

    Public Sub Close()
        ' ProcessMessage ignores every message once this is False. The filters stay, so a later
        ' Open resumes with them.
        IsOpen = False
        m_IsKeyDown = False
        For Each objFilter As cFilter In m_arrFilters
            objFilter.m_objBuffer.Clear()
        Next
    End Sub

    Private Shared Function DeviceName(ByVal hDevice As IntPtr) As String
        Dim iSize As Integer = 0
        ' The first call passes no buffer and only learns the name's length; a size of zero or
        ' less means there is no name.
        GetRawInputDeviceInfo(hDevice, RIDI_DEVICENAME, IntPtr.Zero, iSize)
        If iSize <= 0 Then Return String.Empty
        Dim pName As IntPtr = Marshal.AllocHGlobal(iSize * 2)
        Try
            GetRawInputDeviceInfo(hDevice, RIDI_DEVICENAME, pName, iSize)
            Return Marshal.PtrToStringUni(pName)
        Finally
            Marshal.FreeHGlobal(pName)
        End Try
    End Function

    ''' <summary>Reads a WM_INPUT message the registered window received: raises the key, and a filtered device's buffer at its terminator; True when the key came from a filtered device (the message was used).</summary>
    Public Function ProcessMessage(ByRef m As Message) As Boolean
        ' Anything else is returned as unused, so the caller handles it as usual.
        If Not IsOpen OrElse m.Msg <> WM_INPUT Then Return False
        Dim iHeader As Integer = Marshal.SizeOf(GetType(RAWINPUTHEADER))
        Dim iSize As Integer = 0
        GetRawInputData(m.LParam, RID_INPUT, IntPtr.Zero, iSize, iHeader)
        If iSize <= 0 Then Return False
        Dim pData As IntPtr = Marshal.AllocHGlobal(iSize)
        Try
            ' A byte count that differs from the first call's size means the read failed, and the
            ' message is treated as unused.
            If GetRawInputData(m.LParam, RID_INPUT, pData, iSize, iHeader) <> iSize Then Return False
            Dim objHeader As RAWINPUTHEADER = CType(Marshal.PtrToStructure(pData, GetType(RAWINPUTHEADER)), RAWINPUTHEADER)
            If objHeader.dwType <> RIM_TYPEKEYBOARD Then Return False
            ' The keyboard data follows the header directly, iHeader bytes into the buffer.
            Dim objKey As RAWKEYBOARD = CType(Marshal.PtrToStructure(pData + iHeader, GetType(RAWKEYBOARD)), RAWKEYBOARD)
            Dim objEvent As New cKeyboardEvent With {.deviceHandle = objHeader.hDevice, .deviceName = DeviceName(objHeader.hDevice), .vKey = objKey.VKey,
                .key = CType(objKey.VKey, Keys), .AsciiVal = MapVirtualKey(objKey.VKey, 2), .Name = m_szName, .source = objHeader.hDevice.ToString()}
            Dim bKeyUp As Boolean = (objKey.Flags And RI_KEY_BREAK) <> 0
            ' The device path contains the VID and PID, so a filter matches when its id appears
            ' anywhere in the name. Only the first matching filter is used.
            Dim objFilter As cFilter = m_arrFilters.Find(Function(f) objEvent.deviceName.ToUpper.Contains(f.m_szID))
            If objFilter IsNot Nothing Then
                ' True only during a key down from a filter with bSuppress; that device's key up,
                ' or any key from a non-suppressing filter, sets it False. Keys from unfiltered
                ' keyboards leave it unchanged.
                m_IsKeyDown = Not bKeyUp AndAlso objFilter.m_bSuppress
                If Not bKeyUp Then CollectKey(objFilter, objEvent)
            End If
            ' Raised for every key down. For a terminator key, OnBuffer from CollectKey fires
            ' before this key's own KeyPressed.
            If Not bKeyUp Then RaiseEvent KeyPressed(Me, New KeyControlEventArgs(objEvent))
            ' True for both key downs and key ups of a filtered device.
            Return objFilter IsNot Nothing
        Finally
            Marshal.FreeHGlobal(pData)
        End Try
    End Function

    Private Sub CollectKey(ByVal objFilter As cFilter, ByVal objEvent As cKeyboardEvent)
        ' With a terminator of vbCr, for example, a reader typing 1, 2, 3, 4, Enter fills the
        ' buffer with "1234", and Enter (character 13) sends it.
        Dim chKey As Char = ChrW(objEvent.AsciiVal)
        If objFilter.m_szTerminator.IndexOf(chKey) < 0 Then
            ' Keys with no character, such as Shift, map to 0 and are left out of the buffer.
            If objEvent.AsciiVal > 0 Then objFilter.m_objBuffer.Append(chKey)
            Return
        End If
        Dim szData As String = objFilter.m_objBuffer.ToString()
        objFilter.m_objBuffer.Clear()
        If objFilter.m_bHex Then
            Dim lValue As Long
            ' Decimal digits become hex, so "255" becomes "FF". Text that is not a number, or is
            ' too large for a Long, is passed on as read.
            If Long.TryParse(szData, lValue) Then szData = lValue.ToString("X")
        End If
        cLog.Log(m_szAppPath, objFilter.m_eLogType, m_szName & " " & objFilter.m_szID & " Read: " & szData)
        ' A terminator on an empty buffer, such as two in a row, is logged but raises nothing.
        If szData.Length > 0 Then RaiseEvent OnBuffer(Me, New KeyBufferEventArgs(objFilter.m_eReaderType, szData))
    End Sub

End Class
