Public Class cStringVarReplacer
    Public Enum eStringReplaceType
        eStrReplace_Footer
    End Enum

    Public Class cReplaceItem
        Public Sub New(ByVal szName As String, ByVal szValue As String)
            m_szName = szName
            m_szValue = szValue
        End Sub

        Public m_szName As String
        Public m_szValue As String
    End Class
End Class
