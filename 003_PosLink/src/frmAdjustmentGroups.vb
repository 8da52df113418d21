''' <summary>
''' Edits one adjustment group: a header record (description, group modifier, condiment flag) plus
''' an ordered list of lines, each linking to a major group, a sales group or a PLU with an
''' include/exclude flag and a modifier, where offset 0 is shown as the "All" entry of its category.
''' A tree (TreeItems) lists every selectable link; it is built once from the database and kept in
''' m_collTreeCache. Moving a node into the list ExtendedList2 detaches it from the tree, and
''' removing a list line reattaches that same node at its original position. m_CollItemsAdded holds
''' a type:offset key for each line in the list, and Label3 is rebuilt from ConstructDesc after each
''' change to the list. LoadRecord fills the screen for an offset, and SaveThisScreen writes it back
''' under a given offset, which is how both saving and copying work.
''' </summary>
Public Class frmAdjustmentGroups

    ''' <summary>
    ''' Pairs a tree node with its position within its category; top-level category nodes are cached
    ''' with index -1 and a Nothing tag.
    ''' </summary>
    Private Class NodeCacheRec
        Public m_iIndex As Integer
        Public m_objNode As TreeNode
    End Class

    ''' <summary>
    ''' Data for one link, used both as a tree node's Tag and as a list item's ItemData, so edits
    ''' made in the list are carried by the node when it returns to the tree.
    ''' </summary>
    Private Class ListItemDataRec
        Public m_eType As EposDatabase.cAdjustMentGroupsDetailRec.enumLinkType
        Public m_lOffset As Long
        Public m_iModifier As Integer
        Public m_bIsExclusion As Boolean
        ''' <summary>
        ''' Position within its category in database order, with 0 for the "All" entry;
        ''' btnRemove_Click uses it to restore tree order.
        ''' </summary>
        Public m_iIndex As Integer
        Public Sub New(ByVal eType As EposDatabase.cAdjustMentGroupsDetailRec.enumLinkType, ByVal lOffset As Long, ByVal iModifier As Integer, ByVal bIsExclusion As Boolean, ByVal iIndex As Integer)
            m_eType = eType
            m_lOffset = lOffset
            m_iModifier = iModifier
            m_bIsExclusion = bIsExclusion
            m_iIndex = iIndex
        End Sub
    End Class
    Private RstAdjustmentHead As New EposDatabase.cAdjustMentGroups
    Private RstAdjustmentDet As New EposDatabase.cAdjustMentGroupsDetail
    Private RstPriceLevelRestrictions As New EposDatabase.cPriceLevelRestrictions


    ''' <summary>
    ''' Keys of the form "type:offset" for links currently in the list; AddTreeSubNode uses them to
    ''' keep listed links out of the tree.
    ''' </summary>
    Private m_CollItemsAdded As New EposDatabase.cCollection
    ''' <summary>
    ''' Every node ever created by ConstructTree, including ones currently detached from the tree;
    ''' GetNode searches it and ConstructTree reuses it.
    ''' </summary>
    Private m_collTreeCache As New ArrayList
    ''' <summary>
    ''' Widest offset text measured while building the tree, starting at 80; it sets the width of
    ''' the offset column.
    ''' </summary>
    Private m_iMaxPluWidth As Single

    ''' <summary>
    ''' Column numbers for ExtendedList2; ConstructDesc reads these columns back by number, so they
    ''' must match what AddItem writes.
    ''' </summary>
    Private Const OPERATOR_COL As Short = 1
    Private Const ITEMTYPE_COL As Short = 2
    Private Const OFFSET_COL As Short = 3
    Private Const DESC_COL As Short = 4
    Private Const MODIFER_DESC_COL As Short = 5

    Private Sub frmAdjustmentGroups_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The width is reset before ConstructTree so that measuring can only widen it, and the
        ' offset column is created afterwards using the measured value.
        m_iMaxPluWidth = 80
        ConstructTree()

        ExtendedList2.AddCol(OPERATOR_COL, 1, 10, StringAlignment.Near)
        ExtendedList2.AddCol(ITEMTYPE_COL, 1, 100, StringAlignment.Near)
        ExtendedList2.AddCol(OFFSET_COL, 1, CInt(m_iMaxPluWidth), StringAlignment.Near)
        ExtendedList2.AddCol(DESC_COL, 1, 210, StringAlignment.Near)
        ExtendedList2.AddCol(MODIFER_DESC_COL, 1, 140, StringAlignment.Near)

        COPYButtonVisible = True
    End Sub

    ''' <summary>
    ''' Adds a category heading whose Name is the link type's text, which lets AddTreeSubNode and
    ''' btnRemove_Click look up the parent by type and ConstructTree tell headings from children.
    ''' </summary>
    Private Sub AddTreeNode(szText As String, objTag As Object, eCurrentType As EposDatabase.cAdjustMentGroupsDetailRec.enumLinkType)
        Dim objNODE As New TreeNode
        objNODE.Text = szText
        objNODE.Tag = objTag
        objNODE.Name = eCurrentType.ToString
        TreeItems.Nodes.Add(objNODE)
        Dim objCacheRec As New NodeCacheRec
        ' Index -1 and the Nothing tag keep headings out of GetNode matches.
        objCacheRec.m_iIndex = -1
        objCacheRec.m_objNode = objNODE
        m_collTreeCache.Add(objCacheRec)
    End Sub

    ''' <summary>
    ''' Creates a child node under the heading for the tag's type; if the link is already listed,
    ''' the node is only cached and not attached, so it can be restored later on removal.
    ''' </summary>
    Private Sub AddTreeSubNode(szText As String, objTag As ListItemDataRec, g As Graphics)
        ' Same key format as AddItem and btnRemove_Click; for example, type value 2 with offset 15
        ' gives "2:15".
        Dim szKey As String = CInt(objTag.m_eType) & ":" & objTag.m_lOffset

        Dim objNODE As New TreeNode
        objNODE.Text = szText
        objNODE.Tag = objTag

        If Not m_CollItemsAdded.Contains(szKey) Then
            TreeItems.Nodes(objTag.m_eType.ToString).Nodes.Add(objNODE)
            If g IsNot Nothing Then
                ' The offset of every category is measured in the list's font, so a long major or
                ' sales group number can widen the column as well; measuring is skipped when no
                ' Graphics object could be created.
                Dim sizeMajor As SizeF = g.MeasureString(objTag.m_lOffset.ToString, ExtendedList2.Font)

                If sizeMajor.Width > m_iMaxPluWidth Then
                    m_iMaxPluWidth = sizeMajor.Width
                End If
            End If

        End If
        ' The node is cached whether or not it was attached to the tree.
        Dim objCacheRec As New NodeCacheRec
        objCacheRec.m_iIndex = objTag.m_iIndex
        objCacheRec.m_objNode = objNODE
        m_collTreeCache.Add(objCacheRec)
    End Sub

    ''' <summary>
    ''' Linear search of the cache for the first node whose tag matches both type and offset;
    ''' headings have no tag and are skipped. Returns Nothing when the link was never loaded into
    ''' the tree.
    ''' </summary>
    Private Function GetNode(eType As EposDatabase.cAdjustMentGroupsDetailRec.enumLinkType, lOffset As Long) As NodeCacheRec
        For Each objcache As NodeCacheRec In m_collTreeCache
            If objcache.m_objNode.Tag IsNot Nothing Then
                Dim objinfo As ListItemDataRec = CType(objcache.m_objNode.Tag, ListItemDataRec)
                If objinfo.m_eType = eType AndAlso objinfo.m_lOffset = lOffset Then
                    Return objcache
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds the tree from the database on the first call only. Later calls reattach the cached
    ''' heading nodes, and each heading keeps whatever children are still attached to it.
    ''' </summary>
    Private Sub ConstructTree()
        TreeItems.Nodes.Clear()
        If m_collTreeCache.Count > 0 Then
            For Each objcache As NodeCacheRec In m_collTreeCache
                ' Only headings have a Name set, so child nodes in the cache are not added at the
                ' top level.
                If objcache.m_objNode.Name.Length > 0 Then
                    TreeItems.Nodes.Add(objcache.m_objNode)
                End If
            Next
        Else

            ' A failure to create a Graphics object is ignored; width measuring is then skipped
            ' for the whole build.
            Dim g As Graphics = Nothing
            Try
                g = CreateGraphics()
            Catch ex As Exception

            End Try

            'First add All Major Groups 
            Dim eTreeType As EposDatabase.cAdjustMentGroupsDetailRec.enumLinkType = EposDatabase.cAdjustMentGroupsDetailRec.enumLinkType.eLinkMajor
            ' Each category restarts indexing at 0 with its "All" entry, so the indexes of real
            ' records start at 1 in the order the query returns them.
            Dim iIndex As Integer = 0
            Dim objMajorGroups As New EposDatabase.cMajorGroups
            objMajorGroups.Find("", False)

            AddTreeNode("Major Groups", Nothing, eTreeType)
            AddTreeSubNode("All Major Groups", New ListItemDataRec(eTreeType, 0, 0, False, iIndex), g)
            iIndex += 1
            While Not objMajorGroups.EOF
                AddTreeSubNode(objMajorGroups.StringValue("Description"), New ListItemDataRec(eTreeType, objMajorGroups.LongValue("MajorGroupNo"), 0, False, iIndex), g)
                iIndex += 1
                objMajorGroups.MoveNext()
            End While
            objMajorGroups.Close()

            'Then Add All Sales Groups 
            eTreeType = EposDatabase.cAdjustMentGroupsDetailRec.enumLinkType.eLinkSales
            iIndex = 0
            Dim objSalesGroups As New EposDatabase.cSalesGroups
            objSalesGroups.Find("", False)

            AddTreeNode("Sales Groups", Nothing, eTreeType)
            AddTreeSubNode("All Sales Groups", New ListItemDataRec(eTreeType, 0, 0, False, iIndex), g)
            iIndex += 1
            While Not objSalesGroups.EOF
                AddTreeSubNode(objSalesGroups.StringValue("Description"), New ListItemDataRec(eTreeType, objSalesGroups.LongValue("SalesGroupNo"), 0, False, iIndex), g)
                iIndex += 1
                objSalesGroups.MoveNext()
            End While
            objSalesGroups.Close()

            'Then Add Plu's
            eTreeType = EposDatabase.cAdjustMentGroupsDetailRec.enumLinkType.eLinkPlu
            iIndex = 0
            Dim objPlu As New EposDatabase.cPlu
            ' PLUs are explicitly ordered by number, so their indexes follow PluNo order.
            objPlu.OrderBy = "PluNo"
            objPlu.Find("", False)
            AddTreeNode("PLU's", Nothing, eTreeType)
            AddTreeSubNode("All Plus", New ListItemDataRec(eTreeType, 0, 0, False, iIndex), g)
            iIndex += 1
            While Not objPlu.EOF
                AddTreeSubNode(objPlu.StringValue("Description"), New ListItemDataRec(eTreeType, objPlu.LongValue("PluNo"), 0, False, iIndex), g)
                iIndex += 1
                objPlu.MoveNext()
            End While
            objPlu.Close()

            ' The Graphics object is disposed only when creation succeeded.
            If g IsNot Nothing Then
                g.Dispose()
                g = Nothing
            End If
        End If

    End Sub

    ''' <summary>
    ''' Any value below 1 shows as the default; otherwise the cached modifier description is used,
    ''' or a fallback such as "Modifier 7" for 7 when it is not found.
    ''' </summary>
    Private Function ModifierDesc(iMod As Integer) As String
        If iMod < 1 Then
            Return "Default Modifier"
        Else
            Dim objModifer As EposDatabase.cModifiersRec = New EposDatabase.cModifiers().FindCache(iMod)
            If objModifer IsNot Nothing Then
                Return objModifer.Description
            Else
                Return "Modifier " & iMod
            End If
        End If
    End Function

    ''' <summary>
    ''' Appends one row for a link, records its key, and stores the ListItemDataRec as ItemData so
    ''' later buttons and saving can read it back.
    ''' </summary>
    Private Sub AddItem(objItemData As ListItemDataRec)
        Dim objitem As New CustomControl.ListBoxEx.ListBoxExItem
        Dim szType As String
        Dim szKey As String = CInt(objItemData.m_eType) & ":" & objItemData.m_lOffset
        Dim szDesc As String = String.Empty
        ' The key is added only once, so loading the same link twice leaves a single key in
        ' m_CollItemsAdded.
        If Not m_CollItemsAdded.Contains(szKey) Then
            m_CollItemsAdded.AddItem(szKey, Nothing)
        End If

        Select Case objItemData.m_eType
            Case EposDatabase.cAdjustMentGroupsDetailRec.enumLinkType.eLinkPlu
                szType = "PLU'S"
                ' Offset 0 gets the category's "All" text instead of a database lookup.
                If objItemData.m_lOffset = 0 Then
                    szDesc = "All Plus"
                Else
                    Dim objPlu As New EposDatabase.cPlu
                    szDesc = objPlu.GetDescription(objItemData.m_lOffset)
                    objPlu.Close()
                End If

            Case EposDatabase.cAdjustMentGroupsDetailRec.enumLinkType.eLinkSales
                szType = "Sales Group"
                If objItemData.m_lOffset = 0 Then
                    szDesc = "All Sales Groups"
                Else
                    Dim obcSalesGroup As New EposDatabase.cSalesGroups
                    szDesc = obcSalesGroup.GetDescription(objItemData.m_lOffset)
                    obcSalesGroup.Close()
                End If

            Case EposDatabase.cAdjustMentGroupsDetailRec.enumLinkType.eLinkMajor
                szType = "Major Group"
                If objItemData.m_lOffset = 0 Then
                    szDesc = "All Major Groups"
                Else
                    Dim objMajorGroups As New EposDatabase.cMajorGroups
                    szDesc = objMajorGroups.GetDescription(objItemData.m_lOffset)
                    objMajorGroups.Close()
                End If
            ' For an unrecognised type the description stays empty, and no ConstructDesc section
            ' will match the row.
            Case Else
                szType = "UNKNOWN"
        End Select

        If objItemData.m_bIsExclusion Then
            objitem.SetItem(OPERATOR_COL, 1, "-")
        Else
            objitem.SetItem(OPERATOR_COL, 1, "+")
        End If

        ' Keeps only the text after the first hyphen, trimmed; for example, "12 - Beers" has the
        ' hyphen at index 3, so Mid from position 5 gives " Beers" and then "Beers".
        Dim iPos As Integer = szDesc.IndexOf("-")
        If iPos > -1 Then
            szDesc = Mid(szDesc, iPos + 2)
            szDesc = Trim(szDesc)
        End If

        objitem.SetItem(ITEMTYPE_COL, 1, szType)
        objitem.SetItem(OFFSET_COL, 1, objItemData.m_lOffset)
        objitem.SetItem(DESC_COL, 1, szDesc)
        objitem.SetItem(MODIFER_DESC_COL, 1, ModifierDesc(objItemData.m_iModifier))
        ' ItemData holds the same object as the tree node's Tag, so no copy is made.
        objitem.ItemData = objItemData
        ExtendedList2.Items.Add(objitem)
    End Sub

    ''' <summary>
    ''' Moves the selected tree node into the list; headings have no tag, so selecting one only
    ''' refreshes the description.
    ''' </summary>
    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        Dim objNode As TreeNode = TreeItems.SelectedNode
        If objNode IsNot Nothing Then
            If objNode.Tag IsNot Nothing Then
                Dim objListViewItem As ListItemDataRec = objNode.Tag
                AddItem(objListViewItem)
                ' Detaching the node keeps the same link from being added twice; it remains in the
                ' cache for btnRemove_Click.
                objNode.Remove()
            End If
            Label3.Text = ConstructDesc()
        End If
    End Sub

    ''' <summary>
    ''' Builds a readable summary from the list's displayed column text: included major groups,
    ''' sales groups and PLUs in that order, joined by " AND ", then " EXCLUDING " once, followed by
    ''' the excluded categories. Every entry ends with a comma. For example, included major group
    ''' "Food" and excluded PLU "Water" give "Plus Linked To Major Group Food, EXCLUDING PLU'S
    ''' Water,".
    ''' </summary>
    Private Function ConstructDesc() As String
        Dim szDesc As String = ""
        Dim bAddAnd As Boolean = True
        Dim bAddDescription As Boolean
        Dim lRow As Long

        bAddDescription = True
        For lRow = 0 To ExtendedList2.Items.Count - 1
            ' Rows are matched by the exact type text that AddItem writes, so changing those
            ' strings changes this output.
            If ExtendedList2.ItemValue(lRow, ITEMTYPE_COL, 1) = "Major Group" And ExtendedList2.ItemValue(lRow, OPERATOR_COL, 1) = "+" Then
                If bAddDescription Then
                    szDesc = szDesc & "Plus Linked To Major Group"
                    bAddDescription = False
                End If
                szDesc = szDesc & " " & ExtendedList2.ItemValue(lRow, DESC_COL, 1) & ","
            End If
        Next

        bAddDescription = True
        For lRow = 0 To ExtendedList2.Items.Count - 1
            If ExtendedList2.ItemValue(lRow, ITEMTYPE_COL, 1) = "Sales Group" And ExtendedList2.ItemValue(lRow, OPERATOR_COL, 1) = "+" Then
                If bAddDescription Then
                    ' " AND " is written only when an earlier category produced text.
                    If szDesc.Length > 0 Then
                        szDesc = szDesc & " AND "
                    End If
                    szDesc = szDesc & "Plus Linked To Sales Group"
                    bAddDescription = False
                End If
                szDesc = szDesc & " " & ExtendedList2.ItemValue(lRow, DESC_COL, 1) & ","
            End If
        Next

        bAddDescription = True
        For lRow = 0 To ExtendedList2.Items.Count - 1
            If ExtendedList2.ItemValue(lRow, ITEMTYPE_COL, 1) = "PLU'S" And ExtendedList2.ItemValue(lRow, OPERATOR_COL, 1) = "+" Then
                If bAddDescription Then
                    If szDesc.Length > 0 Then
                        szDesc = szDesc & " AND "
                    End If
                    szDesc = szDesc & "Plu's"
                    bAddDescription = False
                End If
                szDesc = szDesc & " " & ExtendedList2.ItemValue(lRow, DESC_COL, 1) & ","
            End If
        Next

        ' With no included rows, the result is "No Items In Group" even if exclusions exist.
        If szDesc.Length = 0 Then
            szDesc = "No Items In Group"
            Return szDesc
        End If

        bAddDescription = True
        For lRow = 0 To ExtendedList2.Items.Count - 1
            If ExtendedList2.ItemValue(lRow, ITEMTYPE_COL, 1) = "Major Group" And ExtendedList2.ItemValue(lRow, OPERATOR_COL, 1) = "-" Then
                ' bAddAnd is shared by all three exclusion loops, so " EXCLUDING " is written
                ' once, before the first excluded row of any type.
                If bAddAnd Then
                    szDesc = szDesc & " EXCLUDING "
                    bAddAnd = False
                End If
                If bAddDescription Then
                    szDesc = szDesc & "Major Groups"
                    bAddDescription = False
                End If
                szDesc = szDesc & " " & ExtendedList2.ItemValue(lRow, DESC_COL, 1) & ","
            End If
        Next

        bAddDescription = True
        For lRow = 0 To ExtendedList2.Items.Count - 1
            If ExtendedList2.ItemValue(lRow, ITEMTYPE_COL, 1) = "Sales Group" And ExtendedList2.ItemValue(lRow, OPERATOR_COL, 1) = "-" Then
                If bAddAnd Then
                    szDesc = szDesc & " EXCLUDING "
                    bAddAnd = False
                End If
                If bAddDescription Then
                    szDesc = szDesc & "Sales Group"
                    bAddDescription = False
                End If
                szDesc = szDesc & " " & ExtendedList2.ItemValue(lRow, DESC_COL, 1) & ","
            End If
        Next

        bAddDescription = True
        For lRow = 0 To ExtendedList2.Items.Count - 1
            If ExtendedList2.ItemValue(lRow, ITEMTYPE_COL, 1) = "PLU'S" And ExtendedList2.ItemValue(lRow, OPERATOR_COL, 1) = "-" Then
                If bAddAnd Then
                    szDesc = szDesc & " EXCLUDING "
                    bAddAnd = False
                End If
                If bAddDescription Then
                    szDesc = szDesc & "PLU'S"
                    bAddDescription = False
                End If
                szDesc = szDesc & " " & ExtendedList2.ItemValue(lRow, DESC_COL, 1) & ","
            End If
        Next

        Return szDesc

    End Function

    Private Sub btnToggle_Click(sender As Object, e As EventArgs) Handles btnToggle.Click
        ' Flips the selected row between include and exclude. The flag lives on the shared
        ' ListItemDataRec, so the tree node keeps the new value if the row is later removed.
        Dim objItem As CustomControl.ListBoxEx.ListBoxExItem = CType(ExtendedList2.SelectedItem, CustomControl.ListBoxEx.ListBoxExItem)
        If objItem IsNot Nothing Then
            Dim objItemData As ListItemDataRec = CType(objItem.ItemData, ListItemDataRec)
            If objItemData IsNot Nothing Then
                objItemData.m_bIsExclusion = Not objItemData.m_bIsExclusion
                If objItemData.m_bIsExclusion Then
                    objItem.SetItem(OPERATOR_COL, 1, "-")
                Else
                    objItem.SetItem(OPERATOR_COL, 1, "+")
                End If
                Label3.Text = ConstructDesc()
                ExtendedList2.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected row, drops its key, and reattaches the cached tree node for the link to
    ''' its category.
    ''' </summary>
    Private Sub btnRemove_Click(sender As Object, e As EventArgs) Handles btnRemove.Click
        Dim objItem As CustomControl.ListBoxEx.ListBoxExItem = CType(ExtendedList2.SelectedItem, CustomControl.ListBoxEx.ListBoxExItem)
        If objItem IsNot Nothing Then
            Dim objItemData As ListItemDataRec = CType(objItem.ItemData, ListItemDataRec)
            If objItemData IsNot Nothing Then
                ExtendedList2.Items.Remove(objItem)
                Dim szKey As String = CInt(objItemData.m_eType) & ":" & objItemData.m_lOffset
                If m_CollItemsAdded.Contains(szKey) Then
                    m_CollItemsAdded.Remove(szKey)
                End If

                ' Rows loaded from detail records with no matching tree node have no cache entry,
                ' so nothing is returned to the tree for them.
                Dim objCache As NodeCacheRec = GetNode(objItemData.m_eType, objItemData.m_lOffset)
                If objCache IsNot Nothing Then
                    Dim iPos As Integer = 0
                    Dim objNode As TreeNode = TreeItems.Nodes(objItemData.m_eType.ToString)
                    iPos = objNode.Nodes.Count
                    ' Finds the first sibling whose index is not below the removed one's; for
                    ' example, with siblings at indexes 0, 1 and 3, a returning index 2 is
                    ' inserted at position 2. If none is found, iPos stays at Count and the node
                    ' is appended.
                    For Each objSubNode As TreeNode In objNode.Nodes
                        Dim objItem2 As ListItemDataRec = objSubNode.Tag
                        If objItem2.m_iIndex >= objItemData.m_iIndex Then
                            iPos = objSubNode.Index
                            Exit For
                        End If
                    Next
                    objNode.Nodes.Insert(iPos, objCache.m_objNode)
                End If

                Label3.Text = ConstructDesc()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes detail rows first, then the header, and evicts both cache entries for the current
    ''' offset; the result reflects only the header deletion.
    ''' </summary>
    Public Overrides Function DeleteRecord() As Boolean
        Dim bOK As Boolean
        RstAdjustmentDet.DeleteALL("AdjustMentNo = " & m_lCurrentOffset)
        bOK = RstAdjustmentHead.DeleteALL("AdjustMentNo = " & m_lCurrentOffset)
        RstAdjustmentHead.RemoveCacheRec(m_lCurrentOffset)
        RstAdjustmentDet.RemoveCacheRec(m_lCurrentOffset)

        RstAdjustmentDet.Close()
        RstAdjustmentHead.Close()
        Return bOK
    End Function

    ''' <summary>
    ''' Writes the screen under lOffset: the header is updated or created, all detail rows for that
    ''' offset are replaced, and the price level restrictions are saved. It returns True once these
    ''' steps complete.
    ''' </summary>
    Private Function SaveThisScreen(lOffset As Long) As Boolean
        ' Add/Update Header Record
        RstAdjustmentHead.Find("AdjustMentNo = " & lOffset, False)
        ' The offset field is set only on a new record; an existing header keeps its number.
        If Not RstAdjustmentHead.EOF Then
            RstAdjustmentHead.Edit()
        Else
            RstAdjustmentHead.AddNew()
            RstAdjustmentHead.SetFields("AdjustMentNo", lOffset)
        End If
        RstAdjustmentHead.SetFields("DontAddCondiments", chkDontAddCondiments.Checked)
        RstAdjustmentHead.SetFields("Description", txtDescription.Text)
        RstAdjustmentHead.SetFields("ModifierNo", comGroupModifier.SelectedItemData)
        RstAdjustmentHead.Update()
        RstAdjustmentHead.Close()

        ' The old detail rows and their cache are cleared before the current list is inserted, so
        ' removed rows do not survive.
        RstAdjustmentDet.DeleteALL("AdjustMentNo = " & lOffset)
        RstAdjustmentDet.DeleteCache(CInt(lOffset))
        RstAdjustmentDet.Close()

        ' The recordset is reopened for this offset so AddNew can be used after the earlier Close.
        RstAdjustmentDet.Find("AdjustMentNo = " & lOffset, False)
        For iIndex As Integer = 0 To ExtendedList2.Items.Count - 1
            Dim objitem As CustomControl.ListBoxEx.ListBoxExItem = CType(ExtendedList2.Items(iIndex), CustomControl.ListBoxEx.ListBoxExItem)
            If objitem IsNot Nothing Then
                Dim objItemData As ListItemDataRec = CType(objitem.ItemData, ListItemDataRec)
                If objItemData IsNot Nothing Then
                    RstAdjustmentDet.AddNew()
                    RstAdjustmentDet.SetFields("AdjustMentNo", lOffset)
                    ' LineNum follows the list's current order, starting at 1.
                    RstAdjustmentDet.SetFields("LineNum", iIndex + 1)
                    RstAdjustmentDet.SetFields("LinkType", objItemData.m_eType)
                    RstAdjustmentDet.SetFields("LinkOffset", objItemData.m_lOffset)
                    RstAdjustmentDet.SetFields("IsExclusion", objItemData.m_bIsExclusion)
                    RstAdjustmentDet.SetFields("ModifierNo", objItemData.m_iModifier)
                    RstAdjustmentDet.Update()
                End If
            End If
        Next
        RstAdjustmentDet.Close()

        ' Restrictions are stored under the adjustment restriction type with the same offset as
        ' the header.
        RstPriceLevelRestrictions.SaveList(EposDatabase.cPriceLevelRestrictionsRec.eNumRestrictionTypes.eResTypeAdjust, lOffset, lstProhibPriceLevels)

        Return True

    End Function

    Public Overrides Function SaveRecord() As Boolean
        Return SaveThisScreen(m_lCurrentOffset)
    End Function

    ''' <summary>
    ''' Fills the screen for lOffset. A missing header gives defaults and hides Delete, and each
    ''' stored detail line moves its tree node into the list.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset
        ' Keys are cleared before ConstructTree so that, on the first build, no link is held back
        ' from the tree because of a previous record.
        m_CollItemsAdded.Clear()

        Dim objModifers As New EposDatabase.cModifiers
        objModifers.InitCombo(comGroupModifier, "All Modifiers Allowed")

        ' Load Main Record
        RstAdjustmentHead.Find("AdjustMentNo = " & m_lCurrentOffset, False)
        If Not RstAdjustmentHead.EOF Then
            txtDescription.Text = RstAdjustmentHead.StringValue("Description")
            comGroupModifier.SelectedItemData = RstAdjustmentHead.IntValue("ModifierNo")
            chkDontAddCondiments.Checked = RstAdjustmentHead.BoolValue("DontAddCondiments")
        Else
            txtDescription.Text = String.Empty
            comGroupModifier.SelectedItemData = 0
            chkDontAddCondiments.Checked = True
            ' With no header, the offset is new, so there is nothing to delete yet.
            DELETEButtonVisible = False
        End If

        RstAdjustmentHead.Close()

        ExtendedList2.Items.Clear()
        RstAdjustmentDet.Find("AdjustMentNo = " & m_lCurrentOffset, False)
        ConstructTree()
        While Not RstAdjustmentDet.EOF
            ' LinkType is read as an integer and passed where the enum is expected, so it must
            ' hold one of the enum's values for a node to match.
            Dim objcache As NodeCacheRec = GetNode(RstAdjustmentDet.IntValue("LinkType"), RstAdjustmentDet.LongValue("LinkOffset"))
            If objcache IsNot Nothing Then
                ' The node's own tag object is reused and overwritten with the stored exclusion
                ' and modifier, so the list row and the node share state.
                Dim objinfo As ListItemDataRec = CType(objcache.m_objNode.Tag, ListItemDataRec)
                objinfo.m_bIsExclusion = RstAdjustmentDet.BoolValue("IsExclusion")
                objinfo.m_iModifier = RstAdjustmentDet.IntValue("ModifierNo")

                AddItem(objinfo)
                ' The node leaves the tree because its link is now listed.
                objcache.m_objNode.Remove()
            Else
                ' Links with no tree node are still shown, with index 0, and removing them later
                ' returns nothing to the tree.
                Dim objItem As New ListItemDataRec(RstAdjustmentDet.IntValue("LinkType"), RstAdjustmentDet.LongValue("LinkOffset"), RstAdjustmentDet.IntValue("ModifierNo"), RstAdjustmentDet.BoolValue("IsExclusion"), 0)
                AddItem(objItem)
            End If
            RstAdjustmentDet.MoveNext()
        End While
        RstAdjustmentDet.Close()

        RstPriceLevelRestrictions.LoadList(EposDatabase.cPriceLevelRestrictionsRec.eNumRestrictionTypes.eResTypeAdjust, m_lCurrentOffset, lstProhibPriceLevels)

        Label3.Text = ConstructDesc()
        Return True
    End Function

    ''' <summary>
    ''' Saves the current screen contents, not the stored record, under a new number entered by the
    ''' user; the prompt suggests one more than the highest existing number.
    ''' </summary>
    Private Sub frmAdjustmentGroups_OnCopyPressed(sender As Object, e As EventArgs) Handles Me.OnCopyPressed
        Dim szFieldname As String = "AdjustMentNo"
        Dim lCopyTo As Long = 0
        Dim frmChild As New frmEntry("Copy To", 0, 12, False, False, String.Empty)
        Dim lMax As Long = RstAdjustmentHead.MaxNo(szFieldname, "") + 1
        frmChild.SetValue(lMax.ToString())
        frmChild.ShowDialog()
        If frmChild.DialogResult = Windows.Forms.DialogResult.OK Then
            lCopyTo = frmChild.ReturnLong
        End If
        frmChild.Dispose()
        frmChild = Nothing

        ' A cancelled prompt leaves lCopyTo at 0, so it exits here along with non-positive
        ' entries.
        If lCopyTo <= 0 Then
            Exit Sub
        End If

        If lCopyTo = m_lCurrentOffset Then
            ShowError("Error", "Cannot Copy To The Same Offset")
            Exit Sub
        End If
        ' Check Not Found
        Dim bDoCopy As Boolean = False
        ' The copy goes ahead only when the query opens and returns no row; in every other case
        ' the "already exists" message is shown.
        If RstAdjustmentHead.Open("Select * From " & RstAdjustmentHead.TableName & " Where " & szFieldname & "=" & lCopyTo, False) Then
            If RstAdjustmentHead.EOF Then
                ' OK
                bDoCopy = True
            End If
        End If
        RstAdjustmentHead.Close()

        If bDoCopy Then
            SaveThisScreen(lCopyTo)
        Else
            ShowError("Error", "Offset Already Exists")
        End If
    End Sub

    Private Sub frmCID_OnDeletePressed(sender As Object, e As EventArgs) Handles Me.OnDeletePressed
        DeleteRecord()
    End Sub

    Private Sub frmAdjustmentGroups_OnOKPressed(sender As Object, e As ProgramOKEventArgs) Handles Me.OnOKPressed
        SaveRecord()
    End Sub

    ''' <summary>
    ''' Lets the user pick a modifier for the selected row from an enquiry list that also has a 0
    ''' entry labelled as the default.
    ''' </summary>
    Private Sub btnSetModifier_Click(sender As Object, e As EventArgs) Handles btnSetModifier.Click
        Dim objItem As CustomControl.ListBoxEx.ListBoxExItem = CType(ExtendedList2.SelectedItem, CustomControl.ListBoxEx.ListBoxExItem)
        If objItem IsNot Nothing Then
            Dim objItemData As ListItemDataRec = CType(objItem.ItemData, ListItemDataRec)
            If objItemData IsNot Nothing Then
                ' The extra option carries 0 as its ItemData, which ModifierDesc shows as "Default
                ' Modifier".
                Dim objOptions As New ArrayList
                Dim objoptions_item As New CustomControl.RoundedListview.RoundedListViewItem
                objoptions_item.SetItem(1, 1, 0)
                objoptions_item.SetItem(2, 1, EposDatabase.cUsrTxt.Txt("Default Modifier"))
                objoptions_item.ItemData = 0
                objOptions.Add(objoptions_item)

                Dim objChild As New frmEnquiry(frmEnquiry.eEnquiryType.eModifiers, mainModule.gblOptions.cThisECR, objItemData.m_iModifier, 0, False, False, objOptions)
                objChild.AutoCloseTimeOut = EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds
                objChild.ShowDialog(Me)
                If objChild.DialogResult = Windows.Forms.DialogResult.OK Then
                    ' If the selected offset cannot be converted to an integer, the modifier falls
                    ' back to 0, the default.
                    Try
                        objItemData.m_iModifier = CInt(objChild.SelectedOffset)
                    Catch ex As Exception
                        objItemData.m_iModifier = 0
                    End Try


                    objItem.SetItem(MODIFER_DESC_COL, 1, ModifierDesc(objItemData.m_iModifier))
                    ExtendedList2.Refresh()
                End If
                objChild.Dispose()
                objChild = Nothing
            End If
        End If
    End Sub
End Class
