Imports CustomControl

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmTaxGroupLinksBulkAdd
    Inherits frmProgramBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.comSeatingArea = New CustomControl.ComboBoxEx
        Me.Label4 = New System.Windows.Forms.Label
        Me.comTaxGroup = New CustomControl.ComboBoxEx
        Me.Label2 = New System.Windows.Forms.Label
        Me.treeTaxGroupLinks = New CustomControl.TriStateTreeViewEx
        Me.SuspendLayout()
        '
        'comSeatingArea
        '
        Me.comSeatingArea.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comSeatingArea.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comSeatingArea.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comSeatingArea.FormattingEnabled = True
        Me.comSeatingArea.Location = New System.Drawing.Point(108, 308)
        Me.comSeatingArea.Name = "comSeatingArea"
        Me.comSeatingArea.SelectedItemData = Nothing
        Me.comSeatingArea.SelectedItemData2 = Nothing
        Me.comSeatingArea.Size = New System.Drawing.Size(317, 22)
        Me.comSeatingArea.TabIndex = 92
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.Location = New System.Drawing.Point(17, 308)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(85, 22)
        Me.Label4.TabIndex = 91
        Me.Label4.Text = "Seating Area:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comTaxGroup
        '
        Me.comTaxGroup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comTaxGroup.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTaxGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTaxGroup.FormattingEnabled = True
        Me.comTaxGroup.Location = New System.Drawing.Point(108, 336)
        Me.comTaxGroup.Name = "comTaxGroup"
        Me.comTaxGroup.SelectedItemData = Nothing
        Me.comTaxGroup.SelectedItemData2 = Nothing
        Me.comTaxGroup.Size = New System.Drawing.Size(317, 22)
        Me.comTaxGroup.TabIndex = 94
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.Location = New System.Drawing.Point(17, 336)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(85, 22)
        Me.Label2.TabIndex = 93
        Me.Label2.Text = "Tax Group:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'treeTaxGroupLinks
        '
        Me.treeTaxGroupLinks.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.treeTaxGroupLinks.ColStartPosition = 100
        Me.treeTaxGroupLinks.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawText
        Me.treeTaxGroupLinks.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.treeTaxGroupLinks.FullRowSelect = True
        Me.treeTaxGroupLinks.Location = New System.Drawing.Point(12, 47)
        Me.treeTaxGroupLinks.Name = "treeTaxGroupLinks"
        Me.treeTaxGroupLinks.Size = New System.Drawing.Size(413, 248)
        Me.treeTaxGroupLinks.TabIndex = 95
        '
        'frmTaxGroupLinksBulkAdd
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(440, 409)
        Me.Controls.Add(Me.treeTaxGroupLinks)
        Me.Controls.Add(Me.comTaxGroup)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.comSeatingArea)
        Me.Controls.Add(Me.Label4)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmTaxGroupLinksBulkAdd"
        Me.OKButtonVisible = True
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Title = "Tax Group Link"
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.comSeatingArea, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.comTaxGroup, 0)
        Me.Controls.SetChildIndex(Me.treeTaxGroupLinks, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents comSeatingArea As CustomControl.ComboBoxEx
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents comTaxGroup As CustomControl.ComboBoxEx
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents treeTaxGroupLinks As CustomControl.TriStateTreeViewEx
End Class
