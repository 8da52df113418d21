<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSplitBill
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
    Me.JournalCurrent = New CustomControl.CustomJournal()
    Me.JournalClerk = New CustomControl.CustomJournal()
    Me.SuspendLayout()
    '
    'JournalCurrent
    '
    Me.JournalCurrent.AltSubTotalCurrencyString = ""
    Me.JournalCurrent.AltSubTotalExchRate = 0.0R
    Me.JournalCurrent.Anchor = System.Windows.Forms.AnchorStyles.None
    Me.JournalCurrent.BackColor = System.Drawing.Color.White
    Me.JournalCurrent.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.JournalCurrent.HeaderBackColour = System.Drawing.Color.FromArgb(CType(CType(172, Byte), Integer), CType(CType(168, Byte), Integer), CType(CType(153, Byte), Integer))
    Me.JournalCurrent.HeaderFontName = "Microsoft Sans Serif"
    Me.JournalCurrent.HeaderFontSize = 8.25!
    Me.JournalCurrent.HeaderFontStyle = System.Drawing.FontStyle.Regular
    Me.JournalCurrent.HeaderSize = 39
    Me.JournalCurrent.HeaderTextColour = System.Drawing.Color.Black
    Me.JournalCurrent.Location = New System.Drawing.Point(56, 72)
    Me.JournalCurrent.Margin = New System.Windows.Forms.Padding(1)
    Me.JournalCurrent.Mode = CustomControl.CustomJournal.eJournalMode.eCheckPrint
    Me.JournalCurrent.ModeText = ""
    Me.JournalCurrent.MultiSelectMode = False
    Me.JournalCurrent.Name = "JournalCurrent"
    Me.JournalCurrent.SeatingArea = ""
    Me.JournalCurrent.SelectionSelectsCondiments = False
    Me.JournalCurrent.ShowAltSubTotal = False
    Me.JournalCurrent.ShowScrollKeys = True
    Me.JournalCurrent.ShowSubTotal = True
    Me.JournalCurrent.ShowTransactionSelector = False
    Me.JournalCurrent.Size = New System.Drawing.Size(277, 311)
    Me.JournalCurrent.SubTotal = 0.0R
    Me.JournalCurrent.SubTotalAsChange = False
    Me.JournalCurrent.SubTotalCurrencyString = ""
    Me.JournalCurrent.SubTotalIsShortMedia = False
    Me.JournalCurrent.TabIndex = 31
    Me.JournalCurrent.Text = "JournalCurrent"
    Me.JournalCurrent.Training = False
    Me.JournalCurrent.TransactionName = ""
    '
    'JournalClerk
    '
    Me.JournalClerk.AltSubTotalCurrencyString = ""
    Me.JournalClerk.AltSubTotalExchRate = 0.0R
    Me.JournalClerk.Anchor = System.Windows.Forms.AnchorStyles.None
    Me.JournalClerk.BackColor = System.Drawing.Color.White
    Me.JournalClerk.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.JournalClerk.HeaderBackColour = System.Drawing.Color.FromArgb(CType(CType(172, Byte), Integer), CType(CType(168, Byte), Integer), CType(CType(153, Byte), Integer))
    Me.JournalClerk.HeaderFontName = "Microsoft Sans Serif"
    Me.JournalClerk.HeaderFontSize = 8.25!
    Me.JournalClerk.HeaderFontStyle = System.Drawing.FontStyle.Regular
    Me.JournalClerk.HeaderSize = 39
    Me.JournalClerk.HeaderTextColour = System.Drawing.Color.Black
    Me.JournalClerk.Location = New System.Drawing.Point(384, 72)
    Me.JournalClerk.Margin = New System.Windows.Forms.Padding(1)
    Me.JournalClerk.Mode = CustomControl.CustomJournal.eJournalMode.eCheckPrint
    Me.JournalClerk.ModeText = ""
    Me.JournalClerk.MultiSelectMode = False
    Me.JournalClerk.Name = "JournalClerk"
    Me.JournalClerk.SeatingArea = ""
    Me.JournalClerk.SelectionSelectsCondiments = False
    Me.JournalClerk.ShowAltSubTotal = False
    Me.JournalClerk.ShowScrollKeys = True
    Me.JournalClerk.ShowSubTotal = True
    Me.JournalClerk.ShowTransactionSelector = False
    Me.JournalClerk.Size = New System.Drawing.Size(277, 311)
    Me.JournalClerk.SubTotal = 0.0R
    Me.JournalClerk.SubTotalAsChange = False
    Me.JournalClerk.SubTotalCurrencyString = ""
    Me.JournalClerk.SubTotalIsShortMedia = False
    Me.JournalClerk.TabIndex = 35
    Me.JournalClerk.Text = "CustomJournal1"
    Me.JournalClerk.Training = False
    Me.JournalClerk.TransactionName = ""
    '
    'frmSplitBill
    '
    Me.ClientSize = New System.Drawing.Size(680, 441)
    Me.Controls.Add(Me.JournalClerk)
    Me.Controls.Add(Me.JournalCurrent)
    Me.Margin = New System.Windows.Forms.Padding(2)
    Me.Name = "frmSplitBill"
    Me.ShowInTaskbar = False
    Me.Title = "Split Bill"
    Me.Controls.SetChildIndex(Me.JournalCurrent, 0)
    Me.Controls.SetChildIndex(Me.JournalClerk, 0)
    Me.ResumeLayout(False)

End Sub
    Friend WithEvents JournalCurrent As CustomControl.CustomJournal
    Friend WithEvents JournalClerk As CustomControl.CustomJournal

End Class
