''' <summary>
''' Edits one rear-images setup identified by the current offset: a head row (description, enabled
''' flag, show type), an ordered list of image lines with durations, and lists of time, terminal and
''' date restrictions. LoadRecord fills the form from the database, and each list view item keeps
''' its record object in Tag as the working copy. SaveRecord writes the head, the restriction lists
''' and the image lines back, and DeleteRecord removes every row for the offset. The base form's OK
''' and Delete events route to SaveRecord and DeleteRecord. The order of items in lstLines becomes
''' the stored LineNum on save, so the move buttons decide the display sequence.
''' </summary>
Public Class frmRearImages
    ''' <summary>
    ''' The head and detail objects are reused by every load, save and delete; each operation opens
    ''' a query on them and closes it again before returning.
    ''' </summary>
    Private m_rstRearImagesHead As New EposDatabase.cRearImagesHead
    Private m_rstRearImagesDet As New EposDatabase.cRearImagesDetail
    Private m_rstTimeRestrictions As New EposDatabase.cTimeRestrictions
    Private m_rstTerminalRestrictions As New EposDatabase.cTillRestrictions
    Private m_RstDateRestrictions As New EposDatabase.cDateRestrictions
    Private Sub btnDeleteRestriction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteRestriction.Click
        m_rstTimeRestrictions.RemoveSelectedItem(lstRestrictions)
    End Sub
    Private Sub btnAddNewRestriction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddNewRestriction.Click
        Dim rstRec As New EposDatabase.cTimeRestrictionsRec
        ' True marks a new restriction. The dialog fills rstRec in place, so the record only joins
        ' the list when the dialog returns OK.
        Dim frmChild As New frmChangeTimeRestriction(True, m_lCurrentOffset, rstRec, EposDatabase.cTimeRestrictionsRec.eNumRestrictionTypes.RearImages, m_rstTimeRestrictions.WantDescription)
        frmChild.StartPosition = FormStartPosition.CenterScreen
        frmChild.ShowDialog()
        If frmChild.DialogResult = DialogResult.OK Then
            m_rstTimeRestrictions.AddListItem(rstRec, lstRestrictions)
        End If
        frmChild.Dispose()
    End Sub
    Private Sub lstRestrictions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstRestrictions.DoubleClick
        Dim oItem As ListViewItem = Nothing
        If lstRestrictions.SelectedItems.Count > 0 Then
            ' Any exception while reading the first selected item leaves oItem as Nothing, and the
            ' double-click then does nothing.
            Try

                oItem = lstRestrictions.SelectedItems(0)
            Catch ex As Exception
                oItem = Nothing
            End Try
        End If
        If Not oItem Is Nothing Then
            Dim cRestRec As EposDatabase.cTimeRestrictionsRec
            ' Tag holds the restriction record attached when the item was added. An item without
            ' one is ignored.
            cRestRec = oItem.Tag
            If Not cRestRec Is Nothing Then
                Dim frmChild As New frmChangeTimeRestriction(False, m_lCurrentOffset, cRestRec, EposDatabase.cTimeRestrictionsRec.eNumRestrictionTypes.RearImages, m_rstTimeRestrictions.WantDescription)
                frmChild.StartPosition = FormStartPosition.CenterScreen
                frmChild.ShowDialog()
                If frmChild.DialogResult = DialogResult.OK Then
                    m_rstTimeRestrictions.InitItem(oItem, cRestRec)
                End If
                ' Abort from the dialog drops the restriction from the list only. The database
                ' changes when SaveRecord rewrites the list.
                If frmChild.DialogResult = DialogResult.Abort Then
                    m_rstTimeRestrictions.RemoveItem(oItem, lstRestrictions)
                End If
                frmChild.Dispose()
            End If
        End If
    End Sub
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        EposDatabase.cRearImagesHead.InitShowTypeCombo(comShowType)
        ' The flag is passed to every time-restriction dialog this form opens.
        m_rstTimeRestrictions.WantDescription = False
    End Sub

    Public Overrides Function DeleteRecord() As Boolean

        ' Head and detail rows are deleted by offset, then only the restrictions of the RearImages
        ' type for the same offset.
        m_rstRearImagesHead.DeleteALL("Offset=" & m_lCurrentOffset)
        m_rstRearImagesDet.DeleteALL("Offset=" & m_lCurrentOffset)
        m_rstTimeRestrictions.DeleteRestriction(EposDatabase.cTimeRestrictionsRec.eNumRestrictionTypes.RearImages, m_lCurrentOffset)
        m_rstTerminalRestrictions.DeleteRestriction(EposDatabase.cTillRestrictionsRec.eNumRestrictionTypes.RearImages, m_lCurrentOffset)
        ' Only the date-restriction deletion result is returned. The results of the other
        ' deletions do not affect the return value.
        Dim bOK = m_RstDateRestrictions.DeleteRestriction(EposDatabase.cDateRestrictionsRec.eNumRestrictionTypes.RearImages, m_lCurrentOffset)
        ' The cached records for the offset are dropped after the rows are deleted, so later reads
        ' through these objects do not return them.
        m_rstRearImagesHead.RemoveCacheRec(m_lCurrentOffset)
        m_rstRearImagesDet.RemoveCacheRec(m_lCurrentOffset)

        Return bOK
    End Function

    Public Overrides Function SaveRecord() As Boolean
        Dim bOK As Boolean = False
        ' An existing head row for the offset is edited. Otherwise a new row is added and given
        ' the offset, which makes SaveRecord an insert-or-update.
        If m_rstRearImagesHead.Open("Select * From RearImagesHead Where Offset=" & m_lCurrentOffset, False) Then
            If Not m_rstRearImagesHead.EOF Then
                m_rstRearImagesHead.Edit()
            Else
                m_rstRearImagesHead.AddNew()
                m_rstRearImagesHead.SetFields("Offset", m_lCurrentOffset)
            End If
            
            m_rstRearImagesHead.SetFields("Description", txtDescription.Text)
            m_rstRearImagesHead.SetFields("Enabled", chkEnabled.Checked)
            m_rstRearImagesHead.SetFields("ShowType", comShowType.SelectedItemData)

            ' The restrictions and image lines are written only after the head row has been
            ' stored, so no child rows are saved without a head.
            Dim bHeadSaved As Boolean = m_rstRearImagesHead.Update()
            If bHeadSaved Then
                m_rstTimeRestrictions.SaveListView(m_lCurrentOffset, lstRestrictions, EposDatabase.cTimeRestrictionsRec.eNumRestrictionTypes.RearImages)
                m_rstTerminalRestrictions.SaveListView(m_lCurrentOffset, lstTerminalRestrictions, EposDatabase.cTillRestrictionsRec.eNumRestrictionTypes.RearImages)
                m_RstDateRestrictions.SaveListView(m_lCurrentOffset, lstDateRestrictions, EposDatabase.cDateRestrictionsRec.eNumRestrictionTypes.RearImages)
            End If
            m_rstRearImagesHead.Close()

            Dim mseqpos As Integer = 1

            ' Image lines are replaced wholesale: every row for the offset is deleted and the list
            ' is inserted again. If the delete fails, bOK stays False and no lines are written.
            If bHeadSaved AndAlso m_rstRearImagesDet.DeleteALL("Offset=" & m_lCurrentOffset) Then
                m_rstRearImagesDet.RemoveCacheRec(m_lCurrentOffset)
                bOK = True
                For Each it As ListViewItem In lstLines.Items
                    Dim cRec As EposDatabase.cRearImagesDetail.cRearImagesDetailRec = it.Tag
                    If cRec IsNot Nothing Then
                        ' The ID=-1 query opens an empty set that serves only as a target for
                        ' AddNew.
                        If m_rstRearImagesDet.Open("Select * From " & m_rstRearImagesDet.TableName & " Where ID=-1", False) Then
                            m_rstRearImagesDet.AddNew()

                            m_rstRearImagesDet.SetFields("Offset", m_lCurrentOffset)
                            m_rstRearImagesDet.SetFields("LineNum", mseqpos)
                            m_rstRearImagesDet.SetFields("ImageName", cRec.m_szImageName)
                            m_rstRearImagesDet.SetFields("DurationSeconds", cRec.m_iDurationSeconds)
                            ' bOK reflects the head save and the detail delete. The result of each
                            ' line's Update does not change it.
                            m_rstRearImagesDet.Update()

                            mseqpos = mseqpos + 1

                        End If
                        m_rstRearImagesDet.Close()
                    End If

                Next

            End If
        Else
            ' If the head query cannot be opened, nothing is written and False is returned.
            bOK = False
        End If
        m_rstRearImagesHead.Close()
        Return bOK
    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        ' The offset is stored before any query runs, so later saves and deletes use it even when
        ' no head row exists yet.
        m_lCurrentOffset = lOffset
        txtOffset.Text = lOffset
        Dim bFound As Boolean = True
        If m_rstRearImagesHead.Open("Select * From RearImagesHead Where Offset=" & m_lCurrentOffset, False) Then
            ' A missing head row still counts as found, with the delete button hidden for a new
            ' record. Only a failed open sets bFound to False.
            If Not m_rstRearImagesHead.EOF Then

                txtDescription.Text = m_rstRearImagesHead.StringValue("Description")
                chkEnabled.Checked = m_rstRearImagesHead.BoolValue("Enabled")
                comShowType.SelectedItemData = m_rstRearImagesHead.IntValue("ShowType")
                DELETEButtonVisible = True

            Else
                DELETEButtonVisible = False
            End If
        Else
            DELETEButtonVisible = False
            bFound = False
        End If
        m_rstRearImagesHead.Close()
        ' The restrictions and image lines are loaded only when the head query could be opened.
        If bFound Then
            m_rstTimeRestrictions.InitListView(m_lCurrentOffset, lstRestrictions, EposDatabase.cTimeRestrictionsRec.eNumRestrictionTypes.RearImages)
            m_rstTerminalRestrictions.InitListView(m_lCurrentOffset, lstTerminalRestrictions, EposDatabase.cTillRestrictionsRec.eNumRestrictionTypes.RearImages)
            m_RstDateRestrictions.InitListView(m_lCurrentOffset, lstDateRestrictions, EposDatabase.cDateRestrictionsRec.eNumRestrictionTypes.RearImages)

            Dim cRec As New EposDatabase.cRearImagesDetail.cRearImagesDetailRec
            ' Ordering by LineNum restores the sequence that SaveRecord numbered from the list
            ' order.
            If m_rstRearImagesDet.Open("Select * From " & m_rstRearImagesDet.TableName & " WHERE Offset=" & m_lCurrentOffset & " Order By LineNum", False) Then
                While Not m_rstRearImagesDet.EOF
                    ' Each row gets a new record object, because the list item keeps a reference
                    ' to it through Tag.
                    cRec = New EposDatabase.cRearImagesDetail.cRearImagesDetailRec
                    cRec.InitFromDatabase(m_rstRearImagesDet)
                    AddListItem(cRec)
                    m_rstRearImagesDet.MoveNext()
                End While
            End If
            m_rstRearImagesDet.Close()
        End If
        Return bFound
    End Function

    ''' <summary>
    ''' Handler for the base form's Delete event. The result of DeleteRecord is discarded.
    ''' </summary>
    Private Sub frmVoucherDesign_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub

    ''' <summary>
    ''' Handler for the base form's OK event. The result of SaveRecord is discarded.
    ''' </summary>
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub

    Private Sub btnDeleteDetail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteDetail.Click
        If lstLines.SelectedItems.Count = 0 Then
            Return
        End If
        Dim cItem As ListViewItem = lstLines.SelectedItems(0)
        RemoveItem(cItem)

    End Sub
    ''' <summary>
    ''' Removes the line from the view only. Its database row disappears on the next save, because
    ''' SaveRecord rebuilds all lines from lstLines.
    ''' </summary>
    Private Sub RemoveItem(ByVal cItem As ListViewItem)
        If cItem IsNot Nothing Then
            lstLines.Items.Remove(cItem)
        End If
    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim cRec As New EposDatabase.cRearImagesDetail.cRearImagesDetailRec
        ' The dialog fills the new cRec in place. It is added as a line only on OK.
        Dim frmChild As New frmChangeRearImageDetail(True, m_lCurrentOffset, cRec)
        frmChild.StartPosition = FormStartPosition.CenterScreen
        frmChild.ShowDialog()
        If frmChild.DialogResult = DialogResult.OK Then
            AddListItem(cRec)
        End If
        frmChild.Dispose()
    End Sub
    ''' <summary>
    ''' Sets the item text to the image name, keeps the record in Tag for later edits and saving,
    ''' and shows the duration in the sub-item keyed "1".
    ''' </summary>
    Private Sub InitItem(ByVal cItem As ListViewItem, ByVal objDetRec As EposDatabase.cRearImagesDetail.cRearImagesDetailRec)
        Dim szValue As String = String.Empty
        Dim cReportTotals As New EposDatabase.cReportTotals
        With cReportTotals
            cItem.Text = objDetRec.m_szImageName
            cItem.Tag = objDetRec
            UpdateSubItem(cItem, "1", objDetRec.m_iDurationSeconds)
        End With
    End Sub
    ''' <summary>
    ''' Sub-items are found by name, so calling InitItem again after an edit rewrites the same
    ''' column instead of adding a new one. For example, changing a duration from 5 to 10 replaces
    ''' the text of sub-item "1".
    ''' </summary>
    Private Sub UpdateSubItem(ByVal cItem As ListViewItem, ByVal szKey As String, ByVal szText As String)
        If cItem.SubItems.ContainsKey(szKey) Then
            cItem.SubItems(szKey).Text = szText
        Else
            Dim it As New System.Windows.Forms.ListViewItem.ListViewSubItem
            it.Text = szText
            it.Name = szKey
            cItem.SubItems.Add(it)
        End If
    End Sub
    Private Sub AddListItem(ByVal objDetRec As EposDatabase.cRearImagesDetail.cRearImagesDetailRec)
        Dim cItem As New ListViewItem
        InitItem(cItem, objDetRec)
        lstLines.Items.Add(cItem)
    End Sub


    ''' <summary>
    ''' The move itself runs on MouseDown. Here focus goes back to the list so the moved item stays
    ''' selected and visible.
    ''' </summary>
    Private Sub btnMoveDown_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveDown.MouseUp

        lstLines.Focus()


    End Sub

    ''' <summary>
    ''' Focus returns to the list after the MouseDown handler has moved the item.
    ''' </summary>
    Private Sub btnMoveUp_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveUp.MouseUp

        lstLines.Focus()

    End Sub


    ''' <summary>
    ''' Keeps the focus on the list after a click, as the move buttons hand it back.
    ''' </summary>
    Private Sub lstLines_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstLines.MouseUp
        lstLines.Focus()
    End Sub

    ''' <summary>
    ''' Handles double-clicks on lstLines and opens the detail dialog for the first selected image
    ''' line.
    ''' </summary>
    Private Sub lstWatches_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstLines.DoubleClick
        Dim oItem As ListViewItem = Nothing
        If lstLines.SelectedItems.Count > 0 Then
            Try

                oItem = lstLines.SelectedItems(0)
            Catch ex As Exception
                oItem = Nothing
            End Try
        End If
        If oItem IsNot Nothing Then

            Dim cDetail As EposDatabase.cRearImagesDetail.cRearImagesDetailRec
            ' The dialog edits this record object in place. InitItem then refreshes the item's
            ' text from it on OK.
            cDetail = oItem.Tag
            If cDetail IsNot Nothing Then
                Dim frmChild As New frmChangeRearImageDetail(False, m_lCurrentOffset, cDetail)
                frmChild.StartPosition = FormStartPosition.CenterScreen
                frmChild.ShowDialog()
                If frmChild.DialogResult = DialogResult.OK Then
                    InitItem(oItem, cDetail)
                End If
                If frmChild.DialogResult = DialogResult.Abort Then
                    ' Abort removes the line from the list. It is gone from the database after the
                    ' next save.
                    RemoveItem(oItem)
                End If
                frmChild.Dispose()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Swaps the selected line with the one after it. With 4 items and index 1 selected, the item
    ''' is removed and reinserted at 2. With index 3 selected, 3 + 1 &lt; 4 is false and nothing
    ''' moves.
    ''' </summary>
    Private Sub btnMoveDown_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveDown.MouseDown
        Dim cItem As ListViewItem = Nothing
        If lstLines.SelectedItems.Count > 0 Then
            cItem = lstLines.SelectedItems(0)
        End If
        If cItem IsNot Nothing Then
            If cItem.Index + 1 < lstLines.Items.Count Then

                Dim iPos1 = cItem.Index
                Dim iPos2 = cItem.Index + 1
                If lstLines.Items.Item(iPos2) IsNot Nothing Then

                    Dim it As ListViewItem = cItem
                    ' After RemoveAt, the following item shifts down to iPos1, so inserting at
                    ' iPos2 puts the moved item directly after it.
                    lstLines.Items.RemoveAt(iPos1)
                    lstLines.Items.Insert(iPos2, it)
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Swaps the selected line with the one before it. With index 2 selected, the item is removed
    ''' and reinserted at 1, ahead of its former neighbour. Index 0 is left in place.
    ''' </summary>
    Private Sub btnMoveUp_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveUp.MouseDown
        Dim cItem As ListViewItem = Nothing
        If lstLines.SelectedItems.Count > 0 Then
            cItem = lstLines.SelectedItems(0)
        End If
        If cItem IsNot Nothing Then
            If cItem.Index > 0 Then

                Dim iPos1 = cItem.Index
                Dim iPos2 = cItem.Index - 1
                If lstLines.Items.Item(iPos2) IsNot Nothing Then

                    Dim it As ListViewItem = cItem
                    ' Removing first and then inserting at iPos2 keeps the same ListViewItem, with
                    ' its Tag record, at its new position.
                    lstLines.Items.RemoveAt(iPos1)
                    lstLines.Items.Insert(iPos2, it)

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same edit flow as double-clicking a line, started from the Edit button on the first selected
    ''' line.
    ''' </summary>
    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        If lstLines.SelectedItems.Count > 0 Then
            Dim cItem As ListViewItem = lstLines.SelectedItems(0)
            If cItem IsNot Nothing Then
                Dim cDetail As EposDatabase.cRearImagesDetail.cRearImagesDetailRec
                cDetail = cItem.Tag
                If cDetail IsNot Nothing Then
                    Dim frmChild As New frmChangeRearImageDetail(False, m_lCurrentOffset, cDetail)
                    frmChild.StartPosition = FormStartPosition.CenterScreen
                    frmChild.ShowDialog()
                    If frmChild.DialogResult = DialogResult.OK Then
                        InitItem(cItem, cDetail)

                    End If
                    If frmChild.DialogResult = DialogResult.Abort Then
                        RemoveItem(cItem)
                    End If
                    frmChild.Dispose()

                End If

            End If
        End If

    End Sub
    ''' <summary>
    ''' Removes the selected terminal restriction from the list. The stored rows follow on the next
    ''' save.
    ''' </summary>
    Private Sub btnDeleteTerminalRestriction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteTerminalRestriction.Click
        m_rstTerminalRestrictions.RemoveSelectedItem(lstTerminalRestrictions)
    End Sub

    ''' <summary>
    ''' Same add flow as for time restrictions, but the terminal dialog takes no description flag.
    ''' </summary>
    Private Sub btnAddTerminalRestriction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddTerminalRestriction.Click
        Dim rstRec As New EposDatabase.cTillRestrictionsRec
        Dim frmChild As New frmChangeTillRestriction(True, m_lCurrentOffset, rstRec, EposDatabase.cTillRestrictionsRec.eNumRestrictionTypes.RearImages)
        frmChild.StartPosition = FormStartPosition.CenterScreen
        frmChild.ShowDialog()
        If frmChild.DialogResult = DialogResult.OK Then
            m_rstTerminalRestrictions.AddListItem(rstRec, lstTerminalRestrictions)
        End If
        frmChild.Dispose()
    End Sub

    ''' <summary>
    ''' Same edit or remove flow as the time restrictions: OK refreshes the item from its Tag
    ''' record, and Abort removes it from the list.
    ''' </summary>
    Private Sub lstTerminalRestrictions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstTerminalRestrictions.DoubleClick
        Dim oItem As ListViewItem = Nothing
        If lstTerminalRestrictions.SelectedItems.Count > 0 Then
            Try

                oItem = lstTerminalRestrictions.SelectedItems(0)
            Catch ex As Exception
                oItem = Nothing
            End Try
        End If
        If Not oItem Is Nothing Then
            Dim cRestRec As EposDatabase.cTillRestrictionsRec
            cRestRec = oItem.Tag
            If Not cRestRec Is Nothing Then
                Dim frmChild As New frmChangeTillRestriction(False, m_lCurrentOffset, cRestRec, EposDatabase.cTillRestrictionsRec.eNumRestrictionTypes.RearImages)
                frmChild.StartPosition = FormStartPosition.CenterScreen
                frmChild.ShowDialog()
                If frmChild.DialogResult = DialogResult.OK Then
                    m_rstTerminalRestrictions.InitItem(oItem, cRestRec)
                End If
                If frmChild.DialogResult = DialogResult.Abort Then
                    m_rstTerminalRestrictions.RemoveItem(oItem, lstTerminalRestrictions)
                End If
                frmChild.Dispose()
            End If
        End If

    End Sub

    ''' <summary>
    ''' The new date restriction is filled in by the dialog and added to the list only on OK. It is
    ''' saved by SaveRecord under the RearImages type.
    ''' </summary>
    Private Sub btnAddNewDateRestriction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddNewDateRestriction.Click
        Dim rstRec As New EposDatabase.cDateRestrictionsRec
        Dim frmChild As New frmChangeDateRestriction(True, m_lCurrentOffset, rstRec, EposDatabase.cDateRestrictionsRec.eNumRestrictionTypes.RearImages)
        frmChild.StartPosition = FormStartPosition.CenterScreen
        frmChild.ShowDialog()
        If frmChild.DialogResult = DialogResult.OK Then
            m_RstDateRestrictions.AddListItem(rstRec, lstDateRestrictions)
        End If
        frmChild.Dispose()
    End Sub

    ''' <summary>
    ''' Removes the selected date restriction from the list only, until the next save rewrites the
    ''' stored list.
    ''' </summary>
    Private Sub btnDeleteDateRestriction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteDateRestriction.Click
        m_RstDateRestrictions.RemoveSelectedItem(lstDateRestrictions)
    End Sub

    ''' <summary>
    ''' Same edit or remove flow as the other restriction lists, applied to the date restrictions.
    ''' </summary>
    Private Sub lstDateRestrictions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstDateRestrictions.DoubleClick
        Dim oItem As ListViewItem = Nothing
        If lstDateRestrictions.SelectedItems.Count > 0 Then
            Try

                oItem = lstDateRestrictions.SelectedItems(0)
            Catch ex As Exception
                oItem = Nothing
            End Try
        End If
        If Not oItem Is Nothing Then
            Dim cRestRec As EposDatabase.cDateRestrictionsRec
            cRestRec = oItem.Tag
            If Not cRestRec Is Nothing Then
                Dim frmChild As New frmChangeDateRestriction(False, m_lCurrentOffset, cRestRec, EposDatabase.cDateRestrictionsRec.eNumRestrictionTypes.RearImages)
                frmChild.StartPosition = FormStartPosition.CenterScreen
                frmChild.ShowDialog()
                If frmChild.DialogResult = DialogResult.OK Then
                    m_RstDateRestrictions.InitItem(oItem, cRestRec)
                End If
                If frmChild.DialogResult = DialogResult.Abort Then
                    m_RstDateRestrictions.RemoveItem(oItem, lstDateRestrictions)
                End If
                frmChild.Dispose()
            End If
        End If
    End Sub

End Class
