Public Class cStringVarReplacer
    Public Enum eStringReplaceType
        eStrReplace_Footer
    End Enum

    Public Class cReplaceItem
    End Class
End Class
