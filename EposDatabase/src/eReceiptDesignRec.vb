Public Class eReceiptDesignRec

    ' A field's zone, numbered as the designer's zone bars are (header, transaction info, items, tax, payments,
    ' footer: Zone1Row ... Zone6Row), picks how its rows print; 0 is none.
    Public Enum eZone
        eHeaders = 1
        eTransInfo
        eItemsLine
        eTaxLine
        eMedia
        eFooters
        eItem
    End Enum

End Class
