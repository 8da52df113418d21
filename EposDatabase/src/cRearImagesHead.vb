Public Class cRearImagesHead
    Inherits cRecordset
End Class
