''' <summary>
''' Draws the background of the till's popup and program forms: the back colour shaded from light
''' at the top, a title band of TitleHeight in the button colour (the Windows 10 look) or a shade of
''' the back colour (the Vista look), and a border, rounded when asked. The drawing is kept in a
''' bitmap of the form's size until Reset (the form was resized) or Dispose.
''' </summary>
Public Class cBaseDraw
    Implements IDisposable

    Public Enum eTheme
        eVista
        eWindows10
    End Enum

    Public Property Theme As eTheme
    Private m_objCache As Bitmap
    Private m_iTitleHeight As Integer
    Private m_objCacheKey As String = String.Empty

    ''' <summary>Draws text in a rectangle with the given format (the forms' and controls' shared text drawing).</summary>
    Public Shared Sub DrawString(ByVal objGraphics As Graphics, ByVal szText As String, ByVal objFont As Font, ByVal objBrush As Brush,
                                 ByVal objRect As RectangleF, ByVal objFormat As StringFormat)
        If objGraphics Is Nothing OrElse String.IsNullOrEmpty(szText) Then Exit Sub
        objGraphics.DrawString(szText, objFont, objBrush, objRect, objFormat)
    End Sub

    ''' <summary>Draws szText with its top left corner at (sX, sY); nothing when there is no text.</summary>
    Public Shared Sub DrawString(ByVal objGraphics As Graphics, ByVal szText As String, ByVal objFont As Font, ByVal objBrush As Brush,
                                 ByVal sX As Single, ByVal sY As Single)
        If objGraphics Is Nothing OrElse String.IsNullOrEmpty(szText) Then Exit Sub
        objGraphics.DrawString(szText, objFont, objBrush, sX, sY)
    End Sub

    ''' <summary>Makes the drawing bitmap ready for a form of the given size.</summary>
    Public Sub Init(ByVal iHeight As Integer, ByVal iWidth As Integer)
        Reset()
        If iHeight > 0 AndAlso iWidth > 0 Then m_objCache = New Bitmap(iWidth, iHeight)
    End Sub

    ''' <summary>Drops the kept drawing, so the next DrawBase draws afresh (after a resize).</summary>
    Public Sub Reset()
        If m_objCache IsNot Nothing Then m_objCache.Dispose()
        m_objCache = Nothing
        m_objCacheKey = String.Empty
    End Sub

    ''' <summary>The title band runs from the top to the bottom of the title's rectangle.</summary>
    Public Sub SetTitleHeight(ByVal objTitleRect As Rectangle)
        m_iTitleHeight = Math.Max(0, objTitleRect.Bottom)
        Reset()
    End Sub

    Public Sub DrawBase(ByVal objControl As Control, ByVal g As Graphics, ByVal objRect As Rectangle, ByVal iRadius As Integer,
                        ByVal objBackColour As Color, ByVal bRounded As Boolean, ByVal objButtonColour As Color)
        If objRect.Width <= 0 OrElse objRect.Height <= 0 Then Exit Sub
        Dim szKey As String = String.Join("|", objRect, iRadius, objBackColour.ToArgb(), bRounded, objButtonColour.ToArgb(), Theme, m_iTitleHeight)
        If m_objCache Is Nothing OrElse m_objCache.Width <> objRect.Width OrElse m_objCache.Height <> objRect.Height OrElse szKey <> m_objCacheKey Then
            If m_objCache Is Nothing OrElse m_objCache.Width <> objRect.Width OrElse m_objCache.Height <> objRect.Height Then
                Reset()
                m_objCache = New Bitmap(objRect.Width, objRect.Height)
            End If
            Using objGraphics As Graphics = Graphics.FromImage(m_objCache)
                objGraphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                objGraphics.Clear(If(objControl IsNot Nothing AndAlso objControl.Parent IsNot Nothing, objControl.Parent.BackColor, objBackColour))
                Dim objArea As New Rectangle(0, 0, objRect.Width - 1, objRect.Height - 1)
                Using objBrush As New Drawing2D.LinearGradientBrush(objArea, OpacityMix(objBackColour, Color.White, 40), objBackColour, Drawing2D.LinearGradientMode.Vertical)
                    If bRounded Then FillRoundedRectangle(objBrush, iRadius, objArea, objGraphics) Else objGraphics.FillRectangle(objBrush, objArea)
                End Using
                If m_iTitleHeight > 0 Then
                    Dim objTitle As New Rectangle(0, 0, objArea.Width, Math.Min(m_iTitleHeight, objArea.Height))
                    Using objBrush As New SolidBrush(If(Theme = eTheme.eWindows10, objButtonColour, OpacityMix(objBackColour, Color.Black, 15)))
                        If bRounded Then FillRoundedRectangle(objBrush, iRadius, objTitle, objGraphics) Else objGraphics.FillRectangle(objBrush, objTitle)
                    End Using
                End If
                Using objPen As New Pen(OpacityMix(objBackColour, Color.Black, 50))
                    objGraphics.DrawRectangle(objPen, objArea)
                End Using
            End Using
            m_objCacheKey = szKey
        End If
        g.DrawImageUnscaled(m_objCache, objRect.Location)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Reset()
    End Sub
End Class
