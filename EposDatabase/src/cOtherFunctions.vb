''' <summary>
''' Holds one enum of other functions; LOGON is its only value.
''' </summary>
Public Class cOtherFunctions

    Public Enum eOtherFunctions
        LOGON
    End Enum

End Class
