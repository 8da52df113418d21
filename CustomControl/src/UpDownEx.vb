Public Class UpDownEx
    Inherits UserControl
    Public Enum eButtonPos
        eRight
        Right
    End Enum

    Public Class UpDownExArgs
        Inherits EventArgs
        Public Property ItemData As Object
        Public Property Text As String
    End Class

    Public Event onButtonPressed(ByVal sender As Object, ByVal e As UpDownExArgs)
    Public Event onValueChanged(ByVal sender As Object, ByVal e As UpDownExArgs)

    Public Property BackgroundColour As Color
    Public Property BeepDisabled As Boolean
    Public Property ButtonColour As Color
    Public Property ButtonPosition As eButtonPos
    Public Property ButtonTextColour As Color
    Public Property ButtonTheme As fsButton.Themes
    Public Property MaxDropItems As Integer
    Public Property Value As Long
    Private m_lMin As Long = 0
    Private m_lMax As Long = 0

    ''' <summary>The values the control steps through, lowest and highest included, and the value it starts at when given.</summary>
    Public Sub InitRange(ByVal lMin As Long, ByVal lMax As Long, Optional ByVal lValue As Long? = Nothing)
        m_lMin = lMin
        m_lMax = lMax
        If lValue.HasValue Then Value = lValue.Value
        If Value < m_lMin Then Value = m_lMin
        If Value > m_lMax Then Value = m_lMax
    End Sub

    ''' <summary>A range of years around this one, set to this year.</summary>
    Public Sub InitYears()
        InitRange(Date.Today.Year - 10, Date.Today.Year + 10)
        Value = Date.Today.Year
    End Sub
End Class
