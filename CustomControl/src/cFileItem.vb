Public Class cFileItem
    Public Enum eFileType
        ftUnknown
    End Enum
End Class
