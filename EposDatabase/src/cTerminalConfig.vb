Public Class cTerminalConfig
End Class
