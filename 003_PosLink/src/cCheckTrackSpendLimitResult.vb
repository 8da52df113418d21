''' <summary>
''' Result of a spend limit check: whether a dialog was shown, the new and increased values, and
''' whether to continue.
''' </summary>
Public Class cCheckTrackSpendLimitResult
    Public m_bDialogShown As Boolean = False
    Public m_dNewVal As Decimal = 0
    Public m_dIncreateLimitVal As Decimal = 0
    Public m_bContinue As Boolean
End Class
