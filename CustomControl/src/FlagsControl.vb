Public Class FlagsControl
    Inherits UserControl
    Public Event OnFlagChange(ByVal sender As Object, ByVal e As EventArgs)

    Private m_lFlag As Long
    Private Const ROW_HEIGHT As Integer = 24
    ' The distances from the parent's right and bottom edges that the anchors keep.
    Private m_objEdges As Size

    Public Property Flag As Long
        Get
            Return m_lFlag
        End Get
        Set(ByVal value As Long)
            m_lFlag = value
            Me.Invalidate()
        End Set
    End Property

    Public Property SingleColMode As Boolean
    Private m_objDescriptions As New Dictionary(Of Integer, String)

    ''' <summary>Flag bit iBit (1 = the lowest bit of Flag).</summary>
    Public Function FlagValue(ByVal iBit As Integer) As Boolean
        Return (Flag And (1L << (iBit - 1))) <> 0
    End Function

    Public Sub SetFlagValue(ByVal iBit As Integer, ByVal bValue As Boolean)
        Dim lOld As Long = Flag
        If bValue Then
            Flag = Flag Or (1L << (iBit - 1))
        Else
            Flag = Flag And Not (1L << (iBit - 1))
        End If
        If Flag <> lOld Then
            Me.Invalidate()
            RaiseEvent OnFlagChange(Me, EventArgs.Empty)
        End If
    End Sub

    ''' <summary>The text shown beside flag bit iBit.</summary>
    Public Sub SetFlagText(ByVal iBit As Integer, ByVal szText As String)
        m_objDescriptions(iBit) = szText
        Me.Invalidate()
    End Sub

    Public Sub ClearFlagDescriptions()
        m_objDescriptions.Clear()
        Me.Invalidate()
    End Sub

    ''' <summary>The described bits in bit order: each a check box with its text, in one column or two.</summary>
    Private Function DescribedBits() As List(Of Integer)
        Return m_objDescriptions.Keys.OrderBy(Function(i) i).ToList()
    End Function

    ''' <summary>Box iIndex of iCount: two columns (one in SingleColMode), more where the rows would pass the bottom.</summary>
    Private Function BoxRect(ByVal iIndex As Integer, ByVal iCount As Integer) As Rectangle
        Dim iRows As Integer = Math.Max(1, Me.ClientSize.Height \ ROW_HEIGHT)
        Dim iCols As Integer = Math.Max(If(SingleColMode, 1, 2), (iCount + iRows - 1) \ iRows)
        Dim iWidth As Integer = Me.ClientSize.Width \ iCols
        Return New Rectangle((iIndex Mod iCols) * iWidth, (iIndex \ iCols) * ROW_HEIGHT, iWidth, ROW_HEIGHT)
    End Function

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim arrBits As List(Of Integer) = DescribedBits()
        For iIndex As Integer = 0 To arrBits.Count - 1
            Dim objRect As Rectangle = BoxRect(iIndex, arrBits.Count)
            ControlPaint.DrawCheckBox(e.Graphics, objRect.X + 2, objRect.Y + 4, 16, 16, If(FlagValue(arrBits(iIndex)), ButtonState.Checked, ButtonState.Normal))
            TextRenderer.DrawText(e.Graphics, m_objDescriptions(arrBits(iIndex)), Me.Font, New Rectangle(objRect.X + 22, objRect.Y, objRect.Width - 22, objRect.Height), Me.ForeColor, TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
        Next
    End Sub

    Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
        MyBase.OnParentChanged(e)
        KeepEdges()
    End Sub

    Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal specified As BoundsSpecified)
        MyBase.SetBoundsCore(x, y, width, height, specified)
        KeepEdges()
    End Sub

    Private Sub KeepEdges()
        If Me.Parent IsNot Nothing Then m_objEdges = New Size(Me.Parent.DisplayRectangle.Right - Me.Right, Me.Parent.DisplayRectangle.Bottom - Me.Bottom)
    End Sub

    ''' <summary>
    ''' Shown, a control stretched by its anchors takes its edges' distances again. Mono lays out shown controls only and,
    ''' when a form is shown, takes the distances afresh from where each control stands: a hidden one would keep the size
    ''' it had before its form was fitted to the program area, and reach over the form's buttons.
    ''' </summary>
    Protected Overrides Sub OnVisibleChanged(ByVal e As EventArgs)
        If Me.Visible AndAlso Me.Parent IsNot Nothing AndAlso Me.Anchor = (AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right) Then
            Me.Size = New Size(Math.Max(0, Me.Parent.DisplayRectangle.Right - m_objEdges.Width - Me.Left), Math.Max(0, Me.Parent.DisplayRectangle.Bottom - m_objEdges.Height - Me.Top))
        End If
        MyBase.OnVisibleChanged(e)
    End Sub

    ''' <summary>A click on a flag's box or text turns that flag over.</summary>
    Protected Overrides Sub OnMouseClick(ByVal e As MouseEventArgs)
        MyBase.OnMouseClick(e)
        Dim arrBits As List(Of Integer) = DescribedBits()
        For iIndex As Integer = 0 To arrBits.Count - 1
            If BoxRect(iIndex, arrBits.Count).Contains(e.Location) Then
                SetFlagValue(arrBits(iIndex), Not FlagValue(arrBits(iIndex)))
                Exit For
            End If
        Next
    End Sub
End Class
