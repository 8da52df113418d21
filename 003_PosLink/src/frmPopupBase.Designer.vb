<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPopupBase
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        StopTimer()
        RemoveHandlers()
        m_bRunning = False
        m_lCurrentTimeOut = m_lAutoCloseTimeOut + 1

        If m_objBaseDraw IsNot Nothing Then
            m_objBaseDraw.Dispose()
            m_objBaseDraw = Nothing
        End If

        If m_sfTopRightPrompt IsNot Nothing Then
            m_sfTopRightPrompt.Dispose()
            m_sfTopRightPrompt = Nothing
        End If

        If m_sf IsNot Nothing Then
            m_sf.Dispose()
            m_sf = Nothing
        End If

        If m_sfPrompt IsNot Nothing Then
            m_sfPrompt.Dispose()
            m_sfPrompt = Nothing
        End If

        If m_PromptFont IsNot Nothing Then
            m_PromptFont.Dispose()
            m_PromptFont = Nothing
        End If

        If m_sfTopRightPrompt IsNot Nothing Then
            m_sfTopRightPrompt.Dispose()
            m_sfTopRightPrompt = Nothing
        End If

        If m_objPromptBrush IsNot Nothing Then
            m_objPromptBrush.Dispose()
            m_objPromptBrush = Nothing
        End If

        If m_objButtonColorBrush IsNot Nothing Then
            m_objButtonColorBrush.Dispose()
            m_objButtonColorBrush = Nothing
        End If

        If m_bmpOffscreen IsNot Nothing Then
            m_bmpOffscreen.Dispose()
            m_bmpOffscreen = Nothing
        End If

        If m_objBackSkin IsNot Nothing Then
            m_objBackSkin.Dispose()
            m_objBackSkin = Nothing
        End If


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
        Me.btnAddNew = New CustomControl.fsButton()
        Me.btnPrint = New CustomControl.fsButton()
        Me.btnOK = New CustomControl.fsButton()
        Me.btnExit = New CustomControl.fsButton()
        Me.btnDelete = New CustomControl.fsButton()
        Me.SuspendLayout()
        '
        'btnAddNew
        '
        Me.btnAddNew.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddNew.BackColor = System.Drawing.Color.Transparent
        Me.btnAddNew.ButtonTheme = CustomControl.fsButton.Themes.eWindows10
        Me.btnAddNew.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddNew.ImagePosition = CustomControl.Theme.ImagePosition.eRight
        Me.btnAddNew.Location = New System.Drawing.Point(224, 336)
        Me.btnAddNew.Margin = New System.Windows.Forms.Padding(2)
        Me.btnAddNew.Name = "btnAddNew"
        Me.btnAddNew.Size = New System.Drawing.Size(90, 33)
        Me.btnAddNew.TabIndex = 4
        Me.btnAddNew.TabStop = False
        Me.btnAddNew.Text = "Add New"
        Me.btnAddNew.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnAddNew.Visible = False
        '
        'btnPrint
        '
        Me.btnPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPrint.BackColor = System.Drawing.Color.Transparent
        Me.btnPrint.ButtonTheme = CustomControl.fsButton.Themes.eWindows10
        Me.btnPrint.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnPrint.ImagePosition = CustomControl.Theme.ImagePosition.eRight
        Me.btnPrint.Location = New System.Drawing.Point(318, 336)
        Me.btnPrint.Margin = New System.Windows.Forms.Padding(2)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(90, 33)
        Me.btnPrint.TabIndex = 3
        Me.btnPrint.TabStop = False
        Me.btnPrint.Text = "Print"
        Me.btnPrint.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnPrint.Visible = False
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.BackColor = System.Drawing.Color.Transparent
        Me.btnOK.ButtonTheme = CustomControl.fsButton.Themes.eWindows10
        Me.btnOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.ImagePosition = CustomControl.Theme.ImagePosition.eRight
        Me.btnOK.Location = New System.Drawing.Point(412, 336)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(2)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(90, 33)
        Me.btnOK.TabIndex = 2
        Me.btnOK.TabStop = False
        Me.btnOK.Text = "OK"
        Me.btnOK.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        '
        'btnExit
        '
        Me.btnExit.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExit.BackColor = System.Drawing.Color.Transparent
        Me.btnExit.ButtonTheme = CustomControl.fsButton.Themes.eWindows10
        Me.btnExit.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExit.ImagePosition = CustomControl.Theme.ImagePosition.eRight
        Me.btnExit.Location = New System.Drawing.Point(506, 336)
        Me.btnExit.Margin = New System.Windows.Forms.Padding(2)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(90, 33)
        Me.btnExit.TabIndex = 1
        Me.btnExit.TabStop = False
        Me.btnExit.Text = "Cancel"
        Me.btnExit.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        '
        'btnDelete
        '
        Me.btnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelete.BackColor = System.Drawing.Color.Transparent
        Me.btnDelete.ButtonTheme = CustomControl.fsButton.Themes.eWindows10
        Me.btnDelete.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDelete.ImagePosition = CustomControl.Theme.ImagePosition.eRight
        Me.btnDelete.Location = New System.Drawing.Point(130, 336)
        Me.btnDelete.Margin = New System.Windows.Forms.Padding(2)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(90, 33)
        Me.btnDelete.TabIndex = 5
        Me.btnDelete.TabStop = False
        Me.btnDelete.Text = "Delete"
        Me.btnDelete.ThemeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.btnDelete.Visible = False
        '
        'frmPopupBase
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(601, 380)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnAddNew)
        Me.Controls.Add(Me.btnPrint)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnExit)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPopupBase"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnExit As CustomControl.fsButton
    Friend WithEvents btnOK As CustomControl.fsButton
    Friend WithEvents btnPrint As CustomControl.fsButton
    Friend WithEvents btnAddNew As CustomControl.fsButton
    Friend WithEvents btnDelete As CustomControl.fsButton
End Class
