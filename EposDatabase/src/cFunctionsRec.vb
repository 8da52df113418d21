Public Class cFunctionsRec

    Public m_lFunctionNo As Long
    Public m_lID As Long
    Public m_szDescription As String
    Public m_szStringVal1 As String

End Class
