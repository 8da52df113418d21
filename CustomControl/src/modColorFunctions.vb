Public Module modColorFunctions
    Public Structure MeasureStringExtend_Struct
        ''' <summary>The lines the text was broken into.</summary>
        Public arrLines() As String
        ''' <summary>The height of one line in the font measured.</summary>
        Public sLineHeight As Single
        ''' <summary>The width of the widest line and the height of all the lines.</summary>
        Public sWidth As Single
        Public sHeight As Single
    End Structure

    ''' <summary>
    ''' Breaks the text into lines no wider than sMaxWidth, breaking after any of the given characters
    ''' (a space when none is given). Without bWrap the text stays on one line.
    ''' </summary>
    Public Function MeasureStringExtendEx(ByVal objGraphics As Graphics, ByVal szText As String, ByVal objFont As Font, ByVal sMaxWidth As Single,
                                          ByVal ParamArray arrBreakChars() As String) As MeasureStringExtend_Struct
        Return Measure(objGraphics, szText, objFont, sMaxWidth, True, If(arrBreakChars Is Nothing OrElse arrBreakChars.Length = 0, New String() {" "}, arrBreakChars))
    End Function

    Public Function MeasureStringExtend(ByVal objGraphics As Graphics, ByVal szText As String, ByVal objFont As Font, ByVal sMaxWidth As Single,
                                        ByVal bWrap As Boolean) As MeasureStringExtend_Struct
        Return Measure(objGraphics, szText, objFont, sMaxWidth, bWrap, New String() {" "})
    End Function

    ''' <summary>Breaks the text to fit a box of the given width; the height is only reported back.</summary>
    Public Function GetSize(ByVal objGraphics As Graphics, ByVal objFont As Font, ByVal szText As String, ByVal sWidth As Single, ByVal sHeight As Single,
                            ByVal bSingleLine As Boolean) As MeasureStringExtend_Struct
        Return Measure(objGraphics, szText, objFont, sWidth, Not bSingleLine, New String() {" "})
    End Function

    Private Function Measure(ByVal objGraphics As Graphics, ByVal szText As String, ByVal objFont As Font, ByVal sMaxWidth As Single,
                             ByVal bWrap As Boolean, ByVal arrBreakChars() As String) As MeasureStringExtend_Struct
        Dim stResult As New MeasureStringExtend_Struct
        Dim arrLines As New List(Of String)
        szText = If(szText, String.Empty)
        stResult.sLineHeight = objFont.GetHeight(objGraphics)
        For Each szPara As String In szText.Replace(vbCrLf, vbLf).Split(CChar(vbLf))
            If Not bWrap Then
                arrLines.Add(szPara)
                Continue For
            End If
            Dim szLine As String = String.Empty
            Dim iStart As Integer = 0
            While iStart < szPara.Length
                ' The next piece runs to just after the next break character, or to the end.
                Dim iEnd As Integer = szPara.Length
                For Each szBreak As String In arrBreakChars
                    Dim iPos As Integer = szPara.IndexOf(szBreak, iStart, StringComparison.Ordinal)
                    If iPos >= 0 AndAlso iPos + szBreak.Length < iEnd Then iEnd = iPos + szBreak.Length
                Next
                Dim szPiece As String = szPara.Substring(iStart, iEnd - iStart)
                If szLine.Length > 0 AndAlso objGraphics.MeasureString((szLine & szPiece).TrimEnd(), objFont).Width > sMaxWidth Then
                    arrLines.Add(szLine.TrimEnd())
                    szLine = String.Empty
                End If
                szLine &= szPiece
                iStart = iEnd
            End While
            arrLines.Add(szLine.TrimEnd())
        Next
        stResult.arrLines = arrLines.ToArray()
        For Each szLine As String In stResult.arrLines
            stResult.sWidth = Math.Max(stResult.sWidth, objGraphics.MeasureString(szLine, objFont).Width)
        Next
        stResult.sHeight = stResult.sLineHeight * stResult.arrLines.Length
        Return stResult
    End Function

    ''' <summary>Draws the image as large as fits in the rectangle, keeping its shape, centred.</summary>
    Public Sub DrawImageScale(ByVal objImage As Image, ByVal objRect As Rectangle, ByVal objGraphics As Graphics)
        If objImage Is Nothing OrElse objImage.Width = 0 OrElse objImage.Height = 0 Then Exit Sub
        Dim dScale As Double = Math.Min(objRect.Width / objImage.Width, objRect.Height / objImage.Height)
        Dim iWidth As Integer = CInt(objImage.Width * dScale)
        Dim iHeight As Integer = CInt(objImage.Height * dScale)
        objGraphics.DrawImage(objImage, objRect.Left + (objRect.Width - iWidth) \ 2, objRect.Top + (objRect.Height - iHeight) \ 2, iWidth, iHeight)
    End Sub

    Public Function InvertColor(ByVal objColour As Color) As Color
        Return Color.FromArgb(objColour.A, 255 - objColour.R, 255 - objColour.G, 255 - objColour.B)
    End Function

    ''' <summary>objTop laid over objBase at iOpacity percent.</summary>
    Public Function OpacityMix(ByVal objBase As Color, ByVal objTop As Color, ByVal iOpacity As Integer) As Color
        Dim dTop As Double = Math.Max(0, Math.Min(100, iOpacity)) / 100.0
        Return Color.FromArgb(Mix(objBase.R, objTop.R, dTop), Mix(objBase.G, objTop.G, dTop), Mix(objBase.B, objTop.B, dTop))
    End Function

    ''' <summary>The overlay blend of objTop on objBase, applied at iAmount percent.</summary>
    Public Function OverlayMix(ByVal objBase As Color, ByVal objTop As Color, ByVal iAmount As Integer) As Color
        Dim objOverlay As Color = Color.FromArgb(Overlay(objBase.R, objTop.R), Overlay(objBase.G, objTop.G), Overlay(objBase.B, objTop.B))
        Return OpacityMix(objBase, objOverlay, iAmount)
    End Function

    Private Function Mix(ByVal iBase As Integer, ByVal iTop As Integer, ByVal dTop As Double) As Integer
        Return CInt(Math.Round(iBase * (1 - dTop) + iTop * dTop))
    End Function

    Private Function Overlay(ByVal iBase As Integer, ByVal iTop As Integer) As Integer
        If iBase < 128 Then Return (2 * iBase * iTop) \ 255
        Return 255 - (2 * (255 - iBase) * (255 - iTop)) \ 255
    End Function

    ''' <summary>Fills a rectangle whose corners are rounded with the given radius.</summary>
    Public Sub FillRoundedRectangle(ByVal objBrush As Brush, ByVal iRadius As Integer, ByVal objRect As Rectangle, ByVal objGraphics As Graphics)
        If objRect.Width <= 0 OrElse objRect.Height <= 0 Then Exit Sub
        Using objPath As Drawing2D.GraphicsPath = RoundedRectanglePath(iRadius, objRect)
            objGraphics.FillPath(objBrush, objPath)
        End Using
    End Sub

    ''' <summary>The outline of a rectangle whose corners are rounded with the given radius.</summary>
    Friend Function RoundedRectanglePath(ByVal iRadius As Integer, ByVal objRect As Rectangle) As Drawing2D.GraphicsPath
        Dim iDiameter As Integer = Math.Max(1, Math.Min(iRadius * 2, Math.Min(objRect.Width, objRect.Height)))
        Dim objPath As New Drawing2D.GraphicsPath()
        objPath.AddArc(objRect.Left, objRect.Top, iDiameter, iDiameter, 180, 90)
        objPath.AddArc(objRect.Right - iDiameter, objRect.Top, iDiameter, iDiameter, 270, 90)
        objPath.AddArc(objRect.Right - iDiameter, objRect.Bottom - iDiameter, iDiameter, iDiameter, 0, 90)
        objPath.AddArc(objRect.Left, objRect.Bottom - iDiameter, iDiameter, iDiameter, 90, 90)
        objPath.CloseFigure()
        Return objPath
    End Function
End Module
