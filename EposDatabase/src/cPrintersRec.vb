Public Class cPrintersRec

    Public Enum eNumLabelSize
        None
        e1inchLabel
        Small
        XTRASmall
        ZSmall
        ZZSmall
    End Enum

    Public Enum eNumPrinterType
        FiscalPrinter
    End Enum

End Class
