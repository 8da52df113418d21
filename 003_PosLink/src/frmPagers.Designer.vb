<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPagers
    Inherits frmProgramBase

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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.comPagerType = New CustomControl.ComboBoxEx()
        Me.txtPagerID = New CustomControl.InputBox()
        Me.txtDescription = New CustomControl.InputBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(27, 133)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(204, 24)
        Me.Label1.TabIndex = 110
        Me.Label1.Text = "Pager ID:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(27, 101)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(204, 24)
        Me.Label2.TabIndex = 109
        Me.Label2.Text = "Pager Type:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Location = New System.Drawing.Point(27, 71)
        Me.Label7.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(204, 24)
        Me.Label7.TabIndex = 108
        Me.Label7.Text = "Description:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(239, 40)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(4, 2, 4, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(106, 24)
        Me.txtOffset.TabIndex = 107
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(30, 40)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(202, 23)
        Me.Label6.TabIndex = 106
        Me.Label6.Text = "Pager No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comPagerType
        '
        Me.comPagerType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPagerType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPagerType.FormattingEnabled = True
        Me.comPagerType.Location = New System.Drawing.Point(238, 100)
        Me.comPagerType.Name = "comPagerType"
        Me.comPagerType.Size = New System.Drawing.Size(202, 25)
        Me.comPagerType.TabIndex = 111
        '
        'txtPagerID
        '
        Me.txtPagerID.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtPagerID.Location = New System.Drawing.Point(238, 131)
        Me.txtPagerID.LookFeel = CustomControl.InputBox.enumLookAndFeel.Flat
        Me.txtPagerID.Name = "txtPagerID"
        Me.txtPagerID.PopupType = CustomControl.InputBox.MaskOptions.NUMERIC
        Me.txtPagerID.Size = New System.Drawing.Size(169, 25)
        Me.txtPagerID.TabIndex = 112
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.Location = New System.Drawing.Point(238, 70)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Flat
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.UPPERCASE
        Me.txtDescription.Size = New System.Drawing.Size(306, 25)
        Me.txtDescription.TabIndex = 113
        '
        'frmPagers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 18.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(742, 248)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.txtPagerID)
        Me.Controls.Add(Me.comPagerType)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Name = "frmPagers"
        Me.OKButtonVisible = True
        Me.Title = "Pagers"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.comPagerType, 0)
        Me.Controls.SetChildIndex(Me.txtPagerID, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents comPagerType As CustomControl.ComboBoxEx
    Friend WithEvents txtPagerID As CustomControl.InputBox
    Friend WithEvents txtDescription As CustomControl.InputBox
End Class
