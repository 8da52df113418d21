Namespace PosLinkLedgerDepositWebService

    Public Class cLedgerDepositListRec
    End Class

End Namespace
