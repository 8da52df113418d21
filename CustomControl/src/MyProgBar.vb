''' <summary>A progress bar: filled as far as Value goes between Min and Max, with the percentage done in it.</summary>
Public Class MyProgBar
    Inherits UserControl
    Public Enum eBarLength
        HalfShapeWidth
    End Enum

    Public Enum eBarStyle
        DeepEdge
    End Enum

    Public Enum eBarType
        FillSizing
    End Enum

    Public Enum eCornersApply
        All
    End Enum

    Public Enum eFillDirection
        LeftToRight
    End Enum

    Public Enum eOrientation
        Horizontal
    End Enum

    Public Enum eRotateText
        None
    End Enum

    Public Enum eShape
        ShapeUsingBorders
    End Enum

    Public Enum eTextPlacement
        Inside
    End Enum

    Public Enum eTextShow
        Percentage
    End Enum

    Public Property BarBackColor As Color
    Public Property BarColorA As Color
    Public Property BarColorB As Color
    Public Property BarColorC As Color
    Public Property BarColorCenterPoint As Single
    Public Property BarColorCenterPtOffset As Single
    Public Property BarLength As eBarLength
    Public Property BarLengthValue As Short
    Public Property BarStyle As eBarStyle
    Public Property BarStyleHatch As Object
    Public Property BarStyleTexture As Object
    Public Property BarStyleWrapMode As Object
    Public Property BarType As eBarType
    Public Property BarTypeCylonSpeed As Integer
    Public Property BellFocus As Single
    Public Property BellScale As Single
    Public Property Border As Boolean
    Public Property BorderColor As Color
    Public Property BorderWidth As Short
    Public Property Corners As CornersProperty
    Public Property CornersApply As eCornersApply
    Public Property FillDirection As eFillDirection
    Public Property Interval As Short
    Public Property Max As Integer
    Public Property Min As Integer
    Public Property Orientation As eOrientation
    Public Property RotateText As eRotateText
    Public Property RunCylon As Boolean
    Public Property Shadow As Boolean
    Public Property ShadowColor As Color
    Public Property Shape As eShape
    Public Property ShapeText As String
    Public Property ShapeTextFont As Font
    Public Property ShapeTextRotate As eRotateText
    Public Property ShowDesignBorder As Boolean
    Public Property TextAlignment As Object
    Public Property TextAlignmentVert As Object
    Public Property TextFormat As String
    Public Property TextPlacement As eTextPlacement
    Public Property TextShow As eTextShow
    Public Property TextValue As String
    Public Property TextWrap As Boolean
    Public Property Value As Integer
    Public Sub Increment(ByVal iStep As Integer)
        ' Only the upper end is clamped; with Max 100, Value 95 and a step of 10 the result is
        ' 100.
        Value = Math.Min(Max, Value + iStep)
        Me.Invalidate()
    End Sub

    ''' <summary>Puts the bar back to its lowest value.</summary>
    Public Sub ResetBar(ByVal bRedraw As Boolean)
        ' Value changes without a repaint unless bRedraw is true, so a caller can make several
        ' changes before one redraw.
        Value = Min
        If bRedraw Then Me.Invalidate()
    End Sub

    Public Sub New()
        ' Double buffering avoids flicker as the whole bar is repainted on each Invalidate.
        Me.DoubleBuffered = True
    End Sub

    ''' <summary>The bar filled from the left as far as Value goes between Min and Max, with its border and the percentage done.</summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' One pixel smaller than the client area so DrawRectangle's right and bottom edges stay
        ' visible; never under one pixel wide or high.
        Dim objRect As New Rectangle(0, 0, Math.Max(1, Me.ClientSize.Width - 1), Math.Max(1, Me.ClientSize.Height - 1))
        ' Fraction done, clamped to 0 through 1; Min 0, Max 200 and Value 50 give 0.25, and Max
        ' not above Min gives 0 so nothing divides by zero.
        Dim dDone As Double = If(Max > Min, Math.Max(0, Math.Min(1, (Value - Min) / (Max - Min))), 0)
        Using objBack As New SolidBrush(If(BarBackColor.IsEmpty, SystemColors.Control, BarBackColor))
            e.Graphics.FillRectangle(objBack, objRect)
        End Using
        ' A client width of 202 makes the rectangle 201 wide, so 0.25 fills CInt(50.25) = 50
        ' pixels; nothing is filled when this comes to zero.
        Dim iFilled As Integer = CInt(objRect.Width * dDone)
        If iFilled > 0 Then
            ' The vertical gradient runs from BarColorA at the top to BarColorB at the bottom
            ' whatever the filled width; either colour left empty falls back to the system
            ' highlight.
            Using objBar As New Drawing2D.LinearGradientBrush(objRect, If(BarColorA.IsEmpty, SystemColors.Highlight, BarColorA), If(BarColorB.IsEmpty, SystemColors.Highlight, BarColorB),
                                                              Drawing2D.LinearGradientMode.Vertical)
                e.Graphics.FillRectangle(objBar, New Rectangle(0, 0, iFilled, objRect.Height))
            End Using
        End If
        If Border Then
            ' A BorderWidth under one still draws a one-pixel border, in black when BorderColor is
            ' empty.
            Using objPen As New Pen(If(BorderColor.IsEmpty, Color.Black, BorderColor), Math.Max(1, CInt(BorderWidth)))
                e.Graphics.DrawRectangle(objPen, objRect)
            End Using
        End If
        ' With Percentage, TextFormat (or "{0}%" when empty) gets the whole percent, so 0.25 shows
        ' as "25%"; any other TextShow shows TextValue as it is.
        Dim szText As String = If(TextShow = eTextShow.Percentage, String.Format(If(String.IsNullOrEmpty(TextFormat), "{0}%", TextFormat), CInt(dDone * 100)), TextValue)
        ' TextAlignment and TextAlignmentVert are typed Object; only a StringAlignment value is
        ' used, and anything else centres the text that way.
        Using objText As New SolidBrush(Me.ForeColor), objFormat As New StringFormat With {.Alignment = If(TypeOf TextAlignment Is StringAlignment, CType(TextAlignment, StringAlignment), StringAlignment.Center),
                                                                                         .LineAlignment = If(TypeOf TextAlignmentVert Is StringAlignment, CType(TextAlignmentVert, StringAlignment), StringAlignment.Center)}
            ' The text uses ShapeTextFont when it is set, else the control's own font.
            cBaseDraw.DrawString(e.Graphics, szText, If(ShapeTextFont, Me.Font), objText, objRect, objFormat)
        End Using
    End Sub
End Class
