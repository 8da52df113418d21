<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmxFerClerkLock
    Inherits frmPopupBase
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
        Me.lstTransactions = New CustomControl.RoundedListview
        Me.Label1 = New System.Windows.Forms.Label
        Me.comClerks = New CustomControl.ComboBoxEx2
        Me.btnApply = New CustomControl.fsButton
        Me.SuspendLayout()
        '
        'lstTransactions
        '
        Me.lstTransactions.AllowHilightItem = True
        Me.lstTransactions.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstTransactions.BackColor = System.Drawing.Color.Transparent
        Me.lstTransactions.BackGroundColour = System.Drawing.Color.Black
        Me.lstTransactions.BeepDisabled = False
        Me.lstTransactions.CancelButtonText = "ESC"
        Me.lstTransactions.ClearBufferDelay = 3
        Me.lstTransactions.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstTransactions.HeaderHeight = 30
        Me.lstTransactions.HilightBackColour = System.Drawing.Color.White
        Me.lstTransactions.HilightForeColour = System.Drawing.Color.Black
        Me.lstTransactions.ItemPadding = 0
        Me.lstTransactions.Location = New System.Drawing.Point(12, 99)
        Me.lstTransactions.MultiSelectMode = False
        Me.lstTransactions.MultiToggleMode = False
        Me.lstTransactions.Name = "lstTransactions"
        Me.lstTransactions.NoRecordsText = ""
        Me.lstTransactions.OKButtonText = "OK"
        Me.lstTransactions.SearchCol = 2
        Me.lstTransactions.SelectedIndex = 0
        Me.lstTransactions.ShowHeaders = True
        Me.lstTransactions.ShowOkCancelKeys = True
        Me.lstTransactions.ShowScrollKeys = True
        Me.lstTransactions.Size = New System.Drawing.Size(720, 356)
        Me.lstTransactions.TabIndex = 5
        Me.lstTransactions.Text = "RoundedListview1"
        Me.lstTransactions.TopIndex = CType(0, Long)
        Me.lstTransactions.UseFilteredSearch = False
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(13, 46)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(121, 36)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Lock To Clerk:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'comClerks
        '
        Me.comClerks.BackgroundColour = System.Drawing.Color.White
        Me.comClerks.BeepDisabled = False
        Me.comClerks.ButtonColour = System.Drawing.Color.Empty
        Me.comClerks.ButtonTextColour = System.Drawing.Color.Empty
        Me.comClerks.ButtonTheme = CustomControl.fsButton.Themes.Default
        Me.comClerks.Font = New System.Drawing.Font("Microsoft Sans Serif", 18.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comClerks.Location = New System.Drawing.Point(140, 46)
        Me.comClerks.MaxDropItems = 10
        Me.comClerks.Name = "comClerks"
        Me.comClerks.SelectedIndex = 0
        Me.comClerks.SelectedItem = Nothing
        Me.comClerks.Size = New System.Drawing.Size(396, 36)
        Me.comClerks.TabIndex = 7
        '
        'btnApply
        '
        Me.btnApply.BackColor = System.Drawing.Color.Transparent
        Me.btnApply.ButtonTheme = CustomControl.fsButton.Themes.Highlight
        Me.btnApply.Location = New System.Drawing.Point(552, 46)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(100, 36)
        Me.btnApply.TabIndex = 8
        Me.btnApply.Text = "Apply"
        Me.btnApply.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'frmxFerClerkLock
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(744, 513)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.comClerks)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lstTransactions)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmxFerClerkLock"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "Select Transaction"
        Me.WantExitButton = False
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.lstTransactions, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.comClerks, 0)
        Me.Controls.SetChildIndex(Me.btnApply, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstTransactions As CustomControl.RoundedListview
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents comClerks As CustomControl.ComboBoxEx2
    Friend WithEvents btnApply As CustomControl.fsButton
End Class
