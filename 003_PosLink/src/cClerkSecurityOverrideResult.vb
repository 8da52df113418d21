''' <summary>
''' Result of a clerk security override: the security record, the clerk number used and a
''' description.
''' </summary>
Public Class cClerkSecurityOverrideResult
    Public m_objClerkSecurity As EposDatabase.cClerkSecurityRec
    Public m_lClerkUsed As Long
    Private m_szClerkDescription As String
    ''' <summary>
    ''' Never returns Nothing. An unset or null description reads as an empty string.
    ''' </summary>
    Public Property ClerkDescription As String
        Get
            If m_szClerkDescription Is Nothing Then Return String.Empty
            Return m_szClerkDescription
        End Get
        Set(value As String)
            m_szClerkDescription = value
        End Set
    End Property
End Class
