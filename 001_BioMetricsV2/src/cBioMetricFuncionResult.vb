''' <summary>
''' Return value for reader calls: a success flag, error text that starts empty, and a device flag.
''' </summary>
Public Class cBioMetricFuncionResult
    Public m_bOK As Boolean
    Public m_szError As String
    Public m_bDP_INVALID_DEVICE As Boolean

    Sub New()
        m_szError = String.Empty
    End Sub
End Class
