<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSeatEntry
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
        Me.SeatView1 = New CustomControl.SeatView()
        Me.KeyboardControl1 = New CustomControl.KeyboardControl()
        Me.lblDesc = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'SeatView1
        '
        Me.SeatView1.BackColor = System.Drawing.Color.Transparent
        Me.SeatView1.Location = New System.Drawing.Point(22, 101)
        Me.SeatView1.Name = "SeatView1"
        Me.SeatView1.Size = New System.Drawing.Size(440, 288)
        Me.SeatView1.Status_BillPrintedColour = System.Drawing.Color.Blue
        Me.SeatView1.Status_NotOpenColour = System.Drawing.Color.White
        Me.SeatView1.Status_StoredColour = System.Drawing.Color.Green
        Me.SeatView1.TabIndex = 5
        Me.SeatView1.Table = Nothing
        Me.SeatView1.Text = "SeatView1"
        '
        'KeyboardControl1
        '
        Me.KeyboardControl1.AllowDrop = True
        Me.KeyboardControl1.BackColor = System.Drawing.Color.Transparent
        Me.KeyboardControl1.BackgroundImageFile = ""
        Me.KeyboardControl1.BeepDisabled = False
        Me.KeyboardControl1.CurrentPage = 0
        Me.KeyboardControl1.DecimalPlaces = 0
        Me.KeyboardControl1.DefaultButtonColor = System.Drawing.Color.LightGray
        Me.KeyboardControl1.DefaultFontColor = System.Drawing.Color.Black
        Me.KeyboardControl1.DefaultFontName = Nothing
        Me.KeyboardControl1.DefaultFontSize = 0!
        Me.KeyboardControl1.DefaultFontStyle = System.Drawing.FontStyle.Regular
        Me.KeyboardControl1.FlashWhenStockQtyBelow = 0
        Me.KeyboardControl1.ScreenMode = CustomControl.KeyboardControl.eScreenMode.eNumericOnly
        Me.KeyboardControl1.HeaderBackColour = System.Drawing.Color.FromArgb(CType(CType(172, Byte), Integer), CType(CType(168, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.KeyboardControl1.HeaderBitMapImage = Nothing
        Me.KeyboardControl1.HeaderFontName = "Microsoft Sans Serif"
        Me.KeyboardControl1.HeaderFontSize = 9.75!
        Me.KeyboardControl1.HeaderFontStyle = System.Drawing.FontStyle.Regular
        Me.KeyboardControl1.HeaderSize = 40
        Me.KeyboardControl1.HeaderTextColour = System.Drawing.Color.Black
        Me.KeyboardControl1.HilightEnabled = True
        Me.KeyboardControl1.HomeButtonLocation = System.Drawing.StringAlignment.Far
        Me.KeyboardControl1.KeyboardGroupsKeyboard = False
        Me.KeyboardControl1.KeyboardTheme = CustomControl.fsButton.Themes.ImageColor
        Me.KeyboardControl1.KeyGap = 0
        Me.KeyboardControl1.KeysAccross = 1
        Me.KeyboardControl1.KeysDown = 5
        Me.KeyboardControl1.Location = New System.Drawing.Point(468, 58)
        Me.KeyboardControl1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.KeyboardControl1.MouseEventsDisabled = False
        Me.KeyboardControl1.Name = "KeyboardControl1"
        Me.KeyboardControl1.OutlineStickeyKeys = False
        Me.KeyboardControl1.PaneText1 = ""
        Me.KeyboardControl1.PaneText2 = ""
        Me.KeyboardControl1.Password = False
        Me.KeyboardControl1.QtyText = ""
        Me.KeyboardControl1.ShowInuseKeys = False
        Me.KeyboardControl1.ShowPageScrollKeys = CustomControl.KeyboardControl.ePageScrollPos.eInvisible
        Me.KeyboardControl1.Size = New System.Drawing.Size(115, 331)
        Me.KeyboardControl1.SmallDevice = False
        Me.KeyboardControl1.SuspendUpdate = False
        Me.KeyboardControl1.TabIndex = 6
        Me.KeyboardControl1.TextPane = False
        Me.KeyboardControl1.Title = ""
        Me.KeyboardControl1.TitleBar = False
        '
        'lblDesc
        '
        Me.lblDesc.BackColor = System.Drawing.Color.Transparent
        Me.lblDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDesc.Location = New System.Drawing.Point(18, 58)
        Me.lblDesc.Name = "lblDesc"
        Me.lblDesc.Size = New System.Drawing.Size(444, 29)
        Me.lblDesc.TabIndex = 7
        Me.lblDesc.Text = "Select Table / Seat"
        Me.lblDesc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmSeatEntry
        '
        Me.ClientSize = New System.Drawing.Size(600, 457)
        Me.Controls.Add(Me.lblDesc)
        Me.Controls.Add(Me.KeyboardControl1)
        Me.Controls.Add(Me.SeatView1)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmSeatEntry"
        Me.Title = "Enter Seat Number"
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.SeatView1, 0)
        Me.Controls.SetChildIndex(Me.KeyboardControl1, 0)
        Me.Controls.SetChildIndex(Me.lblDesc, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SeatView1 As CustomControl.SeatView
    Friend WithEvents KeyboardControl1 As CustomControl.KeyboardControl
    Friend WithEvents lblDesc As System.Windows.Forms.Label
End Class
