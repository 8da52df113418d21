''' <summary>
''' Printer number picked from a flag, or the error state and text.
''' </summary>
Public Class cGetPrinterFromFlagResult
    Public m_lPrinterNo As Integer
    Public m_bError As Boolean
    Public m_szError As String
End Class
