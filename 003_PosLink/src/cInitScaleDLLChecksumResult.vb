''' <summary>
''' Carries whether the scale DLL checksum check failed, with error text.
''' </summary>
Public Class cInitScaleDLLChecksumResult
    Public m_bError As Boolean
    Public m_szError As String = String.Empty
End Class
