''' <summary>
''' Result of an order search: found orders, error state, offsets already used, plus the track type,
''' offset, position and location of both the search and the match.
''' </summary>
Public Class cGetPepperOrdersResult
    Public m_arrFoundOrders As New ArrayList
    Public m_bError As Boolean
    Public m_szError As String
    Public m_arrUsedOffsets As New Hashtable
    Public m_eFoundType As EposDatabase.cTransaction.eTrackType
    Public m_lFoundOffset As Long
    Public m_iFoundTransPOS As Integer
    Public m_iFoundLocation As Integer
    Public m_lSearchOffset As Long
    Public m_eSearchType As EposDatabase.cTransaction.eTrackType
End Class
