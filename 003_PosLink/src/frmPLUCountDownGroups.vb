' Provides an editor for one PLU count-down group: a description plus the set of PLUs linked to
' it. LoadRecord fills two lists, the PLUs linked to the group and the PLUs that are free to link.
' btnAddRemove moves the selected item between the two lists in memory only. SaveRecord writes the
' header and then syncs the detail rows against m_arrExisting, the set of PLU numbers captured at
' load. Load must therefore run before Save for the sync to be correct.
Imports EposDatabase
Imports CustomControl
Public Class frmPLUCountDownGroups

    Private m_rstCountDownGroups As New cPluCountDownGroups
    Private m_rstCountDownGroupsDet As New cPLUCountDownGroupsDet
    Private m_rstPLUS As New cPlu
    ''' <summary>
    ''' Its keys are PLU numbers read from the detail table at load time, and its values are always
    ''' Nothing. It is filled by LoadRecord and used up by SaveRecord.
    ''' </summary>
    Private m_arrExisting As New Hashtable

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Both lists get the same two columns, PLU and Description, with headers shown.
        Me.lstLinkedPLUS.Font = cFonts.GetDefaultFont(12)
        Me.lstLinkedPLUS.AddCol(1, 1, "999999999", StringAlignment.Near, "PLU")
        Me.lstLinkedPLUS.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Description")
        Me.lstLinkedPLUS.ItemPadding = 10
        Me.lstLinkedPLUS.ShowHeaders = True

        Me.lstPLUS.Font = cFonts.GetDefaultFont(12)
        Me.lstPLUS.AddCol(1, 1, "999999999", StringAlignment.Near, "PLU")
        Me.lstPLUS.AddCol(2, 1, "XXXXXXXXXXXXXXXXXXXXXXXXX", StringAlignment.Near, "Description")
        Me.lstPLUS.ItemPadding = 10
        Me.lstPLUS.ShowHeaders = True

        ' The button stays blank until a list item is clicked, which sets it to Add or Remove.
        Me.btnAddRemove.Text = String.Empty


    End Sub


    Public Overrides Function DeleteRecord() As Boolean
        ' Because of AndAlso, the detail rows are deleted only if the header delete succeeds. The
        ' cache entry is dropped only when both deletes succeed.
        If (m_rstCountDownGroups.Execute("Delete From " & m_rstCountDownGroups.TableName & " Where Offset=" & m_lCurrentOffset, True)) AndAlso (m_rstCountDownGroupsDet.Execute("Delete From " & m_rstCountDownGroupsDet.TableName & " Where Offset=" & m_lCurrentOffset, True)) Then
            m_rstCountDownGroups.RemoveCacheRec(m_lCurrentOffset)
            DeleteRecord = True
        Else
            DeleteRecord = False
        End If
    End Function


    Public Overrides Function SaveRecord() As Boolean
        ' This is an upsert: it edits the row at the current offset if one exists, otherwise it
        ' adds one and sets its Offset. The result comes only from this header Update. It stays
        ' False if Open fails, and the detail writes below do not affect it.
        If (m_rstCountDownGroups.Open("Select * From " & m_rstCountDownGroups.TableName & " Where Offset=" & m_lCurrentOffset, False)) Then
            If m_rstCountDownGroups.EOF() = False Then
                m_rstCountDownGroups.Edit()
            Else
                m_rstCountDownGroups.AddNew()
                m_rstCountDownGroups.SetFields("Offset", m_lCurrentOffset)
            End If

            m_rstCountDownGroups.SetFields("Description", Me.txtDescription.Text)
            SaveRecord = m_rstCountDownGroups.Update()
        End If
        m_rstCountDownGroups.Close()

        Dim oPluDetail As cPluRec

        ' A PLU that is still linked and was present at load is crossed off m_arrExisting. Any key
        ' left over afterwards was dropped by the user.
        For Each item As RoundedListview.RoundedListViewItem In lstLinkedPLUS.Items
            oPluDetail = DirectCast(item.ItemData2, cPluRec)

            If m_arrExisting.ContainsKey(oPluDetail.m_lPluNo) Then
                m_arrExisting.Remove(oPluDetail.m_lPluNo)
            Else
                ' A newly linked PLU is inserted only if no row for this offset and PLU exists
                ' yet, so saving twice does not duplicate it.
                If m_rstCountDownGroupsDet.Open("Select * From " & m_rstCountDownGroupsDet.TableName & " Where Offset=" & m_lCurrentOffset & " AND PluNo=" & oPluDetail.m_lPluNo, False) Then
                    If m_rstCountDownGroupsDet.EOF Then
                        m_rstCountDownGroupsDet.AddNew()
                        m_rstCountDownGroupsDet.SetFields("Offset", m_lCurrentOffset)
                        m_rstCountDownGroupsDet.SetFields("PluNo", oPluDetail.m_lPluNo)
                        m_rstCountDownGroupsDet.Update()
                    End If
                End If
                m_rstCountDownGroupsDet.Close()
            End If

        Next

        ' A delete is tried for each leftover key, scoped to the current offset. Example: group 5
        ' holds 100 and 200, and group 7 holds 300, so the set is {100,200,300}. The user unlinks
        ' 200 and adds 400. Saving crosses off 100 and inserts 400, then deletes (5,200). The
        ' delete for (5,300) matches no row.
        For Each vKey As DictionaryEntry In m_arrExisting
            If m_rstCountDownGroupsDet.Execute("DELETE From " & m_rstCountDownGroupsDet.TableName & " Where Offset=" & m_lCurrentOffset & " AND PluNo=" & cUtilities.ObjectToLong(vKey.Key), True) Then
                m_rstCountDownGroupsDet.RemoveCacheRec(vKey.Key)
            End If
            m_rstCountDownGroupsDet.Close()

        Next

    End Function

    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        Dim oItem As RoundedListview.RoundedListViewItem
        Dim oPluDetail As cPluRec

        m_arrExisting.Clear()

        ' The offset is stored before anything else because every query below, and a later Save or
        ' Delete, uses it.
        m_lCurrentOffset = lOffset

        Me.txtOffset.Text = m_lCurrentOffset

        If m_rstCountDownGroups.Open("Select * From " & m_rstCountDownGroups.TableName & " Where Offset=" & m_lCurrentOffset, False) Then
            ' A missing header row means a new group, so the Delete button is hidden. Visibility
            ' is left as it was if Open fails.
            If m_rstCountDownGroups.EOF() = False Then
                Me.txtDescription.Text = m_rstCountDownGroups.StringValue("Description")
                Me.DELETEButtonVisible = True
            Else
                Me.DeleteButtonVisible = False
            End If
        End If
        m_rstCountDownGroups.Close()


        ' Every detail row is read, whatever its offset. Only rows for the current offset whose
        ' PLU is found in the PLU cache are shown as linked.
        If m_rstCountDownGroupsDet.Open("Select * From " & m_rstCountDownGroupsDet.TableName, False) Then
            While m_rstCountDownGroupsDet.EOF = False
                Dim oCurrentRec As New cPLUCountDownGroupsDetRec
                oCurrentRec.initFromDatabase(m_rstCountDownGroupsDet)

                oPluDetail = m_rstPLUS.FindCache(oCurrentRec.m_lPluNo)

                If oPluDetail IsNot Nothing AndAlso oCurrentRec.m_lOffset = m_lCurrentOffset Then
                    oItem = New RoundedListview.RoundedListViewItem()
                    oItem.SetItem(1, 1, oCurrentRec.m_lPluNo)
                    oItem.SetItem(2, 1, oPluDetail.Description)
                    oItem.ItemData = oPluDetail.m_lPluNo
                    oItem.ItemData2 = oPluDetail
                    Me.lstLinkedPLUS.Items.Add(oItem)
                End If

                ' PLU numbers from every group go into the set. As a result, a PLU linked to any
                ' group is left out of the available list below.
                If m_arrExisting.ContainsKey(oCurrentRec.m_lPluNo) = False Then
                    m_arrExisting.Add(oCurrentRec.m_lPluNo, Nothing)
                End If

                m_rstCountDownGroupsDet.MoveNext()
            End While
        End If

        m_rstCountDownGroupsDet.Close()

        ' The available list holds every PLU, in PLU order, that is not already in the set. Each
        ' item carries a fresh cPluRec in ItemData2 so it can be moved between lists.
        If m_rstPLUS.Open("Select * From PLUS Order By PLUNo", True) Then
            While m_rstPLUS.EOF = False
                If m_arrExisting.ContainsKey(m_rstPLUS.LongValue("PluNo")) = False Then
                    oPluDetail = New cPluRec
                    oPluDetail.InitFromDatabase(m_rstPLUS)
                    oItem = New RoundedListview.RoundedListViewItem()
                    oItem.SetItem(1, 1, m_rstPLUS.LongValue("PluNo"))
                    oItem.SetItem(2, 1, m_rstPLUS.StringValue("Description"))
                    oItem.ItemData = oPluDetail.m_lPluNo
                    oItem.ItemData2 = oPluDetail
                    Me.lstPLUS.Items.Add(oItem)
                End If
                m_rstPLUS.MoveNext()
            End While
        End If
        m_rstPLUS.Close()

        Me.lstPLUS.unselectAll()
        Me.lstLinkedPLUS.unselectAll()

        LoadRecord = True
    End Function

    Private Sub frmPLUCountDownGroups_OnDeletePressed(sender As Object, e As EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub

    ''' <summary>
    ''' Pressing OK saves the record.
    ''' </summary>
    Private Sub frmTaxGroupLinks_OnOKPressed(sender As Object, e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub

    Private Sub lstPLUS_ItemClicked(sender As Object, e As RoundedListview.RoundedListviewEventArgs) Handles lstPLUS.ItemClicked
        ' Clearing the other list's selection keeps only one list selected, which btnAddRemove
        ' relies on to decide the direction.
        Me.lstLinkedPLUS.unselectAll()
        btnAddRemove.Text = "Add"
    End Sub

    Private Sub lstLinkedPLUS_ItemClicked(sender As Object, e As RoundedListview.RoundedListviewEventArgs) Handles lstLinkedPLUS.ItemClicked
        Me.lstPLUS.unselectAll()
        btnAddRemove.Text = "Remove"
    End Sub

    Private Sub btnAddRemove_Click(sender As Object, e As EventArgs) Handles btnAddRemove.Click
        Dim oSL As RoundedListview.RoundedListViewItem = Me.lstPLUS.SelectedItem
        Dim oLL As RoundedListview.RoundedListViewItem = Me.lstLinkedPLUS.SelectedItem
        Dim oPluDetail As cPluRec
        ' nType 0 means nothing is selected and nothing happens. If both lists somehow have a
        ' selection, the linked list wins and the item is removed.
        Dim nType As Integer = 0

        If (oSL IsNot Nothing) Then
            nType = 1
        End If

        If (oLL IsNot Nothing) Then
            nType = 2
        End If

        Select Case nType
            Case 1

                oPluDetail = oSL.ItemData2
                ' The copy is skipped if the PLU is already linked, but the source item is still
                ' removed from the available list.
                If Me.lstLinkedPLUS.HasItemData(oPluDetail.m_lPluNo) = False Then

                    Dim oItem As New RoundedListview.RoundedListViewItem()
                    oItem.SetItem(1, 1, oPluDetail.m_lPluNo)
                    oItem.SetItem(2, 1, oPluDetail.Description)
                    oItem.ItemData = oPluDetail.m_lPluNo
                    oItem.ItemData2 = oPluDetail
                    Me.lstLinkedPLUS.Items.Add(oItem)
                    Me.lstLinkedPLUS.SelectItemFromItemDataNoScroll(oPluDetail.m_lPluNo)
                    Me.lstLinkedPLUS.SafeInvalidate()
                    Me.lstLinkedPLUS.Sort(1, RoundedListview.RoundedListViewItem.eSortOrder.Ascending)
                End If

                Me.lstPLUS.RemoveItem(oSL)
                Me.lstPLUS.unselectAll()
                Me.lstPLUS.SafeInvalidate()

                ' The newly added item was selected above, so this is normally set and the button
                ' switches to Remove for a follow-up click.
                oLL = Me.lstLinkedPLUS.SelectedItem
                If oLL IsNot Nothing Then
                    Me.lstPLUS.unselectAll()
                    btnAddRemove.Text = "Remove"

                End If


            Case 2

                oPluDetail = oLL.ItemData2
                If Me.lstPLUS.HasItemData(oPluDetail.m_lPluNo) = False Then

                    Dim oItem As New RoundedListview.RoundedListViewItem()
                    oItem.SetItem(1, 1, oPluDetail.m_lPluNo)
                    oItem.SetItem(2, 1, oPluDetail.Description)
                    oItem.ItemData = oPluDetail.m_lPluNo
                    oItem.ItemData2 = oPluDetail
                    Me.lstPLUS.Items.Add(oItem)
                    Me.lstPLUS.SelectItemFromItemDataNoScroll(oPluDetail.m_lPluNo)
                    Me.lstPLUS.SafeInvalidate()
                    Me.lstPLUS.Sort(1, RoundedListview.RoundedListViewItem.eSortOrder.Ascending)

                End If

                ' The mirror of the add case: the item returns to the available list, sorted by
                ' PLU, and stays selected so the button reads Add.
                Me.lstLinkedPLUS.RemoveItem(oLL)
                Me.lstLinkedPLUS.unselectAll()
                Me.lstLinkedPLUS.SafeInvalidate()

                oSL = Me.lstPLUS.SelectedItem
                If oSL IsNot Nothing Then
                    Me.lstLinkedPLUS.unselectAll()
                    btnAddRemove.Text = "Add"
                End If
        End Select
    End Sub
End Class
