' Holds a reduced ledger-deposit list record whose fields are a subset of
' LedgerReference.cLedgerDepositListRec; as a separate type, neither converts to the other
' implicitly.
Namespace PosLinkLedgerDepositWebService

    Public Class cLedgerDepositListRec

        Public m_dtDateFrom As Date
        Public m_dtDateTo As Date
        Public m_dTotalCredits As Double
        Public m_iNoInParty As Integer
        Public m_lRef As Long
        Public m_szDescription As String
        Public m_szForename As String
        Public m_szInternalRef As String
        Public m_szSurname As String
        Public m_szTitle As String
    End Class

End Namespace
