<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTaxGroupLinksAdd
    Inherits PosLink.frmProgramBase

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
        Me.comSeatingArea = New CustomControl.ComboBoxEx
        Me.Label4 = New System.Windows.Forms.Label
        Me.comTaxGroup = New CustomControl.ComboBoxEx
        Me.Label2 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'comSeatingArea
        '
        Me.comSeatingArea.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comSeatingArea.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comSeatingArea.FormattingEnabled = True
        Me.comSeatingArea.Location = New System.Drawing.Point(172, 51)
        Me.comSeatingArea.Name = "comSeatingArea"
        Me.comSeatingArea.Size = New System.Drawing.Size(255, 22)
        Me.comSeatingArea.TabIndex = 92
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(26, 51)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(140, 22)
        Me.Label4.TabIndex = 91
        Me.Label4.Text = "Seating Area:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comTaxGroup
        '
        Me.comTaxGroup.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTaxGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTaxGroup.FormattingEnabled = True
        Me.comTaxGroup.Location = New System.Drawing.Point(172, 79)
        Me.comTaxGroup.Name = "comTaxGroup"
        Me.comTaxGroup.Size = New System.Drawing.Size(255, 22)
        Me.comTaxGroup.TabIndex = 94
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(26, 79)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(140, 22)
        Me.Label2.TabIndex = 93
        Me.Label2.Text = "Tax Group:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmTaxGroupLinksAdd
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(449, 176)
        Me.Controls.Add(Me.comTaxGroup)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.comSeatingArea)
        Me.Controls.Add(Me.Label4)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Name = "frmTaxGroupLinksAdd"
        Me.OKButtonVisible = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Title = "Tax Group Link"
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.comSeatingArea, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.comTaxGroup, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents comSeatingArea As CustomControl.ComboBoxEx
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents comTaxGroup As CustomControl.ComboBoxEx
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
