Public Class cClerkMsgRec

    Public m_bFromStockNet As Boolean
    Public m_bHasRead As Boolean
    Public m_bReceived As Boolean
    Public m_dtDateTime As Date
    Public m_lClerkNo As Long
    Public m_lID As Long
    Public m_szFileName As String
    Public m_szFrom As String
    Public m_szStockNetUSERID As String
    Public m_szSubject As String

End Class
