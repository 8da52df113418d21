Public Class cPrinterTextDetail

    Public Class cPrinterTextDetailRec
    End Class

End Class
