Public Class cProgramKeybDet
    Inherits cRecordset
End Class
