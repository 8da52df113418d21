' Edits one voucher design, identified by m_lCurrentOffset, made of a header record, an ordered
' set of print lines and a set of time restrictions. LoadRecord copies the header into the
' controls and fills lstRestrictions and lstLines, and each list item keeps its record object in
' Tag. The dialogs edit those Tag objects in place, so edits stay in the list views until
' SaveRecord writes them back. SaveRecord writes the header, saves the restrictions only when the
' header update succeeds, then deletes and re-inserts every detail line. The base form's OK and
' Delete events route to SaveRecord and DeleteRecord.
Imports EposDatabase
Imports CustomControl

Public Class frmVoucherDesign
    Inherits frmProgramBase

    Private m_objCurrentConfig As cPrinterConfig
    ''' <summary>
    ''' Header recordset, keyed by VoucherNo. Each method that uses it calls Find and then Close.
    ''' </summary>
    Private m_rstVoucherDesignHead As New cReceiptVoucherHead
    ''' <summary>
    ''' Detail recordset for the printed lines. SaveRecord rewrites all of its rows for the voucher
    ''' on each save.
    ''' </summary>
    Private m_rstVoucherDesignDet As New cReceiptVoucherDetail
    ''' <summary>
    ''' Holds the voucher's restrictions while they are edited in lstRestrictions, until SaveRecord
    ''' passes the list to SaveListView.
    ''' </summary>
    Private m_RstRestrictions As New cTimeRestrictions

    ''' <summary>
    ''' Only the list view changes here. The database sees the change when the list is next saved.
    ''' </summary>
    Private Sub btnDeleteRestriction_Click(sender As System.Object, e As System.EventArgs) Handles btnDeleteRestriction.Click
        m_RstRestrictions.RemoveSelectedItem(lstRestrictions)
    End Sub

    Private Sub btnAddNewRestriction_Click(sender As System.Object, e As System.EventArgs) Handles btnAddNewRestriction.Click

        ' Empty record that the dialog fills in place. It joins the list only on OK, so a
        ' cancelled dialog leaves nothing behind.
        Dim objRestrict As New cTimeRestrictionsRec
        ' True opens the dialog in add mode, while the double-click handler passes False for edit
        ' mode. eRestrictVouchers and the current voucher number tie the restriction to this
        ' voucher.
        Dim frm As New frmChangeTimeRestriction(True, m_lCurrentOffset, objRestrict, cTimeRestrictionsRec.eNumRestrictionTypes.eRestrictVouchers, m_RstRestrictions.WantDescription)
        frm.StartPosition = FormStartPosition.CenterScreen
        frm.ShowDialog()
        If frm.DialogResult = DialogResult.OK Then
            m_RstRestrictions.AddListItem(objRestrict, lstRestrictions)
        End If
        frm.Dispose()

    End Sub

    Private Sub lstRestrictions_DoubleClick(sender As System.Object, e As System.EventArgs) Handles lstRestrictions.DoubleClick

        Dim cItem As ListViewItem = Nothing
        Dim objRestrict As cTimeRestrictionsRec

        ' The Try turns any failure reading the selection into "no item", so the handler then does
        ' nothing.
        If lstRestrictions.SelectedItems.Count > 0 Then
            Try
                cItem = lstRestrictions.SelectedItems(0)
            Catch ex As Exception
                cItem = Nothing
            End Try
        End If

        If cItem IsNot Nothing Then
            ' Items with no record in Tag are ignored.
            objRestrict = cItem.Tag
            If objRestrict IsNot Nothing Then

                Dim frm As New frmChangeTimeRestriction(False, m_lCurrentOffset, objRestrict, cTimeRestrictionsRec.eNumRestrictionTypes.eRestrictVouchers, m_RstRestrictions.WantDescription)
                frm.StartPosition = FormStartPosition.CenterScreen
                frm.ShowDialog()
                If frm.DialogResult = DialogResult.OK Then
                    ' OK re-displays the item from the record the dialog just edited.
                    m_RstRestrictions.InitItem(cItem, objRestrict)
                End If
                ' Abort is the dialog's delete result, so the item is removed from the list.
                If frm.DialogResult = DialogResult.Abort Then
                    m_RstRestrictions.RemoveItem(cItem, lstRestrictions)
                End If
                frm.Dispose()


            End If
        End If
    End Sub

    Public Sub New()

        InitializeComponent()

        ' This flag is passed to every restriction dialog this form opens.
        m_RstRestrictions.WantDescription = False

        Dim objAdjust As New cAdjustments
        Dim objAdjustGroups As New cAdjustMentGroups
        ' All combos are filled here, before any LoadRecord, so that the SelectedItemData
        ' assignments made there can match an entry.
        cReceiptVoucherHead.initIssueTypeCombo(comIssueType)
        cReceiptVoucherHead.initVoucherTypeCombo(comVoucherType)
        cReceiptVoucherHead.initTimeAllowedRulecombo(comTimesAllowedRule)
        cReceiptVoucherHead.initVoucherCodeTypeCombo(comVoucherCodeType)
        ' comOffsetNo starts with adjustments plus "None". comVoucherType_SelectedValueChanged
        ' later refills it to suit the chosen voucher type.
        objAdjust.InitCombo(comOffsetNo, "None")
        objAdjustGroups.InitCombo(comBasketGroup, "None")
        cReceiptVoucherHead.initVoucherMethodcombo(comVoucherMethod)
        cReceiptVoucherHead.initExpireTypecombo(comExpireType)
    End Sub

    Public Overrides Function DeleteRecord() As Boolean

        ' Header and detail rows are removed by VoucherNo. The results of these two deletes are
        ' ignored.
        m_rstVoucherDesignHead.DeleteAll("VoucherNo=" & m_lCurrentOffset)
        m_rstVoucherDesignDet.DeleteAll("VoucherNo=" & m_lCurrentOffset)
        ' Only the outcome of the restriction delete becomes the return value.
        DeleteRecord = m_RstRestrictions.DeleteRestriction(cTimeRestrictionsRec.eNumRestrictionTypes.eRestrictVouchers, m_lCurrentOffset)

        ' The cached copies for this voucher number are dropped after the rows are deleted.
        m_rstVoucherDesignHead.RemoveCacheRec(m_lCurrentOffset)
        m_rstVoucherDesignDet.RemoveCacheRec(m_lCurrentOffset)
    End Function

    Public Overrides Function SaveRecord() As Boolean

        ' Find positions on an existing header to edit. Otherwise AddNew is used, and the key
        ' field is set only on that new row.
        If m_rstVoucherDesignHead.Find(m_lCurrentOffset) Then
            m_rstVoucherDesignHead.Edit()
        Else
            m_rstVoucherDesignHead.AddNew()
            m_rstVoucherDesignHead.SetFields("VoucherNo", m_lCurrentOffset)
        End If
        m_rstVoucherDesignHead.SetFields("Description", txtDescription.Text)
        m_rstVoucherDesignHead.SetFields("ExpireDate", dtDate.Value)
        ' The text boxes supply typed values through LongValue and DoubleValue rather than their
        ' raw Text.
        m_rstVoucherDesignHead.SetFields("Expiredays", txtDays.LongValue)
        m_rstVoucherDesignHead.SetFields("Enabled", chkEnabled.Checked)
        m_rstVoucherDesignHead.SetFields("LinkedAdjustment", comOffsetNo.SelectedItemData)
        m_rstVoucherDesignHead.SetFields("SubTotalMin", txtSubTotalMin.DoubleValue)
        m_rstVoucherDesignHead.SetFields("RunFromDate", dtPrintFrom.Value)
        m_rstVoucherDesignHead.SetFields("RunToDate", dtPrintTo.Value)
        m_rstVoucherDesignHead.SetFields("BasketGroup", comBasketGroup.SelectedItemData)
        m_rstVoucherDesignHead.SetFields("IssueQtyPerBasketUsed", txtIssueQtyPerBasketUsed.LongValue)
        m_rstVoucherDesignHead.SetFields("MaxVouchersPerLocation", txtMaxVouchersPerLocation.LongValue)
        m_rstVoucherDesignHead.SetFields("IssueMaxSpend", txtIssueMaxSpend.DoubleValue)
        m_rstVoucherDesignHead.SetFields("IssueOnTransactionCount", txtIssueOnTransactionCount.LongValue)
        m_rstVoucherDesignHead.SetFields("VoucherMethod", comVoucherMethod.SelectedItemData)
        m_rstVoucherDesignHead.SetFields("ExpireType", comExpireType.SelectedItemData)
        m_rstVoucherDesignHead.SetFields("VoucherType", comVoucherType.SelectedItemData)
        m_rstVoucherDesignHead.SetFields("OffsetValue", txtOffsetValue.DoubleValue)
        m_rstVoucherDesignHead.SetFields("IssueType", comIssueType.SelectedItemData)
        m_rstVoucherDesignHead.SetFields("TimesAllowed", txtRedemptionTimes.LongValue)
        m_rstVoucherDesignHead.SetFields("TimesAllowedRule", comTimesAllowedRule.SelectedItemData)
        m_rstVoucherDesignHead.SetFields("VoucherCode", txtVoucherCode.Text)
        m_rstVoucherDesignHead.SetFields("BarCodeType", comVoucherCodeType.SelectedItemData)
        ' Restrictions are saved only when the header update reports success. A failed header
        ' update leaves the stored restrictions as they were.
        If m_rstVoucherDesignHead.Update() Then
            m_RstRestrictions.SaveListView(m_lCurrentOffset, lstRestrictions, cTimeRestrictionsRec.eNumRestrictionTypes.eRestrictVouchers)

        End If
        ' The header recordset is closed whether or not Update succeeded.
        m_rstVoucherDesignHead.Close()


        ' Line numbers start at 1 and follow the current order of lstLines.
        Dim lUpto As Integer = 1
        ' If the delete fails, no lines are written and the old rows stay in place.
        If m_rstVoucherDesignDet.DeleteAll("VoucherNo=" & m_lCurrentOffset) Then

            For Each cItem As ListViewItem In lstLines.Items
                Dim objDetail As cReceiptVoucherDetailRec = cItem.Tag
                If objDetail IsNot Nothing Then
                    ' The ID=-1 filter is meant to return no rows, so AddNew appends to an
                    ' otherwise empty set.
                    If m_rstVoucherDesignDet.Open("Select * From " & m_rstVoucherDesignDet.TableName & " Where ID=-1", False) Then
                        m_rstVoucherDesignDet.AddNew()
                        m_rstVoucherDesignDet.SetFields("VoucherNo", m_lCurrentOffset)
                        m_rstVoucherDesignDet.SetFields("LineNum", lUpto)
                        m_rstVoucherDesignDet.SetFields("ReceiptText", objDetail.TextLine)
                        m_rstVoucherDesignDet.SetFields("IsDoubleHeight", objDetail.m_bDblHeight)
                        m_rstVoucherDesignDet.SetFields("IsDoubleWidth", objDetail.m_bDblWidth)
                        m_rstVoucherDesignDet.SetFields("Justification", objDetail.m_eJustification)
                        m_rstVoucherDesignDet.SetFields("IsBold", objDetail.m_bBold)
                        m_rstVoucherDesignDet.SetFields("IsUnderLine", objDetail.m_bUnderLine)
                        m_rstVoucherDesignDet.Update()
                        ' The counter advances only when a row was actually added. With three
                        ' tagged items, LineNum becomes 1, 2 and 3; an untagged item is skipped
                        ' and uses no number.
                        lUpto = lUpto + 1
                    End If
                    m_rstVoucherDesignDet.Close()
                End If
            Next
        End If
        ' Returns True even when the header update or any line write failed.
        Return True
    End Function

    Public Overrides Function LoadRecord(lOffset As Long, szItemData As String) As Boolean

        ' Set first, because every query below and every later save or delete uses this voucher
        ' number.
        m_lCurrentOffset = lOffset
        txtOffset.Text = lOffset

        'Reset control settings from database
        dtPrintFrom.Value = Date.Now
        ' These defaults apply to a new voucher: print from today to one month ahead, with expiry
        ' 14 days ahead. A stored header overwrites them.
        dtPrintTo.Value = Date.Now.AddMonths(1)
        dtDate.Value = Date.Now.AddDays(14)

        If m_rstVoucherDesignHead.Find(m_lCurrentOffset) Then
            ' The voucher type is set before LinkedAdjustment, because its change handler refills
            ' comOffsetNo. The later assignment then lands in the refilled list.
            comVoucherType.SelectedItemData = m_rstVoucherDesignHead.LongValue("VoucherType")
            txtOffsetValue.Text = CStr(m_rstVoucherDesignHead.DoubleValue("OffsetValue"))
            txtDescription.Text = m_rstVoucherDesignHead.StringValue("Description")
            chkEnabled.Checked = m_rstVoucherDesignHead.BoolValue("Enabled")
            ' Every stored date passes through cUtilities.FixDate before it reaches a date picker.
            dtDate.Value = cUtilities.FixDate(m_rstVoucherDesignHead.DateValue("ExpireDate"))
            txtDays.Text = CStr(m_rstVoucherDesignHead.LongValue("Expiredays"))
            comOffsetNo.SelectedItemData = m_rstVoucherDesignHead.LongValue("LinkedAdjustment")
            comVoucherMethod.SelectedItemData = m_rstVoucherDesignHead.LongValue("VoucherMethod")
            txtSubTotalMin.Text = CStr(m_rstVoucherDesignHead.DoubleValue("SubTotalMin"))
            dtPrintFrom.Value = cUtilities.FixDate(m_rstVoucherDesignHead.DateValue("RunFromDate"))
            dtPrintTo.Value = cUtilities.FixDate(m_rstVoucherDesignHead.DateValue("RunToDate"))
            comBasketGroup.SelectedItemData = m_rstVoucherDesignHead.LongValue("BasketGroup")
            ' Setting the expire type fires comExpireType_SelectedIndexChanged, which shows either
            ' the date picker or the days box.
            comExpireType.SelectedItemData = m_rstVoucherDesignHead.IntValue("ExpireType")
            txtIssueQtyPerBasketUsed.Text = CStr(m_rstVoucherDesignHead.LongValue("IssueQtyPerBasketUsed"))
            txtMaxVouchersPerLocation.Text = CStr(m_rstVoucherDesignHead.LongValue("MaxVouchersPerLocation"))
            txtIssueMaxSpend.Text = CStr(m_rstVoucherDesignHead.DoubleValue("IssueMaxSpend"))
            txtIssueOnTransactionCount.Text = CStr(m_rstVoucherDesignHead.LongValue("IssueOnTransactionCount"))
            comIssueType.SelectedItemData = m_rstVoucherDesignHead.LongValue("IssueType")
            txtRedemptionTimes.Text = CStr(m_rstVoucherDesignHead.LongValue("TimesAllowed"))
            comTimesAllowedRule.SelectedItemData = m_rstVoucherDesignHead.LongValue("TimesAllowedRule")
            txtVoucherCode.Text = m_rstVoucherDesignHead.StringValue("VoucherCode")
            comVoucherCodeType.SelectedItemData = m_rstVoucherDesignHead.LongValue("BarCodeType")
        Else
            ' No header means this is a new voucher, so there is nothing to delete yet.
            DELETEButtonVisible = False
        End If
        m_rstVoucherDesignHead.Close()

        ' Loads this voucher's stored restrictions into lstRestrictions.
        m_RstRestrictions.InitListView(m_lCurrentOffset, lstRestrictions, cTimeRestrictionsRec.eNumRestrictionTypes.eRestrictVouchers)

        Dim objDetail As New cReceiptVoucherDetailRec
        ' Rows are read in LineNum order, so the list shows the lines in saved order. Since
        ' SaveRecord numbers the lines by list position, this order survives a save.
        If m_rstVoucherDesignDet.Open("Select * From " & m_rstVoucherDesignDet.TableName & " WHERE VoucherNo=" & m_lCurrentOffset & " Order By LineNum", False) Then
            Do While Not m_rstVoucherDesignDet.EOF
                ' A fresh record is created for each row, because the list item keeps the object
                ' in its Tag.
                objDetail = New cReceiptVoucherDetailRec
                objDetail.InitFromDatabase(m_rstVoucherDesignDet)
                AddListItem(objDetail)
                m_rstVoucherDesignDet.MoveNext()
            Loop
        End If
        m_rstVoucherDesignDet.Close()

        Return True
    End Function

    Private Sub frmVoucherDesign_OnDeletePressed(sender As Object, e As EventArgs) Handles MyBase.OnDeletePressed
        ' The return value of DeleteRecord is not used here.
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(sender As Object, e As frmProgramBase.ProgramOKEventArgs) Handles MyBase.OnOKPressed
        ' SaveRecord's result is not checked, and it returns True in every case.
        SaveRecord()
    End Sub

    Private Sub btnDeleteDetail_Click(sender As System.Object, e As System.EventArgs) Handles btnDeleteDetail.Click
        ' Does nothing when no line is selected. Only the first selected line is removed.
        If lstLines.SelectedItems.Count = 0 Then Exit Sub
        Dim cItem As ListViewItem = lstLines.SelectedItems(0)
        RemoveItem(cItem)
    End Sub

    ''' <summary>
    ''' The line leaves only the list. SaveRecord's delete-and-reinsert drops it from the database.
    ''' </summary>
    Private Sub RemoveItem(cItem As ListViewItem)
        If cItem Is Nothing Then Exit Sub
        lstLines.Items.Remove(cItem)
    End Sub

    Private Sub btnAdd_Click(sender As System.Object, e As System.EventArgs) Handles btnAdd.Click
        Dim objDetailRec As New cReceiptVoucherDetailRec
        ' Add mode. A confirmed line is appended at the end, so it prints last until moved.
        Dim frm As frmChangeVoucherDetail = New frmChangeVoucherDetail(True, m_lCurrentOffset, objDetailRec)
        frm.StartPosition = FormStartPosition.CenterScreen
        frm.ShowDialog()
        If frm.DialogResult = DialogResult.OK Then
            AddListItem(objDetailRec)
        End If
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Used for both new and edited items. It refreshes the caption and Tag, then the five flag
    ''' columns from the record's display strings.
    ''' </summary>
    Private Sub InitItem(cItem As ListViewItem, objDetRec As cReceiptVoucherDetailRec)
        Dim szItemData As String = String.Empty

        Dim objTotals As New cReportTotals

        cItem.Text = objDetRec.TextLine
        cItem.Tag = objDetRec

        ' The sub-item keys "1" to "5" name the columns for justification, double width, double
        ' height, bold and underline.
        UpdateSubItem(cItem, "1", objDetRec.JustifyString)
        UpdateSubItem(cItem, "2", objDetRec.DoubleWidthString)
        UpdateSubItem(cItem, "3", objDetRec.DoubleHeightString)
        UpdateSubItem(cItem, "4", objDetRec.BoldString)
        UpdateSubItem(cItem, "5", objDetRec.UnderLineString)


    End Sub

    ''' <summary>
    ''' Updates the sub-item with this name if it exists, otherwise appends it. So calling InitItem
    ''' again on the same item never adds duplicate columns.
    ''' </summary>
    Private Sub UpdateSubItem(cItem As ListViewItem, szKey As String, szText As String)
        If cItem.SubItems.ContainsKey(szKey) Then
            cItem.SubItems(szKey).Text = szText
            Exit Sub
        End If
        Dim cSub As New ListViewItem.ListViewSubItem
        cSub.Text = szText
        cSub.Name = szKey
        cItem.SubItems.Add(cSub)
    End Sub

    ''' <summary>
    ''' Appends at the bottom of lstLines.
    ''' </summary>
    Private Sub AddListItem(objDetRec As cReceiptVoucherDetailRec)
        Dim cItem As New ListViewItem
        InitItem(cItem, objDetRec)
        lstLines.Items.Add(cItem)
    End Sub
    Private Sub btnMoveDown_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles btnMoveDown.MouseUp
        ' Returns focus to the list after the move button has done its work on MouseDown.
        lstLines.Focus()
    End Sub
    Private Sub btnMoveUp_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles btnMoveUp.MouseUp
        lstLines.Focus()
    End Sub

    ''' <summary>
    ''' Same edit flow as the restriction double-click: OK refreshes the item from its edited
    ''' record, and Abort removes it.
    ''' </summary>
    Private Sub lstWatches_DoubleClick(sender As System.Object, e As System.EventArgs) Handles lstLines.DoubleClick
        Dim cItem As ListViewItem = Nothing
        Dim objDetailRec As cReceiptVoucherDetailRec

        If lstLines.SelectedItems.Count > 0 Then
            Try
                cItem = lstLines.SelectedItems(0)
            Catch ex As Exception
                cItem = Nothing
            End Try
        End If

        If cItem IsNot Nothing Then
            objDetailRec = cItem.Tag
            If objDetailRec IsNot Nothing Then

                Dim frm As frmChangeVoucherDetail = New frmChangeVoucherDetail(False, m_lCurrentOffset, objDetailRec)
                frm.StartPosition = FormStartPosition.CenterScreen
                frm.ShowDialog()
                If frm.DialogResult = DialogResult.OK Then
                    InitItem(cItem, objDetailRec)
                End If
                If frm.DialogResult = DialogResult.Abort Then
                    RemoveItem(cItem)
                End If
                frm.Dispose()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves the selected line one place down. With five lines and index 2 selected, the item is
    ''' removed at 2 and inserted at 3, swapping it with its neighbour. The last line does not move.
    ''' </summary>
    Private Sub btnMoveDown_MouseDown(sender As Object, e As MouseEventArgs) Handles btnMoveDown.MouseDown

        Dim cItem As ListViewItem = Nothing

        If lstLines.SelectedItems.Count > 0 Then
            cItem = lstLines.SelectedItems(0)
        End If
        If cItem IsNot Nothing AndAlso cItem.Index + 1 < lstLines.Items.Count Then
            Dim lSrc As Integer = cItem.Index
            Dim lDest As Integer = cItem.Index + 1
            If lstLines.Items(lDest) IsNot Nothing Then
                Dim cTemp As ListViewItem = cItem
                lstLines.Items.RemoveAt(lSrc)
                lstLines.Items.Insert(lDest, cTemp)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves the selected line one place up. Index 3 is reinserted at 2, and index 0 stays where it
    ''' is.
    ''' </summary>
    Private Sub btnMoveUp_MouseDown(sender As Object, e As MouseEventArgs) Handles btnMoveUp.MouseDown
        Dim cItem As ListViewItem = Nothing

        If lstLines.SelectedItems.Count > 0 Then
            cItem = lstLines.SelectedItems(0)
        End If
        If cItem IsNot Nothing AndAlso cItem.Index > 0 Then
            Dim lSrc As Integer = cItem.Index
            Dim lDest As Integer = cItem.Index - 1
            If lstLines.Items(lDest) IsNot Nothing Then
                Dim cTemp As ListViewItem = cItem
                lstLines.Items.RemoveAt(lSrc)
                lstLines.Items.Insert(lDest, cTemp)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The same edit flow as the double-click handler, with an early exit for no selection, a
    ''' missing item or a missing record.
    ''' </summary>
    Private Sub btnEdit_Click(sender As System.Object, e As System.EventArgs) Handles btnEdit.Click

        If lstLines.SelectedItems.Count <= 0 Then Exit Sub
        Dim citem As ListViewItem = lstLines.SelectedItems(0)
        If citem Is Nothing Then Exit Sub
        Dim objDetailRec As cReceiptVoucherDetailRec = citem.Tag
        If objDetailRec Is Nothing Then Exit Sub
        Dim frm As frmChangeVoucherDetail = New frmChangeVoucherDetail(False, m_lCurrentOffset, objDetailRec)
        frm.StartPosition = FormStartPosition.CenterScreen
        frm.ShowDialog()
        If frm.DialogResult = DialogResult.OK Then
            InitItem(citem, objDetailRec)
        End If
        If frm.DialogResult = DialogResult.Abort Then
            RemoveItem(citem)
        End If
        frm.Dispose()

    End Sub

    Private Sub comExpireType_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles comExpireType.SelectedIndexChanged
        ' Both inputs are hidden first, so any other expire type leaves both hidden and the label
        ' empty.
        txtDays.Visible = False
        dtDate.Visible = False
        lblDateDays.Text = String.Empty

        Dim objItem As ComboBoxExItem = comExpireType.SelectedItem
        If objItem Is Nothing Then Exit Sub
        If objItem.ItemData Is Nothing Then Exit Sub
        ' ItemData is converted to a byte to compare it with the eExpireType values.
        Select Case CByte(objItem.ItemData)
            Case cReceiptVoucherHeadRec.eExpireType.ToDate
                dtDate.Visible = True
                lblDateDays.Text = "To Date:"
            Case cReceiptVoucherHeadRec.eExpireType.ByDays
                txtDays.Visible = True
                lblDateDays.Text = "Days:"
            Case Else
        End Select

    End Sub

    Private Sub comVoucherType_SelectedValueChanged(sender As Object, e As System.EventArgs) Handles comVoucherType.SelectedValueChanged

        ' Remembers the current offset selection before the list is cleared. A failed conversion
        ' falls back to 0.
        Dim lOffsetNum As Long
        Dim objItem As ComboBoxExItem = comVoucherType.SelectedItem
        If comOffsetNo.SelectedItem IsNot Nothing Then
            Try
                lOffsetNum = CLng(comOffsetNo.SelectedItem)
            Catch ex As Exception
                lOffsetNum = 0
            End Try
        End If
        comOffsetNo.Items.Clear()
        If objItem IsNot Nothing Then
            ' Chooses the source list by voucher type: adjustments for issue vouchers, media for
            ' media vouchers, PLUs for PLU vouchers. Any other type leaves comOffsetNo empty.
            Select Case CByte(objItem.ItemData)
                Case cReceiptVoucherHeadRec.eVoucherType.VoucherIssue
                    Dim objAdjust As New cAdjustments
                    objAdjust.InitCombo(comOffsetNo, "None")
                Case cReceiptVoucherHeadRec.eVoucherType.VoucherMedia
                    Dim objMedia As New cMedia
                    objMedia.InitCombo(comOffsetNo, "None")
                Case cReceiptVoucherHeadRec.eVoucherType.VoucherPLU
                    Dim objPlu As New cPlu
                    objPlu.InitCombo(comOffsetNo, "None")
                Case Else
            End Select
        End If
        ' Tries to restore the earlier selection in the refilled list.
        comOffsetNo.SelectedItem = lOffsetNum
    End Sub

End Class
