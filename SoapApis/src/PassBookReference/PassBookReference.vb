' Holds a voucher lookup result: an error flag and text, plus the value, type and offset.
Namespace PassBookReference

    Public Class cVoucherResult

        Public m_bError As Boolean
        Public m_dValue As Double
        Public m_iType As Integer
        Public m_lOffset As Long
        Public m_szErrorText As String
    End Class

End Namespace
