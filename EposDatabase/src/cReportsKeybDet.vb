Public Class cReportsKeybDet
    Inherits cRecordset
End Class
