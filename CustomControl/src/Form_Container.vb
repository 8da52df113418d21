''' <summary>
''' A framed window that shows another form inside it as a dialog: the inner form keeps its own
''' controls and buttons, and when it closes the container closes with the inner form's result.
''' </summary>
Public Class Form_Container
    Inherits Form

    Private WithEvents m_objInner As Form

    Public Sub New(ByVal objInner As Form)
        m_objInner = objInner
        Me.Text = objInner.Text
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        objInner.TopLevel = False
        objInner.FormBorderStyle = FormBorderStyle.None
        objInner.Location = Point.Empty
        Me.ClientSize = objInner.Size
        Me.Controls.Add(objInner)
    End Sub

    Protected Overrides Sub OnShown(ByVal e As EventArgs)
        MyBase.OnShown(e)
        m_objInner.Show()
        m_objInner.Focus()
    End Sub

    Private Sub m_objInner_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles m_objInner.FormClosed
        Me.DialogResult = m_objInner.DialogResult
        Me.Close()
    End Sub

    Private Sub m_objInner_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles m_objInner.VisibleChanged
        ' The inner form is not modal here, so it hides itself rather than closing: close with it.
        If Not m_objInner.Visible AndAlso Me.Visible Then
            Me.DialogResult = If(m_objInner.DialogResult = DialogResult.None, DialogResult.Cancel, m_objInner.DialogResult)
        End If
    End Sub

End Class
