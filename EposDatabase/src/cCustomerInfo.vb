Public Class cCustomerInfo

    Public m_dBalance As Double
    Public m_dtBookingDate As Date
    Public m_dtDOB As Date
    Public m_lBillRef As Long
    Public m_lCustomerNo As Long
    Public m_szAddress1 As String
    Public m_szAddress2 As String
    Public m_szAddress3 As String
    Public m_szAddress4 As String
    Public m_szCompanyName As String
    Public m_szContactName As String
    Public m_szEmail As String
    Public m_szFax As String
    Public m_szFirstName As String
    Public m_szLastName As String
    Public m_szLocation As String
    Public m_szMobile As String
    Public m_szPhone As String
    Public m_szPostCode As String
    Public m_szTitle As String

    Public Class cDietRequirementsRec
    End Class

End Class
