''' <summary>
''' Edits one card-reader rule, identified by its RuleNo. The form loads the rule's fields into its
''' controls, writes them back as an edit or an insert, or deletes the row, all through one shared
''' cMagCardConfig recordset. LoadRecord must run before SaveRecord or DeleteRecord, because it
''' stores the rule number that both of those use as the key. The form's OK and Delete events call
''' SaveRecord and DeleteRecord. The remaining buttons open diagnostic dialogs modally. Choosing a
''' rule type of staff number shows an extra section, relabelled as the scheme number section.
''' </summary>
Public Class frmMagCardConfig
    ''' <summary>
    ''' One recordset serves load, save and delete. LoadRecord and SaveRecord both locate the row
    ''' with Find and end with Close.
    ''' </summary>
    Private m_RstMagCardConfig As New EposDatabase.cMagCardConfig


    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        comTracks.AddCol(1, 200)
        Dim objItem As CustomControl.ComboBoxExItem
        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Any Track")
        objItem.ItemData = 0
        comTracks.Items.Add(objItem)

        For i = 1 To 3
            objItem = New CustomControl.ComboBoxExItem
            objItem.SetItem(1, "Track " & i)
            objItem.ItemData = i
            comTracks.Items.Add(objItem)
        Next

        comDevice.AddCol(1, 500)
        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Any Reader")
        ' The "Any Reader" entry carries 0 cast to ReaderTypes. LoadRecord selects this value for
        ' a rule that is not yet in the table.
        objItem.ItemData = CType(0, EposDatabase.cKeyboardWedge.ReaderTypes)
        comDevice.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Scanner")
        objItem.ItemData = EposDatabase.cKeyboardWedge.ReaderTypes.eScanner
        comDevice.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Mag Card")
        objItem.ItemData = EposDatabase.cKeyboardWedge.ReaderTypes.eMagCardReader
        comDevice.Items.Add(objItem)

        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Proximity Reader")
        objItem.ItemData = EposDatabase.cKeyboardWedge.ReaderTypes.eProximity
        comDevice.Items.Add(objItem)

        ' These three combos share one list, in which 0 means "Track Rule Triggered" and 1 to 3
        ' pick a track.
        InitTrackNumberCombo(comCardNumberTrack)
        InitTrackNumberCombo(comOffsetNumberTrack)
        InitTrackNumberCombo(comVLANNumberTrack)


        ' The recordset class fills the rule-type list. comCard_SelectedIndexChanged later reads
        ' the chosen ItemData as an eNumCardTypes value.
        m_RstMagCardConfig.InitTypesCombo(comCard)

    End Sub

    ''' <summary>
    ''' Adds a single column 400 wide, then four entries with ItemData 0, 1, 2 and 3.
    ''' </summary>
    Private Sub InitTrackNumberCombo(ByRef objCombo As CustomControl.ComboBoxEx)
        Dim objItem As CustomControl.ComboBoxExItem
        objCombo.AddCol(1, 400)
        objItem = New CustomControl.ComboBoxExItem
        objItem.SetItem(1, "Track Rule Triggered")
        objItem.ItemData = 0
        objCombo.Items.Add(objItem)

        For i = 1 To 3
            objItem = New CustomControl.ComboBoxExItem
            objItem.SetItem(1, "Track " & i)
            objItem.ItemData = i
            objCombo.Items.Add(objItem)
        Next
    End Sub

    Public Overrides Function DeleteRecord() As Boolean
        ' The numeric rule number is appended directly into the DELETE statement. The Execute
        ' result becomes the return value.
        DeleteRecord = m_RstMagCardConfig.Execute("DELETE FROM " & m_RstMagCardConfig.TableName & " WHERE RuleNo=" & m_lCurrentOffset, True)
        ' The cached copy of the rule is removed after the DELETE, whether or not Execute
        ' succeeded.
        m_RstMagCardConfig.RemoveCacheRec(m_lCurrentOffset)
    End Function

    Public Overrides Function SaveRecord() As Boolean
        ' An existing RuleNo is edited in place, and a missing one gets a new row. RuleNo is
        ' written in both cases, so a new row takes the current rule number.
        If m_RstMagCardConfig.Find("RuleNo=" & m_lCurrentOffset, False) Then
            m_RstMagCardConfig.Edit()
        Else
            m_RstMagCardConfig.AddNew()
        End If
        m_RstMagCardConfig.SetFields("RuleNo", m_lCurrentOffset)
        m_RstMagCardConfig.SetFields("Description", txtDescription.Text)
        m_RstMagCardConfig.SetFields("RuleType", comCard.SelectedItemData)
        m_RstMagCardConfig.SetFields("TrackNo", comTracks.SelectedItemData)
        m_RstMagCardConfig.SetFields("ContainsString", txtContains.Text)

        ' Position and length fields are read through LongValue rather than Text, so they are
        ' stored as numbers.
        m_RstMagCardConfig.SetFields("StartCheck", txtStartPos.LongValue)
        m_RstMagCardConfig.SetFields("EndCheck", txtEndPos.LongValue)
        m_RstMagCardConfig.SetFields("FixedLengthOf", txtDataLength.LongValue)

        m_RstMagCardConfig.SetFields("TrackForOffset", comCardNumberTrack.SelectedItemData)
        m_RstMagCardConfig.SetFields("OffsetStartCheck", txtNumberStartPos.LongValue)
        m_RstMagCardConfig.SetFields("OffsetEndCheck", txtNumberEndPos.LongValue)
        m_RstMagCardConfig.SetFields("ReaderType", comDevice.SelectedItemData)


        m_RstMagCardConfig.SetFields("TrackForOffset2", comOffsetNumberTrack.SelectedItemData)
        m_RstMagCardConfig.SetFields("OffsetStartCheck2", txtOffset2StartPos.LongValue)
        m_RstMagCardConfig.SetFields("OffsetEndCheck2", txtOffset2EndPos.LongValue)
        ' The checkbox is stored inverted. For example, a ticked Enabled box saves RuleDisabled as
        ' False, and LoadRecord inverts it back.
        m_RstMagCardConfig.SetFields("RuleDisabled", Not chkEnabled.Checked)
        m_RstMagCardConfig.SetFields("OffsetRangeFrom", txtOffsetFromRange.LongValue)
        m_RstMagCardConfig.SetFields("OffsetRangeTo", txtOffsetToRange.LongValue)


        m_RstMagCardConfig.SetFields("TrackForVLAN", comVLANNumberTrack.SelectedItemData)
        m_RstMagCardConfig.SetFields("VLANStartCheck", txtVLANStartPos.LongValue)
        m_RstMagCardConfig.SetFields("VLANEndCheck", txtVLANEndPos.LongValue)

        ' The changes are committed before Close. SaveRecord then reports True.
        m_RstMagCardConfig.Update()
        m_RstMagCardConfig.Close()
        SaveRecord = True
    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        ' This rule number becomes the key for every later Find, SaveRecord and DeleteRecord call.
        m_lCurrentOffset = lOffset

        txtOffset.Text = m_lCurrentOffset

        ' New rules default to enabled. A rule found in the table overwrites this with the inverse
        ' of RuleDisabled.
        chkEnabled.Checked = True

        If m_RstMagCardConfig.Find("RuleNo=" & m_lCurrentOffset, False) Then
            txtDescription.Text = m_RstMagCardConfig.StringValue("Description")
            comCard.SelectedItemData = m_RstMagCardConfig.LongValue("RuleType")
            comTracks.SelectedItemData = m_RstMagCardConfig.LongValue("TrackNo")

            txtContains.Text = m_RstMagCardConfig.StringValue("ContainsString")
            txtStartPos.Text = m_RstMagCardConfig.LongValue("StartCheck")
            txtEndPos.Text = m_RstMagCardConfig.LongValue("EndCheck")

            comCardNumberTrack.SelectedItemData = m_RstMagCardConfig.LongValue("TrackForOffset")

            txtNumberStartPos.Text = m_RstMagCardConfig.LongValue("OffsetStartCheck")
            txtNumberEndPos.Text = m_RstMagCardConfig.LongValue("OffsetEndCheck")
            comDevice.SelectedItemData = m_RstMagCardConfig.LongValue("ReaderType")

            comOffsetNumberTrack.SelectedItemData = m_RstMagCardConfig.LongValue("TrackForOffset2")
            txtOffset2StartPos.Text = m_RstMagCardConfig.LongValue("OffsetStartCheck2")
            txtOffset2EndPos.Text = m_RstMagCardConfig.LongValue("OffsetEndCheck2")
            chkEnabled.Checked = Not m_RstMagCardConfig.BoolValue("RuleDisabled")
            txtOffsetFromRange.Text = m_RstMagCardConfig.LongValue("OffsetRangeFrom")
            txtOffsetToRange.Text = m_RstMagCardConfig.LongValue("OffsetRangeTo")

            comVLANNumberTrack.SelectedItemData = m_RstMagCardConfig.LongValue("TrackForVLAN")
            txtVLANStartPos.Text = m_RstMagCardConfig.LongValue("VLANStartCheck")
            txtVLANEndPos.Text = m_RstMagCardConfig.LongValue("VLANEndCheck")

            txtDataLength.Text = m_RstMagCardConfig.LongValue("FixedLengthOf")
        Else
            ' For a rule not yet in the table, the range and length boxes start at "0" and the
            ' device starts at "Any Reader". The Delete button is hidden because there is no row
            ' to delete.
            txtOffsetFromRange.Text = "0"
            txtOffsetToRange.Text = "0"
            txtDataLength.Text = "0"
            comDevice.SelectedItemData = 0
            DELETEButtonVisible = False
        End If
        m_RstMagCardConfig.Close()

        ' Calling the handler directly makes the extra section match the loaded rule type, whether
        ' or not setting SelectedItemData raised the event.
        comCard_SelectedIndexChanged(comCard, Nothing)
        Return True
    End Function

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        ' The Boolean returned by DeleteRecord is not used here.
        DeleteRecord()
    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        ' Pressing OK always goes through SaveRecord, which inserts or updates depending on
        ' whether the RuleNo exists.
        SaveRecord()
    End Sub

    Private Sub btnViewTrackData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnViewTrackData.Click
        ' This dialog, and the raw-data and serial-monitor dialogs below, are each shown modally
        ' over this form and disposed once ShowDialog returns.
        Dim objForm As New frmViewTrackData
        objForm.StartPosition = FormStartPosition.CenterParent
        objForm.ShowDialog(Me)
        objForm.Dispose()
    End Sub

    Private Sub FsButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FsButton1.Click
        Dim objForm As New frmviewRawTrackData
        objForm.StartPosition = FormStartPosition.CenterParent
        objForm.AutoCloseTimeOut = 0
        objForm.ShowDialog(Me)
        objForm.Dispose()
    End Sub

    Private Sub comCard_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comCard.SelectedIndexChanged
        Dim objItem As CustomControl.ComboBoxExItem = comCard.SelectedItem
        ' With no selection, eType stays 0. That can only match eCardIsStaffNumber if that member
        ' is 0 itself.
        Dim eType As EposDatabase.cMagCardConfig.eNumCardTypes = 0
        If Not objItem Is Nothing Then
            eType = objItem.ItemData
        End If


        ' The section is hidden first, so any type other than staff number leaves it hidden. For
        ' staff number, both captions are set before it is shown.
        grpOffser2.Visible = False
        If eType = EposDatabase.cMagCardConfig.eNumCardTypes.eCardIsStaffNumber Then
            grpOffser2.Text = "Scheme Number"
            lblOffset2NumberOnTrack.Text = "Scheme Number On Track"
            grpOffser2.Visible = True
        End If
    End Sub

    Private Sub btnSerialMon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSerialMon.Click
        Dim objForm As New frmSerialCommMonitor
        objForm.StartPosition = FormStartPosition.CenterParent
        objForm.ShowDialog(Me)
        objForm.Dispose()
    End Sub
End Class
