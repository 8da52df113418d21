Public Class cPresetItemsDetail

    Public Class cPresetItemsDetailRec
    End Class

End Class
