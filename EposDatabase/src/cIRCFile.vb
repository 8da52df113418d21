Public Class cIRCFile
    Inherits cRecordset

    Public Class cTerminalRec
    End Class

End Class
