<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStockNetSelectLedgerDeposit
    Inherits frmPopupBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If Not (m_objService Is Nothing) Then
            m_objService.Dispose()
            m_objService = Nothing
        End If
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
        Me.RoundedListview1 = New CustomControl.RoundedListview
        Me.chkAllDays = New System.Windows.Forms.CheckBox
        Me.chkTodays = New System.Windows.Forms.CheckBox
        Me.chkNext7Days = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'RoundedListview1
        '
        Me.RoundedListview1.AllowHilightItem = True
        Me.RoundedListview1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.RoundedListview1.BackColor = System.Drawing.Color.Transparent
        Me.RoundedListview1.BackGroundColour = System.Drawing.Color.Black
        Me.RoundedListview1.BeepDisabled = False
        Me.RoundedListview1.ButtonTheme = CustomControl.fsButton.Themes.RegularWithoutIcon
        Me.RoundedListview1.CancelButtonText = "ESC"
        Me.RoundedListview1.ClearBufferDelay = 3
        Me.RoundedListview1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RoundedListview1.ForeColor = System.Drawing.Color.White
        Me.RoundedListview1.HeaderHeight = 30
        Me.RoundedListview1.HilightBackColour = System.Drawing.Color.White
        Me.RoundedListview1.HilightForeColour = System.Drawing.Color.Black
        Me.RoundedListview1.ItemPadding = 5
        Me.RoundedListview1.Location = New System.Drawing.Point(12, 57)
        Me.RoundedListview1.MultiSelectMode = False
        Me.RoundedListview1.MultiToggleMode = False
        Me.RoundedListview1.Name = "RoundedListview1"
        Me.RoundedListview1.NoRecordsText = ""
        Me.RoundedListview1.OKButtonText = "OK"
        Me.RoundedListview1.ResizeColNo = 0
        Me.RoundedListview1.SearchCol = 2
        Me.RoundedListview1.SelectedIndex = 0
        Me.RoundedListview1.ShowOkCancelKeys = True
        Me.RoundedListview1.ShowScrollKeys = True
        Me.RoundedListview1.Size = New System.Drawing.Size(788, 450)
        Me.RoundedListview1.TabIndex = 3
        Me.RoundedListview1.Text = "RoundedListview1"
        Me.RoundedListview1.TopIndex = CType(0, Long)
        Me.RoundedListview1.UseFilteredSearch = False
        '
        'chkAllDays
        '
        Me.chkAllDays.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkAllDays.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkAllDays.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkAllDays.Location = New System.Drawing.Point(12, 540)
        Me.chkAllDays.Name = "chkAllDays"
        Me.chkAllDays.Size = New System.Drawing.Size(131, 33)
        Me.chkAllDays.TabIndex = 8
        Me.chkAllDays.Text = "Show All"
        Me.chkAllDays.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkAllDays.UseVisualStyleBackColor = True
        '
        'chkTodays
        '
        Me.chkTodays.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkTodays.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkTodays.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkTodays.Location = New System.Drawing.Point(149, 540)
        Me.chkTodays.Name = "chkTodays"
        Me.chkTodays.Size = New System.Drawing.Size(131, 33)
        Me.chkTodays.TabIndex = 9
        Me.chkTodays.Text = "Show Todays"
        Me.chkTodays.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkTodays.UseVisualStyleBackColor = True
        '
        'chkNext7Days
        '
        Me.chkNext7Days.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkNext7Days.Appearance = System.Windows.Forms.Appearance.Button
        Me.chkNext7Days.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkNext7Days.Location = New System.Drawing.Point(286, 540)
        Me.chkNext7Days.Name = "chkNext7Days"
        Me.chkNext7Days.Size = New System.Drawing.Size(131, 33)
        Me.chkNext7Days.TabIndex = 10
        Me.chkNext7Days.Text = "Show Next 7 Days"
        Me.chkNext7Days.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkNext7Days.UseVisualStyleBackColor = True
        '
        'frmStockNetSelectLedgerDeposit
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(812, 583)
        Me.Controls.Add(Me.chkNext7Days)
        Me.Controls.Add(Me.chkTodays)
        Me.Controls.Add(Me.chkAllDays)
        Me.Controls.Add(Me.RoundedListview1)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmStockNetSelectLedgerDeposit"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "Select Ledger Account"
        Me.WantAddNewButton = True
        Me.Controls.SetChildIndex(Me.RoundedListview1, 0)
        Me.Controls.SetChildIndex(Me.chkAllDays, 0)
        Me.Controls.SetChildIndex(Me.chkTodays, 0)
        Me.Controls.SetChildIndex(Me.chkNext7Days, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents RoundedListview1 As CustomControl.RoundedListview
    Friend WithEvents chkAllDays As System.Windows.Forms.CheckBox
    Friend WithEvents chkTodays As System.Windows.Forms.CheckBox
    Friend WithEvents chkNext7Days As System.Windows.Forms.CheckBox
End Class
