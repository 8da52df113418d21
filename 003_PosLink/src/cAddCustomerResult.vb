''' <summary>
''' Carries an add-customer outcome: error state and text, journal text, the customer record and
''' whether an add is still needed.
''' </summary>
Public Class cAddCustomerResult
    Public m_bError As Boolean
    Public m_szError As String
    Public m_szJournalText As String
    Public m_objCustomer As EposDatabase.cCustomerInfo = Nothing
    Public m_bNeedAdd As Boolean
End Class
