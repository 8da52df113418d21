' Edits the list of preset item lines for one preset type, whose key is held in m_lCurrentOffset.
' LoadRecord sets that key and fills lstLines from the detail rows in LineNum order, with each
' ListViewItem carrying its detail record in Tag. The add, edit, double-click, delete and move
' handlers change only the list and those Tag records. Nothing reaches the database until the OK
' handler calls SaveRecord. SaveRecord makes sure a head row exists, deletes the type's detail
' rows, and rewrites them numbered in list order. LoadRecord must run first, because the detail
' dialogs and all queries use m_lCurrentOffset.
Option Explicit On

Imports EposDatabase

Public Class frmPresetItems
    Inherits PosLink.frmProgramBase

    ''' <summary>
    ''' Head recordset, used to check for or create the header row of the preset type and to set up
    ''' the list view's columns in New.
    ''' </summary>
    Private m_rstPresetItemsHead As New cPresetItemsHead
    ''' <summary>
    ''' Detail recordset, used to read lines in LoadRecord and to bulk-delete and drop the cache in
    ''' SaveRecord.
    ''' </summary>
    Private m_rstPresetItemsDet As New cPresetItemsDetail

    Private Sub ReportView1_OnScroll(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' InitListView must follow InitializeComponent, since lstLines does not exist before it.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        m_rstPresetItemsHead.InitListView(Me.lstLines)
    End Sub

    ''' <summary>
    ''' Returns True only when the head query opens, the bulk delete succeeds, and every tagged list
    ''' item's UpdateRec succeeds.
    ''' </summary>
    Public Overrides Function SaveRecord() As Boolean
        Dim iLineNumIndex As Integer
        Dim bAllSaved As Boolean = True

        SaveRecord = False

        ' An existing head row is put through Edit and Update with no field changes; a missing one
        ' is created with only PresetType set.
        If m_rstPresetItemsHead.Open("Select * From " & m_rstPresetItemsHead.TableName & " Where PresetType=" & m_lCurrentOffset, False) Then
            If m_rstPresetItemsHead.EOF = False Then
                m_rstPresetItemsHead.Edit()
            Else
                m_rstPresetItemsHead.AddNew()
                m_rstPresetItemsHead.SetFields("PresetType", m_lCurrentOffset)
            End If
            m_rstPresetItemsHead.Update()
            m_rstPresetItemsHead.Close()

            ' Numbers start at 1 and advance only after a successful UpdateRec. With three items
            ' where the second fails, the first and third are written as 1 and 2, so saved lines
            ' stay contiguous.
            iLineNumIndex = 1
            ' The old detail rows are deleted first, so the list replaces them entirely. If that
            ' delete fails, no lines are written and the function returns False.
            If m_rstPresetItemsDet.DeleteALL("PresetType=" & m_lCurrentOffset) Then
                ' Drops the detail cache entry keyed by the preset type's string form, right after
                ' that type's rows were deleted.
                m_rstPresetItemsDet.RemoveCacheRec(CStr(m_lCurrentOffset))
                Dim li As ListViewItem
                For Each li In lstLines.Items
                    Dim rec As cPresetItemsDetail.cPresetItemsDetailRec = li.Tag
                    ' Items without a detail record in Tag are skipped and take no line number.
                    If rec Is Nothing = False Then
                        rec.m_iLineNum = iLineNumIndex
                        If rec.UpdateRec() Then
                            iLineNumIndex += 1
                        Else
                            bAllSaved = False
                        End If
                    End If
                Next
            Else
                bAllSaved = False
            End If

            SaveRecord = bAllSaved
        Else
            SaveRecord = False
        End If

        ' Close runs on every path, including when Open failed.
        m_rstPresetItemsHead.Close()
    End Function

    ''' <summary>
    ''' The head query is used only for its Open result. The detail lines load only when it
    ''' succeeds, and that result is what the function returns.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        Dim bStatus As Boolean

        m_lCurrentOffset = lOffset
        Me.txtOffset.Text = lOffset

        LoadRecord = True
        Me.DELETEButtonVisible = False

        bStatus = m_rstPresetItemsHead.Open("Select * From " & m_rstPresetItemsHead.TableName & " Where PresetType=" & m_lCurrentOffset, False)
        m_rstPresetItemsHead.Close()

        If bStatus Then
            ' A fresh record is made for each row, so no two list items share one Tag object.
            Dim rec As New cPresetItemsDetail.cPresetItemsDetailRec
            If m_rstPresetItemsDet.Open("Select * From " & m_rstPresetItemsDet.TableName & " WHERE PresetType=" & m_lCurrentOffset & " Order By LineNum", False) Then
                While m_rstPresetItemsDet.EOF = False
                    rec = New cPresetItemsDetail.cPresetItemsDetailRec()
                    rec.InitFromDatabase(m_rstPresetItemsDet)
                    AddListItem(rec)
                    m_rstPresetItemsDet.MoveNext()
                End While
            End If
            ' Close runs whether or not the detail Open succeeded.
            m_rstPresetItemsDet.Close()
        End If

        Return bStatus
    End Function


    ''' <summary>
    ''' Routes the base form's delete event to DeleteRecord; LoadRecord hides the delete button.
    ''' </summary>
    Private Sub frmVoucherDesign_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnDeletePressed
        DeleteRecord()
    End Sub
    ''' <summary>
    ''' OK is the only path in this class that writes the list back to the database.
    ''' </summary>
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles MyBase.OnOKPressed
        SaveRecord()
    End Sub

    Private Sub btnDeleteDetail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteDetail.Click
        Dim cItem As ListViewItem

        ' Count acts as a Boolean here, so any selection counts, and only the first selected item
        ' is removed. Its database row goes at the next save, because SaveRecord deletes all rows
        ' before rewriting.
        If Me.lstLines.SelectedItems.Count Then
            cItem = Me.lstLines.SelectedItems(0)
            RemoveItem(cItem)
        End If
    End Sub

    Private Sub RemoveItem(ByVal cItem As ListViewItem)
        If cItem Is Nothing = False Then
            Me.lstLines.Items.Remove(cItem)
        End If
    End Sub

    ''' <summary>
    ''' The dialog fills the new record it is given. The record is added to the list only on OK and
    ''' is dropped otherwise.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim rec As New cPresetItemsDetail.cPresetItemsDetailRec
        Dim frmDetail As New frmChangePresetItemsDetail(True, m_lCurrentOffset, rec)
        frmDetail.StartPosition = FormStartPosition.CenterScreen
        frmDetail.ShowDialog()
        If frmDetail.DialogResult = DialogResult.OK Then
            AddListItem(rec)
        End If
        frmDetail.Dispose()
    End Sub

    ''' <summary>
    ''' Sets the caption and Tag and writes the two values into sub-items keyed "1" and "2". Because
    ''' the keys are looked up first, running it again after an edit updates those columns instead
    ''' of appending new ones.
    ''' </summary>
    Private Sub InitItem(ByVal cItem As ListViewItem, ByVal objDetRec As cPresetItemsDetail.cPresetItemsDetailRec)
        Dim szText As String = String.Empty
        Dim objRepRec As New cReportTotals()

        cItem.Text = objDetRec.ItemText
        cItem.Tag = objDetRec

        UpdateSubItem(cItem, "1", objDetRec.ItemValueString1)
        UpdateSubItem(cItem, "2", objDetRec.ItemValueString2)

    End Sub

    ''' <summary>
    ''' On first use the two new sub-items are appended in call order, "1" before "2", which fixes
    ''' their column positions.
    ''' </summary>
    Private Sub UpdateSubItem(ByVal cItem As ListViewItem, ByVal szKey As String, ByVal szText As String)
        If cItem.SubItems.ContainsKey(szKey) Then
            cItem.SubItems(szKey).Text = szText
            Exit Sub
        End If

        Dim SubItem As New ListViewItem.ListViewSubItem()
        SubItem.Text = szText
        SubItem.Name = szKey
        cItem.SubItems.Add(SubItem)
    End Sub

    Private Sub AddListItem(ByVal objDetRec As cPresetItemsDetail.cPresetItemsDetailRec)
        Dim cItem As ListViewItem
        cItem = New ListViewItem
        InitItem(cItem, objDetRec)
        Me.lstLines.Items.Add(cItem)
    End Sub

    ''' <summary>
    ''' The move itself happens on MouseDown; on release, focus goes back to the list.
    ''' </summary>
    Private Sub btnMoveDown_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveDown.MouseUp
        Me.lstLines.Focus()
    End Sub
    Private Sub btnMoveUp_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveUp.MouseUp
        Me.lstLines.Focus()
    End Sub
    ''' <summary>
    ''' Behaves like Edit: OK refreshes the row from the edited record, and Abort removes the row
    ''' from the list only.
    ''' </summary>
    Private Sub lstWatches_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstLines.DoubleClick
        Dim cItem As ListViewItem = Nothing

        If Me.lstLines.SelectedItems.Count > 0 Then
            Try
                cItem = Me.lstLines.SelectedItems(0)
            Catch ex As Exception
                cItem = Nothing
            End Try
        End If

        If cItem Is Nothing = False Then
            Dim rec As cPresetItemsDetail.cPresetItemsDetailRec = cItem.Tag
            If rec Is Nothing = False Then
                Dim frmDetail As New frmChangePresetItemsDetail(False, m_lCurrentOffset, rec)
                frmDetail.StartPosition = FormStartPosition.CenterScreen
                frmDetail.ShowDialog()
                If frmDetail.DialogResult = DialogResult.OK Then
                    InitItem(cItem, rec)
                End If
                If frmDetail.DialogResult = DialogResult.Abort Then
                    RemoveItem(cItem)
                End If
                frmDetail.Dispose()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves the selected item one place down by removing it and inserting it at its old index plus
    ''' one. For an item at index 1 of 4, the RemoveAt leaves three items, and inserting at 2 puts
    ''' it after the item that was at index 2.
    ''' </summary>
    Private Sub btnMoveDown_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveDown.MouseDown
        Dim Item As ListViewItem = Nothing
        Dim iIndex As Integer
        Dim iPos As Integer
        Dim NewItem As ListViewItem

        If Me.lstLines.SelectedItems.Count > 0 Then
            Item = Me.lstLines.SelectedItems(0)
        End If

        If Item Is Nothing = False Then
            ' The item must have a following item, so the last row does not move.
            If (Item.Index + 1) < Me.lstLines.Items.Count Then
                iIndex = Item.Index
                iPos = Item.Index + 1
                If Me.lstLines.Items.Item(iPos) Is Nothing = False Then
                    NewItem = Item
                    Me.lstLines.Items.RemoveAt(iIndex)
                    Me.lstLines.Items.Insert(iPos, NewItem)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves the selected item one place up. An item at index 2 is removed and reinserted at 1,
    ''' ahead of the item that was there; index 0 is excluded by the guard.
    ''' </summary>
    Private Sub btnMoveUp_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnMoveUp.MouseDown
        Dim Item As ListViewItem = Nothing
        Dim iIndex As Integer
        Dim iPos As Integer
        Dim NewItem As ListViewItem

        If Me.lstLines.SelectedItems.Count > 0 Then
            Item = Me.lstLines.SelectedItems(0)
        End If

        If Item Is Nothing = False Then
            If Item.Index > 0 Then
                iIndex = Item.Index
                iPos = Item.Index - 1
                If Me.lstLines.Items.Item(iPos) Is Nothing = False Then
                    NewItem = Item
                    Me.lstLines.Items.RemoveAt(iIndex)
                    Me.lstLines.Items.Insert(iPos, NewItem)
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' The dialog gets the same record object held in Tag. On OK only the displayed text is
    ''' refreshed from it; Abort removes the row from the list, and the database follows at the next
    ''' save.
    ''' </summary>
    Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click
        Dim cItem As ListViewItem = Nothing

        If Me.lstLines.SelectedItems.Count > 0 Then
            cItem = Me.lstLines.SelectedItems(0)
        End If

        If cItem Is Nothing = False Then
            Dim rec As cPresetItemsDetail.cPresetItemsDetailRec = cItem.Tag
            If rec Is Nothing = False Then
                Dim frmDetail As New frmChangePresetItemsDetail(False, m_lCurrentOffset, rec)
                frmDetail.StartPosition = FormStartPosition.CenterScreen
                frmDetail.ShowDialog()
                If frmDetail.DialogResult = DialogResult.OK Then
                    InitItem(cItem, rec)
                End If
                If frmDetail.DialogResult = DialogResult.Abort Then
                    RemoveItem(cItem)
                End If
                frmDetail.Dispose()

            End If
        End If
    End Sub

End Class
