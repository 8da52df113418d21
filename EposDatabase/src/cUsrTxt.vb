Public Class cUsrTxt

    Public Event onChangeText(ByVal sender As Object, ByVal szText As String)

    Public Class cUserTextRec
    End Class

    Public Enum eCountrys
        eUnknown
        eEnglish
        eUK
    End Enum

End Class
