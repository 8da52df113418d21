' SyncTime sends one 48-byte SNTP request over UDP and reads the server's transmit timestamp. It
' converts that timestamp from NTP's epoch to local time and compares it with Date.Now taken
' before the request. With bSetTime it writes the new time through the Win32 SetLocalTime call. A
' failure at any step is caught, logged through cLog and returned in SyncTimeResult rather than
' thrown.
Imports System.Runtime.InteropServices

Namespace InternetTime

    ''' <summary>
    ''' Asks a time server (SNTP, UDP port 123) for the time and, when told to, sets this
    ''' computer's clock to it.
    ''' </summary>
    Public Class SntpClient

        Private Const NTP_PORT As Integer = 123
        ''' <summary>
        ''' NTP timestamps count seconds from this UTC epoch, so a reply is turned into a date by
        ''' adding to it.
        ''' </summary>
        Private Shared ReadOnly m_dtNtpEpoch As New Date(1900, 1, 1, 0, 0, 0, DateTimeKind.Utc)

        Public Class SyncTimeResult

            Public m_bError As Boolean
            Public m_dtCurrentTime As Date
            Public m_dtNewTime As Date
            Public m_dTotalMinutes As Double
            Public m_szError As String = String.Empty
        End Class

        ''' <summary>
        ''' Sequential layout with eight 16-bit fields in this order gives the memory layout
        ''' SetLocalTime reads.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Private Structure SYSTEMTIME
            Public wYear As Short
            Public wMonth As Short
            Public wDayOfWeek As Short
            Public wDay As Short
            Public wHour As Short
            Public wMinute As Short
            Public wSecond As Short
            Public wMilliseconds As Short
        End Structure

        ''' <summary>
        ''' SetLocalTime takes local time, which is why the server's UTC time is converted with
        ''' ToLocalTime first.
        ''' </summary>
        Private Declare Function SetLocalTime Lib "kernel32" (ByRef lpSystemTime As SYSTEMTIME) As Boolean

        ''' <summary>
        ''' The server's time against this computer's (m_dTotalMinutes is the difference, either
        ''' way); with bSetTime the clock is set to the server's time. A server that doesn't answer
        ''' within iTimeOutSeconds, or a clock that can't be set, gives m_bError.
        ''' </summary>
        Public Function SyncTime(ByVal szAppPath As String, ByVal szCaller As String, ByVal bSetTime As Boolean, ByVal szServer As String, ByVal iTimeOutSeconds As Integer) As SyncTimeResult
            Dim objResult As New SyncTimeResult
            ' Taken before the request, so the difference computed later includes the time the
            ' round trip took.
            objResult.m_dtCurrentTime = Date.Now

            Try
                Dim arrRequest(47) As Byte
                ' 0x1B sets the first byte to leap indicator 0, version 3 and mode 3 (client); the
                ' other 47 bytes stay 0.
                arrRequest(0) = &H1B
                Using objClient As New UdpClient()
                    ' At least 1 second: a timeout of 0 or less becomes 1000 ms. A Receive that
                    ' runs out throws, which the Catch below turns into m_bError.
                    objClient.Client.ReceiveTimeout = Math.Max(iTimeOutSeconds, 1) * 1000
                    objClient.Connect(szServer, NTP_PORT)
                    objClient.Send(arrRequest, arrRequest.Length)
                    Dim objRemote As New IPEndPoint(IPAddress.Any, 0)
                    Dim arrReply() As Byte = objClient.Receive(objRemote)
                    ' The transmit timestamp the code reads sits in bytes 40 to 47, so a shorter
                    ' reply cannot hold it.
                    If arrReply.Length < 48 Then Throw New InvalidOperationException("Short Reply From Time Server")
                    Dim lSeconds As ULong = ReadUInt32(arrReply, 40)
                    Dim lFraction As ULong = ReadUInt32(arrReply, 44)
                    ' The fraction is in units of 2^-32 seconds: 2147483648 gives 2147483648 ×
                    ' 1000 / 4294967296 = 500 ms.
                    Dim dtUtc As Date = m_dtNtpEpoch.AddSeconds(lSeconds).AddMilliseconds(lFraction * 1000.0 / 4294967296.0)
                    objResult.m_dtNewTime = dtUtc.ToLocalTime()
                End Using
                ' Math.Abs drops the sign, so the result cannot show whether this clock was ahead
                ' or behind.
                objResult.m_dTotalMinutes = Math.Abs((objResult.m_dtNewTime - objResult.m_dtCurrentTime).TotalMinutes)

                If bSetTime Then
                    Dim objTime As New SYSTEMTIME
                    With objResult.m_dtNewTime
                        objTime.wYear = CShort(.Year) : objTime.wMonth = CShort(.Month) : objTime.wDay = CShort(.Day)
                        objTime.wHour = CShort(.Hour) : objTime.wMinute = CShort(.Minute) : objTime.wSecond = CShort(.Second)
                        objTime.wMilliseconds = CShort(.Millisecond)
                    End With
                    ' SetLocalTime returns False when the clock cannot be set, and the exception
                    ' thrown here reports that through m_bError.
                    If Not SetLocalTime(objTime) Then Throw New InvalidOperationException("Cannot Set The Clock")
                End If
            Catch ex As Exception
                objResult.m_bError = True
                objResult.m_szError = ex.Message
                ' The server name goes into the log line with the message, so a failure can be
                ' traced to the server asked.
                cLog.Log(szAppPath, cLog.eLogType.TimeDateAdjust, szCaller & " Time Server " & szServer & " EX: " & ex.Message)
            End Try

            Return objResult
        End Function

        Private Shared Function ReadUInt32(ByVal arrBytes() As Byte, ByVal iOffset As Integer) As ULong
            ' The bytes are joined big-endian, as NTP sends them: 01 02 03 04 gives 0x01020304.
            ' Working in ULong keeps the shift by 24 from going negative.
            Return (CULng(arrBytes(iOffset)) << 24) Or (CULng(arrBytes(iOffset + 1)) << 16) Or (CULng(arrBytes(iOffset + 2)) << 8) Or CULng(arrBytes(iOffset + 3))
        End Function

    End Class

End Namespace
