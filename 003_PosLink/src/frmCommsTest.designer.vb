<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCommsTest
    Inherits PosLink.frmPopupBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.comTills = New CustomControl.ComboBoxEx2
        Me.ListView1 = New System.Windows.Forms.ListView
        Me.btnStart = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'comTills
        '
        Me.comTills.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comTills.BackgroundColour = System.Drawing.Color.White
        Me.comTills.BeepDisabled = False
        Me.comTills.ButtonColour = System.Drawing.Color.Empty
        Me.comTills.ButtonTextColour = System.Drawing.Color.Empty
        Me.comTills.ButtonTheme = CustomControl.fsButton.Themes.DefaultTheme
        Me.comTills.Location = New System.Drawing.Point(12, 51)
        Me.comTills.MaxDropItems = 10
        Me.comTills.Name = "comTills"
        Me.comTills.SelectedIndex = 0
        Me.comTills.SelectedItem = Nothing
        Me.comTills.Size = New System.Drawing.Size(488, 37)
        Me.comTills.TabIndex = 8
        '
        'ListView1
        '
        Me.ListView1.Anchor = CType(((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.ListView1.Location = New System.Drawing.Point(12, 94)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(537, 359)
        Me.ListView1.TabIndex = 7
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'btnStart
        '
        Me.btnStart.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnStart.Location = New System.Drawing.Point(501, 51)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(48, 37)
        Me.btnStart.TabIndex = 6
        Me.btnStart.Text = "Go"
        '
        'frmCommsTest
        '
        Me.ClientSize = New System.Drawing.Size(561, 511)
        Me.Controls.Add(Me.comTills)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.btnStart)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmCommsTest"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "Comms Test"
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.btnStart, 0)
        Me.Controls.SetChildIndex(Me.ListView1, 0)
        Me.Controls.SetChildIndex(Me.comTills, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents comTills As CustomControl.ComboBoxEx2
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents btnStart As System.Windows.Forms.Button
End Class
