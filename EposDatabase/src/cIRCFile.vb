Public Class cIRCFile

    Public Class cTerminalRec
    End Class

End Class
