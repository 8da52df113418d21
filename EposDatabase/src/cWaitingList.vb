Public Class cWaitingList

    Public Class cWaitingListRec

        Public m_iAreaNo As Integer
        Public m_iCovers As Integer
        Public m_lPagerID As Long
        Public m_lTableNo As Long
        Public m_szBillNo As String
        Public m_szCustomerName As String
        Public m_szGUID As String
        Public m_szNotes As String
        Public m_szPhoneNo As String

        ' 003 names no member of this enum: it holds only the zero value.
        Public Enum eSMSStatus
            None
        End Enum

    End Class

End Class
