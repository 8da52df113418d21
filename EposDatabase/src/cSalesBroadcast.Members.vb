''' <summary>
''' The terminal's sales broadcast: a UDP socket aimed at the broadcast address and port
''' while broadcasting is switched on; the terminal record says which till sends.
''' </summary>
Partial Public Class cSalesBroadcast

    Private m_objSocket As Net.Sockets.UdpClient
    Private ReadOnly m_iPort As Integer

    ''' <summary>The terminal whose sales are broadcast.</summary>
    Public Property ThisEcr As cECRRec

    Public Sub New(ByVal objThisEcr As cECRRec, ByVal iPort As Integer)
        ThisEcr = objThisEcr
        m_iPort = iPort
        Try
            m_objSocket = New Net.Sockets.UdpClient With {.EnableBroadcast = True}
            m_objSocket.Connect(Net.IPAddress.Broadcast, m_iPort)
        Catch ex As Exception
            m_objSocket = Nothing
        End Try
    End Sub

    Public Sub CloseSocket()
        If m_objSocket IsNot Nothing Then
            m_objSocket.Close()
            m_objSocket = Nothing
        End If
    End Sub

End Class
