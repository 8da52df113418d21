<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSeatingAreas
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
        Me.components = New System.ComponentModel.Container
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtOffset = New System.Windows.Forms.TextBox
        Me.txtDescription = New CustomControl.InputBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.comQuickServiceKeyboard = New CustomControl.ComboBoxEx
        Me.Label8 = New System.Windows.Forms.Label
        Me.comMainKeyboard = New CustomControl.ComboBoxEx
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtResCode = New CustomControl.InputBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.chkAdjustPreviousPrices = New System.Windows.Forms.CheckBox
        Me.comPriceLevel = New CustomControl.ComboBoxEx
        Me.Label12 = New System.Windows.Forms.Label
        Me.btnAddRange = New CustomControl.fsButton
        Me.Label3 = New System.Windows.Forms.Label
        Me.lstTableRanges = New CustomControl.ListBoxEx(Me.components)
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.comTransactionPrinter = New CustomControl.ComboBoxEx
        Me.Label5 = New System.Windows.Forms.Label
        Me.comTransactionPrint = New CustomControl.ComboBoxEx
        Me.Label4 = New System.Windows.Forms.Label
        Me.Flags1 = New CustomControl.FlagsControl
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.btnEditDefaultKeyboard = New CustomControl.fsButton
        Me.lstDefaultKeyboards = New System.Windows.Forms.ListView
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.Flags2 = New CustomControl.FlagsControl
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(61, 40)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(111, 19)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Seating Area No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(177, 40)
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
        Me.txtDescription.Location = New System.Drawing.Point(177, 76)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopUpTitle = ""
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.MO_STRING
        Me.txtDescription.Size = New System.Drawing.Size(329, 22)
        Me.txtDescription.TabIndex = 78
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(87, 76)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(85, 20)
        Me.Label2.TabIndex = 77
        Me.Label2.Text = "Description"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(12, 114)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(697, 389)
        Me.TabControl1.TabIndex = 87
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.comQuickServiceKeyboard)
        Me.TabPage1.Controls.Add(Me.Label8)
        Me.TabPage1.Controls.Add(Me.comMainKeyboard)
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.txtResCode)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.chkAdjustPreviousPrices)
        Me.TabPage1.Controls.Add(Me.comPriceLevel)
        Me.TabPage1.Controls.Add(Me.Label12)
        Me.TabPage1.Controls.Add(Me.btnAddRange)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.lstTableRanges)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(689, 361)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "General"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'comQuickServiceKeyboard
        '
        Me.comQuickServiceKeyboard.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comQuickServiceKeyboard.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comQuickServiceKeyboard.FormattingEnabled = True
        Me.comQuickServiceKeyboard.Location = New System.Drawing.Point(173, 220)
        Me.comQuickServiceKeyboard.Name = "comQuickServiceKeyboard"
        Me.comQuickServiceKeyboard.Size = New System.Drawing.Size(233, 22)
        Me.comQuickServiceKeyboard.TabIndex = 98
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(6, 221)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(161, 21)
        Me.Label8.TabIndex = 97
        Me.Label8.Text = "QuickService Keyboard:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comMainKeyboard
        '
        Me.comMainKeyboard.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comMainKeyboard.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comMainKeyboard.FormattingEnabled = True
        Me.comMainKeyboard.Location = New System.Drawing.Point(174, 192)
        Me.comMainKeyboard.Name = "comMainKeyboard"
        Me.comMainKeyboard.Size = New System.Drawing.Size(233, 22)
        Me.comMainKeyboard.TabIndex = 96
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(6, 193)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(161, 21)
        Me.Label7.TabIndex = 95
        Me.Label7.Text = "Main Keyboard:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtResCode
        '
        Me.txtResCode.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtResCode.ClearIsBackSpace = False
        Me.txtResCode.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtResCode.Location = New System.Drawing.Point(174, 254)
        Me.txtResCode.LookFeel = CustomControl.InputBox.enumLookAndFeel.Normal
        Me.txtResCode.Name = "txtResCode"
        Me.txtResCode.PopUpTitle = ""
        Me.txtResCode.PopupType = CustomControl.InputBox.MaskOptions.MO_STRING
        Me.txtResCode.Size = New System.Drawing.Size(232, 22)
        Me.txtResCode.TabIndex = 94
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(6, 254)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(161, 20)
        Me.Label1.TabIndex = 93
        Me.Label1.Text = "Reservation Area:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chkAdjustPreviousPrices
        '
        Me.chkAdjustPreviousPrices.AutoSize = True
        Me.chkAdjustPreviousPrices.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAdjustPreviousPrices.Location = New System.Drawing.Point(412, 164)
        Me.chkAdjustPreviousPrices.Name = "chkAdjustPreviousPrices"
        Me.chkAdjustPreviousPrices.Size = New System.Drawing.Size(146, 19)
        Me.chkAdjustPreviousPrices.TabIndex = 92
        Me.chkAdjustPreviousPrices.Text = "Adjust Previous Prices"
        Me.chkAdjustPreviousPrices.UseVisualStyleBackColor = True
        '
        'comPriceLevel
        '
        Me.comPriceLevel.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPriceLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPriceLevel.FormattingEnabled = True
        Me.comPriceLevel.Location = New System.Drawing.Point(173, 164)
        Me.comPriceLevel.Name = "comPriceLevel"
        Me.comPriceLevel.Size = New System.Drawing.Size(233, 22)
        Me.comPriceLevel.TabIndex = 91
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(6, 165)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(161, 21)
        Me.Label12.TabIndex = 90
        Me.Label12.Text = "Price Level:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnAddRange
        '
        Me.btnAddRange.BackColor = System.Drawing.Color.Transparent
        Me.btnAddRange.ButtonTheme = CustomControl.fsButton.Themes.BtnGreen
        Me.btnAddRange.Location = New System.Drawing.Point(173, 130)
        Me.btnAddRange.Name = "btnAddRange"
        Me.btnAddRange.Size = New System.Drawing.Size(99, 28)
        Me.btnAddRange.TabIndex = 89
        Me.btnAddRange.Text = "Add"
        Me.btnAddRange.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(6, 30)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(161, 20)
        Me.Label3.TabIndex = 88
        Me.Label3.Text = "Table Ranges"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lstTableRanges
        '
        Me.lstTableRanges.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstTableRanges.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable
        Me.lstTableRanges.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstTableRanges.FormattingEnabled = True
        Me.lstTableRanges.HilightForeColour = System.Drawing.Color.White
        Me.lstTableRanges.LinePadding = 0
        Me.lstTableRanges.Location = New System.Drawing.Point(173, 30)
        Me.lstTableRanges.MultiSelectMode = False
        Me.lstTableRanges.Name = "lstTableRanges"
        Me.lstTableRanges.SelectedItemData = Nothing
        Me.lstTableRanges.Size = New System.Drawing.Size(329, 94)
        Me.lstTableRanges.TabIndex = 87
        Me.lstTableRanges.ThemeColour = System.Drawing.Color.Empty
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.comTransactionPrinter)
        Me.TabPage2.Controls.Add(Me.Label5)
        Me.TabPage2.Controls.Add(Me.comTransactionPrint)
        Me.TabPage2.Controls.Add(Me.Label4)
        Me.TabPage2.Controls.Add(Me.Flags1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(689, 361)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Flags1"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'comTransactionPrinter
        '
        Me.comTransactionPrinter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.comTransactionPrinter.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTransactionPrinter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTransactionPrinter.FormattingEnabled = True
        Me.comTransactionPrinter.Location = New System.Drawing.Point(134, 333)
        Me.comTransactionPrinter.Name = "comTransactionPrinter"
        Me.comTransactionPrinter.Size = New System.Drawing.Size(233, 22)
        Me.comTransactionPrinter.TabIndex = 98
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(9, 334)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(119, 21)
        Me.Label5.TabIndex = 97
        Me.Label5.Text = "Transaction Printer:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comTransactionPrint
        '
        Me.comTransactionPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.comTransactionPrint.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comTransactionPrint.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comTransactionPrint.FormattingEnabled = True
        Me.comTransactionPrint.Location = New System.Drawing.Point(134, 305)
        Me.comTransactionPrint.Name = "comTransactionPrint"
        Me.comTransactionPrint.Size = New System.Drawing.Size(233, 22)
        Me.comTransactionPrint.TabIndex = 96
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(9, 306)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(119, 21)
        Me.Label4.TabIndex = 95
        Me.Label4.Text = "Transaction Print:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Flags1
        '
        Me.Flags1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Flags1.Flag = CType(0, Long)
        Me.Flags1.Location = New System.Drawing.Point(9, 9)
        Me.Flags1.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Flags1.Name = "Flags1"
        Me.Flags1.SingleColMode = False
        Me.Flags1.Size = New System.Drawing.Size(675, 284)
        Me.Flags1.TabIndex = 94
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.btnEditDefaultKeyboard)
        Me.TabPage3.Controls.Add(Me.lstDefaultKeyboards)
        Me.TabPage3.Location = New System.Drawing.Point(4, 24)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(689, 361)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Default Keyboards"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'btnEditDefaultKeyboard
        '
        Me.btnEditDefaultKeyboard.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEditDefaultKeyboard.BackColor = System.Drawing.Color.Transparent
        Me.btnEditDefaultKeyboard.ButtonTheme = CustomControl.fsButton.Themes.BtnGreen
        Me.btnEditDefaultKeyboard.Location = New System.Drawing.Point(587, 318)
        Me.btnEditDefaultKeyboard.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnEditDefaultKeyboard.Name = "btnEditDefaultKeyboard"
        Me.btnEditDefaultKeyboard.Size = New System.Drawing.Size(86, 30)
        Me.btnEditDefaultKeyboard.TabIndex = 86
        Me.btnEditDefaultKeyboard.Text = "Edit"
        Me.btnEditDefaultKeyboard.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'lstDefaultKeyboards
        '
        Me.lstDefaultKeyboards.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstDefaultKeyboards.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstDefaultKeyboards.FullRowSelect = True
        Me.lstDefaultKeyboards.HideSelection = False
        Me.lstDefaultKeyboards.Location = New System.Drawing.Point(12, 12)
        Me.lstDefaultKeyboards.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lstDefaultKeyboards.MultiSelect = False
        Me.lstDefaultKeyboards.Name = "lstDefaultKeyboards"
        Me.lstDefaultKeyboards.Size = New System.Drawing.Size(661, 295)
        Me.lstDefaultKeyboards.TabIndex = 80
        Me.lstDefaultKeyboards.UseCompatibleStateImageBehavior = False
        Me.lstDefaultKeyboards.View = System.Windows.Forms.View.Details
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.Flags2)
        Me.TabPage4.Location = New System.Drawing.Point(4, 24)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(689, 361)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Flags 2"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'Flags2
        '
        Me.Flags2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Flags2.Flag = CType(0, Long)
        Me.Flags2.Location = New System.Drawing.Point(9, 9)
        Me.Flags2.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.Flags2.Name = "Flags2"
        Me.Flags2.SingleColMode = False
        Me.Flags2.Size = New System.Drawing.Size(675, 284)
        Me.Flags2.TabIndex = 95
        '
        'frmSeatingAreas
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(724, 550)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.Label6)
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmSeatingAreas"
        Me.OKButtonVisible = True
        Me.Title = "Seating Areas"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage4.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents txtResCode As CustomControl.InputBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkAdjustPreviousPrices As System.Windows.Forms.CheckBox
    Friend WithEvents comPriceLevel As CustomControl.ComboBoxEx
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents btnAddRange As CustomControl.fsButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lstTableRanges As CustomControl.ListBoxEx
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Flags1 As CustomControl.FlagsControl
    Friend WithEvents comTransactionPrinter As CustomControl.ComboBoxEx
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents comTransactionPrint As CustomControl.ComboBoxEx
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents comQuickServiceKeyboard As CustomControl.ComboBoxEx
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents comMainKeyboard As CustomControl.ComboBoxEx
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents lstDefaultKeyboards As System.Windows.Forms.ListView
    Friend WithEvents btnEditDefaultKeyboard As CustomControl.fsButton
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents Flags2 As CustomControl.FlagsControl
End Class
