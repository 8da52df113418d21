Imports EposDatabase
''' <summary>
''' Lists the terminal sessions on this machine, writes each session's details to the log and counts
''' the active remote sessions. ActiveSessions is only filled by Init.
''' </summary>
Class cRDPSessions

    Public Const WTS_CURRENT_SESSION = -1

    Private m_iActiveSessions As Integer

    Public ReadOnly Property ActiveSessions() As Integer
        Get
            Return m_iActiveSessions
        End Get
    End Property

    ''' <summary>
    ''' The count is reset only here. Calling Init again on the same instance adds the new sessions
    ''' on top of the previous total.
    ''' </summary>
    Public Sub New()
        m_iActiveSessions = 0
    End Sub


    ' modelled on http://msdn.microsoft.com/library/en-us/termserv/termserv/enumerating_sessions_on_a_terminal_server.asp

    Private Structure WTS_SESSION_INFO
        ''' <summary>
        ''' Field order and types mirror the native session record, because PtrToStructure copies by
        ''' position. The name is read through an ANSI string pointer.
        ''' </summary>
        Public iSessionID As Int32
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> Public sWinsWorkstationName As String
        Public oState As NativeMethods.WTS_CONNECTSTATE_CLASS
    End Structure

    Private Structure WTS_CLIENT_ADDRESS
        Public iAddressFamily As Int32
        ''' <summary>
        ''' SizeConst fixes the array at 20 bytes so the marshalled layout matches the native
        ''' address record and indexes 2 to 5 always exist.
        ''' </summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=20)> Public bAddress As Byte()
    End Structure

    Private Structure WTS_CLIENT_DISPLAY
        Public iHorizontalResolution As Int32
        Public iVerticalResolution As Int32
        Public iColorDepth As Int32
    End Structure

    Public Sub Init(ByVal eLogId As cLog.eLogType, _
                    ByVal szAppPath As String)

        ' IntPtr.Zero is the Win32 handle for the current server, so only sessions on this machine
        ' are listed.
        Dim hServer As IntPtr = IntPtr.Zero
        Dim szUserName As String = String.Empty
        Dim szDomainName As String = String.Empty
        Dim szAppDirectory As String = String.Empty
        Dim szIPAddress As String = String.Empty
        Dim oClientAddress As New WTS_CLIENT_ADDRESS
        Dim oClientDisplay As New WTS_CLIENT_DISPLAY
        Dim ppSessionInfo As IntPtr = IntPtr.Zero
        Dim iSessionCount As Integer = 0
        Dim iRetVal As Integer = 0
        Dim bSuccess As Boolean

        Try
            ' The reserved argument must be 0 and the version must be 1. Any exception, such as
            ' the native call being unavailable, is treated as a failed enumeration and leaves the
            ' count unchanged.
            iRetVal = NativeMethods.WTSEnumerateSessions(hServer, 0, 1, ppSessionInfo, iSessionCount)
        Catch ex As Exception
            iRetVal = 0
        End Try

        ' Non-zero means success; ppSessionInfo then points at an array of iSessionCount records.
        If iRetVal Then

            ' see http://support.microsoft.com/kb/238610 -- WTS_SESSION_INFOA changed size from 4 to 8 bytes on Win64

            Dim iDataSize As Integer = Runtime.InteropServices.Marshal.SizeOf(GetType(WTS_SESSION_INFO))

            ' If I run this in Visual Basic 2010 on Win7 Prof I get the message "Attempted to read or write protected memory. This is often an indication that other memory is corrupt."
            ' when I try to read the structure out of the IntPtr, but in Visual Basic 2008 Express on Win7 Prof, it works fine.
            ' not clear why See http://social.msdn.microsoft.com/Forums/en-US/vbgeneral/thread/8b95a543-35e9-4dbd-a68a-66622c04aab4
            Dim iCurrent As Int64
            Try
                ' Int64 can hold the address in both 32-bit and 64-bit processes, so it can be
                ' stepped by plain addition. With the default sequential layout one record is 12
                ' bytes in a 32-bit process and 24 in a 64-bit one, because the pointer field
                ' grows to 8 bytes and is aligned on 8.
                iCurrent = ppSessionInfo
            Catch ex As Exception
                iCurrent = 0
            End Try

            ' With a null array pointer nothing is read or counted, but the array is still passed
            ' to WTSFreeMemory below.
            If iCurrent Then

                Dim si As WTS_SESSION_INFO
                Dim iReturned As UInteger
                Dim pBuffer As IntPtr

                For iLoop As Integer = 0 To iSessionCount - 1

                    ' get basic session info
                    si = CType(Runtime.InteropServices.Marshal.PtrToStructure(CType(iCurrent, IntPtr), GetType(WTS_SESSION_INFO)), WTS_SESSION_INFO)

                    ' move to next session info struct in array (increment address by size of one struct)
                    iCurrent += iDataSize

                    ' (Not using the shortcut method of increasing address by structure length in Win32 or whatever *4 method, as this did not work in 64-bit flavours - the pointer ppSessionInfo
                    ' is 4 bytes longer (8 vs 4) in Win64 but apparently the loop count against iSessionCount is still correct, which gives the next array position i.e. it is +4 bytes too far)

                    ' get the client IP address
                    iReturned = 0
                    pBuffer = IntPtr.Zero
                    szIPAddress = String.Empty
                    szUserName = String.Empty
                    szDomainName = String.Empty
                    szAppDirectory = String.Empty
                    oClientDisplay = New WTS_CLIENT_DISPLAY
                    Try
                        bSuccess = NativeMethods.WTSQuerySessionInformation(hServer, si.iSessionID, NativeMethods.WTS_INFO_CLASS.WTSClientAddress, pBuffer, iReturned)
                    Catch ex As Exception
                        bSuccess = False
                    End Try

                    If bSuccess Then
                        ' Bytes 2 to 5 of the address are joined as four dotted decimal numbers.
                        oClientAddress = CType(Runtime.InteropServices.Marshal.PtrToStructure(pBuffer, oClientAddress.GetType), WTS_CLIENT_ADDRESS)
                        ' see http://www.codeproject.com/KB/vb/RDP_Name_and_IP_address.aspx - I think it should be element 2 of array, not 0 (though maybe only in Win64 Server 2008?)

                        ' see http://www.oblita.com/Interop/WTS_CLIENT_ADDRESS: "In the structure, AddressFamily, AddressLength and AddressData are collectively the address information union.
                        '   AddressFamily is the family type; AddressLength is the length of the address; and data only has up to four bytes of the address, starting from the third byte.
                        '   It seems that the first two bytes are always 0. Otherwise, why does the data offset start at 2 of the returned byte array?"
                        szIPAddress = oClientAddress.bAddress(2) & "." & oClientAddress.bAddress(3) & "." & oClientAddress.bAddress(4) & "." & oClientAddress.bAddress(5)
                        Call NativeMethods.WTSFreeMemory(pBuffer)
                    End If

                    ' get username
                    Try
                        bSuccess = NativeMethods.WTSQuerySessionInformation(hServer, si.iSessionID, NativeMethods.WTS_INFO_CLASS.WTSUserName, pBuffer, iReturned)
                    Catch ex As Exception
                        bSuccess = False
                    End Try
                    If bSuccess Then
                        szUserName = Runtime.InteropServices.Marshal.PtrToStringAnsi(pBuffer)
                        Call NativeMethods.WTSFreeMemory(pBuffer)
                    End If

                    ' get domain name
                    Try
                        bSuccess = NativeMethods.WTSQuerySessionInformation(hServer, si.iSessionID, NativeMethods.WTS_INFO_CLASS.WTSDomainName, pBuffer, iReturned)
                    Catch ex As Exception
                        bSuccess = False
                    End Try
                    If bSuccess Then
                        szDomainName = Runtime.InteropServices.Marshal.PtrToStringAnsi(pBuffer)
                        Call NativeMethods.WTSFreeMemory(pBuffer)
                    End If

                    ' get the client display resolution
                    Try
                        bSuccess = NativeMethods.WTSQuerySessionInformation(hServer, si.iSessionID, NativeMethods.WTS_INFO_CLASS.WTSClientDisplay, pBuffer, iReturned)
                    Catch ex As Exception
                        bSuccess = False
                    End Try

                    If bSuccess Then
                        oClientDisplay = CType(Runtime.InteropServices.Marshal.PtrToStructure(pBuffer, oClientDisplay.GetType), WTS_CLIENT_DISPLAY)
                        Call NativeMethods.WTSFreeMemory(pBuffer)
                    End If

                    ' get the client application directory path
                    Try
                        bSuccess = NativeMethods.WTSQuerySessionInformation(hServer, si.iSessionID, NativeMethods.WTS_INFO_CLASS.WTSClientDirectory, pBuffer, iReturned)
                    Catch ex As Exception
                        bSuccess = False
                    End Try

                    If bSuccess Then
                        szAppDirectory = Runtime.InteropServices.Marshal.PtrToStringAnsi(pBuffer)
                        Call NativeMethods.WTSFreeMemory(pBuffer)
                    End If

                    ' output to the Log
                    cLog.Log(szAppPath, eLogId, "Session ID : " & si.iSessionID)
                    ' State is logged as its integer value, not its name.
                    cLog.Log(szAppPath, eLogId, "Session State : " & Convert.ToString(CInt(si.oState)))
                    cLog.Log(szAppPath, eLogId, "Workstation Name : " & si.sWinsWorkstationName)
                    cLog.Log(szAppPath, eLogId, "IP Address : " & szIPAddress)
                    cLog.Log(szAppPath, eLogId, "User Name : " & szDomainName & "\" & szUserName)
                    cLog.Log(szAppPath, eLogId, "Client Display Resolution: " & oClientDisplay.iHorizontalResolution & " x " & oClientDisplay.iVerticalResolution)
                    cLog.Log(szAppPath, eLogId, "Client Display Colour Depth: " & oClientDisplay.iColorDepth)
                    cLog.Log(szAppPath, eLogId, "Client Application Directory: " & szAppDirectory)
                    cLog.Log(szAppPath, eLogId, "-----------------------")

                    ' Query via UserNameAwareness / TerminalServices, but do not include the Local 'Console' station
                    If si.oState = NativeMethods.WTS_CONNECTSTATE_CLASS.WTSActive AndAlso si.sWinsWorkstationName.ToLower <> "console" Then
                        m_iActiveSessions += 1
                    End If

                Next

            End If

            ' Free off memory here
            Call NativeMethods.WTSFreeMemory(ppSessionInfo)

        End If

    End Sub

End Class
