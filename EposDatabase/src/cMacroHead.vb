Public Class cMacroHead
End Class
