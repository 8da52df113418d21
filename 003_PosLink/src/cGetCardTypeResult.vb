''' <summary>
''' Result of identifying a card: error state, number and entry method, scheme, refund flag, issue
''' and expiry dates, enabled flag, last top-up, balance, guest name and email.
''' </summary>
Public Class cGetCardTypeResult
    Public m_bError As Boolean
    Public m_szCardNo As String
    Public m_bManualCardEntry As Boolean
    Public m_lSchemeNo As Long
    Public m_szError As String
    Public m_bRefund As Boolean
    Public m_dtCardExpired As Date
    Public m_dtCardIssued As Date
    Public m_bCardEnabled As Boolean
    Public m_szStringData1 As String = String.Empty
    Public m_dLastTopupValue As Double = 0
    Public m_dBalance As Decimal
    Public m_szGuestName As String = String.Empty
    Public m_szEmail As String = String.Empty
End Class
