<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSaveAs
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
        Me.lstFolders = New CustomControl.RoundedListview()
        Me.txtFileName = New CustomControl.InputBox()
        Me.comDrive = New CustomControl.ComboBoxEx2()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lstFolders
        '
        Me.lstFolders.AllowHilightItem = True
        Me.lstFolders.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstFolders.BackColor = System.Drawing.Color.Transparent
        Me.lstFolders.BackGroundColour = System.Drawing.Color.Black
        Me.lstFolders.BeepDisabled = False
        Me.lstFolders.CancelButtonText = "ESC"
        Me.lstFolders.ClearBufferDelay = 3
        Me.lstFolders.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstFolders.ForeColor = System.Drawing.Color.White
        Me.lstFolders.HeaderHeight = 30
        Me.lstFolders.HilightBackColour = System.Drawing.Color.White
        Me.lstFolders.HilightForeColour = System.Drawing.Color.Black
        Me.lstFolders.ItemPadding = 0
        Me.lstFolders.Location = New System.Drawing.Point(12, 84)
        Me.lstFolders.MultiSelectMode = False
        Me.lstFolders.MultiToggleMode = False
        Me.lstFolders.Name = "lstFolders"
        Me.lstFolders.NoRecordsText = ""
        Me.lstFolders.OKButtonText = "OK"
        Me.lstFolders.SearchCol = 2
        Me.lstFolders.SelectedIndex = 0
        Me.lstFolders.ShowOkCancelKeys = False
        Me.lstFolders.ShowScrollKeys = True
        Me.lstFolders.Size = New System.Drawing.Size(688, 223)
        Me.lstFolders.TabIndex = 11
        Me.lstFolders.Text = "RoundedListview1"
        Me.lstFolders.TopIndex = 0L
        Me.lstFolders.UseFilteredSearch = False
        '
        'txtFileName
        '
        Me.txtFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFileName.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold)
        Me.txtFileName.Location = New System.Drawing.Point(136, 313)
        Me.txtFileName.Name = "txtFileName"
        Me.txtFileName.PopupType = CustomControl.InputBox.MaskOptions.Text
        Me.txtFileName.Size = New System.Drawing.Size(531, 32)
        Me.txtFileName.TabIndex = 13
        '
        'comDrive
        '
        Me.comDrive.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.comDrive.BackgroundColour = System.Drawing.Color.White
        Me.comDrive.BeepDisabled = False
        Me.comDrive.ButtonColour = System.Drawing.Color.Empty
        Me.comDrive.ButtonTextColour = System.Drawing.Color.Empty
        Me.comDrive.ButtonTheme = CustomControl.fsButton.Themes.[Default]
        Me.comDrive.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.comDrive.Location = New System.Drawing.Point(95, 42)
        Me.comDrive.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.comDrive.MaxDropItems = 10
        Me.comDrive.Name = "comDrive"
        Me.comDrive.SelectedIndex = 0
        Me.comDrive.SelectedItem = Nothing
        Me.comDrive.Size = New System.Drawing.Size(561, 37)
        Me.comDrive.TabIndex = 102
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 42)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(77, 37)
        Me.Label1.TabIndex = 101
        Me.Label1.Text = "Drive:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(15, 313)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(115, 32)
        Me.Label3.TabIndex = 103
        Me.Label3.Text = "File Name:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmSaveAs
        '
        Me.ClientSize = New System.Drawing.Size(712, 393)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.comDrive)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtFileName)
        Me.Controls.Add(Me.lstFolders)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmSaveAs"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Controls.SetChildIndex(Me.lstFolders, 0)
        Me.Controls.SetChildIndex(Me.txtFileName, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.comDrive, 0)
        Me.Controls.SetChildIndex(Me.Label3, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lstFolders As CustomControl.RoundedListview
    Friend WithEvents txtFileName As CustomControl.InputBox
    Friend WithEvents comDrive As CustomControl.ComboBoxEx2
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
End Class
