Imports CustomControl
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSplitBillBySeat
    Inherits frmPopupBase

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSplitBillBySeat))
        Me.btnRight = New CustomControl.fsButton()
        Me.btnLeft = New CustomControl.fsButton()
        Me.SuspendLayout()
        '
        'btnRight
        '
        Me.btnRight.BackColor = System.Drawing.Color.Transparent
        Me.btnRight.ButtonImage = CType(resources.GetObject("btnRight.ButtonImage"), System.Drawing.Bitmap)
        Me.btnRight.ButtonTheme = CustomControl.fsButton.Themes.NavigationKey
        Me.btnRight.Location = New System.Drawing.Point(605, 454)
        Me.btnRight.Name = "btnRight"
        Me.btnRight.Size = New System.Drawing.Size(67, 58)
        Me.btnRight.TabIndex = 5
        Me.btnRight.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnLeft
        '
        Me.btnLeft.BackColor = System.Drawing.Color.Transparent
        Me.btnLeft.ButtonImage = CType(resources.GetObject("btnLeft.ButtonImage"), System.Drawing.Bitmap)
        Me.btnLeft.ButtonTheme = CustomControl.fsButton.Themes.NavigationKey
        Me.btnLeft.Location = New System.Drawing.Point(504, 454)
        Me.btnLeft.Name = "btnLeft"
        Me.btnLeft.Size = New System.Drawing.Size(67, 58)
        Me.btnLeft.TabIndex = 6
        Me.btnLeft.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'frmSplitBillBySeat
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(12.0!, 24.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(687, 568)
        Me.Controls.Add(Me.btnLeft)
        Me.Controls.Add(Me.btnRight)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Black
        Me.Margin = New System.Windows.Forms.Padding(6, 5, 6, 5)
        Me.Name = "frmSplitBillBySeat"
        Me.Text = "Split Bill By Seat"
        Me.Title = "Split Bill By Seat"
        Me.WantAddNewButton = True
        Me.WantPrintButton = True
        Me.Controls.SetChildIndex(Me.btnRight, 0)
        Me.Controls.SetChildIndex(Me.btnLeft, 0)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnRight As CustomControl.fsButton
    Friend WithEvents btnLeft As CustomControl.fsButton
End Class
