''' <summary>
''' Holds a description and a field name, with no behaviour.
''' </summary>
Public Class cFilterField

    Public m_szDesc As String
    Public m_szFieldName As String

End Class
