''' <summary>
''' A transaction's loyalty figures: the qualifying balance, the items that qualify and the bonus
''' points, and whether there is any movement to post.
''' </summary>
Public Class cLoyaltyPointsResult
    Public m_dQualBalance As Double
    Public m_iItemQty As Integer
    Public m_iBonusPoints As Integer
    Public Property HasMovement As Boolean
End Class
