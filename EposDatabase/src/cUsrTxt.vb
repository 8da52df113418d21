Partial Public Class cUsrTxt
    Inherits cRecordset

    Public Event onChangeText(ByVal sender As Object, ByVal szText As String)

    Public Class cUserTextRec

        Public m_szOrigText As String
        Public m_szTranslation As String

    End Class

    Public Enum eCountrys
        eUnknown
        eEnglish
        eUK
    End Enum

End Class
