' Shows a loyalty member's details, notes, gift assets and hand-entered coupon codes in a popup,
' and lets the operator pick which codes and assets to apply. The constructor builds the tab
' buttons, fills every list and restores any earlier selection from arrSelectedAssets. Each tab
' button's number is passed to ShowPanel, which shows the matching panel. On OK the chosen codes
' and toggled assets are packed into one delimited string that callers read back through
' VoucherCodes. Cancel closes the form without rebuilding that string.
Imports CustomControl
Imports EposDatabase
Public Class frmComoMemberActions
    Inherits PosLink.frmPopupBase
    ''' <summary>
    ''' Member lookup result, which may be Nothing; when it is Nothing the Details and Gifts tabs,
    ''' the labels, the notes and the asset rows are all skipped.
    ''' </summary>
    Dim m_objMemberRes As cComoRequests.cGetMemberDetailsResult
    ''' <summary>
    ''' Leaves m_szVoucherCodes untouched, so a cancelled form still reports an empty string.
    ''' </summary>
    Private Sub frmComoMemberActions_OnCancelPressed(sender As Object, e As EventArgs) Handles Me.OnCancelPressed
        CloseForm(Windows.Forms.DialogResult.Cancel)
    End Sub
    ''' <summary>
    ''' Set only by the OK handler; each entry is a type digit, character 27 and a key, and entries
    ''' are joined by character 28.
    ''' </summary>
    Dim m_szVoucherCodes As String = String.Empty

    Public ReadOnly Property VoucherCodes As String
        Get
            ' Guards against the field ever being Nothing, so callers can always test Length.
            Return If(m_szVoucherCodes Is Nothing, String.Empty, m_szVoucherCodes)
        End Get
    End Property

    ''' <summary>
    ''' Example: codes "ABC" and "XY" plus a toggled asset with key "K1" give
    ''' "1"+Chr(27)+"ABC"+Chr(28)+"1"+Chr(27)+"XY"+Chr(28)+"2"+Chr(27)+"K1". Type 1 means a typed
    ''' code and type 2 means an asset; the constructor uses the same digits when it restores a
    ''' selection.
    ''' </summary>
    Private Sub frmComoMemberActions_OnOKPressed(sender As Object, e As EventArgs) Handles Me.OnOKPressed
        ' Reset first so that pressing OK twice does not append the same entries again.
        m_szVoucherCodes = String.Empty
        Dim objAssetRec As cComoRequests.cMemerAssetsRec

        For Each item As CustomControl.RoundedListview.RoundedListViewItem In lstVoucherCodes.Items
            ' Rows with empty data add nothing.
            If item.StringItemData.Length > 0 Then
                ' A separator is only written between entries, never before the first or after the
                ' last.
                If m_szVoucherCodes.Length > 0 Then m_szVoucherCodes &= Chr(28)
                m_szVoucherCodes &= "1" & Chr(27) & item.StringItemData
            End If
        Next
        For Each item As CustomControl.RoundedListview.RoundedListViewItem In lblAssets.Items
            ' ItemData holds the asset record that the constructor attached to each row.
            objAssetRec = CType(item.ItemData, cComoRequests.cMemerAssetsRec)
            ' Only rows switched on in the Apply column, and that carry a record, are included.
            If item.ToggleState AndAlso Not objAssetRec Is Nothing Then
                If m_szVoucherCodes.Length > 0 Then m_szVoucherCodes &= Chr(28)
                m_szVoucherCodes &= "2" & Chr(27) & objAssetRec.m_szkey
            End If
        Next
        CloseForm(DialogResult.OK)
    End Sub

    ''' <summary>
    ''' arrSelectedAssets carries a previous selection back in. Type 2 entries re-toggle asset rows
    ''' with the same key, and type 1 entries are reloaded as coupon codes.
    ''' </summary>
    Public Sub New(objMemberRes As cComoRequests.cGetMemberDetailsResult, _
                   arrSelectedAssets() As cComoRequests.cMemerAssetsRec)

        ' This call is required by the designer.
        InitializeComponent()
        m_objMemberRes = objMemberRes

        ' Add any initialization after the InitializeComponent() call.
        ButtonToggleControl1.Theme = cGlobalOptions.GetOption.DefaultTheme
        ' The on and off colours are the same, so the selected tab does not differ from the others
        ' by colour.
        ButtonToggleControl1.OffColour = cGlobalOptions.GetOption.m_ButtonColour
        ButtonToggleControl1.OnColour = cGlobalOptions.GetOption.m_ButtonColour
        ButtonToggleControl1.ForeColor = cGlobalOptions.GetOption.m_ButtonTextColour
        ButtonToggleControl1.Font = cFonts.GetFont(cGlobalOptions.GetOption.DefaultFontName, _
                                                   GetDefaultFontSize, _
                                                   cGlobalOptions.GetOption.DefaultFontStyle)
        ButtonToggleControl1.BackColor = Drawing.Color.Transparent


        Dim objItem As CustomControl.ButtonToggleControl.cButtonToggleItem
        ' The tab numbers set in m_iButton (1, 2, 3) are the panel numbers that ShowPanel takes.
        If Not m_objMemberRes Is Nothing Then
            objItem = New CustomControl.ButtonToggleControl.cButtonToggleItem
            objItem.m_szDescription = "Details"
            objItem.m_eImagePos = Theme.ImagePosition.left
            ' If the image fails to load, the error is swallowed and the button is still added,
            ' just without an image.
            Try
                objItem.m_objImage = cImageCache.LoadResource(My.Resources.details)
            Catch ex As Exception
            End Try

            ' Details starts selected, which matches the ShowPanel(1) call at the end when a
            ' member is present.
            objItem.m_bSelected = True
            objItem.m_iButton = 1
            ButtonToggleControl1.AddButton(objItem)

            objItem = New CustomControl.ButtonToggleControl.cButtonToggleItem
            objItem.m_szDescription = "Gifts"
            objItem.m_eImagePos = Theme.ImagePosition.left
            Try
                objItem.m_objImage = cImageCache.LoadResource(My.Resources.Gifts)
            Catch ex As Exception
            End Try

            objItem.m_iButton = 2
            ButtonToggleControl1.AddButton(objItem)

        End If

        ' Coupon Codes is added in every case, so it is the only tab when there is no member.
        objItem = New CustomControl.ButtonToggleControl.cButtonToggleItem
        objItem.m_szDescription = "Coupon Codes"
        objItem.m_eImagePos = Theme.ImagePosition.left
        Try
            objItem.m_objImage = cImageCache.LoadResource(My.Resources.coupon)
        Catch ex As Exception
        End Try

        objItem.m_iButton = 3
        ButtonToggleControl1.AddButton(objItem)

        Panel1.BackColor = cGlobalOptions.GetOption.m_ButtonColour
        Panel2.BackColor = cGlobalOptions.GetOption.m_ButtonColour
        Panel3.BackColor = cGlobalOptions.GetOption.m_ButtonColour
        ButtonToggleControl1.Invalidate()


        If Not m_objMemberRes Is Nothing Then
            lblName.Text = m_objMemberRes.m_objMemmberShip.Name
            lblPhone.Text = m_objMemberRes.m_objMemmberShip.m_szPhoneNumber
            lblStatus.Text = m_objMemberRes.m_objMemmberShip.m_szstatus
            lblBirthday.Text = cUtilities.FormatDateString(m_objMemberRes.m_objMemmberShip.m_dtBirthday, False, "/")

            ' The monetary balance is divided by 100 before formatting, so 1250 is passed to
            ' FormatVal as 12.5.
            lblCredit.Text = cUtilities.FormatVal(m_objMemberRes.m_objMemmberShip.m_objCreditBalance.m_lmonetaryBalance / 100)
            lblPoints.Text = m_objMemberRes.m_objMemmberShip.m_objPointsBalance.m_lnonMonetaryBalance
        End If
        lstVoucherCodes.DefaultFontSize = GetDefaultFontSize()
        lstVoucherCodes.DefaultFontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
        lstVoucherCodes.ItemPadding = 5
        lstVoucherCodes.AddCol(1, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, String.Empty)

        lblAssets.DefaultFontSize = GetDefaultFontSize()
        lblAssets.DefaultFontName = EposDatabase.cGlobalOptions.GetOption.DefaultFontName
        lblAssets.ItemPadding = 5
        lblAssets.ResizeColNo = 2
        lblAssets.AddCol(1, 1, "XXXXX", StringAlignment.Center, String.Empty)
        lblAssets.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, String.Empty)
        lblAssets.AddCol(3, 1, "XXXXXXX", StringAlignment.Near, String.Empty)
        ' Column 4 has two rows: the first holds valid-from and the second valid-until, as filled
        ' in below.
        lblAssets.AddCol(4, 1, "DD/MM/YY.", StringAlignment.Near, String.Empty)
        lblAssets.AddCol(4, 2, "DD/MM/YY.", StringAlignment.Near, String.Empty)
        lblAssets.AddCol(5, 1, "XXXXX", StringAlignment.Near, String.Empty)
        ' Column 5 is the Apply toggle. MultiToggleMode lets several assets be switched on at
        ' once, and OK reads ToggleState from each row.
        lblAssets.SetToggleCol(5, "Apply", String.Empty)
        lblAssets.MultiToggleMode = True
        lblAssets.DisableDoubleClick = True

        lblAssets.WantGraphicToggle = True


        ReportView1.DefaultTextColor = EposDatabase.cGlobalOptions.GetOption.JournalTextColour
        ReportView1.BackColor = EposDatabase.cGlobalOptions.GetOption.JournalBackGroundColour
        Dim objColInfo As CustomControl.ReportViewCol = New CustomControl.ReportViewCol(1, 400, StringAlignment.Near, 12, String.Empty)
        ReportView1.ColInfo(1, objColInfo)
        ' Each note becomes one text line in the report view.
        If Not m_objMemberRes Is Nothing AndAlso Not m_objMemberRes.m_objMemberNotes Is Nothing Then

            For Each objNote As cComoRequests.cMemberNotesRec In m_objMemberRes.m_objMemberNotes
                ReportView1.AddLine(New String() {objNote.m_szcontent}, String.Empty, 12, FontStyle.Regular, cGlobalOptions.GetOption.m_ButtonTextColour, ReportViewLine.enumPrinterLineTypes.Text, False)
            Next
        End If
        ReportView1.SafeInvalidate()

        If Not m_objMemberRes Is Nothing AndAlso Not m_objMemberRes.m_objMemmberShip.m_arrAssets Is Nothing Then
            For Each objMemberAsset As cComoRequests.cMemerAssetsRec In m_objMemberRes.m_objMemmberShip.m_arrAssets
                Dim imgPhoto As Image = Nothing
                ' An asset without photo bytes gets an empty image cell.
                If Not objMemberAsset.m_arrPhotoBytes Is Nothing Then
                    imgPhoto = cUtilities.ImageFromBytes(objMemberAsset.m_arrPhotoBytes)
                Else
                    imgPhoto = Nothing
                End If
                Dim objListItem As New CustomControl.RoundedListview.RoundedListViewItem

                objListItem.SetItem(1, 1, imgPhoto)
                objListItem.SetItem(2, 1, objMemberAsset.m_szDescription)
                objListItem.SetItem(3, 1, objMemberAsset.m_szStatus)
                objListItem.SetItem(4, 1, cUtilities.FormatDateString(objMemberAsset.m_dtValidFrom, True, "/"))
                objListItem.SetItem(4, 2, cUtilities.FormatDateString(objMemberAsset.m_dtValidUntil, True, "/"))
                ' The OK handler casts this back to the asset record to get m_szkey.
                objListItem.ItemData = objMemberAsset
                If Not arrSelectedAssets Is Nothing Then
                    For Each objAsset In arrSelectedAssets
                        ' A saved entry only matches when it is type 2 and has the same key; the
                        ' first match ends the search.
                        If objAsset.m_iType = 2 AndAlso objAsset.m_szkey = objMemberAsset.m_szkey Then
                            objListItem.ToggleState = True
                            Exit For
                        End If
                    Next
                End If
                lblAssets.Items.Add(objListItem)
            Next
        End If
        ' Restored type 1 codes are not checked for duplicates here, unlike codes typed in through
        ' FsButton1.
        If Not arrSelectedAssets Is Nothing Then
            For Each objAsset In arrSelectedAssets
                If objAsset.m_iType = 1 Then
                    Dim objListItem As New CustomControl.RoundedListview.RoundedListViewItem
                    objListItem.ItemData = objAsset.m_szkey
                    objListItem.SetItem(1, 1, objAsset.m_szkey)
                    lstVoucherCodes.Items.Add(objListItem)
                End If
            Next
        End If

        ' With no member, the coupon panel is the only one that has a tab, so it is shown first.
        If Not m_objMemberRes Is Nothing Then
            ShowPanel(1)
        Else
            ShowPanel(3)
        End If

    End Sub

    ''' <summary>
    ''' Places the chosen panel 5 pixels below the tab bar, aligned to its left edge and width, and
    ''' leaves 50 pixels at the bottom. Example: bar Top 10 and Height 60 gives iTop 75, and a form
    ''' Height of 600 gives iHeight 475. Any number other than 1 to 3 changes nothing.
    ''' </summary>
    Private Sub ShowPanel(ByVal iPanel As Integer)
        Dim iTop = ButtonToggleControl1.Top + ButtonToggleControl1.Height + 5
        Dim iHeight = Me.Height - iTop - 50

        Select Case iPanel
            Case 1
                Panel1.Top = iTop
                Panel1.Height = iHeight

                Panel1.Left = ButtonToggleControl1.Left
                Panel1.Width = ButtonToggleControl1.Width
                Panel1.Visible = True
                Panel2.Visible = False
                Panel3.Visible = False
            Case 2
                Panel2.Top = iTop
                Panel2.Height = iHeight
                Panel2.Left = ButtonToggleControl1.Left
                Panel2.Width = ButtonToggleControl1.Width
                Panel1.Visible = False
                Panel2.Visible = True
                Panel3.Visible = False

            Case 3
                Panel3.Top = iTop
                Panel3.Height = iHeight
                Panel3.Left = ButtonToggleControl1.Left

                Panel3.Width = ButtonToggleControl1.Width
                Panel1.Visible = False
                Panel2.Visible = False
                Panel3.Visible = True


        End Select
    End Sub

    ''' <summary>
    ''' The button number picks the panel directly.
    ''' </summary>
    Private Sub ButtonToggleControl1_OnButtonSelect(sender As Object, e As CustomControl.ButtonToggleControl.ButtonToggleEventArgs) Handles ButtonToggleControl1.OnButtonSelect
        ShowPanel(e.Button.m_iButton)
    End Sub

    Private Sub RoundedPanel1_Paint(sender As Object, e As PaintEventArgs)

    End Sub

    Private Sub Panel1_Paint(sender As Object, e As PaintEventArgs) Handles Panel1.Paint

    End Sub

    Private Sub LabelEx5_Click(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Asks for a code in a dialog. Cancelled or empty input is ignored, and a code that exactly
    ''' matches one already listed is not added again.
    ''' </summary>
    Private Sub FsButton1_Click(sender As Object, e As EventArgs) Handles FsButton1.Click
        Dim frm As New frmAlphaEntry("Enter Code", EposDatabase.cMagCardConfig.eNumCardTypes.MoneySquid, 30, False, False, True, False)
        frm.ShowDialog(Me)
        If frm.DialogResult = Windows.Forms.DialogResult.OK AndAlso frm.ReturnString.Length > 0 Then
            Dim bFound As Boolean = False
            For Each item As CustomControl.RoundedListview.RoundedListViewItem In lstVoucherCodes.Items
                If item.StringItemData = frm.ReturnString Then
                    bFound = True
                    Exit For
                End If
            Next
            If Not bFound Then
                Dim objItem As New CustomControl.RoundedListview.RoundedListViewItem
                objItem.ItemData = frm.ReturnString
                objItem.SetItem(1, 1, frm.ReturnString)
                lstVoucherCodes.Items.Add(objItem)
                lstVoucherCodes.SafeInvalidate()
            End If
        End If
        ' The dialog is disposed on every path, whether or not a code was accepted.
        frm.Dispose()
        frm = Nothing


    End Sub

    ''' <summary>
    ''' Removes the highlighted code; it does nothing when no row is selected.
    ''' </summary>
    Private Sub FsButton2_Click(sender As Object, e As EventArgs) Handles FsButton2.Click
        Dim objItem As CustomControl.RoundedListview.RoundedListViewItem = lstVoucherCodes.SelectedItem
        If Not objItem Is Nothing Then
            lstVoucherCodes.RemoveItem(objItem)
            lstVoucherCodes.SafeInvalidate()
        End If
    End Sub

    ''' <summary>
    ''' Scrolling the notes calls ResetActivity, the same as the other handled user actions.
    ''' </summary>
    Private Sub ReportView1_OnScroll(sender As Object, e As EventArgs) Handles ReportView1.OnScroll
        ResetActivity()
    End Sub
End Class
