''' <summary>
''' A serial port (System.IO.Ports) that records, in the PortOpenClose log, which part of the till
''' opened or closed it and why an open failed. The failure still reaches the caller.
''' </summary>
Public Class cSerialPortEx
    Inherits System.IO.Ports.SerialPort

    Private ReadOnly m_szOwner As String
    Private ReadOnly m_szAppPath As String

    Public Sub New(ByVal szOwner As String, ByVal szAppPath As String)
        m_szOwner = szOwner
        m_szAppPath = szAppPath
    End Sub

    Public Shadows Sub Open()
        Try
            MyBase.Open()
            cLog.Log(m_szAppPath, cLog.eLogType.PortOpenClose, m_szOwner & " Opened " & PortName)
        Catch ex As Exception
            cLog.Log(m_szAppPath, cLog.eLogType.PortOpenClose, m_szOwner & " Failed To Open " & PortName & ": " & ex.Message, cLog.SeverityLevel.Error)
            Throw
        End Try
    End Sub

    Public Shadows Sub Close()
        If IsOpen Then cLog.Log(m_szAppPath, cLog.eLogType.PortOpenClose, m_szOwner & " Closed " & PortName)
        MyBase.Close()
    End Sub

End Class
