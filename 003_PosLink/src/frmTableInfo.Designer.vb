<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTableInfo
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
        Me.components = New System.ComponentModel.Container()
        Me.CustomJournal1 = New CustomControl.CustomJournal()
        Me.SlidingButtonControl1 = New CustomControl.SlidingButtonControl(Me.components)
        Me.SuspendLayout()
        '
        'CustomJournal1
        '
        Me.CustomJournal1.AltSubTotalCurrencyString = ""
        Me.CustomJournal1.AltSubTotalExchRate = 0.0R
        Me.CustomJournal1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.CustomJournal1.BackColor = System.Drawing.Color.White
        Me.CustomJournal1.EnableRaisingEvents = True
        Me.CustomJournal1.HeaderBackColour = System.Drawing.Color.FromArgb(CType(CType(172, Byte), Integer), CType(CType(168, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.CustomJournal1.HeaderFontName = "Microsoft Sans Serif"
        Me.CustomJournal1.HeaderFontSize = 8.25!
        Me.CustomJournal1.HeaderFontStyle = System.Drawing.FontStyle.Regular
        Me.CustomJournal1.HeaderSize = 40
        Me.CustomJournal1.HeaderTextColour = System.Drawing.Color.Black
        Me.CustomJournal1.HideRunningTotals = False
        Me.CustomJournal1.IsHandHeld = False
        Me.CustomJournal1.ItemSpace = 2
        Me.CustomJournal1.Location = New System.Drawing.Point(131, 67)
        Me.CustomJournal1.Mode = CustomControl.CustomJournal.eJournalMode.Main
        Me.CustomJournal1.ModeText = ""
        Me.CustomJournal1.MultiSelectMode = False
        Me.CustomJournal1.Name = "CustomJournal1"
        Me.CustomJournal1.SeatingArea = ""
        Me.CustomJournal1.SelectionSelectsCondiments = False
        Me.CustomJournal1.ShowAltSubTotal = False
        Me.CustomJournal1.ShowScrollKeys = True
        Me.CustomJournal1.ShowSubTotal = True
        Me.CustomJournal1.ShowTransactionSelector = False
        Me.CustomJournal1.Size = New System.Drawing.Size(345, 377)
        Me.CustomJournal1.SubTotal = 0.0R
        Me.CustomJournal1.SubTotalAsChange = False
        Me.CustomJournal1.SubTotalCurrencyString = ""
        Me.CustomJournal1.SubTotalFontSize = 12.0!
        Me.CustomJournal1.SubTotalIsShortMedia = False
        Me.CustomJournal1.TabIndex = 6
        Me.CustomJournal1.Text = "CustomJournal1"
        Me.CustomJournal1.Training = False
        Me.CustomJournal1.TransactionName = ""
        Me.CustomJournal1.TransactionOffsetNo = CType(0, Long)
        Me.CustomJournal1.TransactionType = CustomControl.CustomJournal.eTransType.Sale
        '
        'SlidingButtonControl1
        '
        Me.SlidingButtonControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SlidingButtonControl1.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.SlidingButtonControl1.Location = New System.Drawing.Point(11, 465)
        Me.SlidingButtonControl1.Name = "SlidingButtonControl1"
        Me.SlidingButtonControl1.Size = New System.Drawing.Size(579, 73)
        Me.SlidingButtonControl1.TabIndex = 7
        Me.SlidingButtonControl1.Text = "SlidingButtonControl1"
        '
        'frmTableInfo
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(606, 586)
        Me.Controls.Add(Me.SlidingButtonControl1)
        Me.Controls.Add(Me.CustomJournal1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmTableInfo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.WantExitButton = False
        Me.WantPrintButton = True
        Me.Controls.SetChildIndex(Me.CustomJournal1, 0)
        Me.Controls.SetChildIndex(Me.SlidingButtonControl1, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CustomJournal1 As CustomControl.CustomJournal
    Friend WithEvents SlidingButtonControl1 As CustomControl.SlidingButtonControl
End Class
