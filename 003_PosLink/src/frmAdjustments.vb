' Edits one adjustment record keyed by AdjustMentNo, together with its ordered watch lines and its
' time, date and seating-area restrictions, on a single form. LoadRecord stores the record number
' in m_lCurrentOffset, fills the controls from the main table, and fills the list views from the
' child tables. The watch list and restriction lists are then edited in memory through dialogs,
' with each row's record object kept in its ListViewItem.Tag. SaveThisScreen writes the main row
' first and then rewrites the child rows from those lists, for the OK action and for copying to a
' new number. DeleteRecord removes the main row and every child row for the current number.
Imports EposDatabase
Imports CustomControl


Public Class frmAdjustments
    ''' <summary>
    ''' Recordset for the main adjustment table. It is shared by loading, saving, copying and the
    ''' linked-adjustment combo, and each of these closes it when done, so the next caller can open
    ''' it again.
    ''' </summary>
    Dim m_RstAdjustments As New cAdjustments
    ''' <summary>
    ''' Watch lines for the adjustment. They are loaded by InitWatchesList and rewritten wholesale
    ''' by SaveDetails.
    ''' </summary>
    Dim m_RstAdjustmentWatches As New cAdjustmentWatches
    ''' <summary>
    ''' The three restriction sets below are always read and written with the happy-hour restriction
    ''' type for this adjustment number.
    ''' </summary>
    Dim m_RstTimeRestrictions As New cTimeRestrictions
    Dim m_RstDateRestrictions As New cDateRestrictions
    Dim m_RstSeatAreaRestrictions As New cSeatingAreaRestrictions
    ''' <summary>
    ''' Only used to turn a watch line's group number into the text shown in the watch list.
    ''' </summary>
    Dim m_RstAdjGroups As New cAdjustMentGroups

    ''' <summary>
    ''' Fills the combos whose contents do not depend on the record being shown. The
    ''' linked-adjustment combo is left out because it must exclude the current record, so
    ''' LoadRecord fills it on every load.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        m_RstAdjustments.InitApplyCombo(Me.comApplyMethod)
        m_RstAdjustments.InitRoundMethodCombo(Me.comRoundMethod)

        Dim cReasons As New EposDatabase.cReasonCodes
        cReasons.InitCombo(cReasonCodes.eReasonCodes.RCT_ROOM_CHARGE_CODES, Me.comRoomChargeCode, "<<NONE>>")

        InitDiscountUsingCombo()
        InitPriorityCombo()
        InitApplyesToTrackCombo()

        Dim cAdjReasons As New EposDatabase.cReasonCodes
        cAdjReasons.InitCombo(cReasonCodes.eReasonCodes.RCT_ADJUSTMENT_REASON, Me.comAdjustmentReason, "<<NONE>>")

        cAdjustmentWatchesItem.InitRewardMethodCombo(Me.comRewardMethod)
        Dim cLoyalty As New cLoyaltyScheme
        cLoyalty.InitCombo(Me.comLoyaltyScheme, "<<NONE>>")
    End Sub

    ''' <summary>
    ''' Lists every adjustment except the one being edited, so a record can never be linked to
    ''' itself. The optional none entry carries ItemData 0, so a saved LinkedAdjustment of 0 selects
    ''' it. It relies on m_lCurrentOffset already being set, which is why LoadRecord assigns it
    ''' before calling this.
    ''' </summary>
    Public Sub InitLinkedAdjustmentCombo(ByRef objCombo As ComboBoxEx, ByVal szNoneText As String)
        Dim objItem As ComboBoxExItem

        objCombo.Items.Clear()

        objCombo.AddCol(1, 25)
        objCombo.AddCol(2, 400)

        ' An empty szNoneText adds no none entry at all.
        If (szNoneText.Length > 0) Then
            objItem = New ComboBoxExItem
            objItem.SetItem(1, 0)
            objItem.SetItem(2, szNoneText)
            objItem.ItemData = 0

            objCombo.Items.Add(objItem)
        End If

        If m_RstAdjustments.Open("SELECT AdjustMentNo,Description FROM " & m_RstAdjustments.TableName & " ORDER BY AdjustMentNo", True) Then
            While Not m_RstAdjustments.EOF
                If m_RstAdjustments.LongValue("AdjustMentNo") <> m_lCurrentOffset Then
                    objItem = New ComboBoxExItem
                    objItem.SetItem(1, m_RstAdjustments.Fields("AdjustMentNo"))
                    objItem.SetItem(2, m_RstAdjustments.Fields("Description"))
                    objItem.ItemData = m_RstAdjustments.Fields("AdjustMentNo")

                    objCombo.Items.Add(objItem)
                End If

                m_RstAdjustments.MoveNext()
            End While
        End If

        ' Closed even when Open fails, so the shared recordset is left closed for the next Find.
        m_RstAdjustments.Close()
    End Sub

    Private Sub InitDiscountUsingCombo()
        Dim objItem As ComboBoxExItem

        Me.comDiscountUsing.Items.Clear()
        comDiscountUsing.AddCol(1, 200)

        objItem = New ComboBoxExItem
        objItem.SetItem(1, "Requirement Level")
        objItem.ItemData = cAdjustmentsItem.eDiscountUsingType.DISCOUNTUSING_REQUIREMENT
        comDiscountUsing.Items.Add(objItem)

        objItem = New ComboBoxExItem
        objItem.SetItem(1, "Adjustment Level")
        objItem.ItemData = cAdjustmentsItem.eDiscountUsingType.DISCOUNTUSING_ADJUSTMENT
        comDiscountUsing.Items.Add(objItem)
    End Sub

    ''' <summary>
    ''' Builds entries 1 to 10 with ItemData equal to the number. For example, i=1 gives "Priority 1
    ''' Lowest", i=10 gives "Priority 10 Highest", and i=5 gives "Priority 5 " with a trailing
    ''' space. szInfo is cleared after each item so the label only appears on the ends.
    ''' </summary>
    Private Sub InitPriorityCombo()
        Dim objItem As ComboBoxExItem
        Dim i As Integer
        Dim szInfo As String = String.Empty

        Me.comPriority.Items.Clear()
        comPriority.AddCol(1, 400)

        For i = 1 To 10
            objItem = New ComboBoxExItem
            If i = 10 Then szInfo = "Highest"
            If i = 1 Then szInfo = "Lowest"
            objItem.SetItem(1, "Priority " & i & " " & szInfo)
            objItem.ItemData = i
            comPriority.Items.Add(objItem)
            szInfo = String.Empty
        Next
    End Sub

    ''' <summary>
    ''' ItemData holds the transaction track type that SaveThisScreen stores in ApplysToTrack.
    ''' </summary>
    Private Sub InitApplyesToTrackCombo()
        Dim objItem As ComboBoxExItem
        Dim szInfo As String

        Me.comApplysToTrack.Items.Clear()
        szInfo = String.Empty
        comApplysToTrack.AddCol(1, 600)


        objItem = New ComboBoxExItem
        objItem.SetItem(1, "Any Transaction")
        objItem.ItemData = cTransaction.eTrackType.TRACK_TYPE_NONE
        comApplysToTrack.Items.Add(objItem)

        objItem = New ComboBoxExItem
        objItem.SetItem(1, "Clerk Only")
        objItem.ItemData = cTransaction.eTrackType.TRACK_TYPE_CLERK
        comApplysToTrack.Items.Add(objItem)

        objItem = New ComboBoxExItem
        objItem.SetItem(1, "Table Only")
        objItem.ItemData = cTransaction.eTrackType.TRACK_TYPE_TABLE
        comApplysToTrack.Items.Add(objItem)

        objItem = New ComboBoxExItem
        objItem.SetItem(1, "Tab Only")
        objItem.ItemData = cTransaction.eTrackType.TRACK_TYPE_TAB
        comApplysToTrack.Items.Add(objItem)
    End Sub

    ''' <summary>
    ''' Deletes the main row, all watch lines, and the happy-hour time, date and seating-area
    ''' restrictions for the current number, then drops the cache entries keyed by that number as a
    ''' string. The return value is taken from the seating-area delete alone.
    ''' </summary>
    Public Overrides Function DeleteRecord() As Boolean
        m_RstAdjustments.DeleteALL("AdjustMentNo = " & m_lCurrentOffset)
        m_RstAdjustmentWatches.DeleteALL("AdjustMentNo = " & m_lCurrentOffset)
        m_RstTimeRestrictions.DeleteRestriction(cTimeRestrictionsRec.eNumRestrictionTypes.RCT_HAPPY_HOUR, m_lCurrentOffset)
        m_RstDateRestrictions.DeleteRestriction(cDateRestrictionsRec.eNumRestrictionTypes.DATERESTRICT_HAPPYHOUR, m_lCurrentOffset)
        DeleteRecord = m_RstSeatAreaRestrictions.DeleteRestriction(cSeatingAreaRestrictionsRec.eNumRestrictionTypes.RCT_HAPPY_HOUR, m_lCurrentOffset)
        m_RstAdjustments.RemoveCacheRec(CStr(m_lCurrentOffset))
        m_RstAdjustmentWatches.RemoveCacheRec(CStr(m_lCurrentOffset))
    End Function

    ''' <summary>
    ''' Writes the whole screen under lOffset. Using a parameter rather than m_lCurrentOffset is
    ''' what lets the copy handler save the same controls under a new number. The return value
    ''' reflects only the main row's Update. The watch and restriction saves that follow do not
    ''' affect it.
    ''' </summary>
    Private Function SaveThisScreen(ByVal lOffset As Long) As Boolean
        ' Acts as an upsert. If a row with this number exists it is edited, otherwise a new row is
        ' added, so the same routine serves both a new record and a changed one.
        m_RstAdjustments.Find("AdjustMentNo = " & lOffset, False)

        If Not m_RstAdjustments.EOF Then
            m_RstAdjustments.Edit()
        Else
            m_RstAdjustments.AddNew()
        End If

        m_RstAdjustments.SetFields("AdjustMentNo", lOffset)
        m_RstAdjustments.SetFields("Description", Me.txtDescription.Text)
        m_RstAdjustments.SetFields("MinCovers", txtMinCovers.LongValue)
        m_RstAdjustments.SetFields("MaxAdjustmentQty", txtMaxAdjustmentQty.IntValue)
        m_RstAdjustments.SetFields("Disabled", chkDisabled.Checked)
        m_RstAdjustments.SetFields("MaxCovers", txtMaxCovers.LongValue)
        m_RstAdjustments.SetFields("AutoApplyMethod", comApplyMethod.SelectedItemData)
        m_RstAdjustments.SetFields("RoundMethod", comRoundMethod.SelectedItemData)
        m_RstAdjustments.SetFields("RoomChargeCode", comRoomChargeCode.SelectedItemData)
        ' The three flag controls hold packed bit values, which are stored directly in their
        ' integer columns.
        m_RstAdjustments.SetFields("Flags1", flgAdjustments.Flag)
        m_RstAdjustments.SetFields("PrintFlag", flgPrinterFlags.Flag)
        m_RstAdjustments.SetFields("Flags3", flgAdjustments3.Flag)
        m_RstAdjustments.SetFields("RewardMethod", comRewardMethod.SelectedItemData)
        ' The reward amounts are read through DoubleValue, like the other amounts.
        m_RstAdjustments.SetFields("RewardValue", txtRewardValue.DoubleValue)
        m_RstAdjustments.SetFields("RewardMinValue", txtRewardMinValue.DoubleValue)
        m_RstAdjustments.SetFields("RewardMaxValue", txtRewardMaxValue.DoubleValue)
        ' DiscountUsing also decides whether the reward fields above are editable, through
        ' comDiscountUsing_SelectedIndexChanged.
        m_RstAdjustments.SetFields("DiscountUsing", comDiscountUsing.SelectedItemData)
        m_RstAdjustments.SetFields("Priority", comPriority.SelectedItemData)
        m_RstAdjustments.SetFields("LinkedAdjustment", comLinkedAdjustment.SelectedItemData)
        m_RstAdjustments.SetFields("ApplysToTrack", comApplysToTrack.SelectedItemData)
        m_RstAdjustments.SetFields("LoyaltyScheme", Me.comLoyaltyScheme.SelectedItemData)
        m_RstAdjustments.SetFields("UseDates", chkUseDates.Checked)
        m_RstAdjustments.SetFields("StartDate", Me.dtDateFrom.Value)
        m_RstAdjustments.SetFields("EndDate", Me.dtDateTo.Value)
        m_RstAdjustments.SetFields("ReasonCode", comAdjustmentReason.SelectedItemData)
        m_RstAdjustments.SetFields("ValidationCode", txtValidationCode.Text)
        m_RstAdjustments.SetFields("ReceiptDescription", txtReceiptDescription.Text)

        m_RstAdjustments.SetFields("MinSubTotal", txtMinSubTotal.DoubleValue)
        m_RstAdjustments.SetFields("MaxSubTotal", txtMaxSubTotal.DoubleValue)

        SaveThisScreen = m_RstAdjustments.Update()

        ' Closed before SaveDetails runs, because the child saves reuse their own recordsets and
        ' the main one must not stay open across them.
        m_RstAdjustments.Close()

        ' Watch lines are saved in the current list order, which becomes their LineNum.
        Me.SaveDetails(m_RstAdjustmentWatches, lOffset)

        m_RstTimeRestrictions.SaveListView(lOffset, Me.lstTimeRestrictions, cTimeRestrictionsRec.eNumRestrictionTypes.RCT_HAPPY_HOUR)
        m_RstDateRestrictions.SaveListView(lOffset, Me.lstDateRestrictions, cDateRestrictionsRec.eNumRestrictionTypes.DATERESTRICT_HAPPYHOUR)
        m_RstSeatAreaRestrictions.SaveListView(lOffset, Me.lstSeatingAreas, cSeatingAreaRestrictionsRec.eNumRestrictionTypes.RCT_HAPPY_HOUR)

    End Function

    Public Overrides Function SaveRecord() As Boolean
        SaveRecord = SaveThisScreen(m_lCurrentOffset)
    End Function

    ''' <summary>
    ''' szItemData is not used. The record is located by lOffset alone. When no row exists, the
    ''' controls are reset to defaults for a new record and Delete is hidden. When a row exists,
    ''' Copy is shown.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        m_lCurrentOffset = lOffset

        Me.txtOffset.Text = m_lCurrentOffset

        Dim lValue As Long
        ' Must follow the assignment of m_lCurrentOffset so the combo leaves out this record.
        InitLinkedAdjustmentCombo(Me.comLinkedAdjustment, "<NOT LINKED>")

        m_RstAdjustments.Find("AdjustMentNo = " & m_lCurrentOffset, False)

        If Not m_RstAdjustments.EOF Then
            Me.COPYButtonVisible = True
            txtDescription.Text = m_RstAdjustments.StringValue("Description")
            chkDisabled.Checked = m_RstAdjustments.BoolValue("Disabled")
            txtValidationCode.Text = m_RstAdjustments.StringValue("ValidationCode")
            txtMinCovers.Text = m_RstAdjustments.IntValue("MinCovers")
            txtMaxAdjustmentQty.Text = m_RstAdjustments.IntValue("MaxAdjustmentQty")
            txtMaxCovers.Text = m_RstAdjustments.IntValue("MaxCovers")
            chkUseDates.Checked = m_RstAdjustments.BoolValue("UseDates")
            dtDateFrom.Value = cUtilities.FixDate(m_RstAdjustments.DateValue("StartDate"))
            dtDateTo.Value = cUtilities.FixDate(m_RstAdjustments.DateValue("EndDate"))
            txtReceiptDescription.Text = m_RstAdjustments.StringValue("ReceiptDescription")

            ' Stored dates in or before 1900 count as unset. For example, a year-1899 StartDate
            ' shows as today, and an unset EndDate shows as today plus 7 days.
            If dtDateFrom.Value.Year <= 1900 Then dtDateFrom.Value = Date.Now
            If dtDateTo.Value.Year <= 1900 Then dtDateTo.Value = Date.Now.AddDays(7)

            comLoyaltyScheme.SelectedItemData = m_RstAdjustments.Fields("LoyaltyScheme")
            comAdjustmentReason.SelectedItemData = m_RstAdjustments.Fields("ReasonCode")

            txtMinSubTotal.Text = m_RstAdjustments.DoubleValue("MinSubTotal")
            txtMaxSubTotal.Text = m_RstAdjustments.DoubleValue("MaxSubTotal")
        Else
            txtDescription.Text = String.Empty
            txtReceiptDescription.Text = String.Empty
            chkUseDates.Checked = False
            dtDateFrom.Value = Date.Now
            dtDateTo.Value = Date.Now.AddDays(7)
            txtMinCovers.Text = "0"
            txtMaxAdjustmentQty.Text = "0"
            txtMaxCovers.Text = "0"
            Me.DELETEButtonVisible = False
            comLoyaltyScheme.SelectedItemData = 0
            comAdjustmentReason.SelectedItemData = 0

            txtMinSubTotal.Text = String.Empty
            txtMaxSubTotal.Text = String.Empty
        End If
        comApplyMethod.SelectedItemData = m_RstAdjustments.Fields("AutoApplyMethod")
        comRoomChargeCode.SelectedItemData = m_RstAdjustments.Fields("RoomChargeCode")
        comRoundMethod.SelectedItemData = m_RstAdjustments.Fields("RoundMethod")

        ' Flag descriptions are set up before the Flag values are assigned below, so the values
        ' land on controls that already know their bits.
        m_RstAdjustments.InitFlagDescriptions("Flags1", flgAdjustments)
        m_RstAdjustments.InitFlagDescriptions("PrintFlag", flgPrinterFlags)
        m_RstAdjustments.InitFlagDescriptions("Flags3", flgAdjustments3)

        flgAdjustments.Flag = m_RstAdjustments.Fields("Flags1")
        flgPrinterFlags.Flag = m_RstAdjustments.Fields("PrintFlag")
        flgAdjustments3.Flag = m_RstAdjustments.Fields("Flags3")

        comRewardMethod.SelectedItemData = m_RstAdjustments.IntValue("RewardMethod")
        txtRewardValue.Text = m_RstAdjustments.DoubleValue("RewardValue")

        txtRewardMinValue.Text = m_RstAdjustments.DoubleValue("RewardMinValue")

        txtRewardMaxValue.Text = m_RstAdjustments.DoubleValue("RewardMaxValue")

        comDiscountUsing.SelectedItemData = m_RstAdjustments.IntValue("DiscountUsing")

        comLinkedAdjustment.SelectedItemData = m_RstAdjustments.LongValue("LinkedAdjustment")

        comApplysToTrack.SelectedItemData = m_RstAdjustments.IntValue("ApplysToTrack")


        ' A stored priority below 1, such as 0 on a fresh row, is shown as 1 ("Priority 1
        ' Lowest"), since the combo has no lower entry.
        lValue = m_RstAdjustments.LongValue("Priority")
        If lValue < 1 Then lValue = 1
        comPriority.SelectedItemData = lValue

        ' Syncs the date pickers with the check box here as well as in chkUseDates_CheckedChanged,
        ' because setting Checked to an unchanged value does not fire that event.
        dtDateTo.Enabled = chkUseDates.Checked
        dtDateFrom.Enabled = chkUseDates.Checked

        ' The main recordset is closed before the child lists load, matching the
        ' close-before-next-use pattern used throughout.
        m_RstAdjustments.Close()

        m_RstTimeRestrictions.InitListView(m_lCurrentOffset, lstTimeRestrictions, cTimeRestrictionsRec.eNumRestrictionTypes.RCT_HAPPY_HOUR)
        m_RstDateRestrictions.InitListView(m_lCurrentOffset, lstDateRestrictions, cDateRestrictionsRec.eNumRestrictionTypes.DATERESTRICT_HAPPYHOUR)
        m_RstSeatAreaRestrictions.InitListView(m_lCurrentOffset, lstSeatingAreas, cSeatingAreaRestrictionsRec.eNumRestrictionTypes.RCT_HAPPY_HOUR)

        InitWatchesList()

        LoadRecord = True
    End Function

    ''' <summary>
    ''' Copies the current screen to a new adjustment number. The default offered is one above the
    ''' highest existing AdjustMentNo, so if the highest is 14 the dialog starts at 15. The copy is
    ''' written from the controls and lists as they stand now, not from the stored row.
    ''' </summary>
    Private Sub frmAdjustments_OnCopyPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnCopyPressed
        Dim frmE As frmEntry = New frmEntry("Copy To", cMagCardConfig.eNumCardTypes.CARDTYPE_NONE, 12, False, False, String.Empty)
        Dim lKey As Long = 0
        Dim szField As String
        Dim lNewKey As Long
        Dim bOK As Boolean

        szField = "AdjustMentNo"

        ' IF ENTRY GIVEN SAVE RECORD IN NEW OFFSET
        lNewKey = m_RstAdjustments.MaxNo(szField, "") + 1
        frmE.SetValue(lNewKey.ToString)
        frmE.ShowDialog()
        If frmE.DialogResult = Windows.Forms.DialogResult.OK Then
            lKey = frmE.ReturnLong
        End If
        frmE.Dispose()
        frmE = Nothing

        ' A cancelled dialog leaves lKey at 0, and 0 or a negative entry is ignored without any
        ' message.
        If lKey > 0 Then
            If lKey <> m_lCurrentOffset Then

                bOK = False
                ' The copy only proceeds when no row with the target number exists, so a copy
                ' never overwrites another adjustment.
                If m_RstAdjustments.Open("Select * From " & m_RstAdjustments.TableName & " Where " & szField & "=" & lKey, False) Then
                    If m_RstAdjustments.EOF Then
                        bOK = True
                    End If
                End If
                m_RstAdjustments.Close()

                If bOK Then
                    ' m_lCurrentOffset is not changed, so the form keeps editing the original
                    ' record after the copy.
                    SaveThisScreen(lKey)
                Else
                    ShowError("Error", "Offset Already Exists")

                End If
            Else
                ShowError("Error", "Cannot Copy To The Same Offset")

            End If
        End If

    End Sub

    ''' <summary>
    ''' Deletion runs directly, and the result of DeleteRecord is not checked here.
    ''' </summary>
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub

    ''' <summary>
    ''' Moves the selected watch one place up by removing it and reinserting the same ListViewItem,
    ''' so its Tag record goes with it. Because SaveDetails numbers lines by list position, an item
    ''' at index 2 moved to 1 is saved with LineNum 2 instead of 3.
    ''' </summary>
    Private Sub btnMoveUp_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveUp.MouseDown

        Dim objSourceItem As ListViewItem = Nothing
        Dim iSourceIndex As Integer
        Dim iDestinationIndex As Integer
        Dim rstrSourceItem As ListViewItem

        If lstWatches.SelectedItems.Count > 0 Then objSourceItem = lstWatches.SelectedItems.Item(0)

        If Not objSourceItem Is Nothing Then

            ' The first item (index 0) has nowhere to go, so it is left alone.
            If objSourceItem.Index > 0 Then
                iSourceIndex = objSourceItem.Index
                iDestinationIndex = objSourceItem.Index - 1


                If Not lstWatches.Items.Item(iDestinationIndex) Is Nothing Then
                    rstrSourceItem = objSourceItem

                    lstWatches.Items.RemoveAt(iSourceIndex)
                    lstWatches.Items.Insert(iDestinationIndex, rstrSourceItem)
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns focus to the list after the button press, so the moved item stays selected for
    ''' repeated moves.
    ''' </summary>
    Private Sub btnMoveUp_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveUp.MouseUp
        lstWatches.Focus()
    End Sub


    ''' <summary>
    ''' Mirror of the move-up handler. With 3 items, the one at index 2 fails the check (3 is not
    ''' less than 3) and stays last.
    ''' </summary>
    Private Sub btnMoveDown_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveDown.MouseDown
        Dim objSourceItem As System.Windows.Forms.ListViewItem = Nothing
        Dim iSourceIndex As Integer
        Dim iDestinationIndex As Integer
        Dim rstrSourceItem As System.Windows.Forms.ListViewItem

        If lstWatches.SelectedItems.Count > 0 Then objSourceItem = lstWatches.SelectedItems(0)

        If Not objSourceItem Is Nothing Then

            If (objSourceItem.Index + 1) < lstWatches.Items.Count Then
                iSourceIndex = objSourceItem.Index
                iDestinationIndex = objSourceItem.Index + 1

                If Not lstWatches.Items.Item(iDestinationIndex) Is Nothing Then
                    rstrSourceItem = objSourceItem

                    lstWatches.Items.RemoveAt(iSourceIndex)
                    lstWatches.Items.Insert(iDestinationIndex, rstrSourceItem)
                End If

            End If

        End If

    End Sub

    Private Sub btnMoveDown_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveDown.MouseUp
        lstWatches.Focus()
    End Sub

    ''' <summary>
    ''' Reward value, min, max and method are only editable when "Adjustment Level" is chosen. Any
    ''' other selection, including "Requirement Level", disables them. Their stored values are still
    ''' saved either way.
    ''' </summary>
    Private Sub comDiscountUsing_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comDiscountUsing.SelectedIndexChanged
        Dim bEnable As Boolean

        If CInt(comDiscountUsing.SelectedItemData) = cAdjustmentsItem.eDiscountUsingType.DISCOUNTUSING_ADJUSTMENT Then bEnable = True

        txtRewardMaxValue.Enabled = bEnable
        txtRewardMinValue.Enabled = bEnable
        txtRewardValue.Enabled = bEnable
        comRewardMethod.Enabled = bEnable

    End Sub

    Private Sub chkUseDates_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkUseDates.CheckedChanged
        dtDateTo.Enabled = chkUseDates.Checked
        dtDateFrom.Enabled = chkUseDates.Checked
    End Sub

    ''' <summary>
    ''' Removal only affects the list view. The table is rewritten from the list on save.
    ''' </summary>
    Private Sub btnDeleteRestriction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteTimeRestriction.Click
        m_RstTimeRestrictions.RemoveSelectedItem(lstTimeRestrictions)
    End Sub

    ''' <summary>
    ''' The dialog is given a fresh record object. On OK that same object, now filled in by the
    ''' dialog, is added to the list. A cancelled dialog adds nothing.
    ''' </summary>
    Private Sub btnAddNewRestriction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddNewTimeRestriction.Click
        Dim objDetRec As New cTimeRestrictionsRec
        Dim frmC As frmChangeTimeRestriction

        frmC = New frmChangeTimeRestriction(True, m_lCurrentOffset, objDetRec, cTimeRestrictionsRec.eNumRestrictionTypes.RCT_HAPPY_HOUR, m_RstTimeRestrictions.WantDescription)
        frmC.StartPosition = FormStartPosition.CenterScreen
        frmC.ShowDialog()

        If frmC.DialogResult = Windows.Forms.DialogResult.OK Then
            m_RstTimeRestrictions.AddListItem(objDetRec, lstTimeRestrictions)
        End If

        frmC.Dispose()

    End Sub


    Private Sub btnAddNewDateRestriction_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddNewDateRestriction.Click
        Dim objDetRec As New cDateRestrictionsRec
        Dim frmC As frmChangeDateRestriction

        frmC = New frmChangeDateRestriction(True, m_lCurrentOffset, objDetRec, cDateRestrictionsRec.eNumRestrictionTypes.DATERESTRICT_HAPPYHOUR)
        frmC.StartPosition = FormStartPosition.CenterScreen
        frmC.ShowDialog()

        If frmC.DialogResult = Windows.Forms.DialogResult.OK Then
            m_RstDateRestrictions.AddListItem(objDetRec, lstDateRestrictions)
        End If

        frmC.Dispose()

    End Sub


    ''' <summary>
    ''' Opens the selected time restriction for editing. OK refreshes the row from the edited
    ''' record, and Abort from the dialog is treated as a request to remove the row.
    ''' </summary>
    Private Sub lstRestrictions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTimeRestrictions.DoubleClick
        Dim objItem As ListViewItem = Nothing
        Dim objDetRec As cTimeRestrictionsRec
        Dim frmC As frmChangeTimeRestriction

        If lstTimeRestrictions.SelectedItems.Count > 0 Then
            Try
                objItem = lstTimeRestrictions.SelectedItems.Item(0)
            Catch ex As Exception
                objItem = Nothing
            End Try
        End If
        If objItem Is Nothing Then Exit Sub

        ' Rows without a restriction record in Tag are ignored.
        objDetRec = CType(objItem.Tag, cTimeRestrictionsRec)
        If objDetRec Is Nothing Then Exit Sub

        frmC = New frmChangeTimeRestriction(False, m_lCurrentOffset, objDetRec, cTimeRestrictionsRec.eNumRestrictionTypes.RCT_HAPPY_HOUR, m_RstTimeRestrictions.WantDescription)
        frmC.StartPosition = FormStartPosition.CenterScreen
        frmC.ShowDialog()

        If frmC.DialogResult = Windows.Forms.DialogResult.OK Then
            m_RstTimeRestrictions.InitItem(objItem, objDetRec)
        End If

        If frmC.DialogResult = Windows.Forms.DialogResult.Abort Then
            m_RstTimeRestrictions.RemoveItem(objItem, lstTimeRestrictions)
        End If

        frmC.Dispose()
    End Sub

    ''' <summary>
    ''' Same edit, refresh and remove-on-Abort flow as the time restriction list, but for date
    ''' restrictions.
    ''' </summary>
    Private Sub lstDateRestrictions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDateRestrictions.DoubleClick
        Dim objItem As ListViewItem = Nothing
        Dim objDetRec As cDateRestrictionsRec
        Dim frmC As frmChangeDateRestriction

        If lstDateRestrictions.SelectedItems.Count > 0 Then
            Try
                objItem = lstDateRestrictions.SelectedItems.Item(0)
            Catch ex As Exception
                objItem = Nothing
            End Try
        End If
        If objItem Is Nothing Then Exit Sub

        objDetRec = CType(objItem.Tag, cDateRestrictionsRec)
        If objDetRec Is Nothing Then Exit Sub

        frmC = New frmChangeDateRestriction(False, m_lCurrentOffset, objDetRec, cDateRestrictionsRec.eNumRestrictionTypes.DATERESTRICT_HAPPYHOUR)
        frmC.StartPosition = FormStartPosition.CenterScreen
        frmC.ShowDialog()

        If frmC.DialogResult = Windows.Forms.DialogResult.OK Then
            m_RstDateRestrictions.InitItem(objItem, objDetRec)
        End If

        If frmC.DialogResult = Windows.Forms.DialogResult.Abort Then
            m_RstDateRestrictions.RemoveItem(objItem, lstDateRestrictions)
        End If

        frmC.Dispose()
    End Sub


    ''' <summary>
    ''' Sub-items are found by name ("1", "2", "3"). This means refreshing an existing row replaces
    ''' its column text instead of appending extra columns each time.
    ''' </summary>
    Private Sub UpdateSubItem(ByVal cItem As ListViewItem, ByVal szKey As String, ByVal szText As String)
        Dim cSubItem As ListViewItem.ListViewSubItem

        If cItem.SubItems.ContainsKey(szKey) Then
            cItem.SubItems(szKey).Text = szText
        Else
            cSubItem = New ListViewItem.ListViewSubItem
            cSubItem.Text = szText
            cSubItem.Name = szKey
            cItem.SubItems.Add(cSubItem)
        End If

    End Sub


    ''' <summary>
    ''' Writes a watch record into a list row. The record itself goes into Tag, which is where
    ''' SaveDetails and the edit handlers read it back from. The columns show group description,
    ''' requirement and reward method.
    ''' </summary>
    Private Sub InitItem(ByVal cItem As ListViewItem, ByVal objDetRec As cAdjustmentWatchesItem)
        Dim szText As String = String.Empty
        Dim szDescription As String = String.Empty

        cItem.Text = objDetRec.m_Description
        cItem.Tag = objDetRec

        szText = m_RstAdjGroups.GetDescription(objDetRec.m_AdjustMentGroupNumber)
        UpdateSubItem(cItem, "1", szText)
        UpdateSubItem(cItem, "2", objDetRec.RequirementText)
        UpdateSubItem(cItem, "3", objDetRec.RewardMethodText)

    End Sub

    Private Sub AddListItem(ByVal objDetRec As cAdjustmentWatchesItem)
        Dim objItem As New ListViewItem

        InitItem(objItem, objDetRec)
        Me.lstWatches.Items.Add(objItem)
    End Sub

    ''' <summary>
    ''' Rebuilds the watch list from the table in LINENUM order, which is the order SaveDetails gave
    ''' them when writing.
    ''' </summary>
    Private Sub InitWatchesList()
        Dim objDetRec As cAdjustmentWatchesItem

        Me.lstWatches.Items.Clear()
        m_RstAdjustmentWatches.Find("AdjustMentNo = " & m_lCurrentOffset & " ORDER BY LINENUM", False)

        Do While Not m_RstAdjustmentWatches.EOF
            objDetRec = New cAdjustmentWatchesItem
            objDetRec.InitFromDatabase(m_RstAdjustmentWatches)
            AddListItem(objDetRec)

            m_RstAdjustmentWatches.MoveNext()
        Loop

        m_RstAdjustmentWatches.Close()
    End Sub


    ''' <summary>
    ''' The current DiscountUsing selection is passed to the watch dialog. The record is only added
    ''' to the list if the dialog returns OK.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim objDetRec As New cAdjustmentWatchesItem
        Dim frmC As frmChangeAdjustmentWatch

        frmC = New frmChangeAdjustmentWatch(True, m_lCurrentOffset, objDetRec, CType(CInt(comDiscountUsing.SelectedItemData), cAdjustmentsItem.eDiscountUsingType))
        frmC.StartPosition = FormStartPosition.CenterScreen
        frmC.ShowDialog()

        If frmC.DialogResult = Windows.Forms.DialogResult.OK Then
            AddListItem(objDetRec)
        End If

        frmC.Dispose()
    End Sub

    ''' <summary>
    ''' Edits the selected watch line. OK refreshes the row from the same record object, and Abort
    ''' removes the row from the list.
    ''' </summary>
    Private Sub lstWatches_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstWatches.DoubleClick
        Dim objItem As ListViewItem = Nothing
        Dim objDetRec As cAdjustmentWatchesItem
        Dim frmC As frmChangeAdjustmentWatch

        If Me.lstWatches.SelectedItems.Count > 0 Then
            Try
                objItem = Me.lstWatches.SelectedItems.Item(0)
            Catch ex As Exception
                objItem = Nothing
            End Try
        End If
        If objItem Is Nothing Then Exit Sub

        objDetRec = CType(objItem.Tag, cAdjustmentWatchesItem)
        If objDetRec Is Nothing Then Exit Sub

        frmC = New frmChangeAdjustmentWatch(False, m_lCurrentOffset, objDetRec, CType(CInt(comDiscountUsing.SelectedItemData), cAdjustmentsItem.eDiscountUsingType))
        frmC.StartPosition = FormStartPosition.CenterScreen
        frmC.ShowDialog()

        If frmC.DialogResult = Windows.Forms.DialogResult.OK Then
            InitItem(objItem, objDetRec)
        End If

        If frmC.DialogResult = Windows.Forms.DialogResult.Abort Then
            RemoveItem(objItem)
        End If

        frmC.Dispose()
    End Sub

    ''' <summary>
    ''' Replaces every watch line for the adjustment. It deletes them all, then inserts one row per
    ''' list item that has a record in Tag, numbering LineNum from 1 in list order. For example,
    ''' with three items where the middle one has no Tag, LineNums 1 and 2 are written. If the
    ''' delete fails, nothing is inserted and False is returned.
    ''' </summary>
    Private Function SaveDetails(ByVal objDetRecSet As cRecordset, ByVal lAdjustMentNo As Long) As Boolean
        Dim iCount As Integer
        Dim lLineCount As Long = 1
        Dim objDetRec As cAdjustmentWatchesItem
        Dim bOk As Boolean = True

        If objDetRecSet.Execute("Delete From " & objDetRecSet.TableName & " Where AdjustMentNo=" & lAdjustMentNo, False) Then

            ' Drops the cached copy for this number so later reads do not return the deleted
            ' lines.
            objDetRecSet.RemoveCacheRec(CStr(lAdjustMentNo))

            For iCount = 0 To Me.lstWatches.Items.Count - 1
                objDetRec = CType(Me.lstWatches.Items.Item(iCount).Tag, cAdjustmentWatchesItem)
                If Not objDetRec Is Nothing Then

                    ' Each line goes through its own Find, AddNew, Update and Close cycle on the
                    ' same recordset.
                    objDetRecSet.Find("ID=-1", False)
                    objDetRecSet.AddNew()
                    objDetRecSet.SetFields("AdjustMentNo", lAdjustMentNo)
                    objDetRecSet.SetFields("LineNum", lLineCount)
                    objDetRecSet.SetFields("AdjustMentGroupNo", objDetRec.m_AdjustMentGroupNumber)
                    objDetRecSet.SetFields("Description", objDetRec.m_Description)
                    objDetRecSet.SetFields("RequireMentMethod", objDetRec.m_RequireMentMethod)
                    objDetRecSet.SetFields("RequireMentValue", objDetRec.m_RequireMentValue)
                    objDetRecSet.SetFields("RequireMentMinValue", objDetRec.m_RequireMentMinValue)
                    objDetRecSet.SetFields("RequireMentMaxValue", objDetRec.m_RequireMentMaxValue)
                    objDetRecSet.SetFields("RewardMethod", objDetRec.m_RewardMethod)
                    objDetRecSet.SetFields("RewardValue", objDetRec.m_RewardValue)
                    objDetRecSet.SetFields("RewardMinValue", objDetRec.m_RewardMinValue)
                    objDetRecSet.SetFields("RewardMaxValue", objDetRec.m_RewardMaxValue)
                    objDetRecSet.SetFields("ChargeExtraOver", objDetRec.m_dChargeExtraOver)
                    ' A failed Update marks the result False, but the loop still writes the
                    ' remaining lines.
                    If Not objDetRecSet.Update Then bOk = False
                    objDetRecSet.Close()

                    ' Incremented only for written rows, so skipped items leave no gap in LineNum.
                    lLineCount += 1
                End If
            Next
        Else
            bOk = False
        End If

        Return bOk
    End Function

    ''' <summary>
    ''' Removes only the first selected watch, and only from the list. The table changes on the next
    ''' save.
    ''' </summary>
    Private Sub btnDeleteDetail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteDetail.Click
        If Me.lstWatches.SelectedItems.Count <> 0 Then
            Dim objItem As ListViewItem
            objItem = Me.lstWatches.SelectedItems.Item(0)
            RemoveItem(objItem)
        End If
    End Sub

    ''' <summary>
    ''' Same behaviour as double-clicking a watch line, triggered from the Edit button.
    ''' </summary>
    Private Sub btnEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        Dim objItem As ListViewItem
        Dim objDetRec As cAdjustmentWatchesItem
        Dim frmC As frmChangeAdjustmentWatch

        If Me.lstWatches.SelectedItems.Count > 0 Then
            objItem = Me.lstWatches.SelectedItems.Item(0)
            If Not objItem Is Nothing Then
                objDetRec = CType(objItem.Tag, cAdjustmentWatchesItem)
                If Not objDetRec Is Nothing Then

                    frmC = New frmChangeAdjustmentWatch(False, m_lCurrentOffset, objDetRec, CType(CInt(comDiscountUsing.SelectedItemData), cAdjustmentsItem.eDiscountUsingType))
                    frmC.StartPosition = FormStartPosition.CenterScreen
                    frmC.ShowDialog()

                    If frmC.DialogResult = Windows.Forms.DialogResult.OK Then
                        InitItem(objItem, objDetRec)
                    End If

                    If frmC.DialogResult = Windows.Forms.DialogResult.Abort Then
                        RemoveItem(objItem)
                    End If

                    frmC.Dispose()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' A Nothing item is ignored, so callers can pass an empty selection result without checking.
    ''' </summary>
    Private Sub RemoveItem(ByVal cItem As ListViewItem)
        If Not cItem Is Nothing Then
            Me.lstWatches.Items.Remove(cItem)
        End If
    End Sub

    ''' <summary>
    ''' Like the time restriction delete, this only changes the list, and the table is rewritten
    ''' from it on save.
    ''' </summary>
    Private Sub btnDeleteDateRestriction_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeleteDateRestriction.Click
        m_RstDateRestrictions.RemoveSelectedItem(lstDateRestrictions)
    End Sub

End Class
