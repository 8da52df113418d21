Public Class cMacroDet
    Inherits cRecordset
End Class
