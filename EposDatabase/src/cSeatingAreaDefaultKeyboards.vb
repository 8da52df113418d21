Public Class cSeatingAreaDefaultKeyboards

    Public Class cSeatingAreaDefaultKeyboardsRec
    End Class

End Class
