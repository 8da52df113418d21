Public Class cPresetItemsDetail
    Inherits cRecordset

    Public Class cPresetItemsDetailRec
    End Class

End Class
