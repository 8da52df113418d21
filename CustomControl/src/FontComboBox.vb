Namespace FontCombo
    ''' <summary>
    ''' A drop-down of the machine's font families, each shown in its own face with SampleString
    ''' after its name at FontSize (the box's own size when 0). A font set by name is selected; a
    ''' name the list lacks (a font this machine does not have) is added, so that it stays the one
    ''' chosen.
    ''' </summary>
    Public Class FontComboBox
        Inherits ComboBox
        Public Property FontSize As Integer
        Public Property SampleString As String

        Public Sub New()
            For Each objFamily As FontFamily In FontFamily.Families
                Me.Items.Add(objFamily.Name)
            Next
        End Sub

        ''' <summary>The font name chosen; setting a name selects it.</summary>
        Public Shadows Property SelectedItem As Object
            Get
                Return MyBase.SelectedItem
            End Get
            Set(ByVal value As Object)
                Dim szName As String = If(value Is Nothing, String.Empty, CStr(value))
                If szName.Length = 0 Then
                    Me.SelectedIndex = -1
                    Exit Property
                End If
                Dim iIndex As Integer = Me.FindStringExact(szName)
                If iIndex < 0 Then iIndex = Me.Items.Add(szName)
                Me.SelectedIndex = iIndex
            End Set
        End Property

        ''' <summary>An item's face at FontSize, or the box's font when the face has no regular style.</summary>
        Private Function ItemFont(ByVal iIndex As Integer, ByVal sSize As Single) As Font
            Try
                Return cFonts.SharedFont(CStr(Me.Items(iIndex)), sSize, FontStyle.Regular)
            Catch ex As ArgumentException
                Return Me.Font
            End Try
        End Function

        Private ReadOnly Property SampleSize As Single
            Get
                Return If(FontSize > 0, FontSize, Me.Font.Size)
            End Get
        End Property

        Protected Overrides Sub OnMeasureItem(ByVal e As MeasureItemEventArgs)
            MyBase.OnMeasureItem(e)
            If e.Index >= 0 AndAlso e.Index < Me.Items.Count Then e.ItemHeight = Math.Min(255, ItemFont(e.Index, SampleSize).Height + 4)
        End Sub

        ''' <summary>An item in its face (the selected one in the box at the box's size).</summary>
        Protected Overrides Sub OnDrawItem(ByVal e As DrawItemEventArgs)
            e.DrawBackground()
            If e.Index >= 0 AndAlso e.Index < Me.Items.Count Then
                Dim bInBox As Boolean = (e.State And DrawItemState.ComboBoxEdit) = DrawItemState.ComboBoxEdit
                Using objBrush As New SolidBrush(e.ForeColor),
                      objFormat As New StringFormat With {.LineAlignment = StringAlignment.Center, .Trimming = StringTrimming.EllipsisCharacter, .FormatFlags = StringFormatFlags.NoWrap}
                    e.Graphics.DrawString(CStr(Me.Items(e.Index)) & SampleString, ItemFont(e.Index, If(bInBox, Me.Font.Size, SampleSize)), objBrush, e.Bounds, objFormat)
                End Using
            End If
            e.DrawFocusRectangle()
            MyBase.OnDrawItem(e)
        End Sub
    End Class
End Namespace
