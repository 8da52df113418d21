''' <summary>
''' Carries one value, m_lLastClerkID, a Long that callers set and read.
''' </summary>
Public Class cClerkUsageResut

    Public m_lLastClerkID As Long

End Class
