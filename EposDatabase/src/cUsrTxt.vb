Partial Public Class cUsrTxt
    Inherits cRecordset

    Public Event onChangeText(ByVal sender As Object, ByVal szText As String)

    Public Class cUserTextRec

        Public m_szOrigText As String
        Public m_szTranslation As String

    End Class

    ''' <summary>What a card terminal's service buttons on the keypad stand for (kept on the key).</summary>
    Public Enum cExtendedInputCodes
        eeActionServiceButtonBack = 1
        eeActionServiceButtonCancel = 2
        eeActionServiceButtonValue = 3
        eeActionServiceButtonNextOrDone = 4
    End Enum

    Public Enum eCountrys
        eUnknown
        eEnglish
        eUK
    End Enum

End Class
