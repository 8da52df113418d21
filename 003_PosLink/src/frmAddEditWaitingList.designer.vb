<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAddEditWaitingList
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
        Me.LabelEx2 = New CustomControl.LabelEx()
        Me.txtCustomerName = New CustomControl.InputBox()
        Me.LabelEx3 = New CustomControl.LabelEx()
        Me.txtCovers = New CustomControl.InputBox()
        Me.LabelEx5 = New CustomControl.LabelEx()
        Me.txtPhoneNo = New CustomControl.InputBox()
        Me.LabelEx6 = New CustomControl.LabelEx()
        Me.txtTableNo = New CustomControl.InputBox()
        Me.LabelEx7 = New CustomControl.LabelEx()
        Me.txtNotes = New CustomControl.InputBox()
        Me.LabelEx1 = New CustomControl.LabelEx()
        Me.comPager = New CustomControl.ComboBoxEx()
        Me.SuspendLayout()
        '
        'LabelEx2
        '
        Me.LabelEx2.BackColor = System.Drawing.Color.Transparent
        Me.LabelEx2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelEx2.Location = New System.Drawing.Point(12, 70)
        Me.LabelEx2.Name = "LabelEx2"
        Me.LabelEx2.Size = New System.Drawing.Size(156, 28)
        Me.LabelEx2.TabIndex = 9
        Me.LabelEx2.Text = "Customer Name"
        Me.LabelEx2.TextAlign = CustomControl.LabelEx.eContentAlignment.vMid_Right
        '
        'txtCustomerName
        '
        Me.txtCustomerName.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCustomerName.Location = New System.Drawing.Point(174, 70)
        Me.txtCustomerName.LookFeel = CustomControl.InputBox.enumLookAndFeel.Blue
        Me.txtCustomerName.Name = "txtCustomerName"
        Me.txtCustomerName.PopupType = CustomControl.InputBox.MaskOptions.eFullKeyboard
        Me.txtCustomerName.Size = New System.Drawing.Size(530, 28)
        Me.txtCustomerName.TabIndex = 8
        '
        'LabelEx3
        '
        Me.LabelEx3.BackColor = System.Drawing.Color.Transparent
        Me.LabelEx3.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelEx3.Location = New System.Drawing.Point(12, 106)
        Me.LabelEx3.Name = "LabelEx3"
        Me.LabelEx3.Size = New System.Drawing.Size(156, 28)
        Me.LabelEx3.TabIndex = 11
        Me.LabelEx3.Text = "Covers"
        Me.LabelEx3.TextAlign = CustomControl.LabelEx.eContentAlignment.vMid_Right
        '
        'txtCovers
        '
        Me.txtCovers.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtCovers.Location = New System.Drawing.Point(174, 106)
        Me.txtCovers.LookFeel = CustomControl.InputBox.enumLookAndFeel.Blue
        Me.txtCovers.Name = "txtCovers"
        Me.txtCovers.PopupType = CustomControl.InputBox.MaskOptions.eNumber
        Me.txtCovers.Size = New System.Drawing.Size(135, 28)
        Me.txtCovers.TabIndex = 10
        '
        'LabelEx5
        '
        Me.LabelEx5.BackColor = System.Drawing.Color.Transparent
        Me.LabelEx5.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelEx5.Location = New System.Drawing.Point(12, 141)
        Me.LabelEx5.Name = "LabelEx5"
        Me.LabelEx5.Size = New System.Drawing.Size(156, 28)
        Me.LabelEx5.TabIndex = 15
        Me.LabelEx5.Text = "Phone No"
        Me.LabelEx5.TextAlign = CustomControl.LabelEx.eContentAlignment.vMid_Right
        '
        'txtPhoneNo
        '
        Me.txtPhoneNo.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtPhoneNo.Location = New System.Drawing.Point(174, 141)
        Me.txtPhoneNo.LookFeel = CustomControl.InputBox.enumLookAndFeel.Blue
        Me.txtPhoneNo.Name = "txtPhoneNo"
        Me.txtPhoneNo.PopupType = CustomControl.InputBox.MaskOptions.ePhoneNo
        Me.txtPhoneNo.Size = New System.Drawing.Size(530, 28)
        Me.txtPhoneNo.TabIndex = 14
        '
        'LabelEx6
        '
        Me.LabelEx6.BackColor = System.Drawing.Color.Transparent
        Me.LabelEx6.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelEx6.Location = New System.Drawing.Point(12, 176)
        Me.LabelEx6.Name = "LabelEx6"
        Me.LabelEx6.Size = New System.Drawing.Size(156, 28)
        Me.LabelEx6.TabIndex = 17
        Me.LabelEx6.Text = "Table No"
        Me.LabelEx6.TextAlign = CustomControl.LabelEx.eContentAlignment.vMid_Right
        '
        'txtTableNo
        '
        Me.txtTableNo.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtTableNo.Location = New System.Drawing.Point(174, 176)
        Me.txtTableNo.LookFeel = CustomControl.InputBox.enumLookAndFeel.Blue
        Me.txtTableNo.Name = "txtTableNo"
        Me.txtTableNo.PopupType = CustomControl.InputBox.MaskOptions.eNumber
        Me.txtTableNo.Size = New System.Drawing.Size(135, 28)
        Me.txtTableNo.TabIndex = 16
        '
        'LabelEx7
        '
        Me.LabelEx7.BackColor = System.Drawing.Color.Transparent
        Me.LabelEx7.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelEx7.Location = New System.Drawing.Point(12, 211)
        Me.LabelEx7.Name = "LabelEx7"
        Me.LabelEx7.Size = New System.Drawing.Size(156, 28)
        Me.LabelEx7.TabIndex = 19
        Me.LabelEx7.Text = "Notes"
        Me.LabelEx7.TextAlign = CustomControl.LabelEx.eContentAlignment.vMid_Right
        '
        'txtNotes
        '
        Me.txtNotes.ButtonTextColour = System.Drawing.Color.Empty
        Me.txtNotes.Location = New System.Drawing.Point(174, 211)
        Me.txtNotes.LookFeel = CustomControl.InputBox.enumLookAndFeel.Blue
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.PopupType = CustomControl.InputBox.MaskOptions.eFullKeyboard
        Me.txtNotes.Size = New System.Drawing.Size(530, 28)
        Me.txtNotes.TabIndex = 18
        '
        'LabelEx1
        '
        Me.LabelEx1.BackColor = System.Drawing.Color.Transparent
        Me.LabelEx1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelEx1.Location = New System.Drawing.Point(11, 247)
        Me.LabelEx1.Name = "LabelEx1"
        Me.LabelEx1.Size = New System.Drawing.Size(156, 28)
        Me.LabelEx1.TabIndex = 20
        Me.LabelEx1.Text = "Pager"
        Me.LabelEx1.TextAlign = CustomControl.LabelEx.eContentAlignment.vMid_Right
        '
        'comPager
        '
        Me.comPager.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.comPager.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comPager.FormattingEnabled = True
        Me.comPager.Location = New System.Drawing.Point(174, 247)
        Me.comPager.Name = "comPager"
        Me.comPager.Size = New System.Drawing.Size(247, 27)
        Me.comPager.TabIndex = 21
        '
        'frmAddEditWaitingList
        '
        Me.ClientSize = New System.Drawing.Size(730, 337)
        Me.Controls.Add(Me.comPager)
        Me.Controls.Add(Me.LabelEx1)
        Me.Controls.Add(Me.LabelEx7)
        Me.Controls.Add(Me.txtNotes)
        Me.Controls.Add(Me.LabelEx6)
        Me.Controls.Add(Me.txtTableNo)
        Me.Controls.Add(Me.LabelEx5)
        Me.Controls.Add(Me.txtPhoneNo)
        Me.Controls.Add(Me.LabelEx3)
        Me.Controls.Add(Me.txtCovers)
        Me.Controls.Add(Me.LabelEx2)
        Me.Controls.Add(Me.txtCustomerName)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmAddEditWaitingList"
        Me.Controls.SetChildIndex(Me.txtCustomerName, 0)
        Me.Controls.SetChildIndex(Me.LabelEx2, 0)
        Me.Controls.SetChildIndex(Me.txtCovers, 0)
        Me.Controls.SetChildIndex(Me.LabelEx3, 0)
        Me.Controls.SetChildIndex(Me.txtPhoneNo, 0)
        Me.Controls.SetChildIndex(Me.LabelEx5, 0)
        Me.Controls.SetChildIndex(Me.txtTableNo, 0)
        Me.Controls.SetChildIndex(Me.LabelEx6, 0)
        Me.Controls.SetChildIndex(Me.txtNotes, 0)
        Me.Controls.SetChildIndex(Me.LabelEx7, 0)
        Me.Controls.SetChildIndex(Me.LabelEx1, 0)
        Me.Controls.SetChildIndex(Me.comPager, 0)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LabelEx2 As CustomControl.LabelEx
    Friend WithEvents txtCustomerName As CustomControl.InputBox
    Friend WithEvents LabelEx3 As CustomControl.LabelEx
    Friend WithEvents txtCovers As CustomControl.InputBox
    Friend WithEvents LabelEx5 As CustomControl.LabelEx
    Friend WithEvents txtPhoneNo As CustomControl.InputBox
    Friend WithEvents LabelEx6 As CustomControl.LabelEx
    Friend WithEvents txtTableNo As CustomControl.InputBox
    Friend WithEvents LabelEx7 As CustomControl.LabelEx
    Friend WithEvents txtNotes As CustomControl.InputBox
    Friend WithEvents LabelEx1 As CustomControl.LabelEx
    Friend WithEvents comPager As CustomControl.ComboBoxEx
End Class
