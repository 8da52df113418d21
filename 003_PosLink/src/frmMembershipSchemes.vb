' Edits one membership scheme, identified by an offset, together with an ordered list of
' adjustment numbers attached to it. LoadRecord fills the description and scheme code boxes from
' the header table, then fills the list view from the adjustments table; each list item carries
' its detail record in Tag. The add, edit, delete and move buttons change only the in-memory list,
' through a dialog that edits the tagged record directly. OK calls SaveRecord, which writes the
' header row and then replaces every adjustment row for the offset with the list's current items.
' Delete removes both the header rows and the adjustment rows for the current offset.
Imports PosLink
Imports System.Drawing.Drawing2D
Imports EposDatabase

Namespace Global.PosLink
Public Class frmMembershipSchemes
    Inherits PosLink.frmProgramBase

    ''' <summary>
    ''' The header recordset is opened and closed inside each load or save, so it holds no open
    ''' query between calls.
    ''' </summary>
    Private m_rst As New cMembershipSchemes
    Private m_rstMembershipSchemesAdjustments As New cMembershipSchemesAdjustments
    ''' <summary>
    ''' Used only as a cache lookup, so InitItem can show a description for an adjustment number.
    ''' </summary>
    Private n_rstAdjustments As New cAdjustments


    ''' <summary>
    ''' Deletes and uncaches the header rows for the current offset, then does the same for its
    ''' adjustment rows. Only the header delete's result is returned.
    ''' </summary>
    Public Overrides Function DeleteRecord() As Boolean
        Dim blnOK As Boolean

        blnOK = m_rst.DeleteALL("Offset = " & m_lCurrentOffset)
        m_rst.RemoveCacheRec(m_lCurrentOffset)

        m_rstMembershipSchemesAdjustments.DeleteALL("Offset = " & m_lCurrentOffset)
        m_rstMembershipSchemesAdjustments.RemoveCacheRec(m_lCurrentOffset)

        Return blnOK
    End Function

    Public Overrides Function SaveRecord() As Boolean
        Dim blnOK As Boolean

        ' If no row exists for the offset, a new one is added and stamped with the offset, so one
        ' method serves both insert and update. If Open fails, blnOK stays False and no details
        ' are written.
        If m_rst.Open("Select * From " & m_rst.TableName & " Where Offset = " & m_lCurrentOffset, False) Then
            If Not m_rst.EOF Then
                m_rst.Edit()
            Else
                m_rst.AddNew()
                m_rst.SetFields("Offset", m_lCurrentOffset)
            End If
            m_rst.SetFields("Description", txtDescription.Text)
            m_rst.SetFields("SchemeCode", txtschemeCode.Text)

            blnOK = m_rst.Update()
        End If

        ' Close runs whether or not Open succeeded.
        m_rst.Close()

        ' Detail lines are rewritten only after the header update succeeded.
        If blnOK Then
            blnOK = SaveDetails(m_rstMembershipSchemesAdjustments, m_lCurrentOffset)
        End If


        Return blnOK
    End Function

    ''' <summary>
    ''' Deletes all detail rows for the offset, then reinserts one row per list item, numbered by
    ''' list order. For example, items holding adjustments 5, 0 and 7 produce LineNum 1 with
    ''' adjustment 5 and LineNum 2 with adjustment 7. The zero item is skipped and does not advance
    ''' the numbering. A failed Update makes the result False, but the loop goes on. If the delete
    ''' fails, nothing is inserted.
    ''' </summary>
    Private Function SaveDetails(ByVal objDetRecSet As cRecordset, ByVal lOffset As Long) As Boolean
        Dim i As Integer
        Dim objMembershipSchemesAdjustmentsData As cMembershipSchemesAdjustments.cMembershipSchemesAdjustmentsRec
        Dim LineNum As Long = 1
        Dim bGoodSave As Boolean = True

        If objDetRecSet.Execute("Delete From " & objDetRecSet.TableName & " Where Offset=" & lOffset, False) = True Then
            With lstMemberDiscounts
                For i = 0 To .Items.Count - 1
                    objMembershipSchemesAdjustmentsData = .Items(i).Tag
                    If Not objMembershipSchemesAdjustmentsData Is Nothing Then
                        If objMembershipSchemesAdjustmentsData.m_lAdjustmentNo > 0 Then
                            ' The recordset is reopened with a Find on ID=-1 before each AddNew,
                            ' because the loop closes it after every Update.
                            objDetRecSet.Find("ID=-1", False)
                            objDetRecSet.AddNew()
                            objDetRecSet.SetFields("Offset", lOffset)
                            objDetRecSet.SetFields("LineNum", LineNum)
                            objDetRecSet.SetFields("AdjustmentNo", (objMembershipSchemesAdjustmentsData.m_lAdjustmentNo))

                            If objDetRecSet.Update() = False Then
                                bGoodSave = False
                            End If

                            objDetRecSet.Close()
                            LineNum = LineNum + 1
                        End If
                    End If
                Next
            End With
        Else
            bGoodSave = False
        End If

        Return bGoodSave
    End Function

    ''' <summary>
    ''' Rebuilds the list from the database for the current offset. Clearing first keeps repeated
    ''' loads from duplicating items.
    ''' </summary>
    Private Sub InitWatchesList()
        Dim objDetRec As cMembershipSchemesAdjustments.cMembershipSchemesAdjustmentsRec

        With lstMemberDiscounts
            .Items.Clear()
            ' The sort clause is passed as part of the Find filter text. Ordering by LineNum makes
            ' the list come back in the order SaveDetails wrote it.
            m_rstMembershipSchemesAdjustments.Find("Offset = " & m_lCurrentOffset & " ORDER BY LINENUM", False)

            Do While Not m_rstMembershipSchemesAdjustments.EOF

                objDetRec = New cMembershipSchemesAdjustments.cMembershipSchemesAdjustmentsRec
                objDetRec.InitFromDatabase(m_rstMembershipSchemesAdjustments)

                AddListItem(objDetRec)


                m_rstMembershipSchemesAdjustments.MoveNext()
            Loop
            m_rstMembershipSchemesAdjustments.Close()
        End With
    End Sub


    ''' <summary>
    ''' The item text is the adjustment number, and the record goes into Tag, which SaveDetails and
    ''' the edit handlers read back. Sub-item "1" holds the cached description when one is found.
    ''' Otherwise it holds "Adjustment N", so number 12 with no cache entry shows "Adjustment 12".
    ''' It holds "None" when the number is zero or less.
    ''' </summary>
    Private Sub InitItem(ByVal cItem As System.Windows.Forms.ListViewItem, ByVal objDetRec As cMembershipSchemesAdjustments.cMembershipSchemesAdjustmentsRec)
        Dim objStockItem As cAdjustmentsItem

        cItem.Text = objDetRec.m_lAdjustmentNo
        cItem.Tag = objDetRec

        If objDetRec.m_lAdjustmentNo > 0 Then


            objStockItem = n_rstAdjustments.FindCache(objDetRec.m_lAdjustmentNo)
            If Not (objStockItem Is Nothing) Then

                Me.UpdateSubItem(cItem, "1", objStockItem.Description(False))

            Else
                UpdateSubItem(cItem, "1", "Adjustment " & objDetRec.m_lAdjustmentNo)
            End If

        Else
            UpdateSubItem(cItem, "1", "None")
        End If

    End Sub

    Private Sub AddListItem(ByVal objDetRec As cMembershipSchemesAdjustments.cMembershipSchemesAdjustmentsRec)
        Dim cItem As System.Windows.Forms.ListViewItem

        cItem = New System.Windows.Forms.ListViewItem

        InitItem(cItem, objDetRec)

        lstMemberDiscounts.Items.Add(cItem)


    End Sub

    ''' <summary>
    ''' Finds the sub-item by its key name and updates it, or appends a new one with that name.
    ''' Because of this, calling InitItem again after an edit changes the column instead of adding
    ''' one.
    ''' </summary>
    Private Sub UpdateSubItem(ByVal cItem As System.Windows.Forms.ListViewItem, ByVal szKey As String, ByVal szText As String)
        Dim cSubItem As System.Windows.Forms.ListViewItem.ListViewSubItem

        If cItem.SubItems.ContainsKey(szKey) Then
            cItem.SubItems(szKey).Text = szText
        Else
            cSubItem = New System.Windows.Forms.ListViewItem.ListViewSubItem
            cSubItem.Text = szText
            cSubItem.Name = szKey
            cItem.SubItems.Add(cSubItem)
        End If
    End Sub

    ''' <summary>
    ''' Sets the current offset first, because every later query and the detail list depend on it.
    ''' Returns True whenever Open succeeds, even when no row exists yet. In that case the text
    ''' boxes are left untouched and the Delete button is hidden. The detail list is loaded only
    ''' when Open succeeded.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        Dim blnFound As Boolean

        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset

        If m_rst.Open("Select * From " & m_rst.TableName & " Where Offset = " & m_lCurrentOffset, False) Then
            blnFound = True

            If Not m_rst.EOF Then

                txtDescription.Text = m_rst.StringValue("Description")
                txtschemeCode.Text = m_rst.StringValue("SchemeCode")

            Else
                Me.DELETEButtonVisible = False

            End If
        Else
            Me.DELETEButtonVisible = False
        End If

        m_rst.Close()

        If blnFound Then
            Call InitWatchesList()
        End If


        LoadRecord = blnFound

    End Function

    ''' <summary>
    ''' The return values of DeleteRecord and SaveRecord are not checked by these handlers.
    ''' </summary>
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed

        Call DeleteRecord()

    End Sub

    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed

        Call SaveRecord()

    End Sub

    ''' <summary>
    ''' Behaves like the Edit button, except that reading the selected item is wrapped in Try. The
    ''' dialog edits objDetRec in place. OK redraws the item from it, and Abort removes the item
    ''' from the list. Nothing reaches the database until SaveRecord runs.
    ''' </summary>
    Private Sub lstWatches_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstMemberDiscounts.DoubleClick
        Dim objItem As System.Windows.Forms.ListViewItem = Nothing
        Dim cfrm As frmChangeMemeberSchemeDialog
        Dim objDetRec As cMembershipSchemesAdjustments.cMembershipSchemesAdjustmentsRec


        If lstMemberDiscounts.SelectedItems.Count > 0 Then
            Try
                objItem = lstMemberDiscounts.SelectedItems(0)

            Catch ex As Exception
                objItem = Nothing
            End Try
        End If

        If Not objItem Is Nothing Then
            objDetRec = objItem.Tag
            If Not objDetRec Is Nothing Then

                cfrm = New frmChangeMemeberSchemeDialog(False, m_lCurrentOffset, objDetRec)
                cfrm.StartPosition = FormStartPosition.CenterScreen

                cfrm.ShowDialog()
                If cfrm.DialogResult = DialogResult.OK Then
                    Call InitItem(objItem, objDetRec)
                End If
                If cfrm.DialogResult = DialogResult.Abort Then
                    Call RemoveItem(objItem)
                End If
                cfrm.Dispose()
            End If
        End If
    End Sub


    ''' <summary>
    ''' The new detail record is pre-filled with the current offset. It enters the list only if the
    ''' dialog returns OK; otherwise it is dropped.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim cfrm As frmChangeMemeberSchemeDialog
        Dim objDetRec As New cMembershipSchemesAdjustments.cMembershipSchemesAdjustmentsRec

        objDetRec.m_lOffset = m_lCurrentOffset

        cfrm = New frmChangeMemeberSchemeDialog(True, m_lCurrentOffset, objDetRec)
        cfrm.StartPosition = FormStartPosition.CenterScreen

        cfrm.ShowDialog()
        If cfrm.DialogResult = DialogResult.OK Then
            Call AddListItem(objDetRec)
        End If
        cfrm.Dispose()
    End Sub

    Private Sub RemoveItem(ByVal cItem As System.Windows.Forms.ListViewItem)
        If Not cItem Is Nothing Then
            lstMemberDiscounts.Items.Remove(cItem)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the double-click handler: OK refreshes the item and Abort removes it.
    ''' </summary>
    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        Dim objItem As System.Windows.Forms.ListViewItem = Nothing
        Dim cfrm As frmChangeMemeberSchemeDialog
        Dim objDetRec As cMembershipSchemesAdjustments.cMembershipSchemesAdjustmentsRec

        If lstMemberDiscounts.SelectedItems.Count > 0 Then
            objItem = lstMemberDiscounts.SelectedItems(0)
        End If

        If Not objItem Is Nothing Then
            objDetRec = objItem.Tag
            If Not objDetRec Is Nothing Then

                cfrm = New frmChangeMemeberSchemeDialog(False, m_lCurrentOffset, objDetRec)
                cfrm.StartPosition = FormStartPosition.CenterScreen

                cfrm.ShowDialog()
                If cfrm.DialogResult = DialogResult.OK Then
                    Call InitItem(objItem, objDetRec)
                End If
                If cfrm.DialogResult = DialogResult.Abort Then
                    Call RemoveItem(objItem)
                End If
                cfrm.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves the selected item one place up by removing it and inserting it again. For example, an
    ''' item at index 2 goes to index 1. The top item does not move. Since SaveDetails numbers lines
    ''' by list position, this changes the saved order.
    ''' </summary>
    Private Sub btnMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveUp.Click
        Dim objItem As System.Windows.Forms.ListViewItem = Nothing
        Dim lOldIndex As Integer
        Dim lNewIndex As Integer
        Dim cItem As System.Windows.Forms.ListViewItem

        With lstMemberDiscounts

            If .SelectedItems.Count > 0 Then
                objItem = .SelectedItems(0)
            End If

            If Not objItem Is Nothing Then
                If objItem.Index > 0 Then


                    lOldIndex = objItem.Index
                    lNewIndex = objItem.Index - 1

                    If (.Items(lNewIndex) Is Nothing) = False Then

                        cItem = objItem
                        .Items.RemoveAt(lOldIndex)
                        .Items.Insert(lNewIndex, cItem)
                    End If
                End If
            End If

        End With

    End Sub

    ''' <summary>
    ''' Removes the item from the list only. Its row is dropped when SaveDetails rewrites the
    ''' details.
    ''' </summary>
    Private Sub btnDeleteDetail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteDetail.Click
        Dim objItem As ListViewItem

        If lstMemberDiscounts.SelectedItems.Count = 0 Then Exit Sub

        objItem = lstMemberDiscounts.SelectedItems(0)
        Call RemoveItem(objItem)

    End Sub

    ''' <summary>
    ''' Runs on mouse down rather than on click. It moves the selected item one place down only when
    ''' another item follows it. With three items, the item at index 2 fails the test, since 3 is
    ''' not less than 3, and stays put.
    ''' </summary>
    Private Sub btnMoveDown_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveDown.MouseDown
        Dim objItem As System.Windows.Forms.ListViewItem = Nothing
        Dim lOldIndex As Integer
        Dim lNewIndex As Integer
        Dim cItem As System.Windows.Forms.ListViewItem

        With lstMemberDiscounts

            If .SelectedItems.Count > 0 Then
                objItem = .SelectedItems(0)
            End If

            If Not objItem Is Nothing Then
                If (objItem.Index + 1) < .Items.Count Then


                    lOldIndex = objItem.Index
                    lNewIndex = objItem.Index + 1

                    If (.Items(lNewIndex) Is Nothing) = False Then

                        cItem = objItem
                        .Items.RemoveAt(lOldIndex)
                        .Items.Insert(lNewIndex, cItem)
                    End If
                End If
            End If

        End With

    End Sub

    ''' <summary>
    ''' Gives focus back to the list after the move-down button is released.
    ''' </summary>
    Private Sub btnMoveDown_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveDown.MouseUp
        lstMemberDiscounts.Focus()
    End Sub
End Class
End Namespace
