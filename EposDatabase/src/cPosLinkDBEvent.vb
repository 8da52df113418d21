Public Enum cPosLinkDBEvent
    RPT_CASH_OFF_TABLE
    ' A sales file line of the VAT totals report.
    RPT_VAT_TOTALS = cReportTotals.eNumReports.VatTotals
End Enum
