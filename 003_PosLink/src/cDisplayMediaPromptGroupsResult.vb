''' <summary>
''' Outcome of a media prompt group display: error text, cancel flag and the chosen entry.
''' </summary>
Public Class cDisplayMediaPromptGroupsResult
    Public m_szError As String
    Public m_bCancel As Boolean
    Public m_objSelItem As EposDatabase.cMediaPrompGroupsDetail.cMediaPrompGroupsDetailRec = Nothing
End Class
