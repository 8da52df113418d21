Public Class cBatchReportsHead
    Inherits cRecordset

    Public Enum eNumViewTypes
        CashDec
        CURRENT_only
        eEMailed
        ePrint
        POS_VIEW
        PRINT_AND_CURRENT_SAVE_ACCOUNTING
        PRINT_ONLY
        Screen
    End Enum

End Class
