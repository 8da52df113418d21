Public Class StatusBarControlItem
    ''' <summary>
    ''' One pane of a status bar: its position (-1 = after the panes before it) and width, its text and
    ''' picture, the face of its font (the bar's own when empty), how each text is aligned, whether the
    ''' picture flashes, and the size of the font. SetAltPaneText sets a text shown instead of the text.
    ''' </summary>
    Public Sub New(ByVal iPosition As Integer, ByVal iWidth As Integer, ByVal szText As String, ByVal objImage As Image, ByVal szFontName As String,
                   ByVal eTextAlign As StringAlignment, ByVal bFlashImage As Boolean, ByVal iBorder As Integer, ByVal szStateText As String,
                   ByVal eStateAlign As StringAlignment, ByVal fFontSize As Single)
        Position = iPosition
        Width = iWidth
        Text = szText
        Image = objImage
        FontName = szFontName
        TextAlign = eTextAlign
        FlashImage = bFlashImage
        Border = iBorder
        StateText = szStateText
        StateAlign = eStateAlign
        FontSize = fFontSize
    End Sub

    Public Property StatusType As StatusBarControl.eStatusTypes
    Public Property Position As Integer
    Public Property Width As Integer
    Public Property Text As String
    Public Property Image As Image
    Public Property AltText As String
    Public Property FontName As String
    Public Property TextAlign As StringAlignment
    Public Property FlashImage As Boolean
    Public Property Border As Integer
    Public Property StateText As String
    Public Property StateAlign As StringAlignment
    Public Property FontSize As Single
End Class
