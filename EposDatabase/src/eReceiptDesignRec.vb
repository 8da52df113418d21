Public Class eReceiptDesignRec

    Public Enum eZone
        eFooters
        eHeaders
        eItem
        eItemsLine
        eMedia
        eTaxLine
        eTransInfo
    End Enum

End Class
