Public Class cMacroHead
    Inherits cRecordset
End Class
