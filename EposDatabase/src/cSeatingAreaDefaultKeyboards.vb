Public Class cSeatingAreaDefaultKeyboards

    Public Class cSeatingAreaDefaultKeyboardsRec

        Public m_lAreaNo As Long
        Public m_lKeyboardNo As Long

    End Class

End Class
