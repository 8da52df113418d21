<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUserText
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
        Me.txtTranslation = New CustomControl.InputBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtKey = New System.Windows.Forms.TextBox
        Me.txtOriginalText = New CustomControl.InputBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.chkLearnMode = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'txtTranslation
        '
        Me.txtTranslation.Location = New System.Drawing.Point(122, 86)
        Me.txtTranslation.Name = "txtTranslation"
        Me.txtTranslation.PopupType = CustomControl.InputBox.MaskOptions.DisplayKeyboardAllPurpose
        Me.txtTranslation.Size = New System.Drawing.Size(408, 20)
        Me.txtTranslation.TabIndex = 78
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 86)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 17)
        Me.Label2.TabIndex = 77
        Me.Label2.Text = "Translation:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 17)
        Me.Label1.TabIndex = 79
        Me.Label1.Text = "Offset:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtKey
        '
        Me.txtKey.Location = New System.Drawing.Point(122, 18)
        Me.txtKey.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtKey.Name = "txtKey"
        Me.txtKey.ReadOnly = True
        Me.txtKey.Size = New System.Drawing.Size(110, 21)
        Me.txtKey.TabIndex = 80
        '
        'txtOriginalText
        '
        Me.txtOriginalText.Location = New System.Drawing.Point(122, 60)
        Me.txtOriginalText.Name = "txtOriginalText"
        Me.txtOriginalText.PopupType = CustomControl.InputBox.MaskOptions.DisplayKeyboardAllPurpose
        Me.txtOriginalText.Size = New System.Drawing.Size(408, 20)
        Me.txtOriginalText.TabIndex = 82
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(16, 60)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 17)
        Me.Label3.TabIndex = 81
        Me.Label3.Text = "Original Text:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkLearnMode
        '
        Me.chkLearnMode.AutoSize = True
        Me.chkLearnMode.Location = New System.Drawing.Point(122, 130)
        Me.chkLearnMode.Name = "chkLearnMode"
        Me.chkLearnMode.Size = New System.Drawing.Size(127, 19)
        Me.chkLearnMode.TabIndex = 83
        Me.chkLearnMode.Text = "Learn Mode Active"
        Me.chkLearnMode.UseVisualStyleBackColor = True
        '
        'frmUserText
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(603, 222)
        Me.Controls.Add(Me.chkLearnMode)
        Me.Controls.Add(Me.txtOriginalText)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtKey)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtTranslation)
        Me.Controls.Add(Me.Label2)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmUserText"
        Me.OKButtonVisible = True
        Me.Title = "User Text"
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtTranslation, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.txtKey, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.txtOriginalText, 0)
        Me.Controls.SetChildIndex(Me.chkLearnMode, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtTranslation As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtKey As System.Windows.Forms.TextBox
    Friend WithEvents txtOriginalText As CustomControl.InputBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkLearnMode As System.Windows.Forms.CheckBox
End Class
