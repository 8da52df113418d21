<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExchRates
    Inherits PosLink.frmPopupBase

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
        Me.btnGetAllLatestRates = New CustomControl.fsButton
        Me.lstCurrencys = New CustomControl.RoundedListview
        Me.SuspendLayout()
        '
        'btnGetAllLatestRates
        '
        Me.btnGetAllLatestRates.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnGetAllLatestRates.BackColor = System.Drawing.Color.Transparent
        Me.btnGetAllLatestRates.ButtonTheme = CustomControl.fsButton.Themes.Light
        Me.btnGetAllLatestRates.Location = New System.Drawing.Point(592, 461)
        Me.btnGetAllLatestRates.Name = "btnGetAllLatestRates"
        Me.btnGetAllLatestRates.Size = New System.Drawing.Size(109, 33)
        Me.btnGetAllLatestRates.TabIndex = 98
        Me.btnGetAllLatestRates.Text = "Get Latest Rates"
        Me.btnGetAllLatestRates.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        '
        'lstCurrencys
        '
        Me.lstCurrencys.AllowHilightItem = True
        Me.lstCurrencys.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstCurrencys.BackColor = System.Drawing.Color.Transparent
        Me.lstCurrencys.BackGroundColour = System.Drawing.Color.Black
        Me.lstCurrencys.BeepDisabled = False
        Me.lstCurrencys.ButtonTheme = CustomControl.fsButton.Themes.Light
        Me.lstCurrencys.CancelButtonText = "ESC"
        Me.lstCurrencys.ClearBufferDelay = 3
        Me.lstCurrencys.DefaultFontName = "Microsoft Sans Serif"
        Me.lstCurrencys.DefaultFontSize = 12.0!
        Me.lstCurrencys.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstCurrencys.HeaderHeight = 30
        Me.lstCurrencys.HilightBackColour = System.Drawing.Color.White
        Me.lstCurrencys.HilightForeColour = System.Drawing.Color.Black
        Me.lstCurrencys.ItemPadding = 5
        Me.lstCurrencys.Location = New System.Drawing.Point(12, 59)
        Me.lstCurrencys.MultiSelectMode = False
        Me.lstCurrencys.MultiToggleMode = False
        Me.lstCurrencys.Name = "lstCurrencys"
        Me.lstCurrencys.NoRecordsText = ""
        Me.lstCurrencys.OKButtonText = "OK"
        Me.lstCurrencys.ResizeColNo = 0
        Me.lstCurrencys.SearchCol = 2
        Me.lstCurrencys.SelectedIndex = 0
        Me.lstCurrencys.ShowOkCancelKeys = True
        Me.lstCurrencys.ShowScrollKeys = True
        Me.lstCurrencys.Size = New System.Drawing.Size(689, 396)
        Me.lstCurrencys.TabIndex = 99
        Me.lstCurrencys.Text = "RoundedListview1"
        Me.lstCurrencys.TopIndex = CType(0, Long)
        Me.lstCurrencys.UseFilteredSearch = False
        '
        'frmExchRates
        '
        Me.ClientSize = New System.Drawing.Size(717, 504)
        Me.Controls.Add(Me.lstCurrencys)
        Me.Controls.Add(Me.btnGetAllLatestRates)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmExchRates"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "Exchange Rates"
        Me.WantExitButton = False
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.btnGetAllLatestRates, 0)
        Me.Controls.SetChildIndex(Me.lstCurrencys, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnGetAllLatestRates As CustomControl.fsButton
    Friend WithEvents lstCurrencys As CustomControl.RoundedListview
End Class
