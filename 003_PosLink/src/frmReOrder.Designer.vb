<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReOrder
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
        Me.JournalCurrent = New CustomControl.CustomJournal()
        Me.SuspendLayout()
        '
        'JournalCurrent
        '
        Me.JournalCurrent.AltSubTotalCurrencyString = ""
        Me.JournalCurrent.AltSubTotalExchRate = 0.0R
        Me.JournalCurrent.BackColor = System.Drawing.Color.White
        Me.JournalCurrent.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.JournalCurrent.HeaderBackColour = System.Drawing.Color.FromArgb(CType(CType(172, Byte), Integer), CType(CType(168, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.JournalCurrent.HeaderFontName = "Microsoft Sans Serif"
        Me.JournalCurrent.HeaderFontSize = 8.25!
        Me.JournalCurrent.HeaderFontStyle = System.Drawing.FontStyle.Regular
        Me.JournalCurrent.HeaderSize = 39
        Me.JournalCurrent.HeaderTextColour = System.Drawing.Color.Black
        Me.JournalCurrent.Location = New System.Drawing.Point(10, 46)
        Me.JournalCurrent.Margin = New System.Windows.Forms.Padding(1)
        Me.JournalCurrent.Mode = CustomControl.CustomJournal.eJournalMode.xAuditRoll
        Me.JournalCurrent.ModeText = ""
        Me.JournalCurrent.MultiSelectMode = False
        Me.JournalCurrent.SeatingArea = ""
        Me.JournalCurrent.SelectionSelectsCondiments = False
        Me.JournalCurrent.ShowAltSubTotal = False
        Me.JournalCurrent.ShowScrollKeys = True
        Me.JournalCurrent.ShowSubTotal = True
        Me.JournalCurrent.ShowTransactionSelector = False
        Me.JournalCurrent.Size = New System.Drawing.Size(467, 323)
        Me.JournalCurrent.SubTotal = 0.0R
        Me.JournalCurrent.SubTotalAsChange = False
        Me.JournalCurrent.SubTotalCurrencyString = ""
        Me.JournalCurrent.SubTotalIsShortMedia = False
        Me.JournalCurrent.TabIndex = 31
        Me.JournalCurrent.Text = "JournalCurrent"
        Me.JournalCurrent.Training = False
        Me.JournalCurrent.TransactionName = ""
        '
        'frmReOrder
        '
        Me.ClientSize = New System.Drawing.Size(497, 427)
        Me.Controls.Add(Me.JournalCurrent)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.ShowInTaskbar = False
        Me.Title = "ReOrder Items"
        Me.Controls.SetChildIndex(Me.JournalCurrent, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents JournalCurrent As CustomControl.CustomJournal
End Class
