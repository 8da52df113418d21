<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChangePromptGroupButton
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
        Me.lblOffset = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.comButtonType = New CustomControl.ComboBoxEx()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtAdjID = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtButtonText = New CustomControl.InputBox()
        Me.txtOffset = New CustomControl.InputBox()
        Me.SuspendLayout()
        '
        'lblOffset
        '
        Me.lblOffset.BackColor = System.Drawing.Color.Transparent
        Me.lblOffset.Location = New System.Drawing.Point(8, 135)
        Me.lblOffset.Name = "lblOffset"
        Me.lblOffset.Size = New System.Drawing.Size(127, 22)
        Me.lblOffset.TabIndex = 58
        Me.lblOffset.Text = "Offset:"
        Me.lblOffset.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(6, 107)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(133, 22)
        Me.Label4.TabIndex = 52
        Me.Label4.Text = "Button Text:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comButtonType
        '
        Me.comButtonType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comButtonType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comButtonType.FormattingEnabled = True
        Me.comButtonType.Location = New System.Drawing.Point(145, 80)
        Me.comButtonType.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comButtonType.Name = "comButtonType"
        Me.comButtonType.SelectedItemData = Nothing
        Me.comButtonType.SelectedItemData2 = Nothing
        Me.comButtonType.Size = New System.Drawing.Size(229, 22)
        Me.comButtonType.TabIndex = 51
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(16, 80)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(119, 22)
        Me.Label3.TabIndex = 50
        Me.Label3.Text = "Button Type:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtAdjID
        '
        Me.txtAdjID.AcceptsReturn = True
        Me.txtAdjID.Location = New System.Drawing.Point(145, 46)
        Me.txtAdjID.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtAdjID.Name = "txtAdjID"
        Me.txtAdjID.ReadOnly = True
        Me.txtAdjID.Size = New System.Drawing.Size(102, 21)
        Me.txtAdjID.TabIndex = 49
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(12, 46)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(122, 17)
        Me.Label2.TabIndex = 46
        Me.Label2.Text = "Prompt Group No:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtButtonText
        '
        Me.txtButtonText.BeepDisabled = False
        Me.txtButtonText.DecimalPlaces = 0
        Me.txtButtonText.Location = New System.Drawing.Point(145, 107)
        Me.txtButtonText.MaxLength = 0
        Me.txtButtonText.MultiLine = False
        Me.txtButtonText.Name = "txtButtonText"
        Me.txtButtonText.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtButtonText.PopupColour1 = System.Drawing.Color.Empty
        Me.txtButtonText.PopupColour2 = System.Drawing.Color.Empty
        Me.txtButtonText.PopupFontName = Nothing
        Me.txtButtonText.PopupFontSize = 0!
        Me.txtButtonText.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtButtonText.PopupForeColour = System.Drawing.Color.Empty
        Me.txtButtonText.PopupTheme = CustomControl.fsButton.Themes.Primary
        Me.txtButtonText.PopupType = CustomControl.InputBox.MaskOptions.strInput
        Me.txtButtonText.Size = New System.Drawing.Size(469, 22)
        Me.txtButtonText.TabIndex = 104
        Me.txtButtonText.WantButton = True
        '
        'txtOffset
        '
        Me.txtOffset.BeepDisabled = False
        Me.txtOffset.DecimalPlaces = 2
        Me.txtOffset.Location = New System.Drawing.Point(145, 135)
        Me.txtOffset.MaxLength = 0
        Me.txtOffset.MultiLine = False
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtOffset.PopupColour1 = System.Drawing.Color.Empty
        Me.txtOffset.PopupColour2 = System.Drawing.Color.Empty
        Me.txtOffset.PopupFontName = Nothing
        Me.txtOffset.PopupFontSize = 0!
        Me.txtOffset.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtOffset.PopupForeColour = System.Drawing.Color.Empty
        Me.txtOffset.PopupTheme = CustomControl.fsButton.Themes.Primary
        Me.txtOffset.PopupType = CustomControl.InputBox.MaskOptions.strDec
        Me.txtOffset.Size = New System.Drawing.Size(130, 22)
        Me.txtOffset.TabIndex = 105
        Me.txtOffset.WantButton = True
        '
        'frmChangePromptGroupButton
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(629, 232)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.txtButtonText)
        Me.Controls.Add(Me.lblOffset)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.comButtonType)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtAdjID)
        Me.Controls.Add(Me.Label2)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmChangePromptGroupButton"
        Me.OKButtonVisible = True
        Me.Title = "Change Group Button"
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtAdjID, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.comButtonType, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.lblOffset, 0)
        Me.Controls.SetChildIndex(Me.txtButtonText, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblOffset As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents comButtonType As CustomControl.ComboBoxEx
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtAdjID As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtButtonText As CustomControl.InputBox
    Friend WithEvents txtOffset As CustomControl.InputBox
End Class
