''' <summary>
''' The logoff record sent to the card terminal's integration service.
''' </summary>
Public Class cOciusLogOffRecord

    Public Enum eFunction
        eLogout
    End Enum

    Public m_eFunction As eFunction

    Private m_bLoggedOff As Boolean
    Private m_szLogOffError As String = String.Empty

    ''' <summary>The logoff record: "O" and the function's number, ending CR LF.</summary>
    Public Function SendString() As String
        Return "O," & CInt(m_eFunction) & vbCrLf
    End Function

    Public Sub DecodeReply(ByVal szData As String)
        Dim objReply As New cOciusReply(szData)
        m_bLoggedOff = objReply.m_iCode >= 0
        m_szLogOffError = If(m_bLoggedOff, String.Empty, objReply.ErrorText)
    End Sub

    Public ReadOnly Property LoggedOff As Boolean
        Get
            Return m_bLoggedOff
        End Get
    End Property

    Public ReadOnly Property LogOffError As String
        Get
            Return m_szLogOffError
        End Get
    End Property

End Class
