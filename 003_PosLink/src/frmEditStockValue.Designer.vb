<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditStockValue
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
        Me.lblSKCount = New System.Windows.Forms.Label()
        Me.txtSKCount = New CustomControl.InputBox()
        Me.lblRUCount = New System.Windows.Forms.Label()
        Me.txtRUCount = New CustomControl.InputBox()
        Me.SuspendLayout()
        '
        'lblSKCount
        '
        Me.lblSKCount.BackColor = System.Drawing.Color.Transparent
        Me.lblSKCount.Location = New System.Drawing.Point(12, 70)
        Me.lblSKCount.Name = "lblSKCount"
        Me.lblSKCount.Size = New System.Drawing.Size(150, 22)
        Me.lblSKCount.Text = "Stock Units:"
        Me.lblSKCount.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSKCount
        '
        Me.txtSKCount.DecimalPlaces = 2
        Me.txtSKCount.Location = New System.Drawing.Point(170, 70)
        Me.txtSKCount.Name = "txtSKCount"
        Me.txtSKCount.PopupType = CustomControl.InputBox.MaskOptions.NumericPopup
        Me.txtSKCount.Size = New System.Drawing.Size(200, 22)
        '
        'lblRUCount
        '
        Me.lblRUCount.BackColor = System.Drawing.Color.Transparent
        Me.lblRUCount.Location = New System.Drawing.Point(12, 104)
        Me.lblRUCount.Name = "lblRUCount"
        Me.lblRUCount.Size = New System.Drawing.Size(150, 22)
        Me.lblRUCount.Text = "Retail Units:"
        Me.lblRUCount.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtRUCount
        '
        Me.txtRUCount.DecimalPlaces = 2
        Me.txtRUCount.Location = New System.Drawing.Point(170, 104)
        Me.txtRUCount.Name = "txtRUCount"
        Me.txtRUCount.PopupType = CustomControl.InputBox.MaskOptions.NumericPopup
        Me.txtRUCount.Size = New System.Drawing.Size(200, 22)
        '
        'frmEditStockValue
        '
        Me.ClientSize = New System.Drawing.Size(420, 200)
        Me.Controls.Add(Me.lblSKCount)
        Me.Controls.Add(Me.txtSKCount)
        Me.Controls.Add(Me.lblRUCount)
        Me.Controls.Add(Me.txtRUCount)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmEditStockValue"
        Me.Title = "Enter Count"
        Me.Controls.SetChildIndex(Me.lblSKCount, 0)
        Me.Controls.SetChildIndex(Me.txtSKCount, 0)
        Me.Controls.SetChildIndex(Me.lblRUCount, 0)
        Me.Controls.SetChildIndex(Me.txtRUCount, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblSKCount As System.Windows.Forms.Label
    Friend WithEvents txtSKCount As CustomControl.InputBox
    Friend WithEvents lblRUCount As System.Windows.Forms.Label
    Friend WithEvents txtRUCount As CustomControl.InputBox
End Class
