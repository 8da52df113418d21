''' <summary>
''' Holds one mail setting, the recipient, which starts as Nothing.
''' </summary>
Public Class cMailSettings

    Public m_szTo As String

End Class
