' Edits one LoyaltyBonusOffer row, identified by m_lCurrentOffset, together with the time
' restrictions attached to that offset. LoadRecord copies the row into the controls, then fills
' the filter-data combo through InitFilterData, then loads the restrictions into lstApplyTimes.
' SaveRecord edits the row, or adds it if absent, and saves the restriction list only when the row
' update succeeds. The base form's OK and Delete events route to SaveRecord and DeleteRecord.
' m_lSelAdjustmentGroup carries the loaded group value across each refill of comAdjustmentGroup.
Option Strict Off
Option Explicit On

Imports EposDatabase

Public Class frmLoyaltyBonusOffers

    ''' <summary>
    ''' Recordset wrapper reused by every load, save and delete, and also used to fill the
    ''' bonus-type and filter-type combos.
    ''' </summary>
    Private m_rstBonusOffers As New cLoyaltyBonusOffer
    Private m_rstTimeRestrictions As New EposDatabase.cTimeRestrictions

    ''' <summary>
    ''' Holds the AdjustmentGroup value read by LoadRecord so that InitFilterData can reselect it
    ''' after repopulating comAdjustmentGroup.
    ''' </summary>
    Private m_lSelAdjustmentGroup As Long = 0

    Private Sub btnDeleteRestriction_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnDeleteRestriction.Click
        m_rstTimeRestrictions.RemoveSelectedItem(lstApplyTimes)
    End Sub

    Private Sub btnAddNewRestriction_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnAddNewRestriction.Click
        Dim Frm As frmChangeTimeRestriction
        Dim objRec As EposDatabase.cTimeRestrictionsRec

        ' The dialog fills this empty record, and it reaches the list only on OK, so a cancelled
        ' dialog leaves the list unchanged.
        objRec = New EposDatabase.cTimeRestrictionsRec
        ' True opens the dialog in new-restriction mode, where the double-click edit path passes
        ' False.
        Frm = New frmChangeTimeRestriction(True, m_lCurrentOffset, objRec, EposDatabase.cTimeRestrictionsRec.eNumRestrictionTypes.LOYALTY_BONUS_OFFER, m_rstTimeRestrictions.WantDescription)
        Frm.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Frm.ShowDialog()
        If Frm.DialogResult = System.Windows.Forms.DialogResult.OK Then
            m_rstTimeRestrictions.AddListItem(objRec, lstApplyTimes)
        End If
        Frm.Dispose()
    End Sub

    Private Sub lstRestrictions_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lstApplyTimes.DoubleClick
        Dim cItem As System.Windows.Forms.ListViewItem
        Dim objRec As EposDatabase.cTimeRestrictionsRec
        Dim Frm As frmChangeTimeRestriction

        ' Starts as Nothing so that a failed or empty selection skips the edit entirely.
        cItem = Nothing
        If lstApplyTimes.SelectedItems.Count > 0 Then
            Try
                cItem = lstApplyTimes.SelectedItems.Item(0)
            Catch exError As System.Exception
                cItem = Nothing
            End Try
        End If

        If Not cItem Is Nothing Then
            ' The Tag holds the restriction record stored with the list item, and items without
            ' one are ignored.
            objRec = CType(cItem.Tag, EposDatabase.cTimeRestrictionsRec)
            If Not objRec Is Nothing Then
                Frm = New frmChangeTimeRestriction(False, m_lCurrentOffset, objRec, EposDatabase.cTimeRestrictionsRec.eNumRestrictionTypes.LOYALTY_BONUS_OFFER, m_rstTimeRestrictions.WantDescription)
                Frm.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
                Frm.ShowDialog()
                If Frm.DialogResult = System.Windows.Forms.DialogResult.OK Then
                    ' Refreshes the item's displayed columns from the record the dialog has just
                    ' edited in place.
                    m_rstTimeRestrictions.InitItem(cItem, objRec)
                End If

                ' The edit dialog returns Abort to request removal of this restriction from the
                ' list.
                If Frm.DialogResult = System.Windows.Forms.DialogResult.Abort Then
                    m_rstTimeRestrictions.RemoveItem(cItem, lstApplyTimes)
                End If

                Frm.Dispose()
            End If
        End If
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Set before any restriction dialog is built, because both dialogs are passed
        ' WantDescription.
        m_rstTimeRestrictions.WantDescription = False

        Dim cLoyaltyScheme As New cLoyaltyScheme
        cLoyaltyScheme.InitCombo(comApplyToScheme, "All Schemes")

        m_rstBonusOffers.InitBonusTypeCombo(comBonusType)
        ' Only the filter types are filled here, because the contents of comAdjustmentGroup depend
        ' on which filter type is selected; InitFilterData fills it.
        m_rstBonusOffers.InitFilterTypeCombo(comFilterType)

    End Sub

    ''' <summary>
    ''' Reads the filter type from the selected combo item and refills comAdjustmentGroup with
    ''' either adjustment groups or media. A cast failure is swallowed, leaving eFilterType at the
    ''' enum's default value. A type matching neither case leaves the combo and label as they were.
    ''' </summary>
    Private Sub InitFilterData()

        Dim objItem As CustomControl.ComboBoxExItem
        Dim eFilterType As cLoyaltyBonusOffer.cLoyaltyBonusOfferRec.eFilterType
        objItem = CType(comFilterType.SelectedItem, CustomControl.ComboBoxExItem)

        If Not objItem Is Nothing Then
            Try
                eFilterType = CType(objItem.ItemData, cLoyaltyBonusOffer.cLoyaltyBonusOfferRec.eFilterType)
            Catch Ex As Exception
            End Try
        End If

        Select Case eFilterType
            Case cLoyaltyBonusOffer.cLoyaltyBonusOfferRec.eFilterType.AdjustmentGroup
                Dim cAdjGroups As New cAdjustMentGroups
                cAdjGroups.InitCombo(comAdjustmentGroup, "All Items")
                lblFilterData.Text = "Adjustment Group"

            Case cLoyaltyBonusOffer.cLoyaltyBonusOfferRec.eFilterType.Media
                Dim cMedia As New cMedia
                cMedia.InitCombo(comAdjustmentGroup, "All Medias")
                lblFilterData.Text = "Media"

        End Select

        ' Reapplies the remembered id after the refill, so switching filter type tries to select
        ' the same id in the new list.
        comAdjustmentGroup.SelectedItemData = m_lSelAdjustmentGroup

    End Sub

    Public Overrides Function DeleteRecord() As Boolean
        ' Removes the offer rows for this offset first, then the restrictions. The function's
        ' result comes only from the restriction delete.
        m_rstBonusOffers.DeleteALL("Offset=" & m_lCurrentOffset)
        DeleteRecord = m_rstTimeRestrictions.DeleteRestriction(cTimeRestrictionsRec.eNumRestrictionTypes.LOYALTY_BONUS_OFFER, m_lCurrentOffset)
        m_rstBonusOffers.RemoveCacheRec(m_lCurrentOffset)
    End Function

    Public Overrides Function SaveRecord() As Boolean
        Dim bRet As Boolean

        SaveRecord = False
        bRet = False
        ' Opening by offset decides between editing the existing row and adding a new one. Offset
        ' is written only for a new row.
        If m_rstBonusOffers.Open("Select * From LoyaltyBonusOffer Where Offset = " & m_lCurrentOffset, False) Then
            If Not m_rstBonusOffers.EOF Then
                m_rstBonusOffers.Edit()
            Else
                m_rstBonusOffers.AddNew()
                m_rstBonusOffers.SetFields("Offset", m_lCurrentOffset)
            End If
            m_rstBonusOffers.SetFields("Description", txtDescription.Text)
            m_rstBonusOffers.SetFields("ApplyToScheme", comApplyToScheme.SelectedItemData)
            m_rstBonusOffers.SetFields("BonusType", comBonusType.SelectedItemData)
            ' Stores whatever comAdjustmentGroup holds, which is a group or a media id depending
            ' on FilterType.
            m_rstBonusOffers.SetFields("AdjustmentGroup", comAdjustmentGroup.SelectedItemData)
            m_rstBonusOffers.SetFields("FilterType", comFilterType.SelectedItemData)
            m_rstBonusOffers.SetFields("RewardFactor", txtRewardFactor.DoubleValue)
            m_rstBonusOffers.SetFields("MinSpend", txtMinSpend.DoubleValue)
            m_rstBonusOffers.SetFields("MaxSpend", txtMaxSpend.DoubleValue)
            m_rstBonusOffers.SetFields("Enabled", chkEnabled.Checked)
            m_rstBonusOffers.SetFields("FromDate", dtDateFrom.Value)
            m_rstBonusOffers.SetFields("ToDate", dtDateTo.Value)
            ' Restrictions are saved only after the offer row is updated, so SaveRecord returns
            ' True only when both steps run.
            If m_rstBonusOffers.Update Then
                m_rstTimeRestrictions.SaveListView(m_lCurrentOffset, lstApplyTimes, cTimeRestrictionsRec.eNumRestrictionTypes.LOYALTY_BONUS_OFFER)
                bRet = True
            End If
        End If
        ' Close runs whether or not Open succeeded.
        m_rstBonusOffers.Close()
        SaveRecord = bRet
    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        ' Stored first because the queries here, InitListView, SaveRecord and DeleteRecord all key
        ' on it.
        m_lCurrentOffset = lOffset

        txtOffset.Text = CStr(lOffset)

        If m_rstBonusOffers.Open("Select * From LoyaltyBonusOffer Where Offset = " & m_lCurrentOffset, False) Then
            If Not m_rstBonusOffers.EOF Then
                txtDescription.Text = m_rstBonusOffers.StringValue("Description")
                comApplyToScheme.SelectedItemData = m_rstBonusOffers.LongValue("ApplyToScheme")
                comBonusType.SelectedItemData = m_rstBonusOffers.LongValue("BonusType")
                comAdjustmentGroup.SelectedItemData = m_rstBonusOffers.LongValue("AdjustmentGroup")
                comFilterType.SelectedItemData = m_rstBonusOffers.LongValue("FilterType")
                ' Under Option Strict Off the Double converts implicitly to text, for example 1.5
                ' becomes "1.5".
                txtRewardFactor.Text = m_rstBonusOffers.DoubleValue("RewardFactor")
                txtMinSpend.Text = m_rstBonusOffers.DoubleValue("MinSpend")
                txtMaxSpend.Text = m_rstBonusOffers.DoubleValue("MaxSpend")
                chkEnabled.Checked = m_rstBonusOffers.BoolValue("Enabled")
                ' Needed because InitFilterData refills comAdjustmentGroup after this, which would
                ' lose the selection made above.
                m_lSelAdjustmentGroup = m_rstBonusOffers.LongValue("AdjustmentGroup")
                ' A year of 1900 or earlier counts as no date, so a stored 1899-12-30 shows as the
                ' picker's MinDate instead.
                If m_rstBonusOffers.DateValue("FromDate").Year > 1900 Then
                    dtDateFrom.Value = m_rstBonusOffers.DateValue("FromDate")
                Else
                    dtDateFrom.Value = dtDateFrom.MinDate
                End If

                If m_rstBonusOffers.DateValue("ToDate").Year > 1900 Then
                    dtDateTo.Value = m_rstBonusOffers.DateValue("ToDate")
                Else
                    dtDateTo.Value = dtDateTo.MinDate
                End If
            Else
                ' No row exists for this offset, so the record is treated as new and has nothing
                ' to delete.
                DELETEButtonVisible = False
            End If
        Else
            DELETEButtonVisible = False
        End If
        m_rstBonusOffers.Close()

        ' Runs after comFilterType is set, so the filter-data list matches the loaded filter type.
        InitFilterData()

        m_rstTimeRestrictions.InitListView(m_lCurrentOffset, lstApplyTimes, EposDatabase.cTimeRestrictionsRec.eNumRestrictionTypes.LOYALTY_BONUS_OFFER)

        Return True
    End Function

    Private Sub frmVoucherDesign_OnDeletePressed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.OnDeletePressed
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal eventSender As System.Object, ByVal eventArgs As PosLink.frmProgramBase.ProgramOKEventArgs) Handles MyBase.OnOKPressed
        SaveRecord()
    End Sub

    ''' <summary>
    ''' Shows a receipt voucher detail record in a list item: the text line as the item text, the
    ''' record as its Tag, and five formatting strings in sub-items keyed "1" to "5".
    ''' </summary>
    Private Sub InitItem(ByVal cItem As System.Windows.Forms.ListViewItem, ByVal objDetRec As cReceiptVoucherDetailRec)
        Dim szBuff As String
        Dim rptRecord As New cReportTotals

        szBuff = String.Empty
        cItem.Text = objDetRec.TextLine
        cItem.Tag = objDetRec

        UpdateSubItem(cItem, "1", objDetRec.JustifyString)
        UpdateSubItem(cItem, "2", objDetRec.DoubleWidthString)
        UpdateSubItem(cItem, "3", objDetRec.DoubleHeightString)
        UpdateSubItem(cItem, "4", objDetRec.BoldString)
        UpdateSubItem(cItem, "5", objDetRec.UnderLineString)
    End Sub

    ''' <summary>
    ''' Updates the sub-item with this key if it exists, otherwise adds a named one, so repeated
    ''' calls never duplicate columns.
    ''' </summary>
    Private Sub UpdateSubItem(ByVal cItem As System.Windows.Forms.ListViewItem, ByVal szKey As String, ByVal szText As String)
        Dim cSubItem As System.Windows.Forms.ListViewItem.ListViewSubItem
        If cItem.SubItems.ContainsKey(szKey) Then
            cItem.SubItems.Item(szKey).Text = szText
        Else
            cSubItem = New System.Windows.Forms.ListViewItem.ListViewSubItem
            cSubItem.Text = szText
            cSubItem.Name = szKey
            cItem.SubItems.Add(cSubItem)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the filter-data combo whenever the filter type changes, including changes made by
    ''' LoadRecord.
    ''' </summary>
    Private Sub comFilterType_SelectedValueChanged(sender As Object, e As EventArgs) Handles comFilterType.SelectedValueChanged
        InitFilterData()
    End Sub
End Class
