' Keeps two three-level tree views of room charge code mappings on this form, one for item
' mappings and one for media mappings, with a POS charge code node at the top, seating area nodes
' beneath it and shift number nodes beneath those. Every node's Tag carries a cTreeNodeData
' holding its level, code type, the three numbers and the mapped code. An add walks up from the
' selected node to collect those numbers and a mapping, opens the edit dialog with a prefilled
' record, and on OK passes the returned record to UpdateTree, which finds or creates the matching
' second and third level nodes. A delete asks for confirmation, then removes nodes.
Imports EposDatabase

Partial Public Class frmRoomSiteIDS
    Inherits frmProgramBase

    ''' <summary>
    ''' Payload stored in each tree node's Tag; the code here reads every node's Tag as this type,
    ''' so each node in these trees has to carry one.
    ''' </summary>
    Private Class cTreeNodeData

        ''' <summary>
        ''' Marks a node's depth: eItem nodes are at the top level, eSeatingArea nodes beneath them
        ''' and eShiftNo nodes beneath those.
        ''' </summary>
        Public enum enumNodeType
            eItem
            eSeatingArea
            eShiftNo
        End Enum

        Public m_eNodeType As enumNodeType
        Public m_eCodeType As cRoomChargeCodeMappings.enumCodeType
        Dim m_lPosChargeCode As Long
        Dim m_lSeatingArea As Long
        Dim m_lShiftNo As Long
        Dim m_szMapping As String = ""

        ''' <summary>
        ''' Returns the number that identifies the node at its own level. For example, a seating
        ''' area node with charge code 12, area 3 and shift 0 returns 3. It is used for matching in
        ''' UpdateTree and for collecting values in ClickTreeAddNew.
        ''' </summary>
        ReadOnly Property Offset() As Long
            Get
                Select Case m_eNodeType
                    Case enumNodeType.eItem
                        Return m_lPosChargeCode
                    Case enumNodeType.eSeatingArea
                        Return m_lSeatingArea
                    Case enumNodeType.eShiftNo
                        Return m_lShiftNo
                    Case Else
                        Return 0
                End Select
            End Get
        End Property

        Property Mapping() As String
            Get
                ' The null guard lets callers test Length even when the constructor was given
                ' Nothing.
                If m_szMapping Is Nothing Then Return String.Empty
                Return m_szMapping
            End Get
            Set(ByVal value As String)
                m_szMapping = value
            End Set
        End Property

        ''' <summary>
        ''' Joins code type, node type and the three numbers with colons. For example, a seating
        ''' area node (node type 1) with charge code 12, area 3 and shift 0 gives the code type
        ''' followed by ":1:12:3:0".
        ''' </summary>
        Function Key() As String
            Return CInt(m_eCodeType) & ":" & CInt(m_eNodeType) & ":" & m_lPosChargeCode & ":" & m_lSeatingArea & ":" & m_lShiftNo
        End Function

        ReadOnly Property ShiftNo() As Long
            Get
                Return m_lShiftNo
            End Get
        End Property

        ReadOnly Property SeatingArea() As Long
            Get
                Return m_lSeatingArea
            End Get
        End Property

        ReadOnly Property PosChargeCode() As Long
            Get
                Return m_lPosChargeCode
            End Get
        End Property

        Sub New(ByVal eCodeType As cRoomChargeCodeMappings.enumCodeType, ByVal eNodeType As enumNodeType, ByVal lPosChargeCode As Long, ByVal lSeatingArea As Long, ByVal lShiftNo As Long, ByVal szMapping As String)
            m_eCodeType = eCodeType
            m_eNodeType = eNodeType
            m_lPosChargeCode = lPosChargeCode
            m_lSeatingArea = lSeatingArea
            m_lShiftNo = lShiftNo
            m_szMapping = szMapping
        End Sub

    End Class


    ''' <summary>
    ''' Finds the item node whose charge code matches the record, then the seating area child under
    ''' it, then the shift grandchild under that. It then creates or overwrites the level 2 node
    ''' and, for a nonzero seating area, the level 3 node. Top-level item nodes are never created
    ''' here, so a record whose charge code has no item node changes nothing.
    ''' </summary>
    Private Sub UpdateTree(ByVal treeItemMappings As CustomControl.TriStateTreeViewEx, ByVal objRec As cRoomChargeCodeMappingsRec)

        'add item to tree
        Dim objNodeCol As TreeNodeCollection = treeItemMappings.Nodes
        Dim objTreeData As cTreeNodeData

        Dim objLvl1Node As TreeNode = Nothing
        Dim objLvl2Node As TreeNode = Nothing
        Dim objLvl3Node As TreeNode = Nothing

        For Each objNode As TreeNode In objNodeCol
            objTreeData = objNode.Tag
            ' Type and Offset are both checked because Offset is only the number for the node's
            ' own level.
            If objTreeData.m_eNodeType = cTreeNodeData.enumNodeType.eItem AndAlso objTreeData.Offset = objRec.m_lPoSChargeCode Then
                objLvl1Node = objNode

                For Each objLvl2 As TreeNode In objNode.Nodes
                    objTreeData = objLvl2.Tag
                    If objTreeData.m_eNodeType = cTreeNodeData.enumNodeType.eSeatingArea AndAlso objTreeData.Offset = objRec.m_lSeatingArea Then
                        objLvl2Node = objLvl2

                        'check for existing child node
                        For Each objLvl3 As TreeNode In objLvl2.Nodes
                            objTreeData = objLvl3.Tag
                            ' Shift nodes are searched only under the seating area node that
                            ' matched, so the same shift number under another area is not picked
                            ' up.
                            If objTreeData.m_eNodeType = cTreeNodeData.enumNodeType.eShiftNo AndAlso objTreeData.Offset = objRec.m_lShiftNumber Then
                                objLvl3Node = objLvl3
                            End If
                        Next

                    End If
                Next

            End If

        Next

        ' Without an existing item node there is nowhere to attach the record, so the tree is left
        ' as it is.
        If objLvl1Node IsNot Nothing Then

            Dim objParentData As cTreeNodeData = CType(objLvl1Node.Tag, cTreeNodeData)

            'Level 2
            Dim objLevel2 As New cRoomChargeCodeMappings.cPosSeatingArea
            objLevel2.m_lPosSeatingArea = objRec.m_lSeatingArea
            objLevel2.m_szMapping = objRec.MappedChargeCode
            objLevel2.m_eType = objRec.m_eCodeType
            objLevel2.m_lSiteID = objRec.m_lSiteID

            ' Seating area nodes carry shift 0, so Offset and the walk in ClickTreeAddNew read no
            ' shift from this level.
            Dim objData As New cTreeNodeData(objRec.m_eCodeType, cTreeNodeData.enumNodeType.eSeatingArea, objParentData.Offset, objRec.m_lSeatingArea, 0, objRec.MappedChargeCode)
            If objLvl2Node Is Nothing Then
                ' The new node is kept so that a level 3 node can be added under it below.
                objLvl2Node = treeItemMappings.AddTreeNode(objLvl1Node.Nodes, objLevel2.NodeDescription, 0, 0, CType(objData, Object))
            Else
                ' An existing node is updated in place, so its shift children stay attached.
                objLvl2Node.Text = objLevel2.NodeDescription
                objLvl2Node.Tag = objData
            End If

            ' Seating area 0 maps the item as a whole, so no shift node is written. For example,
            ' charge 12, area 0, shift 4 only updates the area 0 node under item 12.
            If objRec.m_lSeatingArea > 0 Then
                'Level 3
                Dim objLevel3 As New cRoomChargeCodeMappings.cPosShiftNumbers
                objLevel3.m_lPosShiftNo = objRec.m_lShiftNumber
                objLevel3.m_szMapping = objRec.MappedChargeCode
                objLevel3.m_lSiteID = objRec.m_lSiteID
                objLevel3.m_eType = objRec.m_eCodeType
                objData = New cTreeNodeData(objRec.m_eCodeType, cTreeNodeData.enumNodeType.eShiftNo, objParentData.Offset, objRec.m_lSeatingArea, objRec.m_lShiftNumber, objRec.MappedChargeCode)
                If objLvl3Node Is Nothing Then
                    objLvl3Node = treeItemMappings.AddTreeNode(objLvl2Node.Nodes, objLevel3.NodeDescription, 0, 0, CType(objData, Object))
                Else
                    objLvl3Node.Text = objLevel3.NodeDescription
                    objLvl3Node.Tag = objData
                End If
            End If

        End If

    End Sub


    Private Sub btnAddItemMapping_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddItemMapping.Click

        ClickTreeAddNew(treeItemMappings, cRoomChargeCodeMappings.enumCodeType.eItemMapping)

    End Sub


    ''' <summary>
    ''' Builds a new mapping record from the selected node and its ancestors, lets the user edit it
    ''' in a dialog, and writes the result back into the tree.
    ''' </summary>
    Private Sub ClickTreeAddNew(ByVal treeControl As CustomControl.TriStateTreeViewEx, ByVal eCodeType As cRoomChargeCodeMappings.enumCodeType)
        If treeControl.SelectedNode Is Nothing Then
            ShowError("Error", "Select A Item From The Tree")
            Exit Sub
        End If

        Dim objShiftNumbers As cListHandler.cGetListItem() = m_objShiftNumbersList.GetList(1, 2)
        Dim objLevel1Node As TreeNode = treeControl.SelectedNode.Parent
        Dim objSelectedNode As TreeNode = treeControl.SelectedNode

        Dim objData As cTreeNodeData
        Dim objArray As New ArrayList
        Dim objNode As TreeNode = treeControl.SelectedNode
        Dim lPoSChargeCode As Long
        Dim lSeatingArea As Long
        Dim lShiftNo As Long
        Dim szMapping As String = ""
        Dim objRec As cRoomChargeCodeMappingsRec

        If objNode IsNot Nothing Then
            ' Each level sets only its own number, so selecting shift 2 under area 3 under item 12
            ' yields 12, 3, 2. Selecting the item node leaves area and shift at 0. The mapping
            ' comes from the first node going upward whose mapping is not empty.
            Do While objNode IsNot Nothing
                objData = CType(objNode.Tag, cTreeNodeData)
                If szMapping.Length = 0 Then szMapping = objData.Mapping
                Select Case objData.m_eNodeType
                    Case cTreeNodeData.enumNodeType.eItem
                        lPoSChargeCode = objData.Offset
                    Case cTreeNodeData.enumNodeType.eSeatingArea
                        lSeatingArea = objData.Offset
                    Case cTreeNodeData.enumNodeType.eShiftNo
                        lShiftNo = objData.Offset
                End Select

                objArray.Add(objData)
                objNode = objNode.Parent
            Loop

            If objSelectedNode IsNot Nothing AndAlso objSelectedNode.Tag IsNot Nothing AndAlso TypeOf objSelectedNode.Tag Is cTreeNodeData Then
                objData = CType(objSelectedNode.Tag, cTreeNodeData)

                ' When an item node is selected, its first child with seating area 0 becomes the
                ' node handed to the dialog, and that child's mapping replaces the one gathered so
                ' far. If there is no such child, the item node is used.
                If objData.m_eNodeType = cTreeNodeData.enumNodeType.eItem AndAlso objSelectedNode.Nodes IsNot Nothing Then
                    Dim objNode2 As TreeNode

                    'for mapping level 1 find the 0 seating area code to duplicate in sub node 0 (shift 0)
                    For Each objNode2 In objSelectedNode.Nodes
                        Dim objSubNode As cTreeNodeData = CType(objNode2.Tag, cTreeNodeData)
                        If objSubNode.SeatingArea = 0 Then
                            objSelectedNode = objNode2
                            objData = CType(objSelectedNode.Tag, cTreeNodeData)
                            szMapping = objData.Mapping
                            Exit For
                        End If
                    Next
                End If

                If objData IsNot Nothing Then
                    objRec = New cRoomChargeCodeMappingsRec
                    objRec.m_lPoSChargeCode = lPoSChargeCode
                    objRec.m_lSeatingArea = lSeatingArea
                    objRec.m_lShiftNumber = lShiftNo
                    objRec.MappedChargeCode = szMapping
                    objRec.m_eCodeType = eCodeType
                    ' The record is tied to the site currently shown on the form.
                    objRec.m_lSiteID = m_lCurrentOffset
                    Dim objListPMSItems() As cListHandler.cGetListItem = Nothing
                    ' Only item and media code types get a PMS list. Any other code type passes
                    ' Nothing to the dialog.
                    Select Case True
                        Case eCodeType = cRoomChargeCodeMappings.enumCodeType.eItemMapping
                            objListPMSItems = m_objPMSItemList.GetList(1, 2)
                        Case eCodeType = cRoomChargeCodeMappings.enumCodeType.eMediaMapping
                            objListPMSItems = m_objPMSMediaList.GetList(1, 2)
                    End Select
                    Dim frmMedia As New frmRoomChargeCodeMappingsEdit(True, m_lCurrentOffset, objRec, objSelectedNode, treeControl, objShiftNumbers, objListPMSItems)
                    frmMedia.ShowDialog(Me)
                    ' Only an OK result changes the tree, and it uses the record returned by the
                    ' dialog rather than the one passed in.
                    If frmMedia.DialogResult = Windows.Forms.DialogResult.OK Then
                        objRec = frmMedia.Record
                        UpdateTree(treeControl, objRec)
                    End If
                    frmMedia.Dispose()
                    frmMedia = Nothing
                End If

            End If
        End If
        ' Focus goes back to the tree on every path, including the no-selection error.
        treeControl.Focus()
    End Sub


    ''' <summary>
    ''' Asks for confirmation and then deletes from the selected node: an item node loses all its
    ''' children and grandchildren but stays in the tree, while any other node is removed together
    ''' with its subtree.
    ''' </summary>
    Private Sub DeleteTreeNode(ByVal treeControl As CustomControl.TriStateTreeViewEx)
        If treeControl.SelectedNode Is Nothing Then
            ShowError("Error", "Select A Item From The Tree")
        Else
            Dim objNode As TreeNode = treeControl.SelectedNode
            Dim objData As cTreeNodeData = CType(objNode.Tag, cTreeNodeData)

            Dim objMsg As New frmMsgBox("Delete", "Are you sure you want to delete this node")
            objMsg.initYesNo()
            ' When the timeout expires, the dialog selects button 2, which is not the button that
            ' triggers deletion below, so an unanswered prompt deletes nothing.
            objMsg.SetAutoCloseTimeOut(EposDatabase.cGlobalOptions.GetOption.DialogTimeoutSeconds, frmPopupBase.eButtonSelected.eButton2)
            objMsg.ShowDialog(Me)
            If objMsg.ButtonSelected = frmPopupBase.eButtonSelected.eButton1 Then
                If objData.m_eNodeType = cTreeNodeData.enumNodeType.eItem Then
                    ' Descendants are gathered into a list first and removed afterwards, so the
                    ' Nodes collections are not changed while they are being enumerated.
                    Dim objArray As New ArrayList
                    If objNode.Nodes IsNot Nothing Then
                        For Each objNde As TreeNode In objNode.Nodes
                            objArray.Add(objNde)
                            For Each objNde2 As TreeNode In objNde.Nodes
                                objArray.Add(objNde2)
                            Next
                        Next
                    End If
                    For Each i As TreeNode In objArray
                        i.Remove()
                    Next
                Else
                    ' TreeNode.Remove also takes the node's children with it, so deleting a
                    ' seating area drops its shift nodes.
                    objNode.Remove()
                End If
            End If
            objMsg.Dispose()
            objMsg = Nothing
        End If

        treeControl.Focus()
    End Sub

    Private Sub btnAddMediaMapping_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddMediaMapping.Click

        ClickTreeAddNew(treeMediaMappings, cRoomChargeCodeMappings.enumCodeType.eMediaMapping)

    End Sub


    ''' <summary>
    ''' The tree that was double-clicked is taken from sender, so this path behaves the same as the
    ''' add button for item mappings.
    ''' </summary>
    Private Sub treeItemMappings_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles treeItemMappings.DoubleClick

        ClickTreeAddNew(CType(sender, CustomControl.TriStateTreeViewEx), cRoomChargeCodeMappings.enumCodeType.eItemMapping)

    End Sub

    Private Sub treeMediaMappings_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles treeMediaMappings.DoubleClick

        ClickTreeAddNew(CType(sender, CustomControl.TriStateTreeViewEx), cRoomChargeCodeMappings.enumCodeType.eMediaMapping)

    End Sub

    Private Sub btnDeleteItemMapping_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteItemMapping.Click

        DeleteTreeNode(treeItemMappings)

    End Sub

    ''' <summary>
    ''' Deletes from the media mapping tree, following the same rules as the item delete.
    ''' </summary>
    Private Sub btnDeleteMadiaMapping_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteMadiaMapping.Click

        DeleteTreeNode(treeMediaMappings)

    End Sub

End Class
