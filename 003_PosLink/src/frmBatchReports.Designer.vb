<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBatchReports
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
        Me.txtDescription = New CustomControl.InputBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.txtOffset = New System.Windows.Forms.TextBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.txtEMailReportTo = New CustomControl.InputBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtPrintReportCopies = New CustomControl.InputBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.comLocation = New CustomControl.ComboBoxEx()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.comOpensDrawer = New CustomControl.ComboBoxEx()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.comViewType = New CustomControl.ComboBoxEx()
        Me.comLevel = New CustomControl.ComboBoxEx()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.chkWarnIfOpenDeposits = New System.Windows.Forms.CheckBox()
        Me.chkDontAllowIfWastageBookOpen = New System.Windows.Forms.CheckBox()
        Me.chkDontAllowIfOpenTracks = New System.Windows.Forms.CheckBox()
        Me.chkSendToStockNet = New System.Windows.Forms.CheckBox()
        Me.chkWarnIfUnallocatedResTables = New System.Windows.Forms.CheckBox()
        Me.chkZClearAllReportsForLevel = New System.Windows.Forms.CheckBox()
        Me.chkWarnIfOpenTracks = New System.Windows.Forms.CheckBox()
        Me.chkDateOnheader = New System.Windows.Forms.CheckBox()
        Me.chkNoTerminalSelection = New System.Windows.Forms.CheckBox()
        Me.chkCashDec = New System.Windows.Forms.CheckBox()
        Me.chkConsolidate = New System.Windows.Forms.CheckBox()
        Me.chkZClear = New System.Windows.Forms.CheckBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.btnEdit = New CustomControl.fsButton()
        Me.btnMoveUp = New CustomControl.fsButton()
        Me.btnMoveDown = New CustomControl.fsButton()
        Me.btnDeleteDetail = New CustomControl.fsButton()
        Me.btnAdd = New CustomControl.fsButton()
        Me.lstReports = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnHeader7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(17, 37)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(168, 17)
        Me.Label6.TabIndex = 26
        Me.Label6.Text = "Report No:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescription
        '
        Me.txtDescription.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtDescription.ClearIsBackSpace = False
        Me.txtDescription.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtDescription.Location = New System.Drawing.Point(191, 66)
        Me.txtDescription.LookFeel = CustomControl.InputBox.enumLookAndFeel.Flat
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.PopupAlphaAllCaps
        Me.txtDescription.Size = New System.Drawing.Size(258, 22)
        Me.txtDescription.TabIndex = 102
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(17, 66)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(168, 22)
        Me.Label15.TabIndex = 101
        Me.Label15.Text = "Description:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtOffset
        '
        Me.txtOffset.Location = New System.Drawing.Point(191, 36)
        Me.txtOffset.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.txtOffset.Name = "txtOffset"
        Me.txtOffset.ReadOnly = True
        Me.txtOffset.Size = New System.Drawing.Size(83, 21)
        Me.txtOffset.TabIndex = 158
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(15, 102)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(778, 378)
        Me.TabControl1.TabIndex = 182
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.txtEMailReportTo)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.txtPrintReportCopies)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.comLocation)
        Me.TabPage1.Controls.Add(Me.Label2)
        Me.TabPage1.Controls.Add(Me.comOpensDrawer)
        Me.TabPage1.Controls.Add(Me.Label16)
        Me.TabPage1.Controls.Add(Me.Label14)
        Me.TabPage1.Controls.Add(Me.comViewType)
        Me.TabPage1.Controls.Add(Me.comLevel)
        Me.TabPage1.Controls.Add(Me.Label13)
        Me.TabPage1.Location = New System.Drawing.Point(4, 24)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(770, 350)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "General"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'txtEMailReportTo
        '
        Me.txtEMailReportTo.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtEMailReportTo.ClearIsBackSpace = False
        Me.txtEMailReportTo.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtEMailReportTo.Location = New System.Drawing.Point(222, 119)
        Me.txtEMailReportTo.LookFeel = CustomControl.InputBox.enumLookAndFeel.Flat
        Me.txtEMailReportTo.MaxLength = 254
        Me.txtEMailReportTo.Name = "txtEMailReportTo"
        Me.txtEMailReportTo.PopupType = CustomControl.InputBox.MaskOptions.PopupAlphaAllCaps
        Me.txtEMailReportTo.Size = New System.Drawing.Size(258, 22)
        Me.txtEMailReportTo.TabIndex = 189
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(18, 118)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(198, 22)
        Me.Label4.TabIndex = 188
        Me.Label4.Text = "EMail Report To:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtPrintReportCopies
        '
        Me.txtPrintReportCopies.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtPrintReportCopies.ClearIsBackSpace = False
        Me.txtPrintReportCopies.LabelFontColour = System.Drawing.SystemColors.ControlText
        Me.txtPrintReportCopies.Location = New System.Drawing.Point(221, 147)
        Me.txtPrintReportCopies.LookFeel = CustomControl.InputBox.enumLookAndFeel.Flat
        Me.txtPrintReportCopies.MaxLength = 2
        Me.txtPrintReportCopies.Name = "txtPrintReportCopies"
        Me.txtPrintReportCopies.PopupType = CustomControl.InputBox.MaskOptions.PopupNumeric
        Me.txtPrintReportCopies.Size = New System.Drawing.Size(114, 22)
        Me.txtPrintReportCopies.TabIndex = 187
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(14, 146)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(201, 22)
        Me.Label3.TabIndex = 186
        Me.Label3.Text = "Copies Of Printed Report:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comLocation
        '
        Me.comLocation.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comLocation.FormattingEnabled = True
        Me.comLocation.Location = New System.Drawing.Point(221, 92)
        Me.comLocation.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comLocation.Name = "comLocation"
        Me.comLocation.Size = New System.Drawing.Size(186, 22)
        Me.comLocation.TabIndex = 185
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(18, 91)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(198, 22)
        Me.Label2.TabIndex = 184
        Me.Label2.Text = "Select Terminals In Location:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comOpensDrawer
        '
        Me.comOpensDrawer.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comOpensDrawer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comOpensDrawer.FormattingEnabled = True
        Me.comOpensDrawer.Location = New System.Drawing.Point(222, 65)
        Me.comOpensDrawer.Name = "comOpensDrawer"
        Me.comOpensDrawer.Size = New System.Drawing.Size(185, 22)
        Me.comOpensDrawer.TabIndex = 183
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(18, 64)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(198, 22)
        Me.Label16.TabIndex = 182
        Me.Label16.Text = "Opens Drawer:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(18, 10)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(198, 22)
        Me.Label14.TabIndex = 181
        Me.Label14.Text = "Display To:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comViewType
        '
        Me.comViewType.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comViewType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comViewType.FormattingEnabled = True
        Me.comViewType.Location = New System.Drawing.Point(221, 11)
        Me.comViewType.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comViewType.Name = "comViewType"
        Me.comViewType.Size = New System.Drawing.Size(185, 22)
        Me.comViewType.TabIndex = 180
        '
        'comLevel
        '
        Me.comLevel.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comLevel.FormattingEnabled = True
        Me.comLevel.Location = New System.Drawing.Point(221, 38)
        Me.comLevel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comLevel.Name = "comLevel"
        Me.comLevel.Size = New System.Drawing.Size(186, 22)
        Me.comLevel.TabIndex = 179
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(18, 37)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(198, 22)
        Me.Label13.TabIndex = 178
        Me.Label13.Text = "Level:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.chkWarnIfOpenDeposits)
        Me.TabPage2.Controls.Add(Me.chkDontAllowIfWastageBookOpen)
        Me.TabPage2.Controls.Add(Me.chkDontAllowIfOpenTracks)
        Me.TabPage2.Controls.Add(Me.chkSendToStockNet)
        Me.TabPage2.Controls.Add(Me.chkWarnIfUnallocatedResTables)
        Me.TabPage2.Controls.Add(Me.chkZClearAllReportsForLevel)
        Me.TabPage2.Controls.Add(Me.chkWarnIfOpenTracks)
        Me.TabPage2.Controls.Add(Me.chkDateOnheader)
        Me.TabPage2.Controls.Add(Me.chkNoTerminalSelection)
        Me.TabPage2.Controls.Add(Me.chkCashDec)
        Me.TabPage2.Controls.Add(Me.chkConsolidate)
        Me.TabPage2.Controls.Add(Me.chkZClear)
        Me.TabPage2.Location = New System.Drawing.Point(4, 24)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(770, 350)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Flags"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'chkWarnIfOpenDeposits
        '
        Me.chkWarnIfOpenDeposits.AutoSize = True
        Me.chkWarnIfOpenDeposits.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkWarnIfOpenDeposits.Location = New System.Drawing.Point(235, 125)
        Me.chkWarnIfOpenDeposits.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.chkWarnIfOpenDeposits.Name = "chkWarnIfOpenDeposits"
        Me.chkWarnIfOpenDeposits.Size = New System.Drawing.Size(148, 19)
        Me.chkWarnIfOpenDeposits.TabIndex = 193
        Me.chkWarnIfOpenDeposits.Text = "Warn If Open Deposits"
        Me.chkWarnIfOpenDeposits.UseVisualStyleBackColor = True
        '
        'chkDontAllowIfWastageBookOpen
        '
        Me.chkDontAllowIfWastageBookOpen.AutoSize = True
        Me.chkDontAllowIfWastageBookOpen.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDontAllowIfWastageBookOpen.Location = New System.Drawing.Point(235, 102)
        Me.chkDontAllowIfWastageBookOpen.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.chkDontAllowIfWastageBookOpen.Name = "chkDontAllowIfWastageBookOpen"
        Me.chkDontAllowIfWastageBookOpen.Size = New System.Drawing.Size(208, 19)
        Me.chkDontAllowIfWastageBookOpen.TabIndex = 192
        Me.chkDontAllowIfWastageBookOpen.Text = "Dont Allow If Open Wastage Book"
        Me.chkDontAllowIfWastageBookOpen.UseVisualStyleBackColor = True
        '
        'chkDontAllowIfOpenTracks
        '
        Me.chkDontAllowIfOpenTracks.AutoSize = True
        Me.chkDontAllowIfOpenTracks.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDontAllowIfOpenTracks.Location = New System.Drawing.Point(235, 79)
        Me.chkDontAllowIfOpenTracks.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.chkDontAllowIfOpenTracks.Name = "chkDontAllowIfOpenTracks"
        Me.chkDontAllowIfOpenTracks.Size = New System.Drawing.Size(165, 19)
        Me.chkDontAllowIfOpenTracks.TabIndex = 191
        Me.chkDontAllowIfOpenTracks.Text = "Dont Allow If Open Tracks"
        Me.chkDontAllowIfOpenTracks.UseVisualStyleBackColor = True
        '
        'chkSendToStockNet
        '
        Me.chkSendToStockNet.AutoSize = True
        Me.chkSendToStockNet.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSendToStockNet.Location = New System.Drawing.Point(235, 56)
        Me.chkSendToStockNet.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.chkSendToStockNet.Name = "chkSendToStockNet"
        Me.chkSendToStockNet.Size = New System.Drawing.Size(124, 19)
        Me.chkSendToStockNet.TabIndex = 190
        Me.chkSendToStockNet.Text = "Send To StockNet"
        Me.chkSendToStockNet.UseVisualStyleBackColor = True
        '
        'chkWarnIfUnallocatedResTables
        '
        Me.chkWarnIfUnallocatedResTables.AutoSize = True
        Me.chkWarnIfUnallocatedResTables.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkWarnIfUnallocatedResTables.Location = New System.Drawing.Point(235, 33)
        Me.chkWarnIfUnallocatedResTables.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.chkWarnIfUnallocatedResTables.Name = "chkWarnIfUnallocatedResTables"
        Me.chkWarnIfUnallocatedResTables.Size = New System.Drawing.Size(241, 19)
        Me.chkWarnIfUnallocatedResTables.TabIndex = 189
        Me.chkWarnIfUnallocatedResTables.Text = "Warn If Unallocated Reservation Tables"
        Me.chkWarnIfUnallocatedResTables.UseVisualStyleBackColor = True
        '
        'chkZClearAllReportsForLevel
        '
        Me.chkZClearAllReportsForLevel.AutoSize = True
        Me.chkZClearAllReportsForLevel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkZClearAllReportsForLevel.Location = New System.Drawing.Point(17, 32)
        Me.chkZClearAllReportsForLevel.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.chkZClearAllReportsForLevel.Name = "chkZClearAllReportsForLevel"
        Me.chkZClearAllReportsForLevel.Size = New System.Drawing.Size(180, 19)
        Me.chkZClearAllReportsForLevel.TabIndex = 188
        Me.chkZClearAllReportsForLevel.Text = "Z Clear All Reports For Level"
        Me.chkZClearAllReportsForLevel.UseVisualStyleBackColor = True
        '
        'chkWarnIfOpenTracks
        '
        Me.chkWarnIfOpenTracks.AutoSize = True
        Me.chkWarnIfOpenTracks.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkWarnIfOpenTracks.Location = New System.Drawing.Point(235, 9)
        Me.chkWarnIfOpenTracks.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.chkWarnIfOpenTracks.Name = "chkWarnIfOpenTracks"
        Me.chkWarnIfOpenTracks.Size = New System.Drawing.Size(136, 19)
        Me.chkWarnIfOpenTracks.TabIndex = 187
        Me.chkWarnIfOpenTracks.Text = "Warn If Open Tracks"
        Me.chkWarnIfOpenTracks.UseVisualStyleBackColor = True
        '
        'chkDateOnheader
        '
        Me.chkDateOnheader.AutoSize = True
        Me.chkDateOnheader.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDateOnheader.Location = New System.Drawing.Point(17, 124)
        Me.chkDateOnheader.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.chkDateOnheader.Name = "chkDateOnheader"
        Me.chkDateOnheader.Size = New System.Drawing.Size(149, 19)
        Me.chkDateOnheader.TabIndex = 186
        Me.chkDateOnheader.Text = "Show Date On Header"
        Me.chkDateOnheader.UseVisualStyleBackColor = True
        '
        'chkNoTerminalSelection
        '
        Me.chkNoTerminalSelection.AutoSize = True
        Me.chkNoTerminalSelection.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkNoTerminalSelection.Location = New System.Drawing.Point(17, 102)
        Me.chkNoTerminalSelection.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.chkNoTerminalSelection.Name = "chkNoTerminalSelection"
        Me.chkNoTerminalSelection.Size = New System.Drawing.Size(148, 19)
        Me.chkNoTerminalSelection.TabIndex = 185
        Me.chkNoTerminalSelection.Text = "No Terminal Selection"
        Me.chkNoTerminalSelection.UseVisualStyleBackColor = True
        '
        'chkCashDec
        '
        Me.chkCashDec.AutoSize = True
        Me.chkCashDec.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCashDec.Location = New System.Drawing.Point(17, 56)
        Me.chkCashDec.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.chkCashDec.Name = "chkCashDec"
        Me.chkCashDec.Size = New System.Drawing.Size(143, 19)
        Me.chkCashDec.TabIndex = 184
        Me.chkCashDec.Text = "Prompt For Cash Dec"
        Me.chkCashDec.UseVisualStyleBackColor = True
        '
        'chkConsolidate
        '
        Me.chkConsolidate.AutoSize = True
        Me.chkConsolidate.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkConsolidate.Location = New System.Drawing.Point(17, 79)
        Me.chkConsolidate.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.chkConsolidate.Name = "chkConsolidate"
        Me.chkConsolidate.Size = New System.Drawing.Size(98, 19)
        Me.chkConsolidate.TabIndex = 183
        Me.chkConsolidate.Text = "Consolidated"
        Me.chkConsolidate.UseVisualStyleBackColor = True
        '
        'chkZClear
        '
        Me.chkZClear.AutoSize = True
        Me.chkZClear.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkZClear.Location = New System.Drawing.Point(17, 9)
        Me.chkZClear.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.chkZClear.Name = "chkZClear"
        Me.chkZClear.Size = New System.Drawing.Size(97, 19)
        Me.chkZClear.TabIndex = 182
        Me.chkZClear.Text = "Z Clear Level"
        Me.chkZClear.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.btnEdit)
        Me.TabPage3.Controls.Add(Me.btnMoveUp)
        Me.TabPage3.Controls.Add(Me.btnMoveDown)
        Me.TabPage3.Controls.Add(Me.btnDeleteDetail)
        Me.TabPage3.Controls.Add(Me.btnAdd)
        Me.TabPage3.Controls.Add(Me.lstReports)
        Me.TabPage3.Location = New System.Drawing.Point(4, 24)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(770, 350)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Report"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'btnEdit
        '
        Me.btnEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEdit.BackColor = System.Drawing.Color.Transparent
        Me.btnEdit.ButtonTheme = CustomControl.fsButton.Themes.BlueGel
        Me.btnEdit.Location = New System.Drawing.Point(489, 308)
        Me.btnEdit.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(86, 31)
        Me.btnEdit.TabIndex = 173
        Me.btnEdit.Text = "Edit"
        Me.btnEdit.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnMoveUp
        '
        Me.btnMoveUp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMoveUp.BackColor = System.Drawing.Color.Transparent
        Me.btnMoveUp.ButtonTheme = CustomControl.fsButton.Themes.BlueGel
        Me.btnMoveUp.Location = New System.Drawing.Point(12, 309)
        Me.btnMoveUp.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnMoveUp.Name = "btnMoveUp"
        Me.btnMoveUp.Size = New System.Drawing.Size(85, 31)
        Me.btnMoveUp.TabIndex = 172
        Me.btnMoveUp.Text = "Move Up"
        Me.btnMoveUp.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnMoveDown
        '
        Me.btnMoveDown.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnMoveDown.BackColor = System.Drawing.Color.Transparent
        Me.btnMoveDown.ButtonTheme = CustomControl.fsButton.Themes.BlueGel
        Me.btnMoveDown.Location = New System.Drawing.Point(103, 308)
        Me.btnMoveDown.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnMoveDown.Name = "btnMoveDown"
        Me.btnMoveDown.Size = New System.Drawing.Size(85, 31)
        Me.btnMoveDown.TabIndex = 170
        Me.btnMoveDown.Text = "Move Down"
        Me.btnMoveDown.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnDeleteDetail
        '
        Me.btnDeleteDetail.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteDetail.BackColor = System.Drawing.Color.Transparent
        Me.btnDeleteDetail.ButtonTheme = CustomControl.fsButton.Themes.BlueGel
        Me.btnDeleteDetail.Location = New System.Drawing.Point(669, 308)
        Me.btnDeleteDetail.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnDeleteDetail.Name = "btnDeleteDetail"
        Me.btnDeleteDetail.Size = New System.Drawing.Size(88, 31)
        Me.btnDeleteDetail.TabIndex = 171
        Me.btnDeleteDetail.Text = "Delete"
        Me.btnDeleteDetail.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'btnAdd
        '
        Me.btnAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAdd.BackColor = System.Drawing.Color.Transparent
        Me.btnAdd.ButtonTheme = CustomControl.fsButton.Themes.BlueGel
        Me.btnAdd.Location = New System.Drawing.Point(581, 308)
        Me.btnAdd.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(86, 31)
        Me.btnAdd.TabIndex = 169
        Me.btnAdd.Text = "Add New"
        Me.btnAdd.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'lstReports
        '
        Me.lstReports.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstReports.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader5, Me.ColumnHeader6, Me.ColumnHeader7})
        Me.lstReports.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstReports.FullRowSelect = True
        Me.lstReports.Location = New System.Drawing.Point(14, 11)
        Me.lstReports.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lstReports.MultiSelect = False
        Me.lstReports.Name = "lstReports"
        Me.lstReports.Size = New System.Drawing.Size(743, 289)
        Me.lstReports.TabIndex = 168
        Me.lstReports.UseCompatibleStateImageBehavior = False
        Me.lstReports.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Description"
        Me.ColumnHeader1.Width = 150
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Report Type"
        Me.ColumnHeader2.Width = 150
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Offset 1"
        Me.ColumnHeader3.Width = 100
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Offset 2"
        Me.ColumnHeader4.Width = 100
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Offset 3"
        Me.ColumnHeader5.Width = 100
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "Hide"
        '
        'ColumnHeader7
        '
        Me.ColumnHeader7.Text = "Totalizer"
        Me.ColumnHeader7.Width = 170
        '
        'frmBatchReports
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.CANCELButtonVisible = True
        Me.ClientSize = New System.Drawing.Size(800, 527)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.txtOffset)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.Label6)
        Me.COPYButtonVisible = True
        Me.DELETEButtonVisible = True
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmBatchReports"
        Me.OKButtonVisible = True
        Me.Title = "Batch Reports"
        Me.Controls.SetChildIndex(Me.Label6, 0)
        Me.Controls.SetChildIndex(Me.Label15, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.txtOffset, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents txtOffset As System.Windows.Forms.TextBox
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents txtEMailReportTo As CustomControl.InputBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtPrintReportCopies As CustomControl.InputBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents comLocation As CustomControl.ComboBoxEx
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents comOpensDrawer As CustomControl.ComboBoxEx
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents comViewType As CustomControl.ComboBoxEx
    Friend WithEvents comLevel As CustomControl.ComboBoxEx
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents chkDontAllowIfWastageBookOpen As System.Windows.Forms.CheckBox
    Friend WithEvents chkDontAllowIfOpenTracks As System.Windows.Forms.CheckBox
    Friend WithEvents chkSendToStockNet As System.Windows.Forms.CheckBox
    Friend WithEvents chkWarnIfUnallocatedResTables As System.Windows.Forms.CheckBox
    Friend WithEvents chkZClearAllReportsForLevel As System.Windows.Forms.CheckBox
    Friend WithEvents chkWarnIfOpenTracks As System.Windows.Forms.CheckBox
    Friend WithEvents chkDateOnheader As System.Windows.Forms.CheckBox
    Friend WithEvents chkNoTerminalSelection As System.Windows.Forms.CheckBox
    Friend WithEvents chkCashDec As System.Windows.Forms.CheckBox
    Friend WithEvents chkConsolidate As System.Windows.Forms.CheckBox
    Friend WithEvents chkZClear As System.Windows.Forms.CheckBox
    Friend WithEvents chkWarnIfOpenDeposits As System.Windows.Forms.CheckBox
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents btnEdit As CustomControl.fsButton
    Friend WithEvents btnMoveUp As CustomControl.fsButton
    Friend WithEvents btnMoveDown As CustomControl.fsButton
    Friend WithEvents btnDeleteDetail As CustomControl.fsButton
    Friend WithEvents btnAdd As CustomControl.fsButton
    Friend WithEvents lstReports As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader7 As System.Windows.Forms.ColumnHeader
End Class
