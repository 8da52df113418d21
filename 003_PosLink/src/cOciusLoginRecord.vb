''' <summary>
''' The logon record sent to the card terminal's integration service: user, PIN and the main-menu
''' options offered after logon.
''' </summary>
Public Class cOciusLoginRecord

    Public Enum eMainMenuOption
        eNewTransaction
        eSelectBill
        eLogoff
    End Enum

    Public m_szUserID As String = String.Empty
    Public m_szPIN As String = String.Empty

End Class
