' Edits one prompt group, made of a header row (description, dialog prompt and flags), an ordered
' list of detail buttons shown in lstWatches, and a set of time restrictions shown in
' lstRestrictions. LoadRecord stores the group number in m_lCurrentOffset and fills all three
' parts from their recordsets, closing each one after reading. Adds, edits, deletes and reordering
' then change only the list views. Nothing reaches the database until SaveRecord upserts the
' header, saves the restrictions and rewrites every detail row from the list. DeleteRecord and
' SaveRecord both key on m_lCurrentOffset, so they rely on LoadRecord having run first.
Imports PosLink
Imports EposDatabase.cTimeRestrictionsRec

Namespace Global.PosLink
Public Class frmMediaPromptGroups
    Inherits PosLink.frmProgramBase
    ''' <summary>
    ''' Header recordset, reused by load, save and delete; each use opens it with Find and ends with
    ''' Close.
    ''' </summary>
    Private m_RstPromptGroupsHead As New EposDatabase.cMediaPrompGroupsHead
    ''' <summary>
    ''' Detail recordset, read by InitWatchesList and handed to SaveDetails for the rewrite.
    ''' </summary>
    Private m_RstPromptGroupsDet As New EposDatabase.cMediaPrompGroupsDetail
    ''' <summary>
    ''' Time restriction store, always used with the ePromptGroups type and the current group
    ''' number.
    ''' </summary>
    Private m_rstTimeRestrictions As New EposDatabase.cTimeRestrictions
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Runs after InitializeComponent because FlagsControl1 must exist before it is bound to
        ' the descriptions of the Flags1 field.
        Call m_RstPromptGroupsHead.InitFlagDescriptions("Flags1", Me.FlagsControl1)

    End Sub
    ''' <summary>
    ''' Deletes header rows, detail rows and restrictions for the current group, then drops its
    ''' cached header and detail entries. The return value comes only from DeleteRestriction; the
    ''' results of the two DeleteALL calls are ignored.
    ''' </summary>
    Public Overrides Function DeleteRecord() As Boolean
        Call m_RstPromptGroupsHead.DeleteALL("PromptGroupNo = " & m_lCurrentOffset)
        Call m_RstPromptGroupsDet.DeleteALL("PromptGroupNo = " & m_lCurrentOffset)
        DeleteRecord = Me.m_rstTimeRestrictions.DeleteRestriction(eNumRestrictionTypes.ePromptGroups, m_lCurrentOffset)
        Call m_RstPromptGroupsHead.RemoveCacheRec(m_lCurrentOffset)
        Call m_RstPromptGroupsDet.RemoveCacheRec(m_lCurrentOffset)
    End Function
    ''' <summary>
    ''' Upserts the header: a found row is edited, and a missing row is added. Only the header
    ''' Update decides the return value; the restriction and detail saves that follow do not affect
    ''' it.
    ''' </summary>
    Public Overrides Function SaveRecord() As Boolean
        Me.m_RstPromptGroupsHead.Find("PromptGroupNo = " & m_lCurrentOffset, False)
        If Me.m_RstPromptGroupsHead.EOF() = False Then
            Me.m_RstPromptGroupsHead.Edit()
        Else
            Me.m_RstPromptGroupsHead.AddNew()
        End If
        ' The key is set on both paths so that a newly added row carries the group number.
        Me.m_RstPromptGroupsHead.SetFields("PromptGroupNo", m_lCurrentOffset)
        Me.m_RstPromptGroupsHead.SetFields("Description", Me.txtDescription.Text)
        Me.m_RstPromptGroupsHead.SetFields("DialogPrompt", Me.txtPrompt.Text)
        Me.m_RstPromptGroupsHead.SetFields("Flags1", Me.FlagsControl1.Flag)
        SaveRecord = Me.m_RstPromptGroupsHead.Update()
        Me.m_RstPromptGroupsHead.Close()
        ' Header, restrictions and details are written in separate steps, so a failure in a later
        ' step leaves the earlier writes in place.
        Call Me.m_rstTimeRestrictions.SaveListView(m_lCurrentOffset, Me.lstRestrictions, eNumRestrictionTypes.ePromptGroups)
        Call SaveDetails(m_RstPromptGroupsDet, m_lCurrentOffset)
    End Function
    ''' <summary>
    ''' Always returns True, whether or not a header row was found.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        m_lCurrentOffset = lOffset
        Me.txtOffset.Text = m_lCurrentOffset
        Call Me.m_RstPromptGroupsHead.Find("PromptGroupNo = " & m_lCurrentOffset, False)
        If Me.m_RstPromptGroupsHead.EOF() = False Then
            Me.txtDescription.Text = Me.m_RstPromptGroupsHead.Fields("Description")
            Me.txtPrompt.Text = Me.m_RstPromptGroupsHead.Fields("DialogPrompt")
            Me.FlagsControl1.Flag = Me.m_RstPromptGroupsHead.Fields("Flags1")
        Else
            ' No header row means a new group, so the fields are blanked and Delete is hidden
            ' because nothing has been stored yet.
            Me.FlagsControl1.Flag = 0
            Me.txtDescription.Text = String.Empty
            Me.txtPrompt.Text = String.Empty
            DELETEButtonVisible = False
        End If
        Me.m_RstPromptGroupsHead.Close()
        ' Both lists are rebuilt from the database, which discards any unsaved list edits from the
        ' previous record.
        Call InitWatchesList()
        Call m_rstTimeRestrictions.InitListView(m_lCurrentOffset, Me.lstRestrictions, eNumRestrictionTypes.ePromptGroups)
        LoadRecord = True
    End Function

    ''' <summary>
    ''' The result of DeleteRecord is ignored here.
    ''' </summary>
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        Call DeleteRecord()
    End Sub

    ''' <summary>
    ''' OK saves the whole group; a failed save is not reported from this handler.
    ''' </summary>
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        Call SaveRecord()
    End Sub

    ''' <summary>
    ''' Moving happens on MouseDown. The selected item is removed and reinserted one slot higher;
    ''' for example, index 2 becomes index 1. The Index &gt; 0 check keeps the top item in place.
    ''' </summary>
    Private Sub btnMoveUp_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveUp.MouseDown
        Dim lvItem As ListViewItem = Nothing
        If Me.lstWatches.SelectedItems.Count > 0 Then
            lvItem = Me.lstWatches.SelectedItems(0)
        End If
        If lvItem Is Nothing = False AndAlso lvItem.Index > 0 Then
            Dim iIndex As Integer = lvItem.Index
            Dim iNewIndex As Integer = lvItem.Index - 1
            If Me.lstWatches.Items(iNewIndex) Is Nothing = False Then
                ' move up
                Dim lvTmp As ListViewItem = lvItem
                Me.lstWatches.Items.RemoveAt(iIndex)
                Me.lstWatches.Items.Insert(iNewIndex, lvTmp)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The check Index + 1 &lt; Count stops the last item from moving. With 3 items, moving index 1
    ''' removes it, leaving 2 items, and inserts it at 2, which puts it at the end.
    ''' </summary>
    Private Sub btnMoveDown_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveDown.MouseDown
        Dim lvItem As ListViewItem = Nothing
        If Me.lstWatches.SelectedItems.Count > 0 Then
            lvItem = Me.lstWatches.SelectedItems(0)
        End If
        If lvItem Is Nothing = False AndAlso lvItem.Index + 1 < Me.lstWatches.Items.Count Then
            Dim iIndex As Integer = lvItem.Index
            Dim iNewIndex As Integer = lvItem.Index + 1
            If Me.lstWatches.Items(iNewIndex) Is Nothing = False Then
                ' move down
                Dim lvTmp As ListViewItem = lvItem
                Me.lstWatches.Items.RemoveAt(iIndex)
                Me.lstWatches.Items.Insert(iNewIndex, lvTmp)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gives focus back to the list after the button press, so the moved item can be moved again
    ''' without clicking the list.
    ''' </summary>
    Private Sub btnMoveDown_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveDown.MouseUp
        Me.lstWatches.Focus()
    End Sub

    Private Sub btnMoveUp_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveUp.MouseUp
        Me.lstWatches.Focus()
    End Sub

    ''' <summary>
    ''' Removes the selected restriction from the list only; the stored restrictions change when
    ''' SaveListView runs during SaveRecord.
    ''' </summary>
    Private Sub btnDeleteRestriction_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeleteRestriction.Click
        Call Me.m_rstTimeRestrictions.RemoveSelectedItem(Me.lstRestrictions)
    End Sub

    ''' <summary>
    ''' The dialog fills the empty record in place (True selects add mode), and the record is added
    ''' to the list only when the dialog ends with OK.
    ''' </summary>
    Private Sub btnAddNewRestriction_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddNewRestriction.Click
        Dim objRestriction As New EposDatabase.cTimeRestrictionsRec
        Dim frmAdd As New frmChangeTimeRestriction(True, m_lCurrentOffset, objRestriction, eNumRestrictionTypes.ePromptGroups, Me.m_rstTimeRestrictions.WantDescription)
        frmAdd.StartPosition = FormStartPosition.CenterScreen
        frmAdd.ShowDialog()
        ' add
        If frmAdd.DialogResult = Windows.Forms.DialogResult.OK Then
            Call Me.m_rstTimeRestrictions.AddListItem(objRestriction, Me.lstRestrictions)
        End If
        frmAdd.Dispose()
    End Sub

    ''' <summary>
    ''' OK refreshes the row from the edited record; Abort from the dialog removes the row.
    ''' </summary>
    Private Sub lstRestrictions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstRestrictions.DoubleClick
        Dim lvItem As ListViewItem = Nothing
        If Me.lstRestrictions.SelectedItems.Count > 0 Then
            Try
                lvItem = Me.lstRestrictions.SelectedItems(0)
            Catch eX As Exception
                lvItem = Nothing
            End Try
        End If
        If lvItem Is Nothing = False Then
            ' Edit
            Dim objRestriction As EposDatabase.cTimeRestrictionsRec = lvItem.Tag
            If objRestriction Is Nothing = False Then
                Dim frmEdit As New frmChangeTimeRestriction(False, m_lCurrentOffset, objRestriction, eNumRestrictionTypes.ePromptGroups, Me.m_rstTimeRestrictions.WantDescription)
                frmEdit.StartPosition = FormStartPosition.CenterScreen
                frmEdit.ShowDialog()
                If frmEdit.DialogResult = Windows.Forms.DialogResult.OK Then
                    Call Me.m_rstTimeRestrictions.InitItem(lvItem, objRestriction)
                End If
                If frmEdit.DialogResult = Windows.Forms.DialogResult.Abort Then
                    Call Me.m_rstTimeRestrictions.RemoveItem(lvItem, Me.lstRestrictions)
                End If
                ' close frm
                frmEdit.Dispose()
            End If
        End If
    End Sub

#Region "Details"

    ''' <summary>
    ''' Finds a subitem by its name and creates it if it is missing, so InitItem works both for new
    ''' rows and for rows being refreshed.
    ''' </summary>
    Private Sub UpdateSubItem(ByVal cItem As ListViewItem, ByVal szKey As String, ByVal szText As String)
        If cItem.SubItems.ContainsKey(szKey) Then
            cItem.SubItems(szKey).Text = szText
        Else
            Dim cSubItem As New System.Windows.Forms.ListViewItem.ListViewSubItem
            cSubItem.Text = szText
            cSubItem.Name = szKey
            cItem.SubItems.Add(cSubItem)
        End If
    End Sub

    ''' <summary>
    ''' Tag holds the detail record itself. SaveDetails reads Tag back, so the list is the single
    ''' source of detail data at save time.
    ''' </summary>
    Private Sub InitItem(ByVal cItem As ListViewItem, ByVal objDetRec As EposDatabase.cMediaPrompGroupsDetail.cMediaPrompGroupsDetailRec)
        cItem.Text = objDetRec.m_szButtonText
        cItem.Tag = objDetRec
        Call UpdateSubItem(cItem, "1", objDetRec.PromptTypeDesc)
        ' The numeric offset is converted to text to fit the string parameter.
        Call UpdateSubItem(cItem, "2", objDetRec.m_lOffset)
    End Sub

    Private Sub AddListItem(ByVal objDetRec As EposDatabase.cMediaPrompGroupsDetail.cMediaPrompGroupsDetailRec)
        Dim lvItem As New ListViewItem
        Call InitItem(lvItem, objDetRec)
        Me.lstWatches.Items.Add(lvItem)
    End Sub

    ''' <summary>
    ''' Rows are read in LINENUM order, so the list shows the same order that SaveDetails numbered
    ''' them in.
    ''' </summary>
    Private Sub InitWatchesList()
        Dim objDetRec As EposDatabase.cMediaPrompGroupsDetail.cMediaPrompGroupsDetailRec

        Me.lstWatches.Items.Clear()
        ' ORDER BY is appended to the filter text passed to Find.
        m_RstPromptGroupsDet.Find("PromptGroupNo = " & m_lCurrentOffset & " ORDER BY LINENUM", False)
        While m_RstPromptGroupsDet.EOF = False
            objDetRec = New EposDatabase.cMediaPrompGroupsDetail.cMediaPrompGroupsDetailRec
            objDetRec.initFromDatabase(m_RstPromptGroupsDet)
            Call AddListItem(objDetRec)
            Call m_RstPromptGroupsDet.MoveNext()
        End While
        Call m_RstPromptGroupsDet.Close()
    End Sub

    ''' <summary>
    ''' Add mode (True) fills the new record in place; Cancel or any result other than OK discards
    ''' it.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        ' open add dialog
        Dim objDet As New EposDatabase.cMediaPrompGroupsDetail.cMediaPrompGroupsDetailRec
        Dim frmEdit As New frmChangeMediaPromptGroupButton(True, Me.m_lCurrentOffset, objDet)
        frmEdit.StartPosition = FormStartPosition.CenterScreen
        frmEdit.ShowDialog()
        ' add
        If frmEdit.DialogResult = Windows.Forms.DialogResult.OK Then
            Call AddListItem(objDet)
        End If
        ' close frm
        frmEdit.Dispose()
    End Sub
    ''' <summary>
    ''' The same edit flow as btnEdit: OK refreshes the row and Abort removes it.
    ''' </summary>
    Private Sub lstWatches_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstWatches.DoubleClick
        Dim lvItem As ListViewItem = Nothing
        If Me.lstWatches.SelectedItems.Count > 0 Then
            Try
                lvItem = Me.lstWatches.SelectedItems(0)
            Catch eX As Exception
                lvItem = Nothing
            End Try
        End If
        If lvItem Is Nothing = False Then
            ' Edit
            Dim objDet As EposDatabase.cMediaPrompGroupsDetail.cMediaPrompGroupsDetailRec
            objDet = lvItem.Tag
            If objDet Is Nothing = False Then
                Dim frmEdit As New frmChangeMediaPromptGroupButton(False, Me.m_lCurrentOffset, objDet)
                frmEdit.StartPosition = FormStartPosition.CenterScreen
                frmEdit.ShowDialog()
                If frmEdit.DialogResult = Windows.Forms.DialogResult.OK Then
                    Call InitItem(lvItem, objDet)
                End If
                If frmEdit.DialogResult = Windows.Forms.DialogResult.Abort Then
                    Call RemoveItem(lvItem)
                End If
                ' close frm
                frmEdit.Dispose()
            End If
        End If
    End Sub

    Private Function SaveDetails(ByVal objDetRecSet As EposDatabase.cRecordset, ByVal lPromptGroupNo As Long) As Boolean
        Dim lngLineNumber As Long = 1
        Dim fOK As Boolean = True
        Dim iLoop As Integer
        Dim objDet As EposDatabase.cMediaPrompGroupsDetail.cMediaPrompGroupsDetailRec
        If objDetRecSet.Execute("Delete From " & objDetRecSet.TableName & " Where PromptGroupNo=" & lPromptGroupNo, False) = True Then
            ' Items are walked in on-screen order, so this loop is what persists the move up and
            ' move down reordering.
            For iLoop = 0 To Me.lstWatches.Items.Count - 1
                objDet = Me.lstWatches.Items(iLoop).Tag
                If objDet Is Nothing = False Then
                    ' The recordset is reopened on every pass because it is closed after each
                    ' Update.
                    objDetRecSet.Find("ID=-1", False)
                    objDetRecSet.AddNew()
                    objDetRecSet.SetFields("PromptGroupNo", lPromptGroupNo)
                    objDetRecSet.SetFields("LineNum", lngLineNumber)
                    objDetRecSet.SetFields("ButtonType", objDet.m_ePromptType)
                    objDetRecSet.SetFields("ButtonOffset", objDet.m_lOffset)
                    objDetRecSet.SetFields("ButtonText", objDet.m_szButtonText)
                    ' A failed insert marks the result False but the loop goes on, so later lines
                    ' are still written.
                    If objDetRecSet.Update() = False Then
                        fOK = False
                    End If
                    objDetRecSet.Close()
                    ' The line number advances only for saved items, so an untagged item leaves no
                    ' gap in the numbering.
                    lngLineNumber = lngLineNumber + 1
                End If
            Next iLoop
        Else
            fOK = False
        End If
        SaveDetails = fOK
    End Function
    ''' <summary>
    ''' Removes the selected detail from the list only; the database row goes away at the next
    ''' SaveDetails.
    ''' </summary>
    Private Sub btnDeleteDetail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteDetail.Click
        If Me.lstWatches.SelectedItems.Count = 0 Then Exit Sub
        Dim lvItem As ListViewItem = Me.lstWatches.SelectedItems(0)
        RemoveItem(lvItem)
    End Sub
    ''' <summary>
    ''' Edits the first selected detail in place. OK redraws the row from the changed record, and
    ''' Abort removes it.
    ''' </summary>
    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        If Me.lstWatches.SelectedItems.Count = 0 Then Exit Sub
        Dim lvItem As ListViewItem = Me.lstWatches.SelectedItems(0)
        If lvItem Is Nothing = True Then Exit Sub
        Dim objDet As EposDatabase.cMediaPrompGroupsDetail.cMediaPrompGroupsDetailRec
        objDet = lvItem.Tag
        If objDet Is Nothing = True Then Exit Sub
        Dim frmEdit As New frmChangeMediaPromptGroupButton(False, Me.m_lCurrentOffset, objDet)
        frmEdit.StartPosition = FormStartPosition.CenterScreen
        frmEdit.ShowDialog()
        If frmEdit.DialogResult = Windows.Forms.DialogResult.OK Then
            Call InitItem(lvItem, objDet)
        End If
        If frmEdit.DialogResult = Windows.Forms.DialogResult.Abort Then
            Call RemoveItem(lvItem)
        End If
        ' close frm
        frmEdit.Dispose()
    End Sub
    ''' <summary>
    ''' Affects only the list view; a Nothing item is ignored.
    ''' </summary>
    Private Sub RemoveItem(ByVal cItem As ListViewItem)
        If cItem Is Nothing = False Then
            Me.lstWatches.Items.Remove(cItem)
        End If
    End Sub

    ''' <summary>
    ''' Moving up is handled on MouseDown, so this Click handler has nothing to do.
    ''' </summary>
    Private Sub btnMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveUp.Click

    End Sub

    ''' <summary>
    ''' Moving down is likewise handled on MouseDown.
    ''' </summary>
    Private Sub btnMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveDown.Click

    End Sub
#End Region
End Class
End Namespace
