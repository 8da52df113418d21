''' <summary>
''' Eight boxes for the bits of a byte, bit 8 on the left. A click on a box moves it on to its
''' next state: in the Check view a box is on or off and Value is the byte they make; in the Spin
''' view a box is not set, must be on or must be off (a bit mask that a value is checked against).
''' </summary>
Public Class BitSelector
    Inherits UserControl
    Public Enum eViewType
        Check
        Spin
    End Enum

    Public Class BitSelectorEventArgs
        Inherits EventArgs
        Public Property Value As Long
    End Class

    ''' <summary>One bit's box: BitPos 1 (weight 1) to 8 (weight 128) and its state.</summary>
    Public Class cBox
        Public Enum eCheckState
            eNotSet
            eEnabled
            eDisabled
        End Enum

        Public m_eCheckState As eCheckState
        Public Property BitPos As Integer
    End Class

    Public Event OnValueChanged(ByVal sender As Object, ByVal e As BitSelectorEventArgs)

    Public Property TitleWidth As Integer
    Public Property ViewType As eViewType
    Private m_arrBoxes As New List(Of cBox)

    Public Sub New()
        For iBit As Integer = 1 To 8
            m_arrBoxes.Add(New cBox With {.BitPos = iBit})
        Next
        Me.DoubleBuffered = True
    End Sub

    ''' <summary>The byte the boxes that are on make.</summary>
    Public Property Value As Integer
        Get
            Dim iValue As Integer = 0
            For Each objBox As cBox In m_arrBoxes
                If objBox.m_eCheckState = cBox.eCheckState.eEnabled Then iValue = iValue Or (1 << (objBox.BitPos - 1))
            Next
            Return iValue
        End Get
        Set(ByVal iValue As Integer)
            For Each objBox As cBox In m_arrBoxes
                objBox.m_eCheckState = If((iValue And (1 << (objBox.BitPos - 1))) <> 0, cBox.eCheckState.eEnabled, cBox.eCheckState.eDisabled)
            Next
            Invalidate()
        End Set
    End Property

    ''' <summary>Every box back to not set.</summary>
    Public Sub Reset()
        For Each objBox As cBox In m_arrBoxes
            objBox.m_eCheckState = cBox.eCheckState.eNotSet
        Next
        Invalidate()
    End Sub

    ''' <summary>Sets bit iBit (1 to 8) to the given state.</summary>
    Public Sub SetBit(ByVal iBit As Integer, ByVal eState As cBox.eCheckState)
        If iBit < 1 OrElse iBit > 8 Then Exit Sub
        m_arrBoxes(iBit - 1).m_eCheckState = eState
        Invalidate()
    End Sub

    ''' <summary>The eight boxes, bit 1 first.</summary>
    Public Function GetBits() As List(Of cBox)
        Return m_arrBoxes
    End Function

    Private Function BoxRect(ByVal iBit As Integer) As Rectangle
        Dim iWidth As Integer = Math.Max(1, (Me.ClientSize.Width - TitleWidth) \ 8)
        Return New Rectangle(TitleWidth + (8 - iBit) * iWidth + 1, 1, iWidth - 2, Math.Max(1, Me.ClientSize.Height - 2))
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Using objFormat As New StringFormat With {.Alignment = StringAlignment.Center, .LineAlignment = StringAlignment.Center}
            If TitleWidth > 0 Then
                Using objBrush As New SolidBrush(Me.ForeColor)
                    e.Graphics.DrawString(Me.Text, Me.Font, objBrush, New RectangleF(0, 0, TitleWidth, Me.ClientSize.Height), objFormat)
                End Using
            End If
            For Each objBox As cBox In m_arrBoxes
                Dim objRect As Rectangle = BoxRect(objBox.BitPos)
                Dim objBack As Color = Color.White
                Dim szText As String = String.Empty
                Select Case objBox.m_eCheckState
                    Case cBox.eCheckState.eEnabled
                        objBack = Color.LightGreen : szText = "1"
                    Case cBox.eCheckState.eDisabled
                        objBack = If(ViewType = eViewType.Spin, Color.LightCoral, Color.White) : szText = "0"
                End Select
                Using objBrush As New SolidBrush(objBack)
                    e.Graphics.FillRectangle(objBrush, objRect)
                End Using
                e.Graphics.DrawRectangle(Pens.Black, objRect)
                e.Graphics.DrawString(szText, Me.Font, Brushes.Black, objRect, objFormat)
            Next
        End Using
    End Sub

    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseClick(e)
        For Each objBox As cBox In m_arrBoxes
            If BoxRect(objBox.BitPos).Contains(e.Location) Then
                Select Case objBox.m_eCheckState
                    Case cBox.eCheckState.eEnabled
                        objBox.m_eCheckState = cBox.eCheckState.eDisabled
                    Case cBox.eCheckState.eDisabled
                        objBox.m_eCheckState = If(ViewType = eViewType.Spin, cBox.eCheckState.eNotSet, cBox.eCheckState.eEnabled)
                    Case Else
                        objBox.m_eCheckState = cBox.eCheckState.eEnabled
                End Select
                Invalidate()
                RaiseEvent OnValueChanged(Me, New BitSelectorEventArgs With {.Value = Me.Value})
                Exit For
            End If
        Next
    End Sub
End Class
