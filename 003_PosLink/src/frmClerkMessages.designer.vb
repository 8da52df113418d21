<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmClerkMessages
    Inherits PosLink.frmPopupBase

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lstMessages = New CustomControl.RoundedListview()
        Me.txtReplyMessage = New System.Windows.Forms.TextBox()
        Me.txtSubject = New System.Windows.Forms.TextBox()
        Me.txtTo = New System.Windows.Forms.TextBox()
        Me.lblSubJect = New System.Windows.Forms.Label()
        Me.btnTo = New System.Windows.Forms.Button()
        Me.lstFolders = New CustomControl.RoundedListview()
        Me.InputKeyboard1 = New CustomControl.OnScreenKeyboard()
        Me.SuspendLayout()
        '
        'lstMessages
        '
        Me.lstMessages.AllowHilightItem = True
        Me.lstMessages.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lstMessages.BackColor = System.Drawing.Color.Transparent
        Me.lstMessages.BackGroundColour = System.Drawing.Color.Black
        Me.lstMessages.BeepDisabled = False
        Me.lstMessages.ButtonTheme = CustomControl.fsButton.Themes.Theme7
        Me.lstMessages.CancelButtonText = "ESC"
        Me.lstMessages.ClearBufferDelay = 3
        Me.lstMessages.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstMessages.ForeColor = System.Drawing.Color.White
        Me.lstMessages.HeaderHeight = 30
        Me.lstMessages.HilightBackColour = System.Drawing.Color.White
        Me.lstMessages.HilightForeColour = System.Drawing.Color.Black
        Me.lstMessages.ItemPadding = 0
        Me.lstMessages.Location = New System.Drawing.Point(150, 47)
        Me.lstMessages.MultiSelectMode = False
        Me.lstMessages.MultiToggleMode = False
        Me.lstMessages.Name = "lstMessages"
        Me.lstMessages.NoRecordsText = ""
        Me.lstMessages.OKButtonText = "OK"
        Me.lstMessages.ResizeColNo = 0
        Me.lstMessages.SearchCol = 2
        Me.lstMessages.SelectedIndex = 0
        Me.lstMessages.ShowOkCancelKeys = True
        Me.lstMessages.ShowScrollKeys = True
        Me.lstMessages.Size = New System.Drawing.Size(664, 245)
        Me.lstMessages.TabIndex = 6
        Me.lstMessages.Text = "RoundedListview1"
        Me.lstMessages.TopIndex = CType(0, Long)
        Me.lstMessages.UseFilteredSearch = False
        '
        'txtReplyMessage
        '
        Me.txtReplyMessage.Location = New System.Drawing.Point(150, 114)
        Me.txtReplyMessage.Multiline = True
        Me.txtReplyMessage.Name = "txtReplyMessage"
        Me.txtReplyMessage.Size = New System.Drawing.Size(664, 178)
        Me.txtReplyMessage.TabIndex = 7
        Me.txtReplyMessage.Visible = False
        '
        'txtSubject
        '
        Me.txtSubject.Location = New System.Drawing.Point(224, 86)
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.Size = New System.Drawing.Size(590, 22)
        Me.txtSubject.TabIndex = 8
        '
        'txtTo
        '
        Me.txtTo.Location = New System.Drawing.Point(224, 58)
        Me.txtTo.Name = "txtTo"
        Me.txtTo.Size = New System.Drawing.Size(590, 22)
        Me.txtTo.TabIndex = 9
        '
        'lblSubJect
        '
        Me.lblSubJect.Location = New System.Drawing.Point(156, 86)
        Me.lblSubJect.Name = "lblSubJect"
        Me.lblSubJect.Size = New System.Drawing.Size(62, 22)
        Me.lblSubJect.TabIndex = 10
        Me.lblSubJect.Text = "Subject:"
        Me.lblSubJect.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnTo
        '
        Me.btnTo.Location = New System.Drawing.Point(156, 58)
        Me.btnTo.Name = "btnTo"
        Me.btnTo.Size = New System.Drawing.Size(62, 23)
        Me.btnTo.TabIndex = 11
        Me.btnTo.Text = "To..."
        Me.btnTo.UseVisualStyleBackColor = True
        '
        'lstFolders
        '
        Me.lstFolders.AllowHilightItem = True
        Me.lstFolders.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lstFolders.BackColor = System.Drawing.Color.Transparent
        Me.lstFolders.BackGroundColour = System.Drawing.Color.Black
        Me.lstFolders.BeepDisabled = False
        Me.lstFolders.ButtonTheme = CustomControl.fsButton.Themes.Theme7
        Me.lstFolders.CancelButtonText = "ESC"
        Me.lstFolders.ClearBufferDelay = 3
        Me.lstFolders.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstFolders.ForeColor = System.Drawing.Color.White
        Me.lstFolders.HeaderHeight = 30
        Me.lstFolders.HilightBackColour = System.Drawing.Color.White
        Me.lstFolders.HilightForeColour = System.Drawing.Color.Black
        Me.lstFolders.ItemPadding = 0
        Me.lstFolders.Location = New System.Drawing.Point(12, 47)
        Me.lstFolders.MultiSelectMode = False
        Me.lstFolders.MultiToggleMode = False
        Me.lstFolders.Name = "lstFolders"
        Me.lstFolders.NoRecordsText = ""
        Me.lstFolders.OKButtonText = "OK"
        Me.lstFolders.ResizeColNo = 0
        Me.lstFolders.SearchCol = 2
        Me.lstFolders.SelectedIndex = 0
        Me.lstFolders.ShowOkCancelKeys = False
        Me.lstFolders.ShowScrollKeys = False
        Me.lstFolders.Size = New System.Drawing.Size(132, 453)
        Me.lstFolders.TabIndex = 12
        Me.lstFolders.TopIndex = CType(0, Long)
        Me.lstFolders.UseFilteredSearch = False
        '
        'InputKeyboard1
        '
        Me.InputKeyboard1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InputKeyboard1.ArrowKeys = False
        Me.InputKeyboard1.BackColor = System.Drawing.Color.Transparent
        Me.InputKeyboard1.BeepDisabled = False
        Me.InputKeyboard1.ButtonColour = System.Drawing.Color.LightGray
        Me.InputKeyboard1.ButtonTheme = CustomControl.fsButton.Themes.Theme7
        Me.InputKeyboard1.CapsLock = False
        Me.InputKeyboard1.DontShiftNumbers = False
        Me.InputKeyboard1.FocusControl = Nothing
        Me.InputKeyboard1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.InputKeyboard1.Location = New System.Drawing.Point(12, 299)
        Me.InputKeyboard1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.InputKeyboard1.MaxChars = CType(0, Long)
        Me.InputKeyboard1.MultiLine = False
        Me.InputKeyboard1.Name = "InputKeyboard1"
        Me.InputKeyboard1.ShowCaps = True
        Me.InputKeyboard1.Size = New System.Drawing.Size(802, 201)
        Me.InputKeyboard1.SuspendPaint = False
        Me.InputKeyboard1.TabIndex = 13
        '
        'frmClerkMessages
        '
        Me.ClientSize = New System.Drawing.Size(826, 553)
        Me.Controls.Add(Me.InputKeyboard1)
        Me.Controls.Add(Me.lstFolders)
        Me.Controls.Add(Me.btnTo)
        Me.Controls.Add(Me.lblSubJect)
        Me.Controls.Add(Me.txtTo)
        Me.Controls.Add(Me.txtSubject)
        Me.Controls.Add(Me.txtReplyMessage)
        Me.Controls.Add(Me.lstMessages)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmClerkMessages"
        Me.Title = "Messages"
        Me.WantExitButton = False
        Me.WantOKButton = False
        Me.Controls.SetChildIndex(Me.lstMessages, 0)
        Me.Controls.SetChildIndex(Me.txtReplyMessage, 0)
        Me.Controls.SetChildIndex(Me.txtSubject, 0)
        Me.Controls.SetChildIndex(Me.txtTo, 0)
        Me.Controls.SetChildIndex(Me.lblSubJect, 0)
        Me.Controls.SetChildIndex(Me.btnTo, 0)
        Me.Controls.SetChildIndex(Me.lstFolders, 0)
        Me.Controls.SetChildIndex(Me.InputKeyboard1, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstMessages As CustomControl.RoundedListview
    Friend WithEvents txtReplyMessage As System.Windows.Forms.TextBox
    Friend WithEvents txtSubject As System.Windows.Forms.TextBox
    Friend WithEvents txtTo As System.Windows.Forms.TextBox
    Friend WithEvents lblSubJect As System.Windows.Forms.Label
    Friend WithEvents btnTo As System.Windows.Forms.Button
    Friend WithEvents lstFolders As CustomControl.RoundedListview
    Friend WithEvents InputKeyboard1 As CustomControl.OnScreenKeyboard
End Class
