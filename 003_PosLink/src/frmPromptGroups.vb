' Edits one prompt group, which has three parts: a header row (description, dialog prompt and
' Flags1), an ordered list of button detail rows shown in lstWatches, and the group's time
' restrictions shown in lstRestrictions. LoadRecord sets m_lCurrentOffset, which is the key for
' every later query, so it must run before SaveRecord or DeleteRecord. Button and restriction
' edits change only the list views until OK is pressed, and each list item carries its record
' object in Tag. On OK, SaveRecord writes the header and the restrictions, then rewrites all
' detail rows in the order the list shows.
Imports EposDatabase

Public Class frmPromptGroups

    ''' <summary>
    ''' Recordset wrappers for the header, detail and time-restriction tables; each is reopened by
    ''' Find and released by Close within a single method.
    ''' </summary>
    Private m_RstPromptGroupsHead As New cPrompGroupsHead
    Private m_RstPromptGroupsDet As New cPrompGroupsDetail
    Private m_rstTimeRestrictions As New cTimeRestrictions


    Public Sub New()
        InitializeComponent()

        ' Links the Flags1 column to FlagsControl1, whose Flag value LoadRecord fills and
        ' SaveRecord stores back into Flags1.
        m_RstPromptGroupsHead.InitFlagDescriptions("Flags1", FlagsControl1)
    End Sub

    ''' <summary>
    ''' Removes the header rows, detail rows and prompt-group time restrictions for the current
    ''' group, then drops both cache entries. The result reports only the restriction delete; the
    ''' DeleteALL calls do not affect it.
    ''' </summary>
    Public Overrides Function DeleteRecord() As Boolean

        m_RstPromptGroupsHead.DeleteALL("PromptGroupNo = " & m_lCurrentOffset)
        m_RstPromptGroupsDet.DeleteALL("PromptGroupNo = " & m_lCurrentOffset)
        DeleteRecord = m_rstTimeRestrictions.DeleteRestriction(cTimeRestrictionsRec.eNumRestrictionTypes.enum_prompt_group, m_lCurrentOffset)

        ' The empty-string concatenation turns the Long offset into the string cache key.
        m_RstPromptGroupsHead.RemoveCacheRec("" & m_lCurrentOffset)
        m_RstPromptGroupsDet.RemoveCacheRec("" & m_lCurrentOffset)


    End Function
    ''' <summary>
    ''' Upserts the header row: if Find reaches EOF no row exists, so AddNew is used, otherwise
    ''' Edit. PromptGroupNo is written in both cases, so a new row gets its key. The result reflects
    ''' only the header Update; the outcome of SaveDetails is discarded.
    ''' </summary>
    Public Overrides Function SaveRecord() As Boolean
        Dim bOk As Boolean
        m_RstPromptGroupsHead.Find("PromptGroupNo = " & m_lCurrentOffset, False)

        If Not m_RstPromptGroupsHead.EOF Then
            m_RstPromptGroupsHead.Edit()
        Else
            m_RstPromptGroupsHead.AddNew()
        End If

        m_RstPromptGroupsHead.SetFields("PromptGroupNo", m_lCurrentOffset)
        m_RstPromptGroupsHead.SetFields("Description", txtDescription.Text)
        m_RstPromptGroupsHead.SetFields("DialogPrompt", txtPrompt.Text)
        m_RstPromptGroupsHead.SetFields("Flags1", FlagsControl1.Flag)

        bOk = m_RstPromptGroupsHead.Update()
        ' Closes the header recordset before the restriction and detail saves open their own.
        m_RstPromptGroupsHead.Close()

        m_rstTimeRestrictions.SaveListView(m_lCurrentOffset, lstRestrictions, cTimeRestrictionsRec.eNumRestrictionTypes.enum_prompt_group)

        SaveDetails(m_RstPromptGroupsDet, m_lCurrentOffset)

        SaveRecord = bOk
    End Function

    ''' <summary>
    ''' Fills the header controls from the stored row and then reloads both lists. When no row
    ''' exists the controls are reset and Delete is hidden, because there is nothing stored to
    ''' delete. The function always returns True.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset

        m_RstPromptGroupsHead.Find("PromptGroupNo = " & m_lCurrentOffset, False)

        If Not m_RstPromptGroupsHead.EOF Then

            txtDescription.Text = m_RstPromptGroupsHead.Fields("Description")
            txtPrompt.Text = m_RstPromptGroupsHead.Fields("DialogPrompt")
            FlagsControl1.Flag = m_RstPromptGroupsHead.Fields("Flags1")
        Else
            FlagsControl1.Flag = 0
            txtDescription.Text = String.Empty
            txtPrompt.Text = String.Empty
            DELETEButtonVisible = False
        End If

        m_RstPromptGroupsHead.Close()

        ' Rebuilds the button list from the database, so unsaved list edits from a previously
        ' loaded group are discarded.
        InitWatchesList()

        m_rstTimeRestrictions.InitListView(m_lCurrentOffset, lstRestrictions, cTimeRestrictionsRec.eNumRestrictionTypes.enum_prompt_group)

        LoadRecord = True

    End Function


    ''' <summary>
    ''' The Delete button on the base form runs DeleteRecord, and its result is ignored here.
    ''' </summary>
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles MyBase.OnDeletePressed
        DeleteRecord()
    End Sub

    ''' <summary>
    ''' OK on the base form runs SaveRecord, and its result is ignored here.
    ''' </summary>
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As ProgramOKEventArgs) _
        Handles MyBase.OnOKPressed
        SaveRecord()
    End Sub


    ''' <summary>
    ''' Moves the selected button one place up by removing it and reinserting it one index lower.
    ''' For example, the item at index 2 is removed and inserted at 1. Because SaveDetails numbers
    ''' LineNum by list position, this changes the stored order on the next save. The Index &gt; 0
    ''' test leaves the top item where it is.
    ''' </summary>
    Private Sub btnMoveUp_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles btnMoveUp.MouseDown
        Dim cItem As ListViewItem = Nothing
        Dim iCurrentPos As Integer
        Dim iNewPos As Integer

        If lstWatches.SelectedItems.Count > 0 Then cItem = lstWatches.SelectedItems(0)

        If cItem IsNot Nothing Then

            If cItem.Index > 0 Then
                iCurrentPos = cItem.Index
                iNewPos = cItem.Index - 1

                If lstWatches.Items(iNewPos) IsNot Nothing Then
                    With cItem
                        lstWatches.Items.RemoveAt(iCurrentPos)
                        lstWatches.Items.Insert(iNewPos, cItem)
                    End With
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' After the button press, focus goes back to the list so the moved item stays the active
    ''' selection.
    ''' </summary>
    Private Sub btnMoveUp_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveUp.MouseUp
        lstWatches.Focus()
    End Sub

    Private Sub btnMoveDown_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles btnMoveDown.MouseDown
        Dim cItem As ListViewItem = Nothing
        Dim iCurrentPos As Integer
        Dim iNewPos As Integer

        If lstWatches.SelectedItems.Count > 0 Then cItem = lstWatches.SelectedItems(0)

        If cItem IsNot Nothing Then

            ' Blocks moving the last item: with 3 items, index 2 gives 2 + 1 = 3, which is not <
            ' 3, so nothing moves.
            If (cItem.Index + 1) < lstWatches.Items.Count Then
                iCurrentPos = cItem.Index
                iNewPos = cItem.Index + 1

                If lstWatches.Items(iNewPos) IsNot Nothing Then
                    With cItem
                        lstWatches.Items.RemoveAt(iCurrentPos)
                        lstWatches.Items.Insert(iNewPos, cItem)
                    End With
                End If
            End If
        End If
    End Sub

    Private Sub btnMoveDown_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveDown.MouseUp
        lstWatches.Focus()
    End Sub

    Private Sub btnDeleteRestriction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteRestriction.Click
        ' Removes the selected restriction from the list only; storage changes when SaveListView
        ' runs in SaveRecord.
        m_rstTimeRestrictions.RemoveSelectedItem(lstRestrictions)
    End Sub

    ''' <summary>
    ''' Opens the restriction dialog in add mode with a fresh record, which the dialog fills through
    ''' the shared object. The item is added to the list only on OK, and the dialog is disposed on
    ''' every result.
    ''' </summary>
    Private Sub btnAddNewRestriction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddNewRestriction.Click
        Dim cTimeRestrictionsRec As New cTimeRestrictionsRec
        Dim cFrm As frmChangeTimeRestriction


        cFrm = New frmChangeTimeRestriction(True, m_lCurrentOffset, cTimeRestrictionsRec, cTimeRestrictionsRec.eNumRestrictionTypes.enum_prompt_group, m_rstTimeRestrictions.WantDescription)
        cFrm.StartPosition = FormStartPosition.CenterScreen
        cFrm.ShowDialog()

        If cFrm.DialogResult = Windows.Forms.DialogResult.OK Then
            m_rstTimeRestrictions.AddListItem(cTimeRestrictionsRec, lstRestrictions)
        End If
        cFrm.Dispose()
    End Sub

    ''' <summary>
    ''' Opens the selected restriction for editing. OK redraws the list item from the edited record,
    ''' and Abort removes the item from the list.
    ''' </summary>
    Private Sub lstRestrictions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstRestrictions.DoubleClick
        Dim xItem As ListViewItem = Nothing
        Dim cTimeRestrictionsRec As cTimeRestrictionsRec
        Dim frmFrm As frmChangeTimeRestriction


        If lstRestrictions.SelectedItems.Count > 0 Then
            Try
                xItem = lstRestrictions.SelectedItems(0)
            Catch Exception As System.Exception
                xItem = Nothing
            End Try
        Else
            xItem = Nothing
        End If

        If xItem IsNot Nothing Then
            cTimeRestrictionsRec = xItem.Tag
            If cTimeRestrictionsRec IsNot Nothing Then

                frmFrm = New frmChangeTimeRestriction(False, m_lCurrentOffset, cTimeRestrictionsRec, cTimeRestrictionsRec.eNumRestrictionTypes.enum_prompt_group, m_rstTimeRestrictions.WantDescription)
                frmFrm.StartPosition = FormStartPosition.CenterScreen
                frmFrm.ShowDialog()

                If frmFrm.DialogResult = Windows.Forms.DialogResult.OK Then
                    m_rstTimeRestrictions.InitItem(xItem, cTimeRestrictionsRec)
                End If
                If frmFrm.DialogResult = Windows.Forms.DialogResult.Abort Then
                    m_rstTimeRestrictions.RemoveItem(xItem, lstRestrictions)
                End If

                frmFrm.Dispose()
            End If
        End If


    End Sub

    ''' <summary>
    ''' Sets a subitem by its key name, and creates it if it is not there yet. This lets InitItem
    ''' serve both new items and items being redrawn. New subitems are appended, so on a new item
    ''' key "1" becomes the second column and key "2" the third.
    ''' </summary>
    Private Sub UpdateSubItem(ByVal cItem As ListViewItem, ByVal szKey As String, ByVal szText As String)
        Dim csubItem As ListViewItem.ListViewSubItem

        If cItem.SubItems.ContainsKey(szKey) Then
            cItem.SubItems(szKey).Text = szText
        Else
            csubItem = New ListViewItem.ListViewSubItem()
            csubItem.Text = szText
            csubItem.Name = szKey
            cItem.SubItems.Add(csubItem)
        End If

    End Sub

    ''' <summary>
    ''' Draws a list item from a detail record and stores the record in Tag, where SaveDetails and
    ''' the edit handlers read it back.
    ''' </summary>
    Private Sub InitItem(ByVal cItem As ListViewItem, ByVal objDetRec As cPrompGroupsDetail.cPrompGroupsDetailRec)

        cItem.Text = objDetRec.m_szButtonText
        cItem.Tag = objDetRec

        UpdateSubItem(cItem, "1", objDetRec.PromptTypeDesc)
        UpdateSubItem(cItem, "2", objDetRec.m_lOffset)

    End Sub
    Private Sub AddListItem(ByVal objDetRec As cPrompGroupsDetail.cPrompGroupsDetailRec)
        Dim cItem As ListViewItem

        cItem = New ListViewItem
        InitItem(cItem, objDetRec)

        lstWatches.Items.Add(cItem)

    End Sub

    ''' <summary>
    ''' Fills lstWatches with one new record object per detail row. Rows are read in LINENUM order
    ''' and appended in that order, so the list starts out in stored line order.
    ''' </summary>
    Private Sub InitWatchesList()

        Dim objComList As cPrompGroupsDetail.cPrompGroupsDetailRec

        lstWatches.Items.Clear()
        m_RstPromptGroupsDet.Find("PromptGroupNo = " & m_lCurrentOffset & " ORDER BY LINENUM", False)

        Do While Not m_RstPromptGroupsDet.EOF

            objComList = New cPrompGroupsDetail.cPrompGroupsDetailRec

            objComList.initFromDatabase(m_RstPromptGroupsDet)

            AddListItem(objComList)

            m_RstPromptGroupsDet.MoveNext()

        Loop
        m_RstPromptGroupsDet.Close()

    End Sub


    ''' <summary>
    ''' Opens the button dialog in add mode with a new record, appends it to the list only on OK,
    ''' and disposes the dialog whatever the result.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim objPromptGroupsDetailRec As New cPrompGroupsDetail.cPrompGroupsDetailRec
        Dim cFrm As frmChangePromptGroupButton

        cFrm = New frmChangePromptGroupButton(True, m_lCurrentOffset, objPromptGroupsDetailRec)
        cFrm.StartPosition = FormStartPosition.CenterScreen
        cFrm.ShowDialog()

        If cFrm.DialogResult = Windows.Forms.DialogResult.OK Then
            AddListItem(objPromptGroupsDetailRec)
        End If
        cFrm.Dispose()

    End Sub

    ''' <summary>
    ''' Opens the selected button for editing. OK redraws the item from the edited record, and Abort
    ''' removes it from the list.
    ''' </summary>
    Private Sub lstWatches_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstWatches.DoubleClick

        Dim xItem As ListViewItem = Nothing
        Dim objPromptGroupsDetailRec As cPrompGroupsDetail.cPrompGroupsDetailRec
        Dim frmFrm As frmChangePromptGroupButton

        If lstWatches.SelectedItems.Count > 0 Then
            Try
                xItem = lstWatches.SelectedItems(0)
            Catch Exception As System.Exception
                xItem = Nothing
            End Try
        Else
            xItem = Nothing
        End If

        If xItem IsNot Nothing Then
            objPromptGroupsDetailRec = xItem.Tag
            If objPromptGroupsDetailRec IsNot Nothing Then
                frmFrm = New frmChangePromptGroupButton(False, m_lCurrentOffset, objPromptGroupsDetailRec)
                frmFrm.StartPosition = FormStartPosition.CenterScreen
                frmFrm.ShowDialog()

                If frmFrm.DialogResult = Windows.Forms.DialogResult.OK Then
                    InitItem(xItem, objPromptGroupsDetailRec)
                End If
                If frmFrm.DialogResult = Windows.Forms.DialogResult.Abort Then
                    RemoveItem(xItem)
                End If

                frmFrm.Dispose()
            End If
        End If

    End Sub
    Private Function SaveDetails(ByVal objDetRecSet As cRecordset, ByVal lPromptGroupNo As Long) As Boolean

        Dim iNum As Integer
        Dim objDetRec As cPrompGroupsDetail.cPrompGroupsDetailRec
        Dim lLine As Long = 1
        Dim bOk As Boolean = True

        If objDetRecSet.Execute("Delete From " & objDetRecSet.TableName & _
            " Where " & "PromptGroupNo" & "=" & lPromptGroupNo, False) = True Then

            For iNum = 0 To lstWatches.Items.Count - 1

                objDetRec = CType(lstWatches.Items(iNum).Tag, cPrompGroupsDetail.cPrompGroupsDetailRec)


                If objDetRec IsNot Nothing Then

                    ' Find is called on this filter only to open the recordset before AddNew
                    ' appends the new row.
                    objDetRecSet.Find("ID=-1", False)

                    objDetRecSet.AddNew()

                    objDetRecSet.SetFields("PromptGroupNo", lPromptGroupNo)
                    objDetRecSet.SetFields("LineNum", lLine)
                    objDetRecSet.SetFields("ButtonType", objDetRec.m_ePromptType)
                    objDetRecSet.SetFields("ButtonOffset", objDetRec.m_lOffset)
                    objDetRecSet.SetFields("ButtonText", objDetRec.m_szButtonText)

                    If objDetRecSet.Update() = False Then
                        bOk = False
                    End If

                    objDetRecSet.Close()

                    ' The counter advances only after a row is written, which keeps line numbers
                    ' gapless.
                    lLine += 1

                End If
            Next
        Else
            bOk = False
        End If

        SaveDetails = bOk

    End Function

    ''' <summary>
    ''' Removes the selected button from the list only; the stored rows change when SaveDetails
    ''' rewrites them on OK.
    ''' </summary>
    Private Sub btnDeleteDetail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteDetail.Click
        Dim cItem As ListViewItem

        If lstWatches.SelectedItems.Count = 0 Then Exit Sub

        cItem = lstWatches.SelectedItems(0)

        RemoveItem(cItem)

    End Sub

    ''' <summary>
    ''' Does the same as double-clicking a button: OK redraws the item, and Abort removes it from
    ''' the list.
    ''' </summary>
    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click

        If lstWatches.SelectedItems.Count > 0 Then
            Dim cItem As ListViewItem = lstWatches.SelectedItems(0)


            If cItem IsNot Nothing Then
                Dim objPromptGroupsDetailRec As cPrompGroupsDetail.cPrompGroupsDetailRec = CType(cItem.Tag, cPrompGroupsDetail.cPrompGroupsDetailRec)

                If objPromptGroupsDetailRec IsNot Nothing Then
                    Dim frmFrm As New frmChangePromptGroupButton(False, m_lCurrentOffset, objPromptGroupsDetailRec)

                    frmFrm.StartPosition = FormStartPosition.CenterScreen
                    frmFrm.ShowDialog()

                    If frmFrm.DialogResult = Windows.Forms.DialogResult.OK Then
                        InitItem(cItem, objPromptGroupsDetailRec)
                    End If
                    If frmFrm.DialogResult = Windows.Forms.DialogResult.Abort Then
                        RemoveItem(cItem)
                    End If

                    frmFrm.Dispose()
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Removes the item only from lstWatches; its database row stays until the next SaveDetails
    ''' rewrite, and a Nothing item is ignored.
    ''' </summary>
    Private Sub RemoveItem(ByVal cItem As ListViewItem)
        If cItem IsNot Nothing Then
            lstWatches.Items.Remove(cItem)
        End If
    End Sub

    Private Sub TabPage1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabPage1.Click

    End Sub
End Class
