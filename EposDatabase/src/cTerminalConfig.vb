Public Class cTerminalConfig
    Inherits cRecordset
End Class
