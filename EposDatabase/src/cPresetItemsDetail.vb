Public Class cPresetItemsDetail
    Inherits cRecordset

    Public Class cPresetItemsDetailRec

        Public m_iLineNum As Integer

    End Class

End Class
