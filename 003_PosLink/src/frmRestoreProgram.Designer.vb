<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRestoreProgram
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
        Me.lstFiles = New CustomControl.RoundedListview()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.lblFolder = New System.Windows.Forms.Label()
        Me.txtFolder = New CustomControl.InputBox()
        Me.SuspendLayout()
        '
        'lstFiles
        '
        Me.lstFiles.AllowHilightItem = True
        Me.lstFiles.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstFiles.BackColor = System.Drawing.Color.Transparent
        Me.lstFiles.BackGroundColour = System.Drawing.Color.Black
        Me.lstFiles.BeepDisabled = False
        Me.lstFiles.CancelButtonText = "ESC"
        Me.lstFiles.ClearBufferDelay = 3
        Me.lstFiles.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstFiles.ForeColor = System.Drawing.Color.White
        Me.lstFiles.HeaderHeight = 30
        Me.lstFiles.HilightBackColour = System.Drawing.Color.White
        Me.lstFiles.HilightForeColour = System.Drawing.Color.Black
        Me.lstFiles.ItemPadding = 0
        Me.lstFiles.Location = New System.Drawing.Point(15, 82)
        Me.lstFiles.MultiSelectMode = False
        Me.lstFiles.MultiToggleMode = False
        Me.lstFiles.Name = "lstFiles"
        Me.lstFiles.NoRecordsText = ""
        Me.lstFiles.OKButtonText = "OK"
        Me.lstFiles.SearchCol = 2
        Me.lstFiles.SelectedIndex = 0
        Me.lstFiles.ShowOkCancelKeys = True
        Me.lstFiles.ShowScrollKeys = True
        Me.lstFiles.Size = New System.Drawing.Size(518, 440)
        Me.lstFiles.TabIndex = 3
        Me.lstFiles.Text = "RoundedListview1"
        Me.lstFiles.TopIndex = 0
        Me.lstFiles.UseFilteredSearch = False
        '
        'lblMessage
        '
        Me.lblMessage.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMessage.BackColor = System.Drawing.Color.Transparent
        Me.lblMessage.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMessage.Location = New System.Drawing.Point(15, 124)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(519, 229)
        Me.lblMessage.TabIndex = 5
        Me.lblMessage.Text = "lblMessage"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblMessage.Visible = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(15, 357)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(518, 44)
        Me.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar1.TabIndex = 6
        Me.ProgressBar1.Visible = False
        '
        'lblFolder
        '
        Me.lblFolder.AutoSize = True
        Me.lblFolder.BackColor = System.Drawing.Color.Transparent
        Me.lblFolder.Location = New System.Drawing.Point(17, 56)
        Me.lblFolder.Name = "lblFolder"
        Me.lblFolder.Size = New System.Drawing.Size(50, 16)
        Me.lblFolder.TabIndex = 7
        Me.lblFolder.Text = "Folder:"
        Me.lblFolder.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtFolder
        '
        Me.txtFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFolder.Location = New System.Drawing.Point(74, 54)
        Me.txtFolder.Name = "txtFolder"
        Me.txtFolder.PopupType = CustomControl.[InputBox].MaskOptions.eFolder
        Me.txtFolder.Size = New System.Drawing.Size(460, 22)
        Me.txtFolder.TabIndex = 8
        '
        'frmRestoreProgram
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(553, 549)
        Me.Controls.Add(Me.txtFolder)
        Me.Controls.Add(Me.lblFolder)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.lstFiles)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmRestoreProgram"
        Me.Title = "Select Program"
        Me.WantExitButton = False
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.lstFiles, 0)
        Me.Controls.SetChildIndex(Me.lblMessage, 0)
        Me.Controls.SetChildIndex(Me.ProgressBar1, 0)
        Me.Controls.SetChildIndex(Me.lblFolder, 0)
        Me.Controls.SetChildIndex(Me.txtFolder, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lstFiles As CustomControl.RoundedListview
    Friend WithEvents lblMessage As Label
    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents lblFolder As Label
    Friend WithEvents txtFolder As CustomControl.InputBox
End Class
