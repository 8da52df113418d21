''' <summary>
''' Covers the screen while Running: a slide show of the pictures in the Images\ScreenSaver folder
''' beside the program, one every PictureDelay seconds, or ScrollText moving across from right to
''' left. With nothing to show (no pictures, no text, no mode) it raises OnTimeOut.
''' </summary>
Public Class ScreenSaver
    Inherits UserControl
    Public Enum enumMode
        None
        PictureSlideShow
        ScrollingText
    End Enum

    Public Event OnTimeOut(ByVal sender As Object, ByVal e As EventArgs)

    Public Property HideMouseCursor As Boolean
    Public Property Mode As enumMode
    Public Property PictureDelay As Integer
    Public Property ScrollText As String
    Public Property TextColour As Color
    Private m_bRunning As Boolean
    ''' <summary>
    ''' Tracks whether this control has hidden the cursor, so Running only calls Cursor.Hide or
    ''' Cursor.Show when the state actually changes and the calls stay paired.
    ''' </summary>
    Private m_bCursorHidden As Boolean
    Private m_arrPictures As New List(Of String)
    Private m_iPicture As Integer
    Private m_objPicture As Image
    Private m_iTextLeft As Integer
    Private m_dtNextPicture As Date
    ''' <summary>
    ''' Ticks every 30 ms while running; the Running setter alone turns it on or off, and each tick
    ''' both checks the picture deadline and moves the text.
    ''' </summary>
    Private WithEvents m_objTimer As New Timer With {.Interval = 30}

    Public Sub New()
        Me.DoubleBuffered = True
    End Sub

    ''' <summary>Fills a terminal's screen saver choice with the kinds there are; the item data is the kind's number.</summary>
    Public Shared Sub InitScreenSaverTypeCombo(ByVal objCombo As ComboBoxEx)
        ' The item data is the enum's integer, so a saved choice maps back to enumMode by its
        ' number: 0 None, 1 PictureSlideShow, 2 ScrollingText.
        objCombo.Items.Clear()
        objCombo.Items.Add(New ComboBoxExItem("None", CInt(enumMode.None)))
        objCombo.Items.Add(New ComboBoxExItem("Picture Slide Show", CInt(enumMode.PictureSlideShow)))
        objCombo.Items.Add(New ComboBoxExItem("Scrolling Text", CInt(enumMode.ScrollingText)))
    End Sub

    ''' <summary>Starts the show from its first picture (or the text from the right), or stops it.</summary>
    Public Property Running As Boolean
        Get
            Return m_bRunning
        End Get
        Set(ByVal bValue As Boolean)
            m_bRunning = bValue
            ' Every set, stopping included, clears the list and the picture and resets the
            ' position, so a restart always begins from scratch.
            m_arrPictures.Clear()
            m_objPicture = Nothing
            ' Starts at -1 so the first tick's (m_iPicture + 1) Mod Count gives 0, the first file.
            m_iPicture = -1
            m_iTextLeft = Me.ClientSize.Width
            ' With MinValue the first tick is already past the deadline, so the first picture
            ' loads at once rather than after a delay.
            m_dtNextPicture = Date.MinValue
            If bValue AndAlso Mode = enumMode.PictureSlideShow Then
                Dim szFolder As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Images", "ScreenSaver")
                If IO.Directory.Exists(szFolder) Then
                    ' Files are taken in path order, so the slide show runs alphabetically by file
                    ' name within the folder.
                    For Each szFile As String In IO.Directory.GetFiles(szFolder).OrderBy(Function(s) s)
                        ' The extension is lower-cased before the check, so ".JPG" and ".Png" are
                        ' accepted as well.
                        If {".jpg", ".jpeg", ".png", ".bmp", ".gif"}.Contains(IO.Path.GetExtension(szFile).ToLowerInvariant()) Then m_arrPictures.Add(szFile)
                    Next
                End If
            End If
            If HideMouseCursor AndAlso bValue <> m_bCursorHidden Then
                If bValue Then Cursor.Hide() Else Cursor.Show()
                m_bCursorHidden = bValue
            End If
            m_objTimer.Enabled = bValue
            Invalidate()
        End Set
    End Property

    Private Sub m_objTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_objTimer.Tick
        ' The check runs on every tick, so a slide show whose folder is missing or empty, or an
        ' empty ScrollText, times out on the first tick after starting.
        Dim bNothing As Boolean = (Mode = enumMode.PictureSlideShow AndAlso m_arrPictures.Count = 0) OrElse
                                  (Mode = enumMode.ScrollingText AndAlso String.IsNullOrEmpty(ScrollText)) OrElse Mode = enumMode.None
        If bNothing Then
            ' The timer stops before raising, so OnTimeOut fires once per start even though
            ' Running stays True.
            m_objTimer.Stop()
            RaiseEvent OnTimeOut(Me, EventArgs.Empty)
            Exit Sub
        End If
        If Mode = enumMode.PictureSlideShow Then
            ' Ticks come every 30 ms, but a new picture is loaded only once the deadline has
            ' passed.
            If Date.Now < m_dtNextPicture Then Exit Sub
            m_iPicture = (m_iPicture + 1) Mod m_arrPictures.Count
            m_objPicture = cImageCache.ImageFromFile(m_arrPictures(m_iPicture), False)
            ' The delay is at least one second: a PictureDelay of 0 or less still waits 1 s.
            m_dtNextPicture = Date.Now.AddSeconds(Math.Max(1, PictureDelay))
        Else
            ' At 3 pixels per 30 ms tick, the text moves about 100 pixels a second.
            m_iTextLeft -= 3
            ' The text wraps only once its whole width has passed the left edge: for text 200 px
            ' wide, the reset happens when m_iTextLeft drops below -200.
            If m_iTextLeft < -TextRenderer.MeasureText(ScrollText, Me.Font).Width Then m_iTextLeft = Me.ClientSize.Width
        End If
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        If Not m_bRunning Then Exit Sub
        If Mode = enumMode.PictureSlideShow Then
            DrawImageScale(m_objPicture, Me.ClientRectangle, e.Graphics)
        ElseIf Mode = enumMode.ScrollingText Then
            ' An unset TextColour falls back to the control's ForeColor.
            Using objBrush As New SolidBrush(If(TextColour.IsEmpty, Me.ForeColor, TextColour))
                ' Centres one line of text vertically.
                Dim iTop As Integer = (Me.ClientSize.Height - Me.Font.Height) \ 2
                cBaseDraw.DrawString(e.Graphics, ScrollText, Me.Font, objBrush, m_iTextLeft, iTop)
            End Using
        End If
    End Sub
End Class
