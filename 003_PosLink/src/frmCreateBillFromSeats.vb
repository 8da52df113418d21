' Shows one table from a floor plan, enlarged and centred in a popup, so its seats can be picked
' when a bill is created. On load, CreateZoomedTable scales the chosen table to the client area
' and fills m_CollZoomedItems with one record for the table and one for each seat. It does this by
' calling the seat layout routines with no Graphics object, so they record seat rectangles instead
' of drawing them. OnPaint then draws every stored record through DrawTable and DrawTableBody,
' colouring each table or seat by the bill status entries that use it.
Imports System.Drawing.Drawing2D
Imports CustomControl
Public Class frmCreateBillFromSeats
    Inherits frmPopupBase

    ''' <summary>
    ''' The table chosen on the floor plan. It is the source of the caption, type, seat counts and
    ''' status entries that are copied into the zoomed records.
    ''' </summary>
    Private m_objCurrentSelectedTable As TablePlanDetRec
    ''' <summary>
    ''' Records painted by OnPaint, in order: the scaled table first, then each seat.
    ''' CreateZoomedTable clears and rebuilds it.
    ''' </summary>
    Private m_CollZoomedItems As New Collection
    Private m_iCurrentLevel As Integer
    ''' <summary>
    ''' Fill colours by bill status: white when no entry applies, green for stored, blue once the
    ''' bill is printed, red for billed, and yellow as the flash colour.
    ''' </summary>
    Private m_objTableStatus_NotOpen As Color = Color.White
    Private m_objTableStatus_Stored As Color = Color.Green
    Private m_objTableStatus_BillPrinted As Color = Color.Blue
    Private m_objTableStatus_InUse As Color = Color.Red
    Private m_objTableStatus_Flash As Color = Color.Yellow
    Private m_iInactivityMain As Integer = 30
    Private m_iInactivityBill As Integer = 5

    ''' <summary>
    ''' When true, stored or bill-printed entries marked inactive are drawn in the flash colour
    ''' instead of their status colour.
    ''' </summary>
    Private m_bFlashOn As Boolean

    ''' <summary>
    ''' Level number and table are stored before InitializeComponent runs. The title is passed
    ''' through EposDatabase.cUsrTxt.Txt before it is shown.
    ''' </summary>
    Public Sub New(ByVal objPlanRec As TablePlanDetRec, ByVal iCurrentLevel As Integer)
        MyBase.New()
        m_iCurrentLevel = iCurrentLevel
        Me.m_objCurrentSelectedTable = objPlanRec
        InitializeComponent()
        Me.Title = EposDatabase.cUsrTxt.Txt("Create Bill")
    End Sub

    ''' <summary>
    ''' Fills a stadium shape: one circle at each end of the long side, joined by a rectangle. For
    ''' example, a 100x40 rect gets circles at Left and Left+60, then a rectangle from Left+20 that
    ''' is 60 wide. Anti-aliasing is switched on only for the ellipses, so the straight edges of the
    ''' rectangle stay sharp.
    ''' </summary>
    Private Sub FillPill(ByVal b As Brush, ByVal rect As Rectangle, ByVal e As System.Drawing.Graphics)
        If rect.Width > rect.Height Then
            e.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality
            e.FillEllipse(b, New Rectangle(rect.Left, rect.Top, rect.Height, rect.Height))
            e.FillEllipse(b, New Rectangle(rect.Left + rect.Width - rect.Height, rect.Top, rect.Height, rect.Height))
            e.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.Default
            ' The "/" operator returns a Double, and converting it to an Integer rounds half to
            ' even, so an odd height can shift the rectangle by one pixel.
            e.FillRectangle(b, New Rectangle(rect.Left + rect.Height / 2, rect.Top, rect.Width - rect.Height, rect.Height))
        ElseIf rect.Width < rect.Height Then
            e.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality
            e.FillEllipse(b, New Rectangle(rect.Left, rect.Top, rect.Width, rect.Width))
            e.FillEllipse(b, New Rectangle(rect.Left, rect.Top + rect.Height - rect.Width, rect.Width, rect.Width))
            e.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.Default
            e.FillRectangle(b, New Rectangle(rect.Left, rect.Top + rect.Width / 2, rect.Width, rect.Height - rect.Width))
        ElseIf rect.Width = rect.Height Then
            e.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality
            e.FillEllipse(b, rect)
            e.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.Default
        End If
    End Sub

    ''' <summary>
    ''' Places m_iSeatsAccross seats evenly round an ellipse that is the table outline pushed
    ''' outward by half a seat. With a Graphics object it paints each seat. With Nothing, it adds a
    ''' seat record to m_CollZoomedItems instead, numbered from 1.
    ''' </summary>
    Private Sub DrawSeatsForCircle(ByVal objRec As TablePlanDetRec, ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer, ByVal tc As Color, _
                                   ByVal iSeatWidth As Integer, ByVal bSelected As Boolean)
        Dim iSeatRadius As Integer = iSeatWidth / 2
        Dim objColorStart As Color
        Dim objColorMid As Color
        Dim objColorEnd As Color

        Dim objBlend As New ColorBlend

        If bSelected Then
            ' The selected state darkens the gradient toward dark grey. The normal state lightens
            ' the start toward white and shades the end slightly toward black.
            objColorStart = OverlayMix(OpacityMix(Color.DarkGray, tc, 70), Color.DarkGray, 20)
            objColorMid = OpacityMix(Color.DarkGray, tc, 50)
            objColorEnd = OpacityMix(Color.DarkGray, objColorMid, 80)
        Else
            objColorStart = OverlayMix(OpacityMix(Color.White, tc, 55), Color.White, 60)
            objColorMid = OpacityMix(Color.White, tc, 55)
            objColorEnd = OpacityMix(Color.Black, objColorMid, 15)
        End If

        objBlend.Colors = {objColorStart, objColorMid, objColorEnd}
        objBlend.Positions = {0, 0.5, 1}

        ' Seat centres run round an ellipse whose radii are half the table size plus the seat
        ' radius, so the seats sit just outside the table edge.
        Dim iRadX As Integer = iWidth / 2 + iSeatRadius
        Dim iRadY As Integer = iHeight / 2 + iSeatRadius

        ' Works out to the table's centre: x + iWidth/2 and y + iHeight/2.
        Dim objCentre As New Point(x + iRadX - iSeatRadius, y + iRadY - iSeatRadius)

        ' For example, 4 seats give 90 degrees each. Subtracting 90 starts seat 1 at the top, and
        ' because screen y grows downward, the seats run clockwise.
        Dim fIncrementAngle As Single = 360 / objRec.m_iSeatsAccross

        For i As Integer = 0 To objRec.m_iSeatsAccross - 1
            Dim pOffsetX As Point = LocateByAngleInt(objCentre, (fIncrementAngle * i) - 90, iRadX)
            ' X comes from the horizontal radius and Y from the vertical radius, so the seats
            ' follow an ellipse and not a circle when the table is not square.
            Dim pOffsetY As Point = LocateByAngleInt(objCentre, (fIncrementAngle * i) - 90, iRadY)
            Dim objPoint As Point = New Point(pOffsetX.X - iSeatWidth / 2, pOffsetY.Y - iSeatWidth / 2)
            Dim objRectF As Rectangle = New Rectangle(objPoint.X, objPoint.Y, iSeatWidth, iSeatWidth)

            Dim objBrush As LinearGradientBrush = New LinearGradientBrush(objRectF, objColorStart, objColorEnd, LinearGradientMode.Horizontal)
            objBrush.InterpolationColors = objBlend
            If Not g Is Nothing Then
                FillPill(objBrush, objRectF, g)
            Else
                ' Zoom mode. The seat becomes its own Circle record marked as a seat and sharing
                ' the table's status entries, so OnPaint later draws it as a pill coloured by its
                ' seat number.
                Dim objRecZoomed As New TablePlanDetRec
                objRecZoomed.m_X1 = objRectF.X
                objRecZoomed.m_Y1 = objRectF.Y
                objRecZoomed.m_lWidth = objRectF.Width
                objRecZoomed.m_lHeight = objRectF.Height
                objRecZoomed.m_bIsSeat = True
                objRecZoomed.m_TblType = TablePlanDetRec.TableType.Circle
                objRecZoomed.m_iSeatNo = i + 1
                objRecZoomed.m_lLevelNo = Me.m_iCurrentLevel
                objRecZoomed.m_X2 = objRecZoomed.m_X1 + objRecZoomed.m_lWidth
                objRecZoomed.m_Y2 = objRecZoomed.m_Y1 + objRecZoomed.m_lHeight
                objRecZoomed.StatusInfo = objRec.StatusInfo
                Me.m_CollZoomedItems.Add(objRecZoomed)
            End If
            objBrush.Dispose()
            objBrush = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Returns a new gradient brush for one seat, which the caller must dispose. The first status
    ''' entry that uses iSeatNo decides the colour. If none does, the not-open colour is used.
    ''' </summary>
    Private Function GetSeatColour(ByVal objSeatRect As Rectangle, ByVal objRec As TablePlanDetRec, ByVal iSeatNo As Integer, ByVal bSelected As Boolean) As Brush

        Dim objW As Color = m_objTableStatus_NotOpen

        For Each cInfo As cTablePlanStatusInfo In objRec.StatusInfo
            If cInfo.UsesSeat(iSeatNo) Then
                Select Case cInfo.m_eBillStatus
                    Case TablePlanDetRec.TableStatus.Stored
                        objW = m_objTableStatus_Stored
                        ' "And" is not short-circuited, but both operands are plain Booleans, so
                        ' the result is the same as AndAlso.
                        If cInfo.m_bInactive And Me.m_bFlashOn Then objW = m_objTableStatus_Flash
                        Exit For
                    Case TablePlanDetRec.TableStatus.Billed
                        objW = m_objTableStatus_InUse
                        Exit For
                    Case TablePlanDetRec.TableStatus.BillPrinted
                        objW = m_objTableStatus_BillPrinted
                        If cInfo.m_bInactive And Me.m_bFlashOn Then objW = m_objTableStatus_Flash
                        Exit For
                    Case Else
                        objW = m_objTableStatus_NotOpen
                        Exit For
                End Select
            End If
        Next

        Dim objColorStart As Color
        Dim objColorMid As Color
        Dim objColorEnd As Color

        Dim objBlend As New ColorBlend

        If bSelected Then
            objColorStart = OverlayMix(OpacityMix(Color.DarkGray, objW, 70), Color.DarkGray, 20)
            objColorMid = OpacityMix(Color.DarkGray, objW, 50)
            objColorEnd = OpacityMix(Color.DarkGray, objColorMid, 80)
        Else
            objColorStart = OverlayMix(OpacityMix(Color.White, objW, 55), Color.White, 60)
            objColorMid = OpacityMix(Color.White, objW, 55)
            objColorEnd = OpacityMix(Color.Black, objColorMid, 15)
        End If

        objBlend.Colors = {objColorStart, objColorMid, objColorEnd}
        objBlend.Positions = {0, 0.5, 1}

        Dim objBrush As LinearGradientBrush = New LinearGradientBrush(objSeatRect, objColorStart, objColorEnd, LinearGradientMode.Horizontal)
        objBrush.InterpolationColors = objBlend
        Return objBrush

    End Function

    ''' <summary>
    ''' Draws every zoomed record. The seat width is passed as 0 because seats are already separate
    ''' records in the collection.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        Dim objT As TablePlanDetRec

        For Each objT In Me.m_CollZoomedItems
            DrawTable(objT, e.Graphics, objT.m_X1, objT.m_Y1, objT.m_lWidth, objT.m_lHeight, 0, objT.m_bHiLight)
        Next
    End Sub

    ''' <summary>
    ''' Draws the body of a table or seat only when both sides are at least 6 pixels. A grey
    ''' gradient shape is drawn first, then a status-coloured shape inset by 2 pixels, and finally
    ''' the seats are laid out round it.
    ''' </summary>
    Private Sub DrawTableBody(ByVal objRec As TablePlanDetRec, ByVal e As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer, ByVal iSeatWidth As Integer, ByVal bSelected As Boolean)

        If iHeight - 5 >= 1 AndAlso iWidth - 5 >= 1 Then

            Dim objW As Color = m_objTableStatus_NotOpen

            ' A seat takes its colour from the first status entry that uses its seat number. Every
            ' matching branch leaves the loop, so the reset at the end of each pass only runs when
            ' an entry does not match.
            If objRec.m_bIsSeat Then
                objW = m_objTableStatus_NotOpen

                For Each cInfo As cTablePlanStatusInfo In objRec.StatusInfo
                    If cInfo.UsesSeat(objRec.m_iSeatNo) Then

                        Select Case cInfo.m_eBillStatus
                            Case TablePlanDetRec.TableStatus.Stored
                                objW = m_objTableStatus_Stored
                                If cInfo.m_bInactive And Me.m_bFlashOn Then objW = m_objTableStatus_Flash
                                Exit For
                            Case TablePlanDetRec.TableStatus.Billed
                                objW = m_objTableStatus_InUse
                                Exit For
                            Case TablePlanDetRec.TableStatus.BillPrinted
                                objW = m_objTableStatus_BillPrinted
                                If cInfo.m_bInactive And Me.m_bFlashOn Then objW = m_objTableStatus_Flash
                                Exit For
                            Case Else
                                objW = m_objTableStatus_NotOpen
                                Exit For
                        End Select
                    End If
                    objW = m_objTableStatus_NotOpen
                Next

            Else
                'check if table in use
                For Each cInfo As cTablePlanStatusInfo In objRec.StatusInfo
                    If Not cInfo.LinkedToSeats Then
                        Select Case cInfo.m_eBillStatus
                            Case TablePlanDetRec.TableStatus.Stored
                                objW = m_objTableStatus_Stored
                                If cInfo.m_bInactive And Me.m_bFlashOn Then objW = m_objTableStatus_Flash
                                Exit For
                            Case TablePlanDetRec.TableStatus.Billed
                                objW = m_objTableStatus_InUse
                                Exit For
                            Case TablePlanDetRec.TableStatus.BillPrinted
                                objW = m_objTableStatus_BillPrinted
                                If cInfo.m_bInactive And Me.m_bFlashOn Then objW = m_objTableStatus_Flash
                                Exit For
                            Case Else
                                objW = m_objTableStatus_NotOpen
                                Exit For
                        End Select
                    End If
                    objW = m_objTableStatus_NotOpen
                Next

            End If

            Dim objColorStart As Color
            Dim objColorMid As Color
            Dim objColorEnd As Color

            Dim objBlend As New ColorBlend

            If bSelected Then
                objColorStart = OverlayMix(OpacityMix(System.Drawing.Color.DarkGray, objW, 70), Color.DarkGray, 20)
                objColorMid = OpacityMix(Color.DarkGray, objW, 50)
                objColorEnd = OpacityMix(Color.DarkGray, objColorMid, 80)
            Else
                objColorStart = OverlayMix(OpacityMix(Color.White, objW, 55), Color.White, 60)
                objColorMid = OpacityMix(Color.White, objW, 55)
                objColorEnd = OpacityMix(Color.Black, objColorMid, 15)
            End If

            objBlend.Colors = {objColorStart, objColorMid, objColorEnd}
            objBlend.Positions = {0, 0.5, 1}

            If iHeight <= 0 Then Exit Sub

            ' Vertical gradient from the top of the shape to its bottom. The back brush gives the
            ' grey rim left showing by the 2-pixel inset below.
            Dim objBrush As LinearGradientBrush = New LinearGradientBrush(New Point(x, y), New Point(x, y + iHeight), objColorStart, objColorEnd)
            objBrush.InterpolationColors = objBlend
            Dim objBackBrush As LinearGradientBrush = New LinearGradientBrush(New Point(x, y), New Point(x, y + iHeight), Color.LightGray, Color.DarkGray)

            Select Case objRec.m_TblType
                Case TablePlanDetRec.TableType.Square
                    Try
                        FillRoundedRectangle(objBackBrush, 2, New Rectangle(x, y, iWidth, iHeight), e)
                        FillRoundedRectangle(objBrush, 2, New Rectangle(x + 2, y + 2, iWidth - 4, iHeight - 4), e)
                    Catch ex As Exception

                    End Try
                Case TablePlanDetRec.TableType.Circle
                    Try
                        FillPill(objBackBrush, New Rectangle(x, y, iWidth, iHeight), e)
                        FillPill(objBrush, New Rectangle(x + 2, y + 2, iWidth - 4, iHeight - 4), e)
                    Catch ex As Exception

                    End Try
            End Select

            Select Case objRec.m_TblType
                Case TablePlanDetRec.TableType.Square
                    DrawSeatsForRectangle(objRec, e, x, y, iWidth, iHeight, iSeatWidth, bSelected)
                Case TablePlanDetRec.TableType.Circle
                    If objRec.m_iSeatsAccross > 0 Then
                        ' The status colour objW is passed on, so the circle seats share the
                        ' table's colour, whereas rectangle seats are coloured one by one through
                        ' GetSeatColour.
                        DrawSeatsForCircle(objRec, e, x, y, iWidth, iHeight, objW, iSeatWidth, bSelected)
                    End If
            End Select
            objBrush.Dispose()
            objBackBrush.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Paints the body, then writes the caption centred in the table bounds, at the largest font
    ''' that fits. The highlight comes from objRec.Hilight.
    ''' </summary>
    Private Sub DrawTable(ByVal objRec As TablePlanDetRec, ByVal g As Graphics, ByVal x1 As Integer, ByVal y1 As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer, ByVal iSeatWidth As Integer, Optional ByVal bSelect As Boolean = False)
        If Me.Disposing Then Exit Sub
        DrawTableBody(objRec, g, x1, y1, iWidth, iHeight, iSeatWidth, objRec.Hilight)

        Dim b As Brush = New SolidBrush(Color.White)

        Dim p As Pen = New Pen(Color.Blue)
        Dim brush As Brush = New SolidBrush(Color.Black)

        Try
            Dim objFont As Font = Me.Font
            Dim v As Single = 8

            Dim objSize As SizeF
            Dim objTable As RectangleF = New RectangleF(x1, y1, iWidth, iHeight)
            Dim objSizeRect As New SizeF(iWidth, iHeight)

            Dim objFormat As New StringFormat
            objFormat.LineAlignment = StringAlignment.Center
            objFormat.Alignment = StringAlignment.Center

            objFormat.Trimming = StringTrimming.None
            ' A caption with no spaces is kept on one line, so the fitting loop measures its full
            ' width.
            If objRec.Caption.IndexOfAny(" ") <= -1 Then
                objFormat.FormatFlags = StringFormatFlags.NoWrap
            End If

            If Not objRec.Caption = String.Empty Then
                ' Grows the font one point at a time from 8 until the measured text reaches the
                ' table width or height, then steps back one point. If 72 points still fits, the
                ' loop ends with the 72-point font. If 8 points is already too big, 7 is used.
                Do
                    objFont = cFonts.GetFont(cFonts.DefaultFontName, v, FontStyle.Regular)

                    objSize = g.MeasureString(objRec.Caption, objFont, objSizeRect, objFormat)


                    If objSize.Width >= iWidth Or objSize.Height >= iHeight Then
                        v = v - 1
                        objFont = cFonts.GetFont(cFonts.DefaultFontName, v, FontStyle.Regular)
                        Exit Do
                    Else
                        v = v + 1
                    End If

                Loop While v <= 72

                cBaseDraw.DrawString(g, objRec.Caption, objFont, brush, objTable, objFormat)
            End If
        Catch ex As Exception

        End Try
        p.Dispose()
        b.Dispose()
        brush.Dispose()

    End Sub

    ''' <summary>
    ''' Places seats along the four sides of a rectangular table. Each column across gets a top seat
    ''' above the table and a bottom seat below it, numbered in pairs: 1 top-left, 2 bottom-left, 3
    ''' top in the second column, and so on. The rows down are then numbered left then right. With
    ''' no Graphics object, it records seat records instead of painting.
    ''' </summary>
    Private Sub DrawSeatsForRectangle(ByVal objRec As TablePlanDetRec, ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal iWidth As Integer, ByVal iHeight As Integer, _
                                      ByVal iSeatWidth As Integer, ByVal bSelected As Boolean)

        Dim j As Integer
        Dim tgap1 As Integer
        Dim x1 As Integer
        Dim y1 As Integer
        Dim x2 As Integer
        Dim y2 As Integer

        Dim objRect As Rectangle
        Dim iSeatNo As Integer = 1

        objRect = New Rectangle

        If objRec.m_iSeatsAccross > 0 Then
            ' Each seat is centred in its share of the width. For example, a width of 200 with 4
            ' across and 20-pixel seats gives a share of 50 and an offset of 15, so the seats
            ' start at x+15, x+65, x+115 and x+165.
            tgap1 = iWidth / objRec.m_iSeatsAccross
            x1 = (tgap1 - iSeatWidth) / 2
            ' The top row sits a full seat width above the table's top edge.
            y1 = y - iSeatWidth
            x2 = x + x1

            For j = 1 To objRec.m_iSeatsAccross
                objRect.Height = iSeatWidth
                objRect.Width = iSeatWidth
                objRect.X = x2
                objRect.Y = y1
                If Not g Is Nothing Then
                    'Let's draw it
                    Dim objBrush As Brush = GetSeatColour(objRect, objRec, iSeatNo, bSelected)
                    FillPill(objBrush, objRect, g)
                    objBrush.Dispose()
                    iSeatNo = iSeatNo + 1

                Else
                    Dim objRecZoomed As New TablePlanDetRec
                    objRecZoomed.m_X1 = objRect.X
                    objRecZoomed.m_Y1 = objRect.Y
                    objRecZoomed.m_lWidth = objRect.Width
                    objRecZoomed.m_lHeight = objRect.Height
                    objRecZoomed.m_bIsSeat = True
                    objRecZoomed.m_TblType = TablePlanDetRec.TableType.Circle
                    objRecZoomed.m_iSeatNo = iSeatNo
                    objRecZoomed.m_lLevelNo = Me.m_iCurrentLevel
                    objRecZoomed.m_X2 = objRecZoomed.m_X1 + objRecZoomed.m_lWidth
                    objRecZoomed.m_Y2 = objRecZoomed.m_Y1 + objRecZoomed.m_lHeight
                    objRecZoomed.StatusInfo = objRec.StatusInfo
                    iSeatNo = iSeatNo + 1
                    Me.m_CollZoomedItems.Add(objRecZoomed)
                End If
                ' The same column's bottom seat sits just below the table's bottom edge.
                objRect.Y = y + iHeight
                If Not g Is Nothing Then
                    'Let's draw it
                    Dim objBrush As Brush = GetSeatColour(objRect, objRec, iSeatNo, bSelected)
                    FillPill(objBrush, objRect, g)
                    objBrush.Dispose()
                    iSeatNo = iSeatNo + 1
                Else
                    Dim objRecZoomed As New TablePlanDetRec
                    objRecZoomed.m_X1 = objRect.X
                    objRecZoomed.m_Y1 = objRect.Y
                    objRecZoomed.m_lWidth = objRect.Width
                    objRecZoomed.m_lHeight = objRect.Height
                    objRecZoomed.m_bIsSeat = True
                    objRecZoomed.m_TblType = TablePlanDetRec.TableType.Circle
                    objRecZoomed.m_iSeatNo = iSeatNo
                    objRecZoomed.m_lLevelNo = Me.m_iCurrentLevel
                    objRecZoomed.m_X2 = objRecZoomed.m_X1 + objRecZoomed.m_lWidth
                    objRecZoomed.m_Y2 = objRecZoomed.m_Y1 + objRecZoomed.m_lHeight
                    objRecZoomed.StatusInfo = objRec.StatusInfo
                    iSeatNo = iSeatNo + 1
                    Me.m_CollZoomedItems.Add(objRecZoomed)
                End If
                x2 = x2 + tgap1
            Next
        End If

        If objRec.m_iSeatsDown > 0 Then
            ' Same centring down the height. The left seats sit a seat width left of the table and
            ' the right seats start at its right edge.
            tgap1 = iHeight / objRec.m_iSeatsDown
            y1 = (tgap1 - iSeatWidth) / 2
            x1 = x - iSeatWidth
            y2 = y + y1
            For j = 1 To objRec.m_iSeatsDown
                objRect.Height = iSeatWidth
                objRect.Width = iSeatWidth
                objRect.X = x1
                objRect.Y = y2
                If Not g Is Nothing Then
                    'Let's draw it
                    Dim objBrush As Brush = GetSeatColour(objRect, objRec, iSeatNo, bSelected)
                    FillPill(objBrush, objRect, g)
                    objBrush.Dispose()
                    iSeatNo = iSeatNo + 1
                Else
                    Dim objRecZoomed As New TablePlanDetRec
                    objRecZoomed.m_X1 = objRect.X
                    objRecZoomed.m_Y1 = objRect.Y
                    objRecZoomed.m_lWidth = objRect.Width
                    objRecZoomed.m_lHeight = objRect.Height
                    objRecZoomed.m_bIsSeat = True
                    objRecZoomed.m_TblType = TablePlanDetRec.TableType.Circle
                    objRecZoomed.m_iSeatNo = iSeatNo
                    objRecZoomed.m_lLevelNo = Me.m_iCurrentLevel
                    objRecZoomed.m_X2 = objRecZoomed.m_X1 + objRecZoomed.m_lWidth
                    objRecZoomed.m_Y2 = objRecZoomed.m_Y1 + objRecZoomed.m_lHeight
                    objRecZoomed.StatusInfo = objRec.StatusInfo
                    iSeatNo = iSeatNo + 1
                    Me.m_CollZoomedItems.Add(objRecZoomed)
                End If
                objRect.X = x + iWidth
                If Not g Is Nothing Then
                    'Let's draw it
                    Dim objBrush As Brush = GetSeatColour(objRect, objRec, iSeatNo, bSelected)
                    FillPill(objBrush, objRect, g)
                    objBrush.Dispose()
                    iSeatNo = iSeatNo + 1
                Else
                    Dim objRecZoomed As New TablePlanDetRec
                    objRecZoomed.m_X1 = objRect.X
                    objRecZoomed.m_Y1 = objRect.Y
                    objRecZoomed.m_lWidth = objRect.Width
                    objRecZoomed.m_lHeight = objRect.Height
                    objRecZoomed.m_bIsSeat = True
                    objRecZoomed.m_TblType = TablePlanDetRec.TableType.Circle
                    objRecZoomed.m_iSeatNo = iSeatNo
                    objRecZoomed.m_lLevelNo = Me.m_iCurrentLevel
                    objRecZoomed.m_X2 = objRecZoomed.m_X1 + objRecZoomed.m_lWidth
                    objRecZoomed.m_Y2 = objRecZoomed.m_Y1 + objRecZoomed.m_lHeight
                    objRecZoomed.StatusInfo = objRec.StatusInfo
                    iSeatNo = iSeatNo + 1
                    Me.m_CollZoomedItems.Add(objRecZoomed)
                End If
                y2 = y2 + tgap1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the point Radius away from Location at Angle degrees, where 0 points right. The
    ''' Single results are rounded when they are stored in the Integer coordinates.
    ''' </summary>
    Private Function LocateByAngleInt(ByVal Location As Point, ByVal Angle As Single, ByVal Radius As Single) As Point
        Dim intRadians As Double = DegreesToRadians(Angle)

        LocateByAngleInt.X = Location.X + CSng(Radius * System.Math.Cos(intRadians))

        LocateByAngleInt.Y = Location.Y + CSng(Radius * System.Math.Sin(intRadians))
    End Function
    Private Function DegreesToRadians(ByVal Degrees As Single) As Double
        DegreesToRadians = Degrees * Math.PI / 180.0
    End Function

    ''' <summary>
    ''' Builds the zoomed view. The table is scaled by the smaller of the two fit ratios, keeping
    ''' 160 pixels of margin in each direction, and is centred in the client area. Seat size is 10
    ''' units times the same ratio, capped at 80. The seat routines are then called with no Graphics
    ''' object, so they fill m_CollZoomedItems.
    ''' </summary>
    Public Sub CreateZoomedTable()

        If Me.m_objCurrentSelectedTable Is Nothing Then Exit Sub

        Dim t1wid As Integer = Me.m_objCurrentSelectedTable.m_lWidth
        Dim t1ht As Integer = Me.m_objCurrentSelectedTable.m_lHeight

        Dim iAvailWidth As Integer = Me.ClientRectangle.Width - 160
        Dim iAvailHeight As Integer = Me.ClientRectangle.Height - 160

        Dim iNewTWidth As Integer
        Dim iNewTHeight As Integer

        Dim iNewX As Integer
        Dim iNewY As Integer

        Dim iSeatWidth As Integer

        ' For example, a client area of 800x600 and a 40x20 table give ratios of 16 and 22. Using
        ' 16, the table becomes 640x320 at (80,140), and the seat width of 160 is capped to 80.
        Dim iXMult As Double = iAvailWidth / t1wid
        Dim iYMult As Double = iAvailHeight / t1ht

        If iXMult < iYMult Then
            'use the x mult for all values
            iNewTWidth = t1wid * iXMult
            iNewTHeight = t1ht * iXMult
            iSeatWidth = 10 * iXMult
        Else
            iNewTWidth = t1wid * iYMult
            iNewTHeight = t1ht * iYMult
            iSeatWidth = 10 * iYMult
        End If

        If iSeatWidth > 80 Then
            iSeatWidth = 80
        End If

        iNewX = (Me.ClientRectangle.Width / 2) - (iNewTWidth / 2)
        iNewY = (Me.ClientRectangle.Height / 2) - (iNewTHeight / 2)

        ' The collection is cleared before rebuilding, so a repeated call does not stack old
        ' records.
        Me.m_CollZoomedItems.Clear()
        Dim objRec As New TablePlanDetRec()

        objRec.m_X1 = iNewX
        objRec.m_Y1 = iNewY
        objRec.m_lWidth = iNewTWidth
        objRec.m_lHeight = iNewTHeight
        objRec.Caption = Me.m_objCurrentSelectedTable.Caption
        objRec.m_TblType = Me.m_objCurrentSelectedTable.m_TblType
        objRec.m_lTableNo = Me.m_objCurrentSelectedTable.m_lTableNo
        objRec.m_lLevelNo = Me.m_iCurrentLevel
        objRec.m_X2 = objRec.m_X1 + objRec.m_lWidth
        objRec.m_Y2 = objRec.m_Y1 + objRec.m_lHeight
        ' The zoomed table shares the original's status entries, so colouring follows the same
        ' bill data.
        objRec.StatusInfo = Me.m_objCurrentSelectedTable.StatusInfo
        Me.m_CollZoomedItems.Add(objRec)

        Select Case Me.m_objCurrentSelectedTable.m_TblType
            Case TablePlanDetRec.TableType.Square
                ' The seats are laid out from the original record, because its seat counts are not
                ' copied into the zoomed table record, and they use the scaled position and size.
                DrawSeatsForRectangle(Me.m_objCurrentSelectedTable, Nothing, iNewX, iNewY, iNewTWidth, iNewTHeight, iSeatWidth, False)
            Case TablePlanDetRec.TableType.Circle
                If Me.m_objCurrentSelectedTable.m_iSeatsAccross > 0 Then
                    ' Nothing is passed as the colour. In this mode the brush is only created and
                    ' disposed, never used to fill.
                    DrawSeatsForCircle(Me.m_objCurrentSelectedTable, Nothing, iNewX, iNewY, iNewTWidth, iNewTHeight, Nothing, iSeatWidth, False)
                End If
        End Select

    End Sub
    ''' <summary>
    ''' The layout depends on ClientRectangle, so it is built here once the form has loaded.
    ''' </summary>
    Private Sub frmCreateBillFromSeats_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CreateZoomedTable()
    End Sub

    ''' <summary>
    ''' The Cancel result is set through CloseForm before the form is closed.
    ''' </summary>
    Private Sub frmCreateBillFromSeats_OnCancelPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnCancelPressed
        Me.CloseForm(Windows.Forms.DialogResult.Cancel)
        Me.Close()
    End Sub

    ''' <summary>
    ''' The OK result is set through CloseForm before the form is closed.
    ''' </summary>
    Private Sub frmCreateBillFromSeats_OnOKPressed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.OnOKPressed
        Me.CloseForm(Windows.Forms.DialogResult.OK)
        Me.Close()
    End Sub
End Class
