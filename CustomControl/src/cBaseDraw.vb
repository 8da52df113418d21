Public Class cBaseDraw
    Public Enum eTheme
        eVista
        eWindows10
    End Enum

    Public Property Theme As Object
    ''' <summary>Draws text in a rectangle with the given format (the forms' and controls' shared text drawing).</summary>
    Public Shared Sub DrawString(ByVal objGraphics As Graphics, ByVal szText As String, ByVal objFont As Font, ByVal objBrush As Brush,
                                 ByVal objRect As RectangleF, ByVal objFormat As StringFormat)
        If objGraphics Is Nothing OrElse String.IsNullOrEmpty(szText) Then Exit Sub
        objGraphics.DrawString(szText, objFont, objBrush, objRect, objFormat)
    End Sub
End Class
