Public Class cKeyboardHead
    Inherits cRecordset

    Public Enum eKeyBoardType
        eKB1
        eKB4
    End Enum

    Public Enum eKeyboardTypes
        ManagedCondiment
    End Enum

End Class
