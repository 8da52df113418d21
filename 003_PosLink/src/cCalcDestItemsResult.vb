''' <summary>
''' Result of calculating destination items: error state, a tracks collection and the item count.
''' </summary>
Public Class cCalcDestItemsResult
    Public m_bError As Boolean
    Public m_szError As String = String.Empty
    Public m_collTracks As Collection
    Public m_iDestItems As Integer
End Class
