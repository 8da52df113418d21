Public Enum cPosLinkDBEvent
    RPT_CASH_OFF_TABLE
    RPT_VAT_TOTALS
End Enum
