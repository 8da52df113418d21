<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBreakDialog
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
        Me.lblTitle = New CustomControl.LabelEx()
        Me.lblBreaktext = New CustomControl.LabelEx()
        Me.lblBreakTime = New CustomControl.LabelEx()
        Me.lblBreakValue = New CustomControl.LabelEx()
        Me.FsButton1 = New CustomControl.fsButton()
        Me.FsButton2 = New CustomControl.fsButton()
        Me.lblConfirm = New CustomControl.LabelEx()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblTitle.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblTitle.Location = New System.Drawing.Point(12, 25)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(796, 106)
        Me.lblTitle.TabIndex = 6
        Me.lblTitle.Text = "LabelEx1"
        Me.lblTitle.TextAlign = CustomControl.LabelEx.eContentAlignment.TopCenter
        '
        'lblBreaktext
        '
        Me.lblBreaktext.BackColor = System.Drawing.Color.Transparent
        Me.lblBreaktext.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblBreaktext.Location = New System.Drawing.Point(12, 137)
        Me.lblBreaktext.Name = "lblBreaktext"
        Me.lblBreaktext.Size = New System.Drawing.Size(796, 61)
        Me.lblBreaktext.TabIndex = 7
        Me.lblBreaktext.Text = "lblBreakText "
        Me.lblBreaktext.TextAlign = CustomControl.LabelEx.eContentAlignment.TopCenter
        '
        'lblBreakTime
        '
        Me.lblBreakTime.BackColor = System.Drawing.Color.Transparent
        Me.lblBreakTime.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblBreakTime.Location = New System.Drawing.Point(13, 206)
        Me.lblBreakTime.Name = "lblBreakTime"
        Me.lblBreakTime.Size = New System.Drawing.Size(796, 61)
        Me.lblBreakTime.TabIndex = 8
        Me.lblBreakTime.Text = "lblBreakTime"
        Me.lblBreakTime.TextAlign = CustomControl.LabelEx.eContentAlignment.TopCenter
        '
        'lblBreakValue
        '
        Me.lblBreakValue.BackColor = System.Drawing.Color.Transparent
        Me.lblBreakValue.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblBreakValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBreakValue.Location = New System.Drawing.Point(323, 284)
        Me.lblBreakValue.Name = "lblBreakValue"
        Me.lblBreakValue.Size = New System.Drawing.Size(176, 61)
        Me.lblBreakValue.TabIndex = 9
        Me.lblBreakValue.Text = "00:00"
        Me.lblBreakValue.TextAlign = CustomControl.LabelEx.eContentAlignment.TopCenter
        '
        'FsButton1
        '
        Me.FsButton1.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FsButton1.Location = New System.Drawing.Point(247, 284)
        Me.FsButton1.Name = "FsButton1"
        Me.FsButton1.Size = New System.Drawing.Size(75, 61)
        Me.FsButton1.TabIndex = 10
        Me.FsButton1.Text = "-"
        '
        'FsButton2
        '
        Me.FsButton2.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FsButton2.Location = New System.Drawing.Point(494, 284)
        Me.FsButton2.Name = "FsButton2"
        Me.FsButton2.Size = New System.Drawing.Size(75, 61)
        Me.FsButton2.TabIndex = 11
        Me.FsButton2.Text = "+"
        '
        'lblConfirm
        '
        Me.lblConfirm.BackColor = System.Drawing.Color.Transparent
        Me.lblConfirm.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblConfirm.Location = New System.Drawing.Point(15, 391)
        Me.lblConfirm.Name = "lblConfirm"
        Me.lblConfirm.Size = New System.Drawing.Size(796, 61)
        Me.lblConfirm.TabIndex = 12
        Me.lblConfirm.Text = "lblConfirm"
        Me.lblConfirm.TextAlign = CustomControl.LabelEx.eContentAlignment.TopCenter
        '
        'frmBreakDialog
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(823, 511)
        Me.Controls.Add(Me.lblConfirm)
        Me.Controls.Add(Me.FsButton2)
        Me.Controls.Add(Me.FsButton1)
        Me.Controls.Add(Me.lblBreakValue)
        Me.Controls.Add(Me.lblBreakTime)
        Me.Controls.Add(Me.lblBreaktext)
        Me.Controls.Add(Me.lblTitle)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmBreakDialog"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Controls.SetChildIndex(Me.lblTitle, 0)
        Me.Controls.SetChildIndex(Me.lblBreaktext, 0)
        Me.Controls.SetChildIndex(Me.lblBreakTime, 0)
        Me.Controls.SetChildIndex(Me.lblBreakValue, 0)
        Me.Controls.SetChildIndex(Me.FsButton1, 0)
        Me.Controls.SetChildIndex(Me.FsButton2, 0)
        Me.Controls.SetChildIndex(Me.lblConfirm, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblTitle As CustomControl.LabelEx
    Friend WithEvents lblBreaktext As CustomControl.LabelEx
    Friend WithEvents lblBreakTime As CustomControl.LabelEx
    Friend WithEvents lblBreakValue As CustomControl.LabelEx
    Friend WithEvents FsButton1 As CustomControl.fsButton
    Friend WithEvents FsButton2 As CustomControl.fsButton
    Friend WithEvents lblConfirm As CustomControl.LabelEx

End Class
