''' <summary>
''' One table with its seats round it: the table in the middle and the seats spaced evenly on a
''' ring about it, each a record of its own (m_bIsSeat, m_iSeatNo, Caption). A press on the table
''' or a seat selects it and raises OnSelection; a double press raises OnSelectionDblClick.
''' </summary>
Public Class SeatView
    Inherits UserControl
    Public Enum eItemType
        eNone
        eSeat
        eTable
    End Enum

    ''' <summary>
    ''' Event data for a press; Seat stays Nothing when the table itself was hit.
    ''' </summary>
    Public Class SeatViewEventArgs
        Inherits EventArgs
        Public Property ItemType As eItemType
        Public Property Table As TablePlanDetRec
        Public Property Seat As TablePlanDetRec
    End Class

    Public Class cSeatInfo
        ''' <summary>
        ''' When not empty, this name takes precedence over Caption in AddSeat.
        ''' </summary>
        Public m_szName As String
        Public Sub New(ByVal iSeatNo As Integer)
            m_iSeatNo = iSeatNo
        End Sub

        Public m_iSeatNo As Integer
        Public Property Caption As String = String.Empty
    End Class

    Public Event OnSelection(ByVal sender As Object, ByVal e As SeatViewEventArgs)
    Public Event OnSelectionDblClick(ByVal sender As Object, ByVal e As SeatViewEventArgs)

    Public Property Status_BillPrintedColour As Color
    Public Property Status_NotOpenColour As Color = Color.White
    Public Property Status_StoredColour As Color
    ''' <summary>The table whose seats are shown.</summary>
    Public Property Table As TablePlanDetRec
    ''' <summary>
    ''' Keyed by seat number, so Values come in seat-number order; a seat's index in that order
    ''' fixes its place on the ring.
    ''' </summary>
    Private m_arrSeats As New SortedList(Of Integer, TablePlanDetRec)
    ''' <summary>
    ''' Compared by reference with Table or a seat record to decide which one is drawn highlighted.
    ''' </summary>
    Private m_objSelected As TablePlanDetRec

    Public Sub New()
        Me.DoubleBuffered = True
    End Sub

    Public ReadOnly Property NoOfSeats As Integer
        Get
            Return m_arrSeats.Count
        End Get
    End Property

    ''' <summary>The seat with that number, or Nothing.</summary>
    Public Function Seat(ByVal iSeatNo As Integer) As TablePlanDetRec
        Dim objSeat As TablePlanDetRec = Nothing
        m_arrSeats.TryGetValue(iSeatNo, objSeat)
        Return objSeat
    End Function

    ''' <summary>Adds a seat, named from the seat information; the view is redrawn when asked.</summary>
    Public Sub AddSeat(ByVal objInfo As cSeatInfo, ByVal bRedraw As Boolean)
        Dim objSeat As New TablePlanDetRec With {.m_bIsSeat = True, .m_iSeatNo = objInfo.m_iSeatNo,
                                                 .Caption = If(String.IsNullOrEmpty(objInfo.m_szName), objInfo.Caption, objInfo.m_szName)}
        ' Seats added before Table is assigned keep their default table and level numbers.
        If Table IsNot Nothing Then
            objSeat.m_lTableNo = Table.m_lTableNo
            objSeat.m_lLevelNo = Table.m_lLevelNo
        End If
        ' Adding a seat number that already exists replaces that seat, so the count does not grow.
        m_arrSeats(objInfo.m_iSeatNo) = objSeat
        If bRedraw Then SafeInvalidate()
    End Sub

    ''' <summary>Removes the highest-numbered seat and gives the number of seats left.</summary>
    Public Function RemoveSeat() As Integer
        If m_arrSeats.Count > 0 Then
            ' If the seat about to go is selected, the selection is cleared first so it does not
            ' point at a removed record.
            If m_objSelected Is m_arrSeats.Values(m_arrSeats.Count - 1) Then m_objSelected = Nothing
            ' The last entry in the sorted list is the highest seat number.
            m_arrSeats.RemoveAt(m_arrSeats.Count - 1)
            SafeInvalidate()
        End If
        Return m_arrSeats.Count
    End Function

    ''' <summary>Selects the table and tells the screen so.</summary>
    Public Sub SelectTable()
        m_objSelected = Table
        SafeInvalidate()
        ' With no table, the event still fires, with ItemType eNone and Table Nothing.
        RaiseEvent OnSelection(Me, New SeatViewEventArgs With {.ItemType = If(Table Is Nothing, eItemType.eNone, eItemType.eTable), .Table = Table})
    End Sub

    Public Sub SafeInvalidate()
        cBufferedControl.InvalidateSafely(Me)
    End Sub

    Private ReadOnly Property TableRect As Rectangle
        Get
            ' The table fills the middle half of the client area, centred.
            Return New Rectangle(Me.ClientSize.Width \ 4, Me.ClientSize.Height \ 4, Me.ClientSize.Width \ 2, Me.ClientSize.Height \ 2)
        End Get
    End Property

    ''' <summary>The seat's place on the ring round the table, the first at the top.</summary>
    Private Function SeatRect(ByVal iIndex As Integer) As Rectangle
        ' The seat diameter is a sixth of the shorter side, at least 10: a 300×240 control gives
        ' 40.
        Dim iSize As Integer = Math.Max(10, Math.Min(Me.ClientSize.Width, Me.ClientSize.Height) \ 6)
        ' The angle steps evenly by index, and -π/2 puts index 0 at the top; since screen y grows
        ' downward, the seats run clockwise. With 4 seats, index 1 is at angle 0, on the right.
        Dim dAngle As Double = 2 * Math.PI * iIndex / Math.Max(1, m_arrSeats.Count) - Math.PI / 2
        ' The ring is an ellipse inset by half a seat plus 2 px, so it follows the control's
        ' shape. At 300 px wide with size 40, the x radius is 150 - 20 - 2 = 128, and the right
        ' seat is centred at x = 278, spanning 258 to 298.
        Dim iX As Integer = CInt(Me.ClientSize.Width / 2 + Math.Cos(dAngle) * (Me.ClientSize.Width / 2 - iSize / 2 - 2))
        Dim iY As Integer = CInt(Me.ClientSize.Height / 2 + Math.Sin(dAngle) * (Me.ClientSize.Height / 2 - iSize / 2 - 2))
        Return New Rectangle(iX - iSize \ 2, iY - iSize \ 2, iSize, iSize)
    End Function

    Private Function Caption(ByVal objRec As TablePlanDetRec, ByVal szDefault As String) As String
        ' A Nothing caption counts as empty, so the default text is used instead.
        Dim szCaption As String = If(objRec.Caption Is Nothing, String.Empty, CStr(objRec.Caption))
        Return If(szCaption.Length > 0, szCaption, szDefault)
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        Using objFormat As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center},
              objBrush As New SolidBrush(Status_NotOpenColour), objText As New SolidBrush(Me.ForeColor)
            If Table IsNot Nothing Then
                FillRoundedRectangle(If(m_objSelected Is Table, SystemBrushes.Highlight, objBrush), 6, TableRect, e.Graphics)
                e.Graphics.DrawString(Caption(Table, "Table " & Table.m_lTableNo), Me.Font, objText, TableRect, objFormat)
            End If
            For iIndex As Integer = 0 To m_arrSeats.Count - 1
                Dim objSeat As TablePlanDetRec = m_arrSeats.Values(iIndex)
                Dim objRect As Rectangle = SeatRect(iIndex)
                e.Graphics.FillEllipse(If(m_objSelected Is objSeat, SystemBrushes.Highlight, objBrush), objRect)
                e.Graphics.DrawEllipse(Pens.Black, objRect)
                e.Graphics.DrawString(Caption(objSeat, CStr(objSeat.m_iSeatNo)), Me.Font, objText, objRect, objFormat)
            Next
        End Using
    End Sub

    ''' <summary>What lies under the point: a seat, the table or nothing.</summary>
    Private Function HitTest(ByVal objPoint As Point) As SeatViewEventArgs
        ' Seats are tested before the table, so a seat overlapping the table wins; among
        ' overlapping seats, the lowest-numbered one wins.
        For iIndex As Integer = 0 To m_arrSeats.Count - 1
            ' The test uses the seat's bounding square, so the corners outside the drawn circle
            ' also count as a hit.
            If SeatRect(iIndex).Contains(objPoint) Then
                Return New SeatViewEventArgs With {.ItemType = eItemType.eSeat, .Table = Table, .Seat = m_arrSeats.Values(iIndex)}
            End If
        Next
        If Table IsNot Nothing AndAlso TableRect.Contains(objPoint) Then Return New SeatViewEventArgs With {.ItemType = eItemType.eTable, .Table = Table}
        Return Nothing
    End Function

    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseClick(e)
        Dim objHit As SeatViewEventArgs = HitTest(e.Location)
        If objHit Is Nothing Then Exit Sub
        ' A seat hit selects the seat; otherwise the table is selected.
        m_objSelected = If(objHit.Seat, objHit.Table)
        Invalidate()
        RaiseEvent OnSelection(Me, objHit)
    End Sub

    Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseDoubleClick(e)
        Dim objHit As SeatViewEventArgs = HitTest(e.Location)
        ' A double press raises only its own event and leaves the selection to OnMouseClick.
        If objHit IsNot Nothing Then RaiseEvent OnSelectionDblClick(Me, objHit)
    End Sub
End Class
