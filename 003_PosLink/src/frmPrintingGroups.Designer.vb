<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrintingGroups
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
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.txtDescription = New CustomControl.InputBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.FlagsControl1 = New CustomControl.FlagsControl()
        Me.txtJournalText = New CustomControl.InputBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.btnStatusColour = New CustomControl.ColorPicker()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.KPFlags = New CustomControl.FlagsControl()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.KVFlags = New CustomControl.FlagsControl()
        Me.comResStatus = New CustomControl.ComboBoxEx2()
        Me.txtPrintOrder = New CustomControl.InputBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.comKVTicketType = New CustomControl.ComboBoxEx2()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(38, 31)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(110, 19)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Print Group No:"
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
        Me.txtDescription.Location = New System.Drawing.Point(154, 58)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.CUStyle
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.NormalText
        Me.txtDescription.Size = New System.Drawing.Size(329, 28)
        Me.txtDescription.TabIndex = 78
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(38, 58)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(110, 28)
        Me.Label2.TabIndex = 77
        Me.Label2.Text = "Description"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'FlagsControl1
        '
        Me.FlagsControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FlagsControl1.Flag = 0
        Me.FlagsControl1.Location = New System.Drawing.Point(6, 6)
        Me.FlagsControl1.Name = "FlagsControl1"
        Me.FlagsControl1.SingleColMode = False
        Me.FlagsControl1.Size = New System.Drawing.Size(561, 230)
        Me.FlagsControl1.TabIndex = 79
        '
        'txtJournalText
        '
        Me.txtJournalText.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtJournalText.ClearIsBackSpace = False
        Me.txtJournalText.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtJournalText.Location = New System.Drawing.Point(154, 89)
        Me.txtJournalText.LookFeel = CustomControl.InputBox.enumLookAndFeel.CUStyle
        Me.txtJournalText.Name = "txtJournalText"
        Me.txtJournalText.PopupType = CustomControl.InputBox.MaskOptions.NormalText
        Me.txtJournalText.Size = New System.Drawing.Size(329, 24)
        Me.txtJournalText.TabIndex = 81
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(38, 89)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(110, 24)
        Me.Label3.TabIndex = 80
        Me.Label3.Text = "Journal Text:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label44
        '
        Me.Label44.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label44.Location = New System.Drawing.Point(38, 119)
        Me.Label44.Name = "Label44"
        Me.Label44.Size = New System.Drawing.Size(110, 28)
        Me.Label44.TabIndex = 83
        Me.Label44.Text = "Status Colour:"
        Me.Label44.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnStatusColour
        '
        Me.btnStatusColour.Location = New System.Drawing.Point(154, 119)
        Me.btnStatusColour.Name = "btnStatusColour"
        Me.btnStatusColour.Size = New System.Drawing.Size(40, 28)
        Me.btnStatusColour.TabIndex = 82
        Me.btnStatusColour.TextDisplayed = False
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(38, 150)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(110, 28)
        Me.Label1.TabIndex = 84
        Me.Label1.Text = "Table Status:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(26, 265)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(580, 270)
        Me.TabControl1.TabIndex = 86
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.FlagsControl1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3, 3, 3, 3)
        Me.TabPage1.Size = New System.Drawing.Size(572, 242)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Flags 1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.KPFlags)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3, 3, 3, 3)
        Me.TabPage2.Size = New System.Drawing.Size(572, 287)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "KP Flags"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'KPFlags
        '
        Me.KPFlags.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.KPFlags.Flag = 0
        Me.KPFlags.Location = New System.Drawing.Point(6, 6)
        Me.KPFlags.Name = "KPFlags"
        Me.KPFlags.SingleColMode = False
        Me.KPFlags.Size = New System.Drawing.Size(561, 275)
        Me.KPFlags.TabIndex = 80
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.KVFlags)
        Me.TabPage3.Location = New System.Drawing.Point(4, 24)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(572, 287)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "KV Flags"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'KVFlags
        '
        Me.KVFlags.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.KVFlags.Flag = 0
        Me.KVFlags.Location = New System.Drawing.Point(6, 6)
        Me.KVFlags.Name = "KVFlags"
        Me.KVFlags.SingleColMode = False
        Me.KVFlags.Size = New System.Drawing.Size(561, 275)
        Me.KVFlags.TabIndex = 81
        '
        'comResStatus
        '
        Me.comResStatus.BackgroundColour = System.Drawing.Color.White
        Me.comResStatus.BeepDisabled = False
        Me.comResStatus.ButtonColour = System.Drawing.Color.Empty
        Me.comResStatus.ButtonTextColour = System.Drawing.Color.Empty
        Me.comResStatus.ButtonTheme = CustomControl.fsButton.Themes.None
        Me.comResStatus.Location = New System.Drawing.Point(154, 150)
        Me.comResStatus.MaxDropItems = 10
        Me.comResStatus.Name = "comResStatus"
        Me.comResStatus.SelectedIndex = 0
        Me.comResStatus.SelectedItem = Nothing
        Me.comResStatus.SingleClickSelection = True
        Me.comResStatus.Size = New System.Drawing.Size(328, 28)
        Me.comResStatus.TabIndex = 87
        Me.comResStatus.Text = "ComboBoxEx21"
        '
        'txtPrintOrder
        '
        Me.txtPrintOrder.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtPrintOrder.ClearIsBackSpace = False
        Me.txtPrintOrder.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtPrintOrder.Location = New System.Drawing.Point(154, 184)
        Me.txtPrintOrder.LookFeel = CustomControl.InputBox.enumLookAndFeel.CUStyle
        Me.txtPrintOrder.MaxLength = 2
        Me.txtPrintOrder.Name = "txtPrintOrder"
        Me.txtPrintOrder.PopupType = CustomControl.InputBox.MaskOptions.NumericOnly
        Me.txtPrintOrder.Size = New System.Drawing.Size(109, 24)
        Me.txtPrintOrder.TabIndex = 89
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(38, 184)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(110, 24)
        Me.Label4.TabIndex = 88
        Me.Label4.Text = "Print Order:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comKVTicketType
        '
        Me.comKVTicketType.BackgroundColour = System.Drawing.Color.White
        Me.comKVTicketType.BeepDisabled = False
        Me.comKVTicketType.ButtonColour = System.Drawing.Color.Empty
        Me.comKVTicketType.ButtonTextColour = System.Drawing.Color.Empty
        Me.comKVTicketType.ButtonTheme = CustomControl.fsButton.Themes.None
        Me.comKVTicketType.Location = New System.Drawing.Point(154, 214)
        Me.comKVTicketType.MaxDropItems = 10
        Me.comKVTicketType.Name = "comKVTicketType"
        Me.comKVTicketType.SelectedIndex = 0
        Me.comKVTicketType.SelectedItem = Nothing
        Me.comKVTicketType.SingleClickSelection = True
        Me.comKVTicketType.Size = New System.Drawing.Size(328, 28)
        Me.comKVTicketType.TabIndex = 91
        Me.comKVTicketType.Text = "ComboBoxEx21"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(38, 214)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(110, 28)
        Me.Label5.TabIndex = 90
        Me.Label5.Text = "KV Ticket Type:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmPrintingGroups
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(622, 583)
        Me.Controls.Add(Me.comKVTicketType)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtPrintOrder)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.comResStatus)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label44)
        Me.Controls.Add(Me.btnStatusColour)
        Me.Controls.Add(Me.txtJournalText)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2, 2, 2, 2)
        Me.Name = "frmPrintingGroups"
        Me.OKButtonVisible = True
        Me.Title = "Printing Groups"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.Controls.SetChildIndex(Me.txtJournalText, 0)
        Me.Controls.SetChildIndex(Me.btnStatusColour, 0)
        Me.Controls.SetChildIndex(Me.Label44, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.Controls.SetChildIndex(Me.comResStatus, 0)
        Me.Controls.SetChildIndex(Me.Label4, 0)
        Me.Controls.SetChildIndex(Me.txtPrintOrder, 0)
        Me.Controls.SetChildIndex(Me.Label5, 0)
        Me.Controls.SetChildIndex(Me.comKVTicketType, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents FlagsControl1 As CustomControl.FlagsControl
    Friend WithEvents txtJournalText As CustomControl.InputBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents btnStatusColour As CustomControl.ColorPicker
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents KPFlags As CustomControl.FlagsControl
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents KVFlags As CustomControl.FlagsControl
    Friend WithEvents comResStatus As CustomControl.ComboBoxEx2
    Friend WithEvents txtPrintOrder As CustomControl.InputBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents comKVTicketType As CustomControl.ComboBoxEx2
    Friend WithEvents Label5 As System.Windows.Forms.Label
End Class
