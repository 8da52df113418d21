''' <summary>
''' A printer on a parallel port, written to through the port's device file: "LPT1" is /dev/lp0
''' (LPTn is /dev/lp(n-1)) where the system names ports so, else the address is opened as given.
''' A parallel port has no modem lines, so the printer counts as ready while the port is open.
''' </summary>
Public Class cLPT

    Private m_objStream As IO.FileStream

    Public ReadOnly Property IsOpen As Boolean
        Get
            Return m_objStream IsNot Nothing
        End Get
    End Property

    ''' <summary>Opens the port; True when it is open.</summary>
    Public Function OpenPort(ByVal szAddress As String) As Boolean
        ClosePort()
        Dim szPath As String = cUtilities.StringtoString(szAddress)
        If szPath.ToUpper.StartsWith("LPT") AndAlso IO.Directory.Exists("/dev") Then szPath = "/dev/lp" & (cUtilities.StringToInt(szPath.Substring(3)) - 1)
        Try
            m_objStream = New IO.FileStream(szPath, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite)
        Catch ex As Exception
            m_objStream = Nothing
        End Try
        Return IsOpen
    End Function

    Public Sub ClosePort()
        If m_objStream IsNot Nothing Then
            Try
                m_objStream.Close()
            Catch ex As IO.IOException
            End Try
            m_objStream = Nothing
        End If
    End Sub

    Public Function Write(ByVal arrData() As Byte, ByVal lOffset As Long, ByVal lCount As Long) As Boolean
        If m_objStream Is Nothing Then Return False
        Try
            m_objStream.Write(arrData, CInt(lOffset), CInt(lCount))
            Return True
        Catch ex As IO.IOException
            Return False
        End Try
    End Function

    ''' <summary>Reads what the printer sends back (status bytes); 0 when it sends nothing or can't.</summary>
    Public Function Read(ByVal arrData() As Byte, ByVal iOffset As Integer, ByVal iCount As Integer) As Integer
        If m_objStream Is Nothing OrElse m_objStream.CanRead = False Then Return 0
        Try
            Return m_objStream.Read(arrData, iOffset, iCount)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Sub Flush()
        If m_objStream IsNot Nothing Then m_objStream.Flush()
    End Sub

    Public ReadOnly Property DsrHolding As Boolean
        Get
            Return IsOpen
        End Get
    End Property

    Public ReadOnly Property CTSHolding As Boolean
        Get
            Return IsOpen
        End Get
    End Property

End Class
