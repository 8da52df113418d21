Public Class cMainMenuKeybDet
    Inherits cRecordset
End Class
