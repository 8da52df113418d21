Imports System.Net.NetworkInformation

''' <summary>ICMP echo to a host, answered in the form of the Windows ICMP reply.</summary>
Public Class cPingUtil

    ''' <summary>
    ''' Pings szHost once with iSize bytes of data and a time-to-live of iTTL, waiting iTimeoutMs.
    ''' Status is the IP status code (0 success, 11010 timed out ...); a host that can't be reached
    ''' at all (no address, no network) reports BadRoute.
    ''' </summary>
    Public Function PingIP(ByVal szHost As String, ByVal iTimeoutMs As Integer, ByVal iSize As Integer, ByVal iTTL As Integer) As NativeMethods.ICMPReplyStructure
        Dim objRet As New NativeMethods.ICMPReplyStructure With {.Status = NativeMethods.ICMPStatusEnum.BadRoute}
        If String.IsNullOrEmpty(szHost) Then Return objRet
        Try
            Using objPing As New Ping
                Dim objReply As PingReply = objPing.Send(szHost, iTimeoutMs, New Byte(Math.Max(0, iSize) - 1) {}, New PingOptions(iTTL, True))
                objRet.Status = CType(CInt(objReply.Status), NativeMethods.ICMPStatusEnum)
                objRet.RoundTripTime = objReply.RoundtripTime
            End Using
        Catch ex As Exception
        End Try
        Return objRet
    End Function

End Class
