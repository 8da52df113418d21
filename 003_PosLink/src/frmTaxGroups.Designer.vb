<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTaxGroups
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
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.txtDescription = New CustomControl.InputBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.treeTaxRules = New CustomControl.TriStateTreeViewEx()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.btnTaxUp = New CustomControl.fsButton()
        Me.btnTaxDown = New CustomControl.fsButton()
        Me.btnToggleMethod = New CustomControl.fsButton()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(4, 31)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(93, 19)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Tax Rule No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(103, 31)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(83, 21)
        Me.txtOffset.TabIndex = 76
        '
        'txtDescription
        '
        Me.txtDescription.BeepDisabled = False
        Me.txtDescription.DallasFilterEnabled = False
        Me.txtDescription.DecimalPlaces = 0
        Me.txtDescription.Location = New System.Drawing.Point(103, 61)
        Me.txtDescription.MaxLength = 0
        Me.txtDescription.MultiLine = False
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtDescription.PopupColour1 = System.Drawing.Color.Empty
        Me.txtDescription.PopupColour2 = System.Drawing.Color.Empty
        Me.txtDescription.PopupFontName = Nothing
        Me.txtDescription.PopupFontSize = 0!
        Me.txtDescription.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtDescription.PopupForeColour = System.Drawing.Color.Empty
        Me.txtDescription.PopupTheme = CustomControl.fsButton.Themes.ColourSwirl1
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.GeneralInputBox
        Me.txtDescription.Size = New System.Drawing.Size(370, 22)
        Me.txtDescription.SwipeCardFilterEnabled = False
        Me.txtDescription.TabIndex = 78
        Me.txtDescription.WantButton = True
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(12, 61)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(85, 20)
        Me.Label4.TabIndex = 77
        Me.Label4.Text = "Description:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'treeTaxRules
        '
        Me.treeTaxRules.ColStartPosition = 100
        Me.treeTaxRules.DrawMode = System.Windows.Forms.TreeViewDrawMode.OwnerDrawText
        Me.treeTaxRules.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.treeTaxRules.FullRowSelect = True
        Me.treeTaxRules.Location = New System.Drawing.Point(103, 89)
        Me.treeTaxRules.Name = "treeTaxRules"
        Me.treeTaxRules.Size = New System.Drawing.Size(434, 283)
        Me.treeTaxRules.TabIndex = 79
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(12, 89)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(85, 20)
        Me.Label2.TabIndex = 80
        Me.Label2.Text = "Tax Rules:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnTaxUp
        '
        Me.btnTaxUp.BeepDisabled = False
        Me.btnTaxUp.ButtonImage = My.Resources.Resources.Up
        Me.btnTaxUp.ButtonTheme = CustomControl.fsButton.Themes.None
        Me.btnTaxUp.ImagePosition = CustomControl.Theme.ImagePosition.Centre
        Me.btnTaxUp.Location = New System.Drawing.Point(543, 91)
        Me.btnTaxUp.Name = "btnTaxUp"
        Me.btnTaxUp.Size = New System.Drawing.Size(43, 38)
        Me.btnTaxUp.TabIndex = 81
        Me.btnTaxUp.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnTaxDown
        '
        Me.btnTaxDown.BeepDisabled = False
        Me.btnTaxDown.ButtonImage = My.Resources.Resources.Left
        Me.btnTaxDown.ButtonTheme = CustomControl.fsButton.Themes.None
        Me.btnTaxDown.ImagePosition = CustomControl.Theme.ImagePosition.Centre
        Me.btnTaxDown.Location = New System.Drawing.Point(543, 135)
        Me.btnTaxDown.Name = "btnTaxDown"
        Me.btnTaxDown.Size = New System.Drawing.Size(43, 38)
        Me.btnTaxDown.TabIndex = 82
        Me.btnTaxDown.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnToggleMethod
        '
        Me.btnToggleMethod.BeepDisabled = False
        Me.btnToggleMethod.ButtonImage = My.Resources.Resources.Toggle
        Me.btnToggleMethod.ButtonTheme = CustomControl.fsButton.Themes.None
        Me.btnToggleMethod.ImagePosition = CustomControl.Theme.ImagePosition.Centre
        Me.btnToggleMethod.Location = New System.Drawing.Point(543, 179)
        Me.btnToggleMethod.Name = "btnToggleMethod"
        Me.btnToggleMethod.Size = New System.Drawing.Size(43, 38)
        Me.btnToggleMethod.TabIndex = 83
        Me.btnToggleMethod.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'frmTaxGroups
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(601, 432)
        Me.Controls.Add(Me.btnToggleMethod)
        Me.Controls.Add(Me.btnTaxDown)
        Me.Controls.Add(Me.btnTaxUp)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.treeTaxRules)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmTaxGroups"
        Me.OKButtonVisible = True
        Me.Title = "Tax Rules"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.treeTaxRules, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.btnTaxUp, 0)
        Me.Controls.SetChildIndex(Me.btnTaxDown, 0)
        Me.Controls.SetChildIndex(Me.btnToggleMethod, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents treeTaxRules As CustomControl.TriStateTreeViewEx
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnTaxUp As CustomControl.fsButton
    Friend WithEvents btnTaxDown As CustomControl.fsButton
    Friend WithEvents btnToggleMethod As CustomControl.fsButton
End Class
