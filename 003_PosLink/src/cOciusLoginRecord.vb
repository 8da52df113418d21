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

    ''' <summary>Set once the terminal has refused the account, so no further logon is offered.</summary>
    Public Property InvalidAccount As Boolean

    Private ReadOnly m_arrMenuOptions As New List(Of eMainMenuOption)
    Private m_bLoggedIn As Boolean
    Private m_bIsTerminate As Boolean
    Private m_szLogonError As String = String.Empty

    ''' <summary>Adds an option to the menu the terminal shows after logon (each once).</summary>
    Public Sub AddMainMenuOption(ByVal eOption As eMainMenuOption)
        If Not m_arrMenuOptions.Contains(eOption) Then m_arrMenuOptions.Add(eOption)
    End Sub

    ''' <summary>
    ''' The logon record: "L", user, PIN, then the menu options' numbers. An empty user or PIN
    ''' takes the device's; bWantCrLF ends the line with CR LF.
    ''' </summary>
    Public Function SendString(Optional ByVal bWantCrLF As Boolean = False, Optional ByVal objDevice As EposDatabase.cEFTDeviceRec = Nothing) As String
        Dim szUser As String = m_szUserID
        Dim szPIN As String = m_szPIN
        If objDevice IsNot Nothing Then
            If szUser.Length = 0 Then szUser = objDevice.UserID
            If szPIN.Length = 0 Then szPIN = objDevice.PIN
        End If
        Dim arrFields As New List(Of String) From {"L", szUser, szPIN}
        For Each eOption As eMainMenuOption In m_arrMenuOptions
            arrFields.Add(CInt(eOption).ToString)
        Next
        Return String.Join(",", arrFields) & If(bWantCrLF, vbCrLf, String.Empty)
    End Function

    ''' <summary>Reads the service's answer to the logon.</summary>
    Public Sub DecodeReply(ByVal szData As String)
        Dim objReply As New cOciusReply(szData)
        m_bIsTerminate = objReply.m_bIsTerminate
        m_bLoggedIn = objReply.m_iCode >= 0
        m_szLogonError = If(m_bLoggedIn, String.Empty, objReply.ErrorText)
    End Sub

    Public ReadOnly Property LoggedIn As Boolean
        Get
            Return m_bLoggedIn
        End Get
    End Property

    ''' <summary>Why the logon failed; empty after a good one.</summary>
    Public ReadOnly Property LogonError As String
        Get
            Return m_szLogonError
        End Get
    End Property

    ''' <summary>The service asked for the link to be closed.</summary>
    Public ReadOnly Property IsTerminate As Boolean
        Get
            Return m_bIsTerminate
        End Get
    End Property

End Class
