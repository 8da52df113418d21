Public Class cPrinterTextDetail
    Inherits cRecordset

    Public Class cPrinterTextDetailRec
    End Class

    Public Class cPrinterTextDetCacheRec
    End Class

    Public Enum ePrintAlign
        Centre
        ePrintCenter
        ePrintLeft
        ePrintRight
        Left
        Right
    End Enum

End Class
