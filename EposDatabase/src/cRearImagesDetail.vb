Public Class cRearImagesDetail
    Inherits cRecordset

    Public Class cRearImagesDetailRec
    End Class

End Class
