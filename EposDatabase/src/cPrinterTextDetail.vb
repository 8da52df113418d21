Public Class cPrinterTextDetail
    Inherits cRecordset

    Public Class cPrinterTextDetailRec

        Public m_bBold As Boolean
        Public m_bDBLHeight As Boolean
        Public m_bDBLWidth As Boolean
        Public m_iLineNum As Integer
        Public m_szText As String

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
