<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetPLUStockQtySet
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
        Me.UpDownEx1 = New CustomControl.UpDownEx()
        Me.lblControl1 = New CustomControl.LabelEx()
        Me.lblControl2 = New CustomControl.LabelEx()
        Me.SuspendLayout()
        '
        'UpDownEx1
        '
        Me.UpDownEx1.BackgroundColour = System.Drawing.Color.White
        Me.UpDownEx1.BeepDisabled = False
        Me.UpDownEx1.ButtonColour = System.Drawing.Color.Empty
        Me.UpDownEx1.ButtonPosition = CustomControl.UpDownEx.eButtonPos.Right
        Me.UpDownEx1.ButtonTextColour = System.Drawing.Color.Empty
        Me.UpDownEx1.ButtonTheme = CustomControl.fsButton.Themes.Standard
        Me.UpDownEx1.Font = New System.Drawing.Font("Microsoft Sans Serif", 26.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UpDownEx1.Location = New System.Drawing.Point(203, 67)
        Me.UpDownEx1.MaxDropItems = 10
        Me.UpDownEx1.Name = "UpDownEx1"
        Me.UpDownEx1.Size = New System.Drawing.Size(134, 204)
        Me.UpDownEx1.TabIndex = 6
        Me.UpDownEx1.Text = "UpDownEx1"
        Me.UpDownEx1.Value = 0
        '
        'lblControl1
        '
        Me.lblControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblControl1.BackColor = System.Drawing.Color.Transparent
        Me.lblControl1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblControl1.Location = New System.Drawing.Point(14, 291)
        Me.lblControl1.Name = "lblControl1"
        Me.lblControl1.Size = New System.Drawing.Size(514, 23)
        Me.lblControl1.TabIndex = 7
        Me.lblControl1.Text = "LabelEx1"
        Me.lblControl1.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleCenter
        '
        'lblControl2
        '
        Me.lblControl2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblControl2.BackColor = System.Drawing.Color.Transparent
        Me.lblControl2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblControl2.Location = New System.Drawing.Point(14, 320)
        Me.lblControl2.Name = "lblControl2"
        Me.lblControl2.Size = New System.Drawing.Size(514, 23)
        Me.lblControl2.TabIndex = 8
        Me.lblControl2.Text = "LabelEx2"
        Me.lblControl2.TextAlign = CustomControl.LabelEx.eContentAlignment.MiddleCenter
        '
        'frmSetPLUStockQtySet
        '
        Me.ClientSize = New System.Drawing.Size(542, 416)
        Me.Controls.Add(Me.lblControl2)
        Me.Controls.Add(Me.lblControl1)
        Me.Controls.Add(Me.UpDownEx1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmSetPLUStockQtySet"
        Me.Controls.SetChildIndex(Me.UpDownEx1, 0)
        Me.Controls.SetChildIndex(Me.lblControl1, 0)
        Me.Controls.SetChildIndex(Me.lblControl2, 0)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents UpDownEx1 As CustomControl.UpDownEx
    Friend WithEvents lblControl1 As CustomControl.LabelEx
    Friend WithEvents lblControl2 As CustomControl.LabelEx
End Class
