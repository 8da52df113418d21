''' <summary>
''' The customer display: the sale's lines as they are added, two lines of text with a value
''' under them (the last item, the total), and beside them the items suggested to the customer
''' (up-selling) for a while. With the clerk signed off it shows that the till is closed. A double
''' right click raises OnDblRightClick.
''' </summary>
Public Class frmRearScreen
    Inherits Form
    Public Enum eLineType
        eNormal
        Regular
        eJournalLine
        eTotal
        eLine1
    End Enum

    ''' <summary>An item suggested to the customer.</summary>
    Private Class cUpSellRec
        Public m_lPluNo As Long
        Public m_objImage As Image
        Public m_szDescription As String
        Public m_dPrice As Double
        Public m_szNotes As String
    End Class

    Public Event OnDblRightClick(ByVal sender As Object, ByVal e As EventArgs)

    Public Property PictureDelay As Object
    Private m_arrLines As New List(Of String)
    Private m_szLine1 As String = String.Empty
    Private m_szLine2 As String = String.Empty
    Private m_bLine2Total As Boolean
    Private m_arrUpSell As New List(Of cUpSellRec)
    Private m_szUpSellTitle As String = String.Empty
    Private m_iTitleFontSize As Integer
    Private m_iItemFontSize As Integer
    Private m_iMaxToShow As Integer
    Private m_iMaxRearItems As Integer
    Private m_bClerkOn As Boolean
    Private m_objJournalFont As Font
    Private m_objTextColour As Color = Color.Black
    Private WithEvents m_objUpSellTimer As New Timer

    Public Sub New()
        Me.DoubleBuffered = True
        Me.FormBorderStyle = FormBorderStyle.None
        Me.BackColor = Color.White
        Me.ShowInTaskbar = False
    End Sub

    ''' <summary>Shows the journal's lines in its colours and font, at iFontSize (0: the journal's size).</summary>
    Public Sub InitJournalFonts(ByVal objJournal As CustomJournal, ByVal iFontSize As Integer)
        If objJournal Is Nothing Then Exit Sub
        m_objJournalFont = cFonts.SharedFont(objJournal.Font.Name, If(iFontSize > 0, iFontSize, objJournal.Font.Size), objJournal.Font.Style)
        Me.BackColor = objJournal.BackGroundColour
        m_objTextColour = objJournal.JournalTextColour
        SafeInvalidate()
    End Sub

    Private Function FormatLine(ByVal szText As String, ByVal szCurrency As String, ByVal iQty As Integer, ByVal dValue As Double, ByVal bShowValue As Boolean) As String
        Dim szLine As String = If(iQty > 1, iQty & " x ", String.Empty) & If(szText, String.Empty)
        If bShowValue Then szLine &= vbTab & If(szCurrency, String.Empty) & dValue.ToString("0.00")
        Return szLine
    End Function

    ''' <summary>Sets the first line (a journal line is added to the list of the sale's lines too).</summary>
    Public Sub AddLine1WithValue(ByVal szText As String, ByVal szCurrency As String, ByVal iQty As Integer, ByVal dValue As Double,
                                 ByVal bShowValue As Boolean, ByVal eType As eLineType)
        m_szLine1 = FormatLine(szText, szCurrency, iQty, dValue, bShowValue)
        If eType = eLineType.eJournalLine AndAlso m_szLine1.Length > 0 Then m_arrLines.Add(m_szLine1)
        SafeInvalidate()
    End Sub

    ''' <summary>Sets the second line; a total line is shown large.</summary>
    Public Sub AddLine2WithValue(ByVal szText As String, ByVal szCurrency As String, ByVal iQty As Integer, ByVal dValue As Double,
                                 ByVal bShowValue As Boolean, ByVal eType As eLineType)
        m_szLine2 = FormatLine(szText, szCurrency, iQty, dValue, bShowValue)
        m_bLine2Total = eType = eLineType.eTotal
        If eType = eLineType.eJournalLine AndAlso m_szLine2.Length > 0 Then m_arrLines.Add(m_szLine2)
        SafeInvalidate()
    End Sub

    ''' <summary>Empties the display for the next sale.</summary>
    Public Sub NewTransaction()
        m_arrLines.Clear()
        m_szLine1 = String.Empty
        m_szLine2 = String.Empty
        SafeInvalidate()
    End Sub

    ''' <summary>Shows the till as open (a clerk signed on) or closed.</summary>
    Public Sub SetClerkOnOff(ByVal bOn As Boolean)
        m_bClerkOn = bOn
        SafeInvalidate()
    End Sub

    ''' <summary>The most suggested items the display has room for (0: no limit).</summary>
    Public Sub MaxRearItems(ByVal iItems As Integer)
        m_iMaxRearItems = iItems
    End Sub

    ''' <summary>Adds an item to suggest: its PLU, picture file, description, price and notes.</summary>
    Public Sub AddUpSellPlu(ByVal lPluNo As Long, ByVal szImageFile As String, ByVal szDescription As String, ByVal dPrice As Double, ByVal szNotes As String)
        If m_iMaxRearItems > 0 AndAlso m_arrUpSell.Count >= m_iMaxRearItems Then Exit Sub
        m_arrUpSell.Add(New cUpSellRec With {.m_lPluNo = lPluNo, .m_objImage = cImageCache.ImageFromFile(szImageFile, True),
                                             .m_szDescription = If(szDescription, String.Empty), .m_dPrice = dPrice, .m_szNotes = If(szNotes, String.Empty)})
    End Sub

    Public Sub ClearUpSellRecs()
        m_arrUpSell.Clear()
        SafeInvalidate()
    End Sub

    ''' <summary>
    ''' Shows the suggested items under the rule's title (none when no rule was found) for
    ''' iSecondsToShow seconds (0: until cleared), at most iMaxToShow of them; bStayOpen keeps them
    ''' past the time.
    ''' </summary>
    Public Sub DisplayUpSelling(ByVal lRulesFound As Long, ByVal szRuleDesc As String, ByVal bStayOpen As Boolean, ByVal iTitleFontSize As Integer,
                                ByVal iItemFontSize As Integer, ByVal iMaxToShow As Integer, ByVal iSecondsToShow As Integer)
        If lRulesFound <= 0 Then m_arrUpSell.Clear()
        m_szUpSellTitle = If(szRuleDesc, String.Empty)
        m_iTitleFontSize = iTitleFontSize
        m_iItemFontSize = iItemFontSize
        m_iMaxToShow = iMaxToShow
        m_objUpSellTimer.Stop()
        If m_arrUpSell.Count > 0 AndAlso iSecondsToShow > 0 AndAlso Not bStayOpen Then
            m_objUpSellTimer.Interval = iSecondsToShow * 1000
            m_objUpSellTimer.Start()
        End If
        SafeInvalidate()
    End Sub

    Private Sub m_objUpSellTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_objUpSellTimer.Tick
        m_objUpSellTimer.Stop()
        ClearUpSellRecs()
    End Sub

    ''' <summary>Stops the display; with bClose the form is closed too.</summary>
    Public Sub ShutDown(ByVal bClose As Boolean)
        If Me.InvokeRequired Then
            If Me.IsHandleCreated Then Me.Invoke(New Action(Of Boolean)(AddressOf ShutDown), bClose)
            Exit Sub
        End If
        m_objUpSellTimer.Stop()
        If bClose AndAlso Not Me.IsDisposed Then Me.Close()
    End Sub

    Private Sub SafeInvalidate()
        cBufferedControl.InvalidateSafely(Me)
    End Sub

    Private Sub DrawLine(ByVal g As Graphics, ByVal szLine As String, ByVal objFont As Font, ByVal objBrush As Brush, ByVal objRect As RectangleF)
        Dim arrParts() As String = szLine.Split(CChar(vbTab))
        Using objFormat As New StringFormat With {.LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter}
            g.DrawString(arrParts(0), objFont, objBrush, objRect, objFormat)
            If arrParts.Length > 1 Then
                objFormat.Alignment = StringAlignment.Far
                g.DrawString(arrParts(1), objFont, objBrush, objRect, objFormat)
            End If
        End Using
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim g As Graphics = e.Graphics
        Dim objFont As Font = If(m_objJournalFont, Me.Font)
        Dim iUpSellWidth As Integer = If(m_arrUpSell.Count > 0, Me.ClientSize.Width \ 3, 0)
        Dim iWidth As Integer = Me.ClientSize.Width - iUpSellWidth
        Using objBrush As New SolidBrush(m_objTextColour)
            If Not m_bClerkOn AndAlso m_arrLines.Count = 0 Then
                Using objFormat As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
                    g.DrawString("Closed", cFonts.SharedFont(objFont.Name, objFont.Size * 3, FontStyle.Bold), objBrush, New RectangleF(0, 0, iWidth, Me.ClientSize.Height), objFormat)
                End Using
            End If
            Dim iLineHeight As Integer = CInt(objFont.GetHeight(g)) + 4
            Dim objBig As Font = cFonts.SharedFont(objFont.Name, objFont.Size * 2, FontStyle.Bold)
            Dim iBottom As Integer = Me.ClientSize.Height - 2 * CInt(objBig.GetHeight(g)) - 8
            Dim iShown As Integer = Math.Max(0, iBottom \ iLineHeight)
            Dim iFirst As Integer = Math.Max(0, m_arrLines.Count - iShown)
            For iLine As Integer = iFirst To m_arrLines.Count - 1
                DrawLine(g, m_arrLines(iLine), objFont, objBrush, New RectangleF(4, (iLine - iFirst) * iLineHeight, iWidth - 8, iLineHeight))
            Next
            Dim iBigHeight As Integer = CInt(objBig.GetHeight(g)) + 4
            DrawLine(g, m_szLine1, cFonts.SharedFont(objFont.Name, objFont.Size * 1.5F, FontStyle.Regular), objBrush, New RectangleF(4, iBottom, iWidth - 8, iBigHeight))
            DrawLine(g, m_szLine2, If(m_bLine2Total, objBig, cFonts.SharedFont(objFont.Name, objFont.Size * 1.5F, FontStyle.Regular)), objBrush,
                     New RectangleF(4, iBottom + iBigHeight, iWidth - 8, iBigHeight))
            If iUpSellWidth > 0 Then
                Dim objTitle As Font = cFonts.SharedFont(objFont.Name, If(m_iTitleFontSize > 0, m_iTitleFontSize, objFont.Size * 1.5F), FontStyle.Bold)
                Dim objItem As Font = cFonts.SharedFont(objFont.Name, If(m_iItemFontSize > 0, m_iItemFontSize, objFont.Size), FontStyle.Regular)
                g.FillRectangle(Brushes.WhiteSmoke, iWidth, 0, iUpSellWidth, Me.ClientSize.Height)
                g.DrawString(m_szUpSellTitle, objTitle, objBrush, New RectangleF(iWidth + 4, 4, iUpSellWidth - 8, objTitle.GetHeight(g) * 2))
                Dim iCount As Integer = If(m_iMaxToShow > 0, Math.Min(m_iMaxToShow, m_arrUpSell.Count), m_arrUpSell.Count)
                Dim iTop As Integer = CInt(objTitle.GetHeight(g) * 2) + 8
                Dim iItemHeight As Integer = Math.Max(1, (Me.ClientSize.Height - iTop) \ Math.Max(1, iCount))
                For iIndex As Integer = 0 To iCount - 1
                    Dim objRec As cUpSellRec = m_arrUpSell(iIndex)
                    Dim objRect As New Rectangle(iWidth + 4, iTop + iIndex * iItemHeight, iUpSellWidth - 8, iItemHeight - 4)
                    ' The picture's square takes at most a third of the panel, none without a picture; the text has the rest.
                    Dim iPicture As Integer = If(objRec.m_objImage Is Nothing, 0, Math.Min(objRect.Height, objRect.Width \ 3))
                    If iPicture > 0 Then DrawImageScale(objRec.m_objImage, New Rectangle(objRect.Left, objRect.Top, iPicture, iPicture), g)
                    g.DrawString(objRec.m_szDescription & vbLf & objRec.m_dPrice.ToString("0.00") & vbLf & objRec.m_szNotes, objItem, objBrush,
                                 New RectangleF(objRect.Left + iPicture + 4, objRect.Top, objRect.Width - iPicture - 4, objRect.Height))
                Next
            End If
        End Using
    End Sub

    Protected Overrides Sub OnMouseDoubleClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseDoubleClick(e)
        If e.Button = MouseButtons.Right Then RaiseEvent OnDblRightClick(Me, EventArgs.Empty)
    End Sub
End Class
