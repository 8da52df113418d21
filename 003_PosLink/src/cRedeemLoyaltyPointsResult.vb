''' <summary>
''' Carries a loyalty redemption outcome: error flag and text, points and cash used, customer, new
''' balance, reference.
''' </summary>
Public Class cRedeemLoyaltyPointsResult
    Public m_bError As Boolean
    Public m_szError As String
    Public m_iPointsUsed As Integer
    Public m_dCashUsed As Double
    Public m_lCustomerNo As Long
    Public m_dNewCashBalance As Decimal
    Public m_szTransRef As String = String.Empty
End Class
