''' <summary>
''' Plain record of a match score for a clerk and finger, together with a minimum score.
''' </summary>
Public Class cScoreResults
    Public m_lClerkID As Long
    Public m_lFingerID As Long
    Public m_lScore As Long
    Public m_iMinScore As Integer
End Class
