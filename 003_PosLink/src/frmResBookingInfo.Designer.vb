<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmResBookingInfo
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
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.txtInfo = New System.Windows.Forms.Label()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.txtCustomField = New System.Windows.Forms.Label()
        Me.lblCustomField = New System.Windows.Forms.Label()
        Me.txtCustomerType = New System.Windows.Forms.Label()
        Me.lblCustomerType = New System.Windows.Forms.Label()
        Me.txtcompany = New System.Windows.Forms.Label()
        Me.lblcompany = New System.Windows.Forms.Label()
        Me.txtAnniversary = New System.Windows.Forms.Label()
        Me.lblAnniversary = New System.Windows.Forms.Label()
        Me.txtBirthday = New System.Windows.Forms.Label()
        Me.lblBirthday = New System.Windows.Forms.Label()
        Me.txtLabels = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtBookingComments = New System.Windows.Forms.TextBox()
        Me.txtCustomerComments = New System.Windows.Forms.TextBox()
        Me.lblBookingNotes = New System.Windows.Forms.Label()
        Me.lblCustomerNotes = New System.Windows.Forms.Label()
        Me.lblMobile = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtCovers = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtMenu = New System.Windows.Forms.Label()
        Me.lblMenuj = New System.Windows.Forms.Label()
        Me.txtPromotions = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtChannel = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtTable = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtName = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtLeaveTime = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.txtArrivalTime = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtPhone = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtEMail = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtBookingRef = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.lstPayments = New System.Windows.Forms.ListView()
        Me.tabPageExtras = New System.Windows.Forms.TabPage()
        Me.lstExtras = New System.Windows.Forms.ListView()
        Me.tabPreOrders = New System.Windows.Forms.TabPage()
        Me.lstPreOrders = New System.Windows.Forms.ListView()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.tabPageExtras.SuspendLayout()
        Me.tabPreOrders.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.tabPageExtras)
        Me.TabControl1.Controls.Add(Me.tabPreOrders)
        Me.TabControl1.Location = New System.Drawing.Point(12, 35)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(804, 507)
        Me.TabControl1.TabIndex = 127
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.txtInfo)
        Me.TabPage1.Controls.Add(Me.lblInfo)
        Me.TabPage1.Controls.Add(Me.txtCustomField)
        Me.TabPage1.Controls.Add(Me.lblCustomField)
        Me.TabPage1.Controls.Add(Me.txtCustomerType)
        Me.TabPage1.Controls.Add(Me.lblCustomerType)
        Me.TabPage1.Controls.Add(Me.txtcompany)
        Me.TabPage1.Controls.Add(Me.lblcompany)
        Me.TabPage1.Controls.Add(Me.txtAnniversary)
        Me.TabPage1.Controls.Add(Me.lblAnniversary)
        Me.TabPage1.Controls.Add(Me.txtBirthday)
        Me.TabPage1.Controls.Add(Me.lblBirthday)
        Me.TabPage1.Controls.Add(Me.txtLabels)
        Me.TabPage1.Controls.Add(Me.Label13)
        Me.TabPage1.Controls.Add(Me.txtBookingComments)
        Me.TabPage1.Controls.Add(Me.txtCustomerComments)
        Me.TabPage1.Controls.Add(Me.lblBookingNotes)
        Me.TabPage1.Controls.Add(Me.lblCustomerNotes)
        Me.TabPage1.Controls.Add(Me.lblMobile)
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.txtCovers)
        Me.TabPage1.Controls.Add(Me.Label14)
        Me.TabPage1.Controls.Add(Me.txtMenu)
        Me.TabPage1.Controls.Add(Me.lblMenuj)
        Me.TabPage1.Controls.Add(Me.txtPromotions)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.txtChannel)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.txtTable)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Controls.Add(Me.txtName)
        Me.TabPage1.Controls.Add(Me.Label10)
        Me.TabPage1.Controls.Add(Me.txtLeaveTime)
        Me.TabPage1.Controls.Add(Me.Label12)
        Me.TabPage1.Controls.Add(Me.txtArrivalTime)
        Me.TabPage1.Controls.Add(Me.Label11)
        Me.TabPage1.Controls.Add(Me.txtPhone)
        Me.TabPage1.Controls.Add(Me.Label8)
        Me.TabPage1.Controls.Add(Me.txtEMail)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.txtBookingRef)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(796, 478)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Details"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'txtInfo
        '
        Me.txtInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtInfo.BackColor = System.Drawing.Color.Transparent
        Me.txtInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtInfo.Location = New System.Drawing.Point(502, 139)
        Me.txtInfo.Name = "txtInfo"
        Me.txtInfo.Size = New System.Drawing.Size(285, 21)
        Me.txtInfo.TabIndex = 168
        Me.txtInfo.Text = "txtInfo"
        Me.txtInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblInfo
        '
        Me.lblInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.Location = New System.Drawing.Point(502, 112)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(285, 21)
        Me.lblInfo.TabIndex = 167
        Me.lblInfo.Text = "Info"
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCustomField
        '
        Me.txtCustomField.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCustomField.BackColor = System.Drawing.Color.Transparent
        Me.txtCustomField.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCustomField.Location = New System.Drawing.Point(499, 247)
        Me.txtCustomField.Name = "txtCustomField"
        Me.txtCustomField.Size = New System.Drawing.Size(288, 21)
        Me.txtCustomField.TabIndex = 166
        Me.txtCustomField.Text = "St Valentines Offer"
        Me.txtCustomField.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCustomField
        '
        Me.lblCustomField.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCustomField.BackColor = System.Drawing.Color.Transparent
        Me.lblCustomField.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCustomField.Location = New System.Drawing.Point(499, 220)
        Me.lblCustomField.Name = "lblCustomField"
        Me.lblCustomField.Size = New System.Drawing.Size(288, 21)
        Me.lblCustomField.TabIndex = 165
        Me.lblCustomField.Text = "Custom Field"
        Me.lblCustomField.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCustomerType
        '
        Me.txtCustomerType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtCustomerType.BackColor = System.Drawing.Color.Transparent
        Me.txtCustomerType.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCustomerType.Location = New System.Drawing.Point(499, 193)
        Me.txtCustomerType.Name = "txtCustomerType"
        Me.txtCustomerType.Size = New System.Drawing.Size(288, 21)
        Me.txtCustomerType.TabIndex = 164
        Me.txtCustomerType.Text = "St Valentines Offer"
        Me.txtCustomerType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCustomerType
        '
        Me.lblCustomerType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblCustomerType.BackColor = System.Drawing.Color.Transparent
        Me.lblCustomerType.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCustomerType.Location = New System.Drawing.Point(499, 166)
        Me.lblCustomerType.Name = "lblCustomerType"
        Me.lblCustomerType.Size = New System.Drawing.Size(288, 21)
        Me.lblCustomerType.TabIndex = 163
        Me.lblCustomerType.Text = "Customer Type"
        Me.lblCustomerType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtcompany
        '
        Me.txtcompany.BackColor = System.Drawing.Color.Transparent
        Me.txtcompany.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtcompany.Location = New System.Drawing.Point(276, 85)
        Me.txtcompany.Name = "txtcompany"
        Me.txtcompany.Size = New System.Drawing.Size(218, 21)
        Me.txtcompany.TabIndex = 162
        Me.txtcompany.Text = "Name"
        Me.txtcompany.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblcompany
        '
        Me.lblcompany.BackColor = System.Drawing.Color.Transparent
        Me.lblcompany.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblcompany.Location = New System.Drawing.Point(276, 58)
        Me.lblcompany.Name = "lblcompany"
        Me.lblcompany.Size = New System.Drawing.Size(218, 21)
        Me.lblcompany.TabIndex = 161
        Me.lblcompany.Text = "Company"
        Me.lblcompany.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtAnniversary
        '
        Me.txtAnniversary.BackColor = System.Drawing.Color.Transparent
        Me.txtAnniversary.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAnniversary.Location = New System.Drawing.Point(627, 301)
        Me.txtAnniversary.Name = "txtAnniversary"
        Me.txtAnniversary.Size = New System.Drawing.Size(117, 21)
        Me.txtAnniversary.TabIndex = 160
        Me.txtAnniversary.Text = "8:30pm"
        Me.txtAnniversary.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblAnniversary
        '
        Me.lblAnniversary.BackColor = System.Drawing.Color.Transparent
        Me.lblAnniversary.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAnniversary.Location = New System.Drawing.Point(627, 274)
        Me.lblAnniversary.Name = "lblAnniversary"
        Me.lblAnniversary.Size = New System.Drawing.Size(117, 21)
        Me.lblAnniversary.TabIndex = 159
        Me.lblAnniversary.Text = "Anniversary"
        Me.lblAnniversary.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtBirthday
        '
        Me.txtBirthday.BackColor = System.Drawing.Color.Transparent
        Me.txtBirthday.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBirthday.Location = New System.Drawing.Point(499, 301)
        Me.txtBirthday.Name = "txtBirthday"
        Me.txtBirthday.Size = New System.Drawing.Size(117, 21)
        Me.txtBirthday.TabIndex = 158
        Me.txtBirthday.Text = "8:30pm"
        Me.txtBirthday.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblBirthday
        '
        Me.lblBirthday.BackColor = System.Drawing.Color.Transparent
        Me.lblBirthday.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBirthday.Location = New System.Drawing.Point(499, 274)
        Me.lblBirthday.Name = "lblBirthday"
        Me.lblBirthday.Size = New System.Drawing.Size(117, 21)
        Me.lblBirthday.TabIndex = 157
        Me.lblBirthday.Text = "Birthday"
        Me.lblBirthday.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtLabels
        '
        Me.txtLabels.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLabels.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.txtLabels.Location = New System.Drawing.Point(502, 30)
        Me.txtLabels.Multiline = True
        Me.txtLabels.Name = "txtLabels"
        Me.txtLabels.Size = New System.Drawing.Size(285, 76)
        Me.txtLabels.TabIndex = 156
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(502, 6)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(245, 21)
        Me.Label13.TabIndex = 155
        Me.Label13.Text = "Labels"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtBookingComments
        '
        Me.txtBookingComments.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBookingComments.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.txtBookingComments.Location = New System.Drawing.Point(350, 357)
        Me.txtBookingComments.Multiline = True
        Me.txtBookingComments.Name = "txtBookingComments"
        Me.txtBookingComments.Size = New System.Drawing.Size(438, 115)
        Me.txtBookingComments.TabIndex = 154
        '
        'txtCustomerComments
        '
        Me.txtCustomerComments.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtCustomerComments.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!)
        Me.txtCustomerComments.Location = New System.Drawing.Point(6, 357)
        Me.txtCustomerComments.Multiline = True
        Me.txtCustomerComments.Name = "txtCustomerComments"
        Me.txtCustomerComments.Size = New System.Drawing.Size(335, 115)
        Me.txtCustomerComments.TabIndex = 153
        '
        'lblBookingNotes
        '
        Me.lblBookingNotes.BackColor = System.Drawing.Color.Transparent
        Me.lblBookingNotes.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBookingNotes.Location = New System.Drawing.Point(350, 333)
        Me.lblBookingNotes.Name = "lblBookingNotes"
        Me.lblBookingNotes.Size = New System.Drawing.Size(397, 21)
        Me.lblBookingNotes.TabIndex = 152
        Me.lblBookingNotes.Text = "Booking Notes"
        Me.lblBookingNotes.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCustomerNotes
        '
        Me.lblCustomerNotes.BackColor = System.Drawing.Color.Transparent
        Me.lblCustomerNotes.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCustomerNotes.Location = New System.Drawing.Point(5, 333)
        Me.lblCustomerNotes.Name = "lblCustomerNotes"
        Me.lblCustomerNotes.Size = New System.Drawing.Size(336, 21)
        Me.lblCustomerNotes.TabIndex = 151
        Me.lblCustomerNotes.Text = "Customer Notes"
        Me.lblCustomerNotes.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblMobile
        '
        Me.lblMobile.BackColor = System.Drawing.Color.Transparent
        Me.lblMobile.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMobile.Location = New System.Drawing.Point(5, 247)
        Me.lblMobile.Name = "lblMobile"
        Me.lblMobile.Size = New System.Drawing.Size(262, 21)
        Me.lblMobile.TabIndex = 150
        Me.lblMobile.Text = "+44 (0) 1632 960000"
        Me.lblMobile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(5, 220)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(262, 21)
        Me.Label7.TabIndex = 149
        Me.Label7.Text = "Mobile"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCovers
        '
        Me.txtCovers.BackColor = System.Drawing.Color.Transparent
        Me.txtCovers.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCovers.Location = New System.Drawing.Point(386, 34)
        Me.txtCovers.Name = "txtCovers"
        Me.txtCovers.Size = New System.Drawing.Size(96, 21)
        Me.txtCovers.TabIndex = 148
        Me.txtCovers.Text = "OnLine"
        Me.txtCovers.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(386, 7)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(96, 21)
        Me.Label14.TabIndex = 147
        Me.Label14.Text = "Covers"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtMenu
        '
        Me.txtMenu.BackColor = System.Drawing.Color.Transparent
        Me.txtMenu.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMenu.Location = New System.Drawing.Point(276, 247)
        Me.txtMenu.Name = "txtMenu"
        Me.txtMenu.Size = New System.Drawing.Size(218, 21)
        Me.txtMenu.TabIndex = 144
        Me.txtMenu.Text = "St Valentines Set"
        Me.txtMenu.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblMenuj
        '
        Me.lblMenuj.BackColor = System.Drawing.Color.Transparent
        Me.lblMenuj.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMenuj.Location = New System.Drawing.Point(276, 220)
        Me.lblMenuj.Name = "lblMenuj"
        Me.lblMenuj.Size = New System.Drawing.Size(206, 21)
        Me.lblMenuj.TabIndex = 143
        Me.lblMenuj.Text = "Menu"
        Me.lblMenuj.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPromotions
        '
        Me.txtPromotions.BackColor = System.Drawing.Color.Transparent
        Me.txtPromotions.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPromotions.Location = New System.Drawing.Point(276, 193)
        Me.txtPromotions.Name = "txtPromotions"
        Me.txtPromotions.Size = New System.Drawing.Size(206, 21)
        Me.txtPromotions.TabIndex = 142
        Me.txtPromotions.Text = "St Valentines Offer"
        Me.txtPromotions.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(276, 166)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(206, 21)
        Me.Label5.TabIndex = 141
        Me.Label5.Text = "Promotions"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtChannel
        '
        Me.txtChannel.BackColor = System.Drawing.Color.Transparent
        Me.txtChannel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtChannel.Location = New System.Drawing.Point(276, 139)
        Me.txtChannel.Name = "txtChannel"
        Me.txtChannel.Size = New System.Drawing.Size(218, 21)
        Me.txtChannel.TabIndex = 140
        Me.txtChannel.Text = "OnLine"
        Me.txtChannel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(276, 112)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(206, 21)
        Me.Label4.TabIndex = 139
        Me.Label4.Text = "Channel"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtTable
        '
        Me.txtTable.BackColor = System.Drawing.Color.Transparent
        Me.txtTable.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTable.Location = New System.Drawing.Point(276, 33)
        Me.txtTable.Name = "txtTable"
        Me.txtTable.Size = New System.Drawing.Size(218, 21)
        Me.txtTable.TabIndex = 138
        Me.txtTable.Text = "T 14, 15"
        Me.txtTable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(276, 6)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(206, 21)
        Me.Label3.TabIndex = 137
        Me.Label3.Text = "Table"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtName
        '
        Me.txtName.BackColor = System.Drawing.Color.Transparent
        Me.txtName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtName.Location = New System.Drawing.Point(5, 85)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(262, 21)
        Me.txtName.TabIndex = 136
        Me.txtName.Text = "Name"
        Me.txtName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(5, 58)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(262, 21)
        Me.Label10.TabIndex = 135
        Me.Label10.Text = "Name"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtLeaveTime
        '
        Me.txtLeaveTime.BackColor = System.Drawing.Color.Transparent
        Me.txtLeaveTime.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLeaveTime.Location = New System.Drawing.Point(276, 301)
        Me.txtLeaveTime.Name = "txtLeaveTime"
        Me.txtLeaveTime.Size = New System.Drawing.Size(117, 21)
        Me.txtLeaveTime.TabIndex = 134
        Me.txtLeaveTime.Text = "8:30pm"
        Me.txtLeaveTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(276, 274)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(117, 21)
        Me.Label12.TabIndex = 133
        Me.Label12.Text = "Leave Time"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtArrivalTime
        '
        Me.txtArrivalTime.BackColor = System.Drawing.Color.Transparent
        Me.txtArrivalTime.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtArrivalTime.Location = New System.Drawing.Point(6, 301)
        Me.txtArrivalTime.Name = "txtArrivalTime"
        Me.txtArrivalTime.Size = New System.Drawing.Size(262, 21)
        Me.txtArrivalTime.TabIndex = 132
        Me.txtArrivalTime.Text = "6:30pm"
        Me.txtArrivalTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.Transparent
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(6, 274)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(262, 21)
        Me.Label11.TabIndex = 131
        Me.Label11.Text = "Arrival Time"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPhone
        '
        Me.txtPhone.BackColor = System.Drawing.Color.Transparent
        Me.txtPhone.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPhone.Location = New System.Drawing.Point(5, 193)
        Me.txtPhone.Name = "txtPhone"
        Me.txtPhone.Size = New System.Drawing.Size(262, 21)
        Me.txtPhone.TabIndex = 130
        Me.txtPhone.Text = "+44 (0) 1632 960000"
        Me.txtPhone.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(5, 166)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(262, 21)
        Me.Label8.TabIndex = 129
        Me.Label8.Text = "Phone"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtEMail
        '
        Me.txtEMail.BackColor = System.Drawing.Color.Transparent
        Me.txtEMail.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEMail.Location = New System.Drawing.Point(5, 139)
        Me.txtEMail.Name = "txtEMail"
        Me.txtEMail.Size = New System.Drawing.Size(262, 21)
        Me.txtEMail.TabIndex = 128
        Me.txtEMail.Text = "someaddress@somedomain.co.uk"
        Me.txtEMail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(5, 112)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(262, 21)
        Me.Label6.TabIndex = 127
        Me.Label6.Text = "Email"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtBookingRef
        '
        Me.txtBookingRef.BackColor = System.Drawing.Color.Transparent
        Me.txtBookingRef.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBookingRef.Location = New System.Drawing.Point(5, 33)
        Me.txtBookingRef.Name = "txtBookingRef"
        Me.txtBookingRef.Size = New System.Drawing.Size(262, 21)
        Me.txtBookingRef.TabIndex = 126
        Me.txtBookingRef.Text = "BJAS83A"
        Me.txtBookingRef.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(5, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(259, 21)
        Me.Label1.TabIndex = 125
        Me.Label1.Text = "Booking Reference"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.lstPayments)
        Me.TabPage4.Location = New System.Drawing.Point(4, 25)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(796, 478)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Payments"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'lstPayments
        '
        Me.lstPayments.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lstPayments.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstPayments.FullRowSelect = True
        Me.lstPayments.HideSelection = False
        Me.lstPayments.Location = New System.Drawing.Point(6, 6)
        Me.lstPayments.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lstPayments.MultiSelect = False
        Me.lstPayments.Name = "lstPayments"
        Me.lstPayments.Size = New System.Drawing.Size(784, 466)
        Me.lstPayments.TabIndex = 88
        Me.lstPayments.UseCompatibleStateImageBehavior = False
        Me.lstPayments.View = System.Windows.Forms.View.Details
        '
        'tabPageExtras
        '
        Me.tabPageExtras.Controls.Add(Me.lstExtras)
        Me.tabPageExtras.Location = New System.Drawing.Point(4, 25)
        Me.tabPageExtras.Name = "tabPageExtras"
        Me.tabPageExtras.Size = New System.Drawing.Size(796, 478)
        Me.tabPageExtras.TabIndex = 4
        Me.tabPageExtras.Text = "Extras"
        Me.tabPageExtras.UseVisualStyleBackColor = True
        '
        'lstExtras
        '
        Me.lstExtras.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lstExtras.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstExtras.FullRowSelect = True
        Me.lstExtras.HideSelection = False
        Me.lstExtras.Location = New System.Drawing.Point(6, 6)
        Me.lstExtras.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lstExtras.MultiSelect = False
        Me.lstExtras.Name = "lstExtras"
        Me.lstExtras.Size = New System.Drawing.Size(784, 466)
        Me.lstExtras.TabIndex = 89
        Me.lstExtras.UseCompatibleStateImageBehavior = False
        Me.lstExtras.View = System.Windows.Forms.View.Details
        '
        'tabPreOrders
        '
        Me.tabPreOrders.Controls.Add(Me.lstPreOrders)
        Me.tabPreOrders.Location = New System.Drawing.Point(4, 25)
        Me.tabPreOrders.Name = "tabPreOrders"
        Me.tabPreOrders.Padding = New System.Windows.Forms.Padding(3)
        Me.tabPreOrders.Size = New System.Drawing.Size(796, 478)
        Me.tabPreOrders.TabIndex = 5
        Me.tabPreOrders.Text = "Pre Orders"
        Me.tabPreOrders.UseVisualStyleBackColor = True
        '
        'lstPreOrders
        '
        Me.lstPreOrders.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lstPreOrders.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstPreOrders.FullRowSelect = True
        Me.lstPreOrders.HideSelection = False
        Me.lstPreOrders.Location = New System.Drawing.Point(6, 6)
        Me.lstPreOrders.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.lstPreOrders.MultiSelect = False
        Me.lstPreOrders.Name = "lstPreOrders"
        Me.lstPreOrders.Size = New System.Drawing.Size(784, 466)
        Me.lstPreOrders.TabIndex = 90
        Me.lstPreOrders.UseCompatibleStateImageBehavior = False
        Me.lstPreOrders.View = System.Windows.Forms.View.Details
        '
        'frmResBookingInfo
        '
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(831, 590)
        Me.Controls.Add(Me.TabControl1)
        Me.Margin = New System.Windows.Forms.Padding(8, 10, 8, 10)
        Me.Name = "frmResBookingInfo"
        Me.Title = "Booking Information"
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.tabPageExtras.ResumeLayout(False)
        Me.tabPreOrders.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents txtCovers As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtMenu As System.Windows.Forms.Label
    Friend WithEvents lblMenuj As System.Windows.Forms.Label
    Friend WithEvents txtPromotions As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtChannel As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtTable As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtName As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtLeaveTime As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtArrivalTime As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtPhone As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtEMail As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtBookingRef As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents lstPayments As System.Windows.Forms.ListView
    Friend WithEvents lblMobile As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblBookingNotes As System.Windows.Forms.Label
    Friend WithEvents lblCustomerNotes As System.Windows.Forms.Label
    Friend WithEvents txtBookingComments As System.Windows.Forms.TextBox
    Friend WithEvents txtCustomerComments As System.Windows.Forms.TextBox
    Friend WithEvents txtLabels As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents tabPageExtras As System.Windows.Forms.TabPage
    Friend WithEvents lstExtras As System.Windows.Forms.ListView
    Friend WithEvents txtAnniversary As System.Windows.Forms.Label
    Friend WithEvents lblAnniversary As System.Windows.Forms.Label
    Friend WithEvents txtBirthday As System.Windows.Forms.Label
    Friend WithEvents lblBirthday As System.Windows.Forms.Label
    Friend WithEvents txtcompany As System.Windows.Forms.Label
    Friend WithEvents lblcompany As System.Windows.Forms.Label
    Friend WithEvents txtCustomerType As System.Windows.Forms.Label
    Friend WithEvents lblCustomerType As System.Windows.Forms.Label
    Friend WithEvents txtCustomField As System.Windows.Forms.Label
    Friend WithEvents lblCustomField As System.Windows.Forms.Label
    Friend WithEvents txtInfo As System.Windows.Forms.Label
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents tabPreOrders As System.Windows.Forms.TabPage
    Friend WithEvents lstPreOrders As System.Windows.Forms.ListView
End Class
