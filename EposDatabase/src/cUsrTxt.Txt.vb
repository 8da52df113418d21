''' <summary>
''' The text the till shows a user. No translation table is loaded here, so a text reads as
''' itself (the till's own language).
''' </summary>
Partial Public Class cUsrTxt

    Public Shared Function Txt(ByVal szText As String) As String
        Return szText
    End Function

End Class
