<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAddNewStockNetSelectLedgerDeposit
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
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.txtDescription = New CustomControl.InputBox()
        Me.txtNoInParty = New CustomControl.InputBox()
        Me.lblNoInParty = New System.Windows.Forms.Label()
        Me.txtDateFrom = New CustomControl.InputBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtDateTo = New CustomControl.InputBox()
        Me.lblActiveUntil = New System.Windows.Forms.Label()
        Me.txtInternalRef = New CustomControl.InputBox()
        Me.lblInternalRef = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.Color.Transparent
        Me.lblDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.Location = New System.Drawing.Point(24, 54)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(130, 24)
        Me.lblDescription.TabIndex = 6
        Me.lblDescription.Text = "Description:"
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescription
        '
        Me.txtDescription.BeepDisabled = False
        Me.txtDescription.DallasFilterEnabled = False
        Me.txtDescription.DateTimeValue = New Date(CType(0, Long))
        Me.txtDescription.DecimalPlaces = 0
        Me.txtDescription.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDescription.Location = New System.Drawing.Point(160, 54)
        Me.txtDescription.MaxLength = 40
        Me.txtDescription.MultiLine = False
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtDescription.PopupColour1 = System.Drawing.Color.Empty
        Me.txtDescription.PopupColour2 = System.Drawing.Color.Empty
        Me.txtDescription.PopupFontName = ""
        Me.txtDescription.PopupFontSize = 0!
        Me.txtDescription.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtDescription.PopupForeColour = System.Drawing.Color.Empty
        Me.txtDescription.PopupTheme = CustomControl.fsButton.Themes.eAuto
        Me.txtDescription.PopupType = CustomControl.InputBox.MaskOptions.eNum_Alpha_Underscore
        Me.txtDescription.Size = New System.Drawing.Size(402, 24)
        Me.txtDescription.SwipeCardFilterEnabled = False
        Me.txtDescription.TabIndex = 9
        Me.txtDescription.Title = ""
        Me.txtDescription.WantButton = True
        '
        'txtNoInParty
        '
        Me.txtNoInParty.BeepDisabled = False
        Me.txtNoInParty.DallasFilterEnabled = False
        Me.txtNoInParty.DateTimeValue = New Date(CType(0, Long))
        Me.txtNoInParty.DecimalPlaces = 0
        Me.txtNoInParty.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNoInParty.Location = New System.Drawing.Point(160, 144)
        Me.txtNoInParty.MaxLength = 40
        Me.txtNoInParty.MultiLine = False
        Me.txtNoInParty.Name = "txtNoInParty"
        Me.txtNoInParty.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtNoInParty.PopupColour1 = System.Drawing.Color.Empty
        Me.txtNoInParty.PopupColour2 = System.Drawing.Color.Empty
        Me.txtNoInParty.PopupFontName = ""
        Me.txtNoInParty.PopupFontSize = 0!
        Me.txtNoInParty.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtNoInParty.PopupForeColour = System.Drawing.Color.Empty
        Me.txtNoInParty.PopupTheme = CustomControl.fsButton.Themes.eAuto
        Me.txtNoInParty.PopupType = CustomControl.InputBox.MaskOptions.eNum_Only
        Me.txtNoInParty.Size = New System.Drawing.Size(132, 24)
        Me.txtNoInParty.SwipeCardFilterEnabled = False
        Me.txtNoInParty.TabIndex = 11
        Me.txtNoInParty.Title = ""
        Me.txtNoInParty.WantButton = True
        '
        'lblNoInParty
        '
        Me.lblNoInParty.BackColor = System.Drawing.Color.Transparent
        Me.lblNoInParty.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNoInParty.Location = New System.Drawing.Point(24, 144)
        Me.lblNoInParty.Name = "lblNoInParty"
        Me.lblNoInParty.Size = New System.Drawing.Size(130, 24)
        Me.lblNoInParty.TabIndex = 10
        Me.lblNoInParty.Text = "No In Party:"
        Me.lblNoInParty.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDateFrom
        '
        Me.txtDateFrom.BeepDisabled = False
        Me.txtDateFrom.DallasFilterEnabled = False
        Me.txtDateFrom.DateTimeValue = New Date(CType(0, Long))
        Me.txtDateFrom.DecimalPlaces = 0
        Me.txtDateFrom.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDateFrom.Location = New System.Drawing.Point(160, 84)
        Me.txtDateFrom.MaxLength = 40
        Me.txtDateFrom.MultiLine = False
        Me.txtDateFrom.Name = "txtDateFrom"
        Me.txtDateFrom.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtDateFrom.PopupColour1 = System.Drawing.Color.Empty
        Me.txtDateFrom.PopupColour2 = System.Drawing.Color.Empty
        Me.txtDateFrom.PopupFontName = ""
        Me.txtDateFrom.PopupFontSize = 0!
        Me.txtDateFrom.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtDateFrom.PopupForeColour = System.Drawing.Color.Empty
        Me.txtDateFrom.PopupTheme = CustomControl.fsButton.Themes.eAuto
        Me.txtDateFrom.PopupType = CustomControl.InputBox.MaskOptions.eFullDateTime
        Me.txtDateFrom.Size = New System.Drawing.Size(278, 24)
        Me.txtDateFrom.SwipeCardFilterEnabled = False
        Me.txtDateFrom.TabIndex = 13
        Me.txtDateFrom.Title = ""
        Me.txtDateFrom.WantButton = True
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(24, 84)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(130, 24)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Active From:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDateTo
        '
        Me.txtDateTo.BeepDisabled = False
        Me.txtDateTo.DallasFilterEnabled = False
        Me.txtDateTo.DateTimeValue = New Date(CType(0, Long))
        Me.txtDateTo.DecimalPlaces = 0
        Me.txtDateTo.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDateTo.Location = New System.Drawing.Point(160, 114)
        Me.txtDateTo.MaxLength = 40
        Me.txtDateTo.MultiLine = False
        Me.txtDateTo.Name = "txtDateTo"
        Me.txtDateTo.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtDateTo.PopupColour1 = System.Drawing.Color.Empty
        Me.txtDateTo.PopupColour2 = System.Drawing.Color.Empty
        Me.txtDateTo.PopupFontName = ""
        Me.txtDateTo.PopupFontSize = 0!
        Me.txtDateTo.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtDateTo.PopupForeColour = System.Drawing.Color.Empty
        Me.txtDateTo.PopupTheme = CustomControl.fsButton.Themes.eAuto
        Me.txtDateTo.PopupType = CustomControl.InputBox.MaskOptions.eFullDateTime
        Me.txtDateTo.Size = New System.Drawing.Size(278, 24)
        Me.txtDateTo.SwipeCardFilterEnabled = False
        Me.txtDateTo.TabIndex = 16
        Me.txtDateTo.Title = ""
        Me.txtDateTo.WantButton = True
        '
        'lblActiveUntil
        '
        Me.lblActiveUntil.BackColor = System.Drawing.Color.Transparent
        Me.lblActiveUntil.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblActiveUntil.Location = New System.Drawing.Point(24, 114)
        Me.lblActiveUntil.Name = "lblActiveUntil"
        Me.lblActiveUntil.Size = New System.Drawing.Size(130, 24)
        Me.lblActiveUntil.TabIndex = 15
        Me.lblActiveUntil.Text = "Active Until:"
        Me.lblActiveUntil.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtInternalRef
        '
        Me.txtInternalRef.BeepDisabled = False
        Me.txtInternalRef.DallasFilterEnabled = False
        Me.txtInternalRef.DateTimeValue = New Date(CType(0, Long))
        Me.txtInternalRef.DecimalPlaces = 0
        Me.txtInternalRef.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtInternalRef.Location = New System.Drawing.Point(160, 174)
        Me.txtInternalRef.MaxLength = 32
        Me.txtInternalRef.MultiLine = False
        Me.txtInternalRef.Name = "txtInternalRef"
        Me.txtInternalRef.PopupButtonColour = System.Drawing.Color.Empty
        Me.txtInternalRef.PopupColour1 = System.Drawing.Color.Empty
        Me.txtInternalRef.PopupColour2 = System.Drawing.Color.Empty
        Me.txtInternalRef.PopupFontName = ""
        Me.txtInternalRef.PopupFontSize = 0!
        Me.txtInternalRef.PopupFontStyle = System.Drawing.FontStyle.Regular
        Me.txtInternalRef.PopupForeColour = System.Drawing.Color.Empty
        Me.txtInternalRef.PopupTheme = CustomControl.fsButton.Themes.eAuto
        Me.txtInternalRef.PopupType = CustomControl.InputBox.MaskOptions.eNum_Alpha_Underscore
        Me.txtInternalRef.Size = New System.Drawing.Size(278, 24)
        Me.txtInternalRef.SwipeCardFilterEnabled = False
        Me.txtInternalRef.TabIndex = 18
        Me.txtInternalRef.Title = ""
        Me.txtInternalRef.WantButton = True
        '
        'lblInternalRef
        '
        Me.lblInternalRef.BackColor = System.Drawing.Color.Transparent
        Me.lblInternalRef.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInternalRef.Location = New System.Drawing.Point(24, 174)
        Me.lblInternalRef.Name = "lblInternalRef"
        Me.lblInternalRef.Size = New System.Drawing.Size(130, 24)
        Me.lblInternalRef.TabIndex = 17
        Me.lblInternalRef.Text = "Internal Ref:"
        Me.lblInternalRef.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmAddNewStockNetSelectLedgerDeposit
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(577, 263)
        Me.Controls.Add(Me.txtInternalRef)
        Me.Controls.Add(Me.lblInternalRef)
        Me.Controls.Add(Me.txtDateTo)
        Me.Controls.Add(Me.lblActiveUntil)
        Me.Controls.Add(Me.txtDateFrom)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtNoInParty)
        Me.Controls.Add(Me.lblNoInParty)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.lblDescription)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmAddNewStockNetSelectLedgerDeposit"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Title = "Enter New"
        Me.Controls.SetChildIndex(Me.lblDescription, 0)
        Me.Controls.SetChildIndex(Me.txtDescription, 0)
        Me.Controls.SetChildIndex(Me.lblNoInParty, 0)
        Me.Controls.SetChildIndex(Me.txtNoInParty, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.txtDateFrom, 0)
        Me.Controls.SetChildIndex(Me.lblActiveUntil, 0)
        Me.Controls.SetChildIndex(Me.txtDateTo, 0)
        Me.Controls.SetChildIndex(Me.lblInternalRef, 0)
        Me.Controls.SetChildIndex(Me.txtInternalRef, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents txtDescription As CustomControl.InputBox
    Friend WithEvents txtNoInParty As CustomControl.InputBox
    Friend WithEvents lblNoInParty As System.Windows.Forms.Label
    Friend WithEvents txtDateFrom As CustomControl.InputBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtDateTo As CustomControl.InputBox
    Friend WithEvents lblActiveUntil As System.Windows.Forms.Label
    Friend WithEvents txtInternalRef As CustomControl.InputBox
    Friend WithEvents lblInternalRef As System.Windows.Forms.Label
End Class
