''' <summary>
''' One packet received by the UDP server and the way back to its sender: SendReply answers it
''' from this terminal.
''' </summary>
Public Class cUDPSession

    Private m_szAppPath As String
    Private m_objEndPoint As IPEndPoint
    Private m_objThisEcr As cECRRec
    Private m_objSocket As UdpClient = Nothing

    ''' <summary>The packet that was received.</summary>
    Public m_DataRecieved As cUDPDataBuffer2

    Public Sub New(ByVal szAppPath As String, ByVal objEndPoint As IPEndPoint, ByVal objThisEcr As cECRRec)
        m_szAppPath = szAppPath
        m_objEndPoint = objEndPoint
        m_objThisEcr = objThisEcr
    End Sub

    ''' <summary>
    ''' Sends eJobCode with szData back to the address and port the packet came from. False when
    ''' there is nowhere to send it or the send fails.
    ''' </summary>
    Public Function SendReply(ByVal eJobCode As cUDPSender.eIRCJobTypes, ByVal szData As String) As Boolean
        If m_objEndPoint Is Nothing Then Return False
        Try
            If m_objSocket Is Nothing Then m_objSocket = New UdpClient()
            Dim arrPacket() As Byte = New cUDPDataBuffer2(eJobCode, szData, m_objThisEcr).ToBytes()
            m_objSocket.Send(arrPacket, arrPacket.Length, m_objEndPoint)
            Return True
        Catch ex As Exception
            cLog.Log(m_szAppPath, cLog.eLogType.eIRCMessages, "IRC Reply To " & m_objEndPoint.ToString & " EX: " & ex.Message)
            Return False
        End Try
    End Function

    Public Sub Close()
        If m_objSocket IsNot Nothing Then
            Try
                m_objSocket.Close()
            Catch ex As Exception
            End Try
            m_objSocket = Nothing
        End If
    End Sub

End Class
