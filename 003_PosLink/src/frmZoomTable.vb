' Shows an enlarged view of one table from a table plan. The constructor renders the whole
' TablePlan control into a bitmap and crops the table's bounds plus a 10-pixel margin into a
' cut-out. It then sizes the form so that cut-out's aspect fits inside three quarters of the
' primary screen. OnPaint stretches the cut-out over the client area as a backdrop and redraws the
' table on top at a fitted scale through DrawTableBody. DrawTableBody paints a status-coloured
' gradient body and passes seat placement to DrawSeatsForRectangle or DrawSeatsForCircle, both of
' which draw each seat with FillPill.
Imports CustomControl
Public Class frmZoomTable
    ''' <summary>
    ''' Table record whose position (m_X1, m_Y1), size, type, status and seat counts drive both the
    ''' crop in the constructor and every repaint.
    ''' </summary>
    Private m_objInfo As TablePlanDetRec

    ''' <summary>
    ''' Body and seat base colours per table status; DrawTableBody uses NotOpen for any status it
    ''' does not list.
    ''' </summary>
    Private m_objTableStatus_NotOpen As Color = Color.White
    Private m_objTableStatus_Stored As Color = Color.Green
    Private m_objTableStatus_BillPrinted As Color = Color.Blue
    Private m_objTableStatus_InUse As Color = Color.Red
    Private m_objTableStatus_Flash As Color = Color.Yellow

    ''' <summary>
    ''' Snapshot of the entire plan control, taken once in the constructor; the cut-out is copied
    ''' out of it.
    ''' </summary>
    Private m_targetBM As Bitmap = Nothing
    ''' <summary>
    ''' The table region plus 10 pixels on every side; it is the painted backdrop in OnPaint and its
    ''' proportions set the form's size.
    ''' </summary>
    Private m_CutOutBmp As Bitmap = Nothing

    Private m_objTablePlan As TablePlan

    ''' <summary>
    ''' Used only to read the primary screen's bounds when sizing the form.
    ''' </summary>
    Dim m_objMyComputer As New Microsoft.VisualBasic.Devices.Computer

    Public Sub New(ByVal objInfo As TablePlanDetRec, ByVal objTablePlan As TablePlan)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_objInfo = objInfo
        m_objTablePlan = objTablePlan

        ' The snapshot covers the control's full size, so table coordinates from the record can be
        ' used directly as source pixels.
        Dim br As Rectangle = New Rectangle(0, 0, objTablePlan.Width, objTablePlan.Height)
        m_targetBM = New Bitmap(br.Width, br.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        objTablePlan.DrawToBitmap(m_targetBM, br)
        ' The +20 size and the -10 source offset give a 10-pixel margin on each side; e.g. a
        ' 100x60 table at (40,30) is cropped from (30,20) with size 120x80.
        m_CutOutBmp = New Bitmap(CInt(m_objInfo.m_lWidth + 20), CInt(m_objInfo.m_lHeight + 20))
        Dim gr As Graphics = Graphics.FromImage(m_CutOutBmp)

        Try
            ' A failure here is swallowed, leaving the cut-out unpainted but still sized, so the
            ' form still opens and sizes itself.
            gr.DrawImage(m_targetBM, New Rectangle(0, 0, m_objInfo.m_lWidth + 20, m_objInfo.m_lHeight + 20), m_objInfo.m_X1 - 10, m_objInfo.m_Y1 - 10, m_objInfo.m_lWidth + 20, m_objInfo.m_lHeight + 20, GraphicsUnit.Pixel)

        Catch ex As Exception

        End Try

        Dim imgWidth As Integer = m_CutOutBmp.Width
        Dim imgHeight As Integer = m_CutOutBmp.Height
        ' The 3/4 factor is a Double, so the product is rounded when stored as Integer.
        Dim actWidth As Integer = m_objMyComputer.Screen.Bounds.Width * (3 / 4)
        Dim actheHeight As Integer = m_objMyComputer.Screen.Bounds.Height * (3 / 4)

        Dim scaleWidth As Double = actWidth / imgWidth
        Dim scaleHeight As Double = actheHeight / imgHeight

        Dim nFinalWidth As Integer
        Dim nFinalHeight As Integer

        ' Both dimensions use the smaller scale to keep the cut-out's aspect; e.g. 120x80 on a
        ' 1920x1080 screen gives a 1440x810 box, scales 12 and 10.125, so the form becomes
        ' 1215x810.
        If scaleWidth < scaleHeight Then
            nFinalWidth = (imgWidth * scaleWidth)
            nFinalHeight = (imgHeight * scaleWidth)
        Else
            nFinalWidth = (imgWidth * scaleHeight)
            nFinalHeight = (imgHeight * scaleHeight)
        End If

        ' These set the outer size including borders, so the client area is smaller; OnPaint
        ' therefore works only from ClientRectangle.
        Me.Width = nFinalWidth
        Me.Height = nFinalHeight
        Me.StartPosition = FormStartPosition.CenterScreen
        gr.Dispose()
        gr = Nothing
    End Sub
    Private Sub DrawTableBody(ByVal objRec As TablePlanDetRec, _
                   ByVal e As Graphics, _
                    ByVal x As Integer, _
                    ByVal y As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer, ByVal nFinalSeatWidth As Integer)


        ' Bodies under 6 pixels in either direction are skipped, which also keeps the
        ' 4-pixel-inset inner fill at a positive size.
        If iHeight - 5 < 1 OrElse iWidth - 5 < 1 Then
            Exit Sub
        End If
        Dim tClr As Color
        Select Case objRec.m_TableStatus
            Case TablePlanDetRec.TableStatus.Stored
                tClr = m_objTableStatus_Stored
            Case TablePlanDetRec.TableStatus.InUse
                tClr = m_objTableStatus_InUse
            Case TablePlanDetRec.TableStatus.BillPrinted
                tClr = m_objTableStatus_BillPrinted
            Case Else
                tClr = m_objTableStatus_NotOpen

        End Select

        ' Gradient Procedures follow:
        Dim cBlend As New Drawing2D.ColorBlend
        Dim linGrBrush As Drawing2D.LinearGradientBrush

        Dim cb As Color
        Dim cStart As Color
        Dim cEnd As Color

        ' object is highighted, create a lighter shade of the gradient starting
        If objRec.m_bHiLight Then
            ' Highlighted and normal tables get different three-colour stops built from the status
            ' colour; the same stops are recomputed in both seat methods, so a palette change must
            ' be made in all three places.
            cStart = OverlayMix(OpacityMix(Color.DarkGray, tClr, 70), Color.DarkGray, 20)
            cEnd = OpacityMix(Color.DarkGray, tClr, 50)
            cb = OpacityMix(Color.DarkGray, cEnd, 80)
        Else
            cStart = OverlayMix(OpacityMix(Color.White, tClr, 55), Color.White, 60)
            cEnd = OpacityMix(Color.White, tClr, 55)
            cb = OpacityMix(Color.Black, cEnd, 15)
        End If
        cBlend.Colors = New Color() {cStart, _
                                    cEnd, _
                                    cb}
        ' Stops at the top, middle and bottom of the gradient span.
        cBlend.Positions = New Single() {0.0F, 0.5F, 1.0F}

        ' Always true after the early exit above; both brushes exist only inside this block and
        ' are disposed at its end.
        If iHeight > 0 Then
            ' A vertical gradient running from the body's top edge to its bottom edge.
            linGrBrush = New Drawing2D.LinearGradientBrush(New Point(x, y), _
                                            New Point(x, y + iHeight), cStart, cb)
            linGrBrush.InterpolationColors = cBlend

            ' Filling the grey shape full size, then the status gradient inset by 2 pixels on each
            ' side, leaves a 2-pixel grey rim.
            Dim linGrBrushShape As Drawing2D.LinearGradientBrush = New Drawing2D.LinearGradientBrush(New Point(x, y), New Point(x, y + iHeight), Color.LightGray, Color.DarkGray)

            ' draw seats accross and down 
            ' bylooking at the width and the height... 
            Select Case objRec.m_TblType
                Case TablePlanDetRec.TableType.Rectangle
                    Try
                        FillRoundedRectangle(linGrBrushShape, 2, New Rectangle(x, y, iWidth, iHeight), e)
                        FillRoundedRectangle(linGrBrush, 2, New Rectangle(x + 2, y + 2, iWidth - 4, iHeight - 4), e)

                    Catch ex As Exception

                    End Try

                Case TablePlanDetRec.TableType.Circle
                    Try
                        FillPill(linGrBrushShape, New Rectangle(x, y, iWidth, iHeight), e)
                        FillPill(linGrBrush, New Rectangle(x + 2, y + 2, iWidth - 4, iHeight - 4), e)

                    Catch ex As Exception

                    End Try

            End Select

            Select Case objRec.m_TblType
                Case TablePlanDetRec.TableType.Rectangle
                    DrawSeatsForRectangle(objRec, e, x, y, iWidth, iHeight, tClr, nFinalSeatWidth)
                Case TablePlanDetRec.TableType.Circle
                    ' DrawSeatsForCircle divides 360 by this count, so a zero count must not reach
                    ' it; circle tables ignore m_iSeatsDown.
                    If objRec.m_iSeatsAccross > 0 Then
                        DrawSeatsForCircle(objRec, e, x, y, iWidth, iHeight, tClr, nFinalSeatWidth)
                    End If
            End Select


            linGrBrush.Dispose()
            linGrBrushShape.Dispose()
        End If
    End Sub
    Private Function DegreesToRadians(ByVal Degrees As Single) As Double
        Return Degrees * Math.PI / 180
    End Function
    ''' <summary>
    ''' Because screen Y grows downward, larger angles move clockwise and -90 points straight up;
    ''' e.g. centre (100,100), angle -90, radius 50 gives (100,50). Results are rounded to whole
    ''' pixels when stored in the Point.
    ''' </summary>
    Private Function LocateByAngleInt(ByVal Location As Point, ByVal Angle As Single, ByVal Radius As Single) As Point
        Dim result As New Point
        Dim AngleRadians As Double = DegreesToRadians(Angle)

        result.X = Location.X + CSng(Radius * Math.Cos(AngleRadians))

        result.Y = Location.Y + CSng(Radius * Math.Sin(AngleRadians))
        Return result
    End Function

    Private Sub DrawSeatsForCircle(ByVal objRec As TablePlanDetRec, ByVal g As Drawing.Graphics, ByVal x As Integer, _
                                     ByVal y As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer, ByVal tc As Color, _
                                     ByVal nFinalSeatWidth As Integer)

        Dim hsw As Integer
        Dim cBlend As New Drawing2D.ColorBlend
        Dim linGrBrush As Drawing2D.LinearGradientBrush

        Dim cb As Color
        Dim cStart As Color
        Dim cEnd As Color

        ' object is highighted, create a lighter shade of the gradient starting
        If objRec.m_bHiLight Then
            cStart = OverlayMix(OpacityMix(Color.DarkGray, tc, 70), Color.DarkGray, 20)
            cEnd = OpacityMix(Color.DarkGray, tc, 50)
            cb = OpacityMix(Color.DarkGray, cEnd, 80)
        Else
            cStart = OverlayMix(OpacityMix(Color.White, tc, 55), Color.White, 60)
            cEnd = OpacityMix(Color.White, tc, 55)
            cb = OpacityMix(Color.Black, cEnd, 15)
        End If
        cBlend.Colors = New Color() {cStart, _
                                    cEnd, _
                                    cb}
        cBlend.Positions = New Single() {0.0F, 0.5F, 1.0F}
        ' Half a seat, rounded to an Integer.
        hsw = nFinalSeatWidth / 2

        'Calculate the center of the cirle.
        ' iWidth/2 + half of a seat width, plus or minus a seat
        Dim radiusX As Integer = iWidth / 2 + hsw
        ' Each radius is half the table plus half a seat, so seat centres lie half a seat outside
        ' the body; the centre simplifies to the body's middle, x + iWidth/2, y + iHeight/2.
        Dim radiusY As Integer = iHeight / 2 + hsw
        Dim center As Point = New Point(x + radiusX - hsw, y + radiusY - hsw)

        'Calulate the points for the seats
        Dim increment As Single = 360 / objRec.m_iSeatsAccross

        For i = 0 To objRec.m_iSeatsAccross - 1
            'Gets a point which is 'radius' pixels away from the
            'centre and 'increment'*i degree clockwise from the
            'starting point (90 degrees x-axis in our case).
            Dim nextPointX As Point = LocateByAngleInt(center, increment * i - 90, radiusX)
            Dim nextPointY As Point = LocateByAngleInt(center, increment * i - 90, radiusY)
            Dim nextPoint As New Point(nextPointX.X - nFinalSeatWidth / 2, nextPointY.Y - nFinalSeatWidth / 2)
            Dim fillRect As New Rectangle(nextPoint.X, nextPoint.Y, nFinalSeatWidth, nFinalSeatWidth)
            ' A new brush is made per seat because its gradient is tied to that seat's rectangle.
            linGrBrush = New Drawing2D.LinearGradientBrush(fillRect, _
                                        cStart, cb, Drawing2D.LinearGradientMode.Horizontal)
            linGrBrush.InterpolationColors = cBlend
            FillPill(linGrBrush, fillRect, g)
            linGrBrush.Dispose()
            linGrBrush = Nothing
        Next
    End Sub
    Private Sub DrawSeatsForRectangle(ByVal objRec As TablePlanDetRec, ByVal g As Drawing.Graphics, ByVal x As Integer, _
                                     ByVal y As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer, ByVal tc As Color, _
                                     ByVal nFinalSeatWidth As Integer)

        Dim i As Integer
        Dim sw As Integer
        Dim ax As Integer
        Dim ay As Integer
        Dim hsw As Integer
        Dim fillRect As Rectangle = New Rectangle

        Dim cBlend As New Drawing2D.ColorBlend
        Dim linGrBrush As Drawing2D.LinearGradientBrush

        Dim cb As Color
        Dim cStart As Color
        Dim cEnd As Color

        ' object is highighted, create a lighter shade of the gradient starting
        If objRec.m_bHiLight Then
            cStart = OverlayMix(OpacityMix(Color.DarkGray, tc, 70), Color.DarkGray, 20)
            cEnd = OpacityMix(Color.DarkGray, tc, 50)
            cb = OpacityMix(Color.DarkGray, cEnd, 80)
        Else
            cStart = OverlayMix(OpacityMix(Color.White, tc, 55), Color.White, 60)
            cEnd = OpacityMix(Color.White, tc, 55)
            cb = OpacityMix(Color.Black, cEnd, 15)
        End If
        cBlend.Colors = New Color() {cStart, _
                                    cEnd, _
                                    cb}
        cBlend.Positions = New Single() {0.0F, 0.5F, 1.0F}

        ' draw seats accross
        If objRec.m_iSeatsAccross > 0 Then
            ' total up the space between table accross the screen, so we can tell exactly
            ' how far to the left or right the seat has to be to put it inside the square
            ' will use this for seats down the table too
            sw = (iWidth / objRec.m_iSeatsAccross)

            ' how far into the box shall we offset the seat
            hsw = (sw - nFinalSeatWidth) / 2

            'draw horizontal seat top
            ay = y - nFinalSeatWidth

            'draw horizontal seat top
            ax = x + hsw

            'draw across
            For i = 1 To objRec.m_iSeatsAccross
                ' create a seat object
                fillRect.Height = nFinalSeatWidth
                fillRect.Width = nFinalSeatWidth
                fillRect.X = ax
                fillRect.Y = ay
                linGrBrush = New Drawing2D.LinearGradientBrush( _
                                    fillRect, _
                                    cStart, _
                                    cb, Drawing2D.LinearGradientMode.Horizontal)
                linGrBrush.InterpolationColors = cBlend
                FillPill(linGrBrush, fillRect, g)

                'basically turn the seat upside down
                fillRect.Y = y + iHeight
                FillPill(linGrBrush, fillRect, g)

                ' move along the screen until we reach the width of the screen
                ax = ax + sw
                linGrBrush.Dispose()
                linGrBrush = Nothing
            Next
        End If

        'draw vertical
        If objRec.m_iSeatsDown > 0 Then
            ' occupy a certain amount of the space accross, then center it inside the box by
            ' working out how far into the box to translate the y point.
            sw = (iHeight / objRec.m_iSeatsDown)
            hsw = (sw - nFinalSeatWidth) / 2
            ax = x - nFinalSeatWidth
            ay = y + hsw
            For i = 1 To objRec.m_iSeatsDown
                ' create a seat object
                fillRect.Height = nFinalSeatWidth
                fillRect.Width = nFinalSeatWidth
                fillRect.X = ax
                fillRect.Y = ay
                linGrBrush = New Drawing2D.LinearGradientBrush( _
                                                fillRect, _
                                                cStart, _
                                                cb, Drawing2D.LinearGradientMode.Horizontal)
                linGrBrush.InterpolationColors = cBlend
                FillPill(linGrBrush, fillRect, g)

                'basically turn the seat upside down
                fillRect.X = x + iWidth
                FillPill(linGrBrush, fillRect, g)
                ay = ay + sw
                linGrBrush.Dispose()
                linGrBrush = Nothing
            Next
        End If
    End Sub

    ''' <summary>
    ''' A pill is two end circles joined by a rectangle; e.g. 40x10 at (0,0) fills circles at (0,0)
    ''' and (30,0), each 10 across, and a band from x=5 that is 30 wide. Only the ellipses are
    ''' anti-aliased, and afterwards the smoothing mode is set to Default rather than back to its
    ''' earlier value.
    ''' </summary>
    Private Sub FillPill(ByVal b As Brush, ByVal rect As Rectangle, ByVal e As Graphics)
        'Check for horisontal pill
        If rect.Width > rect.Height Then
            e.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            e.FillEllipse(b, New Rectangle(rect.Left, rect.Top, rect.Height, rect.Height))
            e.FillEllipse(b, New Rectangle(rect.Left + rect.Width - rect.Height, rect.Top, rect.Height, rect.Height))
            e.SmoothingMode = Drawing2D.SmoothingMode.Default
            e.FillRectangle(b, New Rectangle(rect.Left + rect.Height / 2, rect.Top, rect.Width - rect.Height, rect.Height))
            Return
        End If

        'Check for vertical pill
        If rect.Width < rect.Height Then
            e.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            e.FillEllipse(b, New Rectangle(rect.Left, rect.Top, rect.Width, rect.Width))
            e.FillEllipse(b, New Rectangle(rect.Left, rect.Top + rect.Height - rect.Width, rect.Width, rect.Width))
            e.SmoothingMode = Drawing2D.SmoothingMode.Default
            e.FillRectangle(b, New Rectangle(rect.Left, rect.Top + rect.Width / 2, rect.Width, rect.Height - rect.Width))
            Return
        End If

        'Check for Circle
        If rect.Width = rect.Height Then
            e.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
            e.FillEllipse(b, rect)
            e.SmoothingMode = Drawing2D.SmoothingMode.Default
        End If
    End Sub

    ''' <summary>
    ''' Scales the longer side to longestSide and keeps the aspect; e.g. 200x100 with 50 gives ratio
    ''' 0.25 and a 50x25 thumbnail. Any failure returns Nothing.
    ''' </summary>
    Public Shared Function GetThumbnail(ByVal image As Bitmap, ByVal longestSide As Integer) As Image
        Dim thumb As Image = Nothing
        Dim ratio As Single
        Dim width2 As Integer
        Dim height2 As Integer


        Try
            ratio = CType(IIf(image.Width > image.Height, longestSide / image.Width, longestSide / image.Height), Single)

            width2 = image.Width * ratio ' New way: allow for the loss of precision
            height2 = image.Height * ratio
            thumb = image.GetThumbnailImage(width2, height2, Nothing, IntPtr.Zero)
        Catch ex As Exception

        End Try

        Return thumb
    End Function


    ''' <summary>
    ''' Sizing takes two passes. The first pass finds how wide the 10-pixel source margin becomes at
    ''' the current scale. The second pass fits the table into the client area minus that scaled
    ''' margin.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        Dim lWidth As Integer = m_objInfo.m_lWidth
        Dim lHeight As Integer = m_objInfo.m_lHeight

        ' don't grow the table
        Dim iFinalWidth As Integer = Me.ClientRectangle.Width - 20
        Dim iFinalHeight As Integer = Me.ClientRectangle.Height - 20
        Dim nWidth As Integer
        Dim nHeight As Integer
        Dim nOffset As Integer

        'Calculate the scale ratios
        Dim scaleWidth As Double = iFinalWidth / lWidth
        Dim scaleHeight As Double = iFinalHeight / lHeight

        If scaleWidth < scaleHeight Then
            nOffset = 10 * scaleWidth
        Else
            nOffset = 10 * scaleHeight
        End If

        ' Continuing the example: 484x284 remains, and the scales are 4.84 and about 4.73, so the
        ' table becomes 473x284.
        iFinalWidth = Me.ClientRectangle.Width - nOffset * 2
        iFinalHeight = Me.ClientRectangle.Height - nOffset * 2

        'Calculate the scale ratios
        scaleWidth = iFinalWidth / lWidth
        scaleHeight = iFinalHeight / lHeight

        If scaleWidth < scaleHeight Then
            nWidth = (lWidth * scaleWidth)
            nHeight = (lHeight * scaleWidth)
        Else
            nWidth = (lWidth * scaleHeight)
            nHeight = (lHeight * scaleHeight)
        End If

        ' resized width of image and height of image
        Dim iNewWidth As Integer = nWidth
        Dim iNewHeight As Integer = nHeight

        ' centre the image in its canvas
        Dim iCentreX As Integer
        Dim iCentreY As Integer

        ' centre the pasteboard within the canvas
        iCentreX = (Me.ClientRectangle.Width / 2) - (iNewWidth / 2)
        iCentreY = (Me.ClientRectangle.Height / 2) - (iNewHeight / 2)

        ' match paste board size. Background (canvas) is befind the paste board
        Dim iWidth As Integer = iNewWidth
        Dim iHeight As Integer = iNewHeight
        ' X/Y position. This isually greyed out background image which surrounds
        ' our table plan pasteboard to make it stand out. (Canvas visible).
        Dim x As Integer = iCentreX
        Dim y As Integer = iCentreY

        Try
            ' The backdrop is stretched to the whole client rectangle without preserving aspect,
            ' so the redrawn table lands only approximately over the snapshot's own table.
            e.Graphics.DrawImage(m_CutOutBmp, Me.ClientRectangle, New Rectangle(0, 0, m_CutOutBmp.Width, m_CutOutBmp.Height), GraphicsUnit.Pixel)

        Catch ex As Exception

        End Try

        ' The scaled margin is passed as the seat size, so seats drawn outside the body fill the
        ' band between the body and the client edge.
        Me.DrawTableBody(m_objInfo, e.Graphics, x, y, iWidth, iHeight, nOffset)
    End Sub
End Class
