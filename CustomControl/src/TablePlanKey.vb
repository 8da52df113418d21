''' <summary>
''' The key under the table plan: a header with the level's name on the left and RightText (the
''' wait time) on the right, the selected table's text under it, and with ShowInfo the colour of
''' each table status. ClearItems empties the texts the key shows about the plan.
''' </summary>
Public Class TablePlanKey
    Inherits UserControl
    ''' <summary>
    ''' Draws the key under the table plan entirely in OnPaint. A header band shows LevelName at the
    ''' left and RightText at the right, with the selected table's text in a row below it. With
    ''' ShowInfo, a further row shows four coloured swatches, one per table status, each with its
    ''' name. Each text setter stores its value and invalidates the control, so the next paint shows
    ''' the change.
    ''' </summary>
    Public Property AllowHilightItem As Boolean
    Public Property BackGroundColour As Color
    Public Property BeepDisabled As Boolean
    Public Property ClearBufferDelay As Integer
    Public Property HeaderBackColour As Color
    Public Property HeaderHeight As Integer
    Public Property HeaderTextColour As Color
    Public Property HeaderTheme As fsButton.Themes
    Public Property HilightBackColour As Color
    Public Property HilightForeColour As Color
    Public Property ItemPadding As Integer
    Public Property MouseEventsDisabled As Boolean
    Public Property MultiSelectMode As Boolean
    Public Property MultiToggleMode As Boolean
    Public Property SelectedIndex As Integer
    Public Property ShowHeaders As Boolean
    Public Property ShowInfo As Boolean
    Public Property ShowScrollKeys As Boolean
    Public Property Status_BillPrintedColour As Color
    Public Property Status_InUseColour As Color
    Public Property Status_NotOpenColour As Color
    Public Property Status_StoredColour As Color
    Public Property TableFontName As String
    Public Property TableFontSize As Single
    Public Property TableFontStyle As FontStyle
    Public Property TitleHeaderHeight As Integer
    Public Property TopIndex As Long
    ''' <summary>
    ''' The setters turn Nothing into an empty string, so these three texts are never Nothing when
    ''' DrawString gets them.
    ''' </summary>
    Private m_szLevelName As String = String.Empty
    Private m_szRightText As String = String.Empty
    Private m_szTableText As String = String.Empty

    Public Sub New()
        Me.DoubleBuffered = True
    End Sub

    Public Property LevelName As String
        Get
            Return m_szLevelName
        End Get
        Set(ByVal szValue As String)
            m_szLevelName = If(szValue, String.Empty)
            Invalidate()
        End Set
    End Property

    Public Property RightText As String
        Get
            Return m_szRightText
        End Get
        Set(ByVal szValue As String)
            m_szRightText = If(szValue, String.Empty)
            Invalidate()
        End Set
    End Property

    Public Property TableText As String
        Get
            Return m_szTableText
        End Get
        Set(ByVal szValue As String)
            m_szTableText = If(szValue, String.Empty)
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' LevelName is kept; only the table text and the right-hand text are emptied.
    ''' </summary>
    Public Sub ClearItems()
        m_szTableText = String.Empty
        m_szRightText = String.Empty
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim g As Graphics = e.Graphics
        ' With no HeaderHeight set, the header takes a third of the client height: a 90-pixel-high
        ' control gets a 30-pixel header.
        Dim iHeader As Integer = If(HeaderHeight > 0, HeaderHeight, Me.ClientSize.Height \ 3)
        Using objHeaderBrush As New SolidBrush(HeaderBackColour), objHeaderText As New SolidBrush(HeaderTextColour),
              objTextBrush As New SolidBrush(Me.ForeColor),
              objFont As New Font(If(String.IsNullOrEmpty(TableFontName), Me.Font.FontFamily.Name, TableFontName), If(TableFontSize > 0, TableFontSize, Me.Font.Size), TableFontStyle),
              objFormat As New StringFormat With {.LineAlignment = StringAlignment.Center}
            Dim objHeader As New Rectangle(0, 0, Me.ClientSize.Width, iHeader)
            g.FillRectangle(objHeaderBrush, objHeader)
            g.DrawString(m_szLevelName, Me.Font, objHeaderText, objHeader, objFormat)
            ' One StringFormat is reused. Far puts RightText at the right end of the header, then
            ' Near puts it back so the table text and key labels start at the left.
            objFormat.Alignment = StringAlignment.Far
            g.DrawString(m_szRightText, Me.Font, objHeaderText, objHeader, objFormat)
            objFormat.Alignment = StringAlignment.Near
            ' The space under the header is split into two equal rows, one for the table text and
            ' one for the key. Height 90 with a 30-pixel header gives rows of 30; Math.Max keeps
            ' each row at least one pixel high.
            Dim iRow As Integer = Math.Max(1, (Me.ClientSize.Height - iHeader) \ 2)
            g.DrawString(m_szTableText, objFont, objTextBrush, New Rectangle(0, iHeader, Me.ClientSize.Width, iRow), objFormat)
            If ShowInfo Then
                ' Colours and labels alternate, so key iKey takes its colour from index iKey*2 and
                ' its label from iKey*2+1.
                Dim arrKey() As Object = {Status_NotOpenColour, "Not Open", Status_InUseColour, "In Use", Status_StoredColour, "Stored", Status_BillPrintedColour, "Bill Printed"}
                Dim iWidth As Integer = Me.ClientSize.Width \ 4
                For iKey As Integer = 0 To 3
                    ' Each key gets a quarter of the width, and its swatch is a square inset 2
                    ' pixels and 4 smaller than the row. With a width of 400 and rows of 30, the
                    ' third swatch starts at x 202 and is 26 pixels square.
                    Dim objSwatch As New Rectangle(iKey * iWidth + 2, iHeader + iRow + 2, Math.Max(1, iRow - 4), Math.Max(1, iRow - 4))
                    Using objBrush As New SolidBrush(CType(arrKey(iKey * 2), Color))
                        g.FillRectangle(objBrush, objSwatch)
                    End Using
                    g.DrawRectangle(Pens.Black, objSwatch)
                    ' The label starts 4 pixels right of the swatch and fills the rest of that
                    ' key's quarter.
                    g.DrawString(CStr(arrKey(iKey * 2 + 1)), objFont, objTextBrush,
                                 New Rectangle(objSwatch.Right + 4, iHeader + iRow, iWidth - iRow - 4, iRow), objFormat)
                Next
            End If
        End Using
    End Sub
End Class
