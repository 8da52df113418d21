Public Class cWindowsPrinting

    Public Class cWindowsPortResult
    End Class

End Class
