Public Class ReportViewCol
    Public Property FontColour As Color
    ''' <summary>
    ''' One column of a report: sLeft is where it starts (-1 = straight after the column before it),
    ''' sWidth how wide it is, then its alignment and font.
    ''' </summary>
    Public Sub New(ByVal sLeft As Single, ByVal sWidth As Single, Optional ByVal eAlign As StringAlignment = StringAlignment.Near,
                   Optional ByVal fFontSize As Single = 8, Optional ByVal szFontName As String = "")
        Me.Left = sLeft
        Me.Width = sWidth
        Me.StringAlignment = eAlign
        Me.Font = cFonts.SharedFont(szFontName, fFontSize, FontStyle.Regular)
    End Sub

    Public Property Left As Single
    Public Property Width As Single
    Public Property StringAlignment As StringAlignment
    Public Property Font As Font

    Public Property FontBold As Boolean
        Get
            Return Font IsNot Nothing AndAlso Font.Bold
        End Get
        Set(ByVal value As Boolean)
            Dim eStyle As FontStyle = If(value, Font.Style Or FontStyle.Bold, Font.Style And Not FontStyle.Bold)
            Font = cFonts.SharedFont(Font.Name, Font.Size, eStyle)
        End Set
    End Property
End Class
