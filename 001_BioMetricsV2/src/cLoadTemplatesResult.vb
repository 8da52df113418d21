''' <summary>
''' Outcome of a template load: the number read, an error flag, and error text that starts empty.
''' </summary>
Public Class cLoadTemplatesResult
    Public m_iTemplatesRead As Integer
    Public m_bError As Boolean
    Public m_szError As String

    Sub New()
        m_szError = String.Empty
    End Sub
End Class
