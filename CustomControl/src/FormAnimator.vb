''' <summary>
''' Animates a form as it is shown: Blend fades it in from transparent, the slide directions move it
''' in from the side named, over the given number of milliseconds.
''' </summary>
Public Class FormAnimator

    Public Enum AnimationTypes
        Blend
        Slide
    End Enum

    Public Enum SlideDirections
        Up
        Down
        Left
        Right
    End Enum

    ''' <summary>
    ''' This is the tick interval only. Progress comes from the elapsed clock time, so a late tick
    ''' does not slow the animation.
    ''' </summary>
    Private Const STEP_MS As Integer = 15

    Private WithEvents m_objForm As Form
    Private WithEvents m_objTimer As Timer
    Private m_eType As AnimationTypes
    Private m_eDirection As SlideDirections
    Private m_iDuration As Integer
    Private m_dtStart As DateTime
    Private m_ptTarget As Point

    Public Sub New(ByVal objForm As Form, ByVal eType As AnimationTypes, ByVal eDirection As SlideDirections, ByVal iDuration As Integer)
        m_objForm = objForm
        m_eType = eType
        m_eDirection = eDirection
        ' A negative duration becomes 0, which Load treats as no animation.
        m_iDuration = Math.Max(iDuration, 0)
    End Sub

    Private Sub m_objForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles m_objForm.Load
        ' With a zero duration no timer is made, so Tick never runs and never divides by
        ' m_iDuration.
        If m_iDuration = 0 Then Exit Sub
        ' The location the form loads at is its resting point. Apply offsets the form from it.
        m_ptTarget = m_objForm.Location
        m_dtStart = DateTime.Now
        ' This puts the form in its start state, transparent or fully offset, before it first
        ' appears.
        Apply(0)
        m_objTimer = New Timer()
        m_objTimer.Interval = STEP_MS
        m_objTimer.Start()
    End Sub

    Private Sub m_objTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_objTimer.Tick
        ' The fraction done is capped at 1. With a 300 ms duration, 150 ms elapsed gives 0.5.
        Dim dDone As Double = Math.Min(1.0, (DateTime.Now - m_dtStart).TotalMilliseconds / m_iDuration)
        Apply(dDone)
        If dDone >= 1.0 Then
            m_objTimer.Stop()
            m_objTimer.Dispose()
            m_objTimer = Nothing
        End If
    End Sub

    ''' <summary>Puts the form at the given point of the animation (0 = start, 1 = shown).</summary>
    Private Sub Apply(ByVal dDone As Double)
        ' If the form closes mid-animation it is left alone. The timer still runs until the
        ' duration has passed.
        If m_objForm.IsDisposed Then Exit Sub
        If m_eType = AnimationTypes.Blend Then
            m_objForm.Opacity = dDone
            Exit Sub
        End If
        Dim iLeft As Integer = 0
        Dim iTop As Integer = 0
        ' The offset shrinks with the remaining fraction. Up starts one form height below the
        ' target: height 200 at dDone 0.25 gives 150 pixels down, then 0 at dDone 1.
        Dim iRemain As Double = 1.0 - dDone
        Select Case m_eDirection
            Case SlideDirections.Up
                iTop = CInt(m_objForm.Height * iRemain)
            Case SlideDirections.Down
                iTop = -CInt(m_objForm.Height * iRemain)
            Case SlideDirections.Left
                iLeft = CInt(m_objForm.Width * iRemain)
            Case SlideDirections.Right
                iLeft = -CInt(m_objForm.Width * iRemain)
        End Select
        m_objForm.Location = New Point(m_ptTarget.X + iLeft, m_ptTarget.Y + iTop)
    End Sub

End Class
