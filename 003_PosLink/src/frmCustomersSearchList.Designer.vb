<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCustomersSearchList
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
        Me.lstCustomers = New CustomControl.RoundedListview
        Me.SuspendLayout()
        '
        'lstCustomers
        '
        Me.lstCustomers.AllowHilightItem = True
        Me.lstCustomers.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lstCustomers.BackColor = System.Drawing.Color.Transparent
        Me.lstCustomers.BackGroundColour = System.Drawing.Color.Black
        Me.lstCustomers.BeepDisabled = False
        Me.lstCustomers.ButtonTheme = CustomControl.fsButton.Themes.Custom9
        Me.lstCustomers.CancelButtonText = "ESC"
        Me.lstCustomers.ClearBufferDelay = 3
        Me.lstCustomers.DefaultFontName = "Microsoft Sans Serif"
        Me.lstCustomers.DefaultFontSize = 11.25!
        Me.lstCustomers.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstCustomers.HeaderHeight = 30
        Me.lstCustomers.HilightBackColour = System.Drawing.Color.White
        Me.lstCustomers.HilightForeColour = System.Drawing.Color.Black
        Me.lstCustomers.ItemPadding = 0
        Me.lstCustomers.Location = New System.Drawing.Point(12, 45)
        Me.lstCustomers.MultiSelectMode = False
        Me.lstCustomers.MultiToggleMode = False
        Me.lstCustomers.Name = "lstCustomers"
        Me.lstCustomers.NoRecordsText = ""
        Me.lstCustomers.OKButtonText = "OK"
        Me.lstCustomers.ResizeColNo = 0
        Me.lstCustomers.SearchCol = 2
        Me.lstCustomers.SelectedIndex = 0
        Me.lstCustomers.ShowHeaders = True
        Me.lstCustomers.ShowOkCancelKeys = True
        Me.lstCustomers.ShowScrollKeys = True
        Me.lstCustomers.Size = New System.Drawing.Size(745, 403)
        Me.lstCustomers.TabIndex = 5
        Me.lstCustomers.TopIndex = 0
        Me.lstCustomers.UseFilteredSearch = False
        Me.lstCustomers.WantGraphicToggle = False
        '
        'frmCustomersSearchList
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(769, 500)
        Me.Controls.Add(Me.lstCustomers)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmCustomersSearchList"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "Select Customer"
        Me.WantExitButton = False
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.lstCustomers, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstCustomers As CustomControl.RoundedListview
End Class
