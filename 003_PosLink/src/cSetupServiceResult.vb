''' <summary>
''' Carries SetupService's outcome: m_bResult reports success, and m_szError holds the message built
''' on failure.
''' </summary>
Public Class cSetupServiceResult
    Public m_bResult As Boolean
    Public m_szTitle As String = ""
    Public m_szError As String = String.Empty
    Public m_szBaseURL As String = String.Empty
    Public m_iTimeOutSeconds As Int32 = 0
    Public m_objProgressBar As System.Windows.Forms.ProgressBar

End Class
