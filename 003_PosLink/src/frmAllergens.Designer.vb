<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAllergens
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
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtShortname = New CustomControl.InputBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtThumbURL = New CustomControl.InputBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtTooltip = New CustomControl.InputBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtIconURL = New CustomControl.InputBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.comLinkedAllergen = New CustomControl.ComboBoxEx()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Location = New System.Drawing.Point(38, 31)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(111, 22)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Offset:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(154, 31)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(83, 21)
        Me.txtOffset.TabIndex = 76
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.ClearIsBackSpace = False
        Me.txtDescription.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDescription.Location = New System.Drawing.Point(154, 57)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.smButtons
        Me.txtDescription.MaxLength = 40
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.Keyboard
        Me.txtDescription.Size = New System.Drawing.Size(475, 22)
        Me.txtDescription.TabIndex = 78
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(38, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(110, 23)
        Me.Label2.TabIndex = 77
        Me.Label2.Text = "Description:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtShortname
        '
        Me.txtShortname.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtShortname.ClearIsBackSpace = False
        Me.txtShortname.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtShortname.Location = New System.Drawing.Point(154, 113)
        Me.txtShortname.LookFeel = CustomControl.InputBox.enumLookAndFeel.smButtons
        Me.txtShortname.MaxLength = 40
        Me.txtShortname.Name = "txtShortname"
        Me.txtShortname.PopupType = CustomControl.InputBox.MaskOptions.Keyboard
        Me.txtShortname.Size = New System.Drawing.Size(335, 22)
        Me.txtShortname.TabIndex = 80
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(38, 113)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(110, 22)
        Me.Label1.TabIndex = 79
        Me.Label1.Text = "Shortname"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtThumbURL
        '
        Me.txtThumbURL.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtThumbURL.ClearIsBackSpace = False
        Me.txtThumbURL.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtThumbURL.Location = New System.Drawing.Point(154, 141)
        Me.txtThumbURL.LookFeel = CustomControl.InputBox.enumLookAndFeel.smButtons
        Me.txtThumbURL.MaxLength = 40
        Me.txtThumbURL.Name = "txtThumbURL"
        Me.txtThumbURL.PopupType = CustomControl.InputBox.MaskOptions.Keyboard
        Me.txtThumbURL.Size = New System.Drawing.Size(335, 22)
        Me.txtThumbURL.TabIndex = 82
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(38, 141)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(110, 22)
        Me.Label3.TabIndex = 81
        Me.Label3.Text = "ThumbURL"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtTooltip
        '
        Me.txtTooltip.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtTooltip.ClearIsBackSpace = False
        Me.txtTooltip.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtTooltip.Location = New System.Drawing.Point(154, 196)
        Me.txtTooltip.LookFeel = CustomControl.InputBox.enumLookAndFeel.smButtons
        Me.txtTooltip.MaxLength = 40
        Me.txtTooltip.Name = "txtTooltip"
        Me.txtTooltip.PopupType = CustomControl.InputBox.MaskOptions.Keyboard
        Me.txtTooltip.Size = New System.Drawing.Size(335, 22)
        Me.txtTooltip.TabIndex = 86
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(38, 196)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(110, 22)
        Me.Label4.TabIndex = 85
        Me.Label4.Text = "Tooltip"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtIconURL
        '
        Me.txtIconURL.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtIconURL.ClearIsBackSpace = False
        Me.txtIconURL.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtIconURL.Location = New System.Drawing.Point(154, 168)
        Me.txtIconURL.LookFeel = CustomControl.InputBox.enumLookAndFeel.smButtons
        Me.txtIconURL.MaxLength = 40
        Me.txtIconURL.Name = "txtIconURL"
        Me.txtIconURL.PopupType = CustomControl.InputBox.MaskOptions.Keyboard
        Me.txtIconURL.Size = New System.Drawing.Size(335, 22)
        Me.txtIconURL.TabIndex = 84
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(38, 168)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(110, 22)
        Me.Label5.TabIndex = 83
        Me.Label5.Text = "IconURL"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(38, 83)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(110, 23)
        Me.Label7.TabIndex = 87
        Me.Label7.Text = "Linked Allergen:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comLinkedAllergen
        '
        Me.comLinkedAllergen.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comLinkedAllergen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comLinkedAllergen.FormattingEnabled = True
        Me.comLinkedAllergen.Location = New System.Drawing.Point(154, 84)
        Me.comLinkedAllergen.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comLinkedAllergen.Name = "comLinkedAllergen"
        Me.comLinkedAllergen.Size = New System.Drawing.Size(404, 22)
        Me.comLinkedAllergen.TabIndex = 181
        '
        'frmAllergens
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(662, 273)
        Me.Controls.Add(Me.comLinkedAllergen)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtTooltip)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtIconURL)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtThumbURL)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtShortname)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmAllergens"
        Me.OKButtonVisible = True
        Me.Title = "Dietary Requirements"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.txtShortname, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.txtThumbURL, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.txtIconURL, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.txtTooltip, 0)
        Me.Controls.SetChildIndex(Me.Label7, 0)
        Me.Controls.SetChildIndex(Me.comLinkedAllergen, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtShortname As CustomControl.InputBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtThumbURL As CustomControl.InputBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtTooltip As CustomControl.InputBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtIconURL As CustomControl.InputBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents comLinkedAllergen As CustomControl.ComboBoxEx
End Class
