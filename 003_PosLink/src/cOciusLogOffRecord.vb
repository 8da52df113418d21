''' <summary>
''' The logoff record sent to the card terminal's integration service.
''' </summary>
Public Class cOciusLogOffRecord

    Public Enum eFunction
        eLogout
    End Enum

    Public m_eFunction As eFunction

End Class
