' Lets the user set or clear one tax group for one seating area on many items of a single link
' category at once, editing the caller's link tree in place. The constructor reads the category
' from the Tag of the node passed in, builds a checkbox tree of that category's items, and fills
' the seating area and tax group combos. When OK is pressed, each checked item is matched against
' the caller's tree through the two GetTreeNode overloads, which walk the header, item and seating
' area levels in turn. Matching link nodes are then updated or removed, and missing ones are
' added.
Imports EposDatabase
Imports CustomControl

Partial Public Class frmTaxGroupLinksBulkAdd
    Inherits frmProgramBase

    ''' <summary>
    ''' Set once in the constructor; False means no seating areas were loaded, so neither combo was
    ''' given a selection.
    ''' </summary>
    Public ReadOnly Property AnyAreasValid() As Boolean
        Get
            Return m_bAnyAreasValid
        End Get
    End Property

    Public Sub New(ByVal objTreeControl As TriStateTreeViewEx, ByVal objNode As TreeNode)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_bDoesNotBroadcast = True

        Dim objTaxGroupsHeader As New cTaxGroupsHeader
        ' The OK handler treats any selected tax group value below 1 as a request to remove
        ' existing links rather than to set them.
        objTaxGroupsHeader.InitCombo(comTaxGroup, "<NO LINK>")

        m_objTreeControl = objTreeControl
        m_objNode = objNode
        ' The node's Tag must hold a cTaxGroupsLinksTreeRec; only its link type is used here, to
        ' choose which category tree is built.
        m_objTreeData = CType(m_objNode.Tag, cTaxGroupLinks.cTaxGroupsLinksTreeRec)
        Dim sSeatingAreaDescription As String = String.Empty

        treeTaxGroupLinks.Nodes.Clear()
        ' Each branch adds one header node and then the category's items beneath it; m_objTreeNode
        ' keeps that header because OK only inspects its direct children.
        Select Case m_objTreeData.m_eLinkType
            Case cTaxGroupLinks.eLinkType.re_System
                m_objTreeNode = treeTaxGroupLinks.AddTreeNode(treeTaxGroupLinks.Nodes, "System", 0, CheckBoxState.Unchecked, New cTaxGroupLinks.cTaxGroupsLinksTreeRec(cTaxGroupLinks.cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.ltn_HEADER, cTaxGroupLinks.eLinkType.re_System, -1, -1, -1, -1))
                ' System has a single fixed item whose item offset is 0 (the last constructor
                ' argument), so it pairs with the System item of offset 0 in the caller's tree.
                treeTaxGroupLinks.AddTreeNode(m_objTreeNode.Nodes, "0: Default", 0, CheckBoxState.Unchecked, New cTaxGroupLinks.cTaxGroupsLinksTreeRec(cTaxGroupLinks.cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.ltn_ITEM, cTaxGroupLinks.eLinkType.re_System, -1, -1, 0, 0))

            Case cTaxGroupLinks.eLinkType.re_PLUTaxCodes
                m_objTreeNode = treeTaxGroupLinks.AddTreeNode(treeTaxGroupLinks.Nodes, "PLU Tax Code", 0, CheckBoxState.Unchecked, New cTaxGroupLinks.cTaxGroupsLinksTreeRec(cTaxGroupLinks.cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.ltn_HEADER, cTaxGroupLinks.eLinkType.re_PLUTaxCodes, -1, -1, -1, -1))
                Dim objTaxRates As New cTaxRates
                objTaxRates.InitTree(treeTaxGroupLinks, m_objTreeNode.Nodes, CheckBoxState.Unchecked)

            Case cTaxGroupLinks.eLinkType.re_MajorGroup
                m_objTreeNode = treeTaxGroupLinks.AddTreeNode(treeTaxGroupLinks.Nodes, "Major Groups", 0, CheckBoxState.Unchecked, New cTaxGroupLinks.cTaxGroupsLinksTreeRec(cTaxGroupLinks.cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.ltn_HEADER, cTaxGroupLinks.eLinkType.re_MajorGroup, -1, -1, -1, -1))
                Dim objMajorGroups As New cMajorGroups
                objMajorGroups.InitTree(treeTaxGroupLinks, m_objTreeNode.Nodes, CheckBoxState.Unchecked)

            Case cTaxGroupLinks.eLinkType.re_SalesGroup
                m_objTreeNode = treeTaxGroupLinks.AddTreeNode(treeTaxGroupLinks.Nodes, "Sales Groups", 0, CheckBoxState.Unchecked, New cTaxGroupLinks.cTaxGroupsLinksTreeRec(cTaxGroupLinks.cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.ltn_HEADER, cTaxGroupLinks.eLinkType.re_SalesGroup, -1, -1, -1, -1))
                Dim objSalesGroups As New cSalesGroups
                objSalesGroups.InitTree(treeTaxGroupLinks, m_objTreeNode.Nodes, CheckBoxState.Unchecked)

            Case cTaxGroupLinks.eLinkType.re_PLU
                m_objTreeNode = treeTaxGroupLinks.AddTreeNode(treeTaxGroupLinks.Nodes, "PLU", 0, CheckBoxState.Unchecked, New cTaxGroupLinks.cTaxGroupsLinksTreeRec(cTaxGroupLinks.cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.ltn_HEADER, cTaxGroupLinks.eLinkType.re_PLU, -1, -1, -1, -1))
                Dim objPLUs As New cPlu
                objPLUs.InitTree(treeTaxGroupLinks, m_objTreeNode.Nodes, CheckBoxState.Unchecked)

        End Select

        Dim objSeatingAreas As New cSeatingAreas
        Dim objItem As ComboBoxExItem
        comSeatingArea.Items.Clear()
        ' One column, 400 wide, holding the area description.
        comSeatingArea.AddCol(1, 400)
        If objSeatingAreas.Find("", True) Then
            Do While Not objSeatingAreas.EOF
                Dim lAreaNo As Long = CLng(objSeatingAreas.Fields("AreaNo"))
                objItem = New CustomControl.ComboBoxExItem
                objItem.SetItem(1, objSeatingAreas.Fields("Description"))
                ' AreaNo is kept as ItemData; it becomes the seating area stored on link nodes and
                ' is what GetTreeNode matches on.
                objItem.ItemData = lAreaNo
                comSeatingArea.Items.Add(objItem)
                objSeatingAreas.MoveNext()
            Loop
        End If
        objSeatingAreas.Close()

        If comSeatingArea.Items.Count > 0 Then
            m_bAnyAreasValid = True
        Else
            m_bAnyAreasValid = False
        End If

        ' With no areas, both combos stay unselected.
        If m_bAnyAreasValid Then
            comSeatingArea.SelectedIndex = 0
            comTaxGroup.SelectedIndex = 0
        End If

    End Sub

    Private m_objNode As TreeNode
    Private m_objTreeControl As TriStateTreeViewEx
    Private m_objTreeData As cTaxGroupLinks.cTaxGroupsLinksTreeRec
    Private m_bAnyAreasValid As Boolean

    Private m_objTreeNode As TreeNode

    ''' <summary>
    ''' For each checked item, looks for its link under the chosen area in the caller's tree. For
    ''' example, area 3, tax group 2 and checked Major Group offset 5: an existing area-3 link under
    ''' item 5 gets tax group 2 and new text; if none exists, a new blue area-3 link is added under
    ''' item 5.
    ''' </summary>
    Private Sub frmTaxGroupLinksAdd_OnOKPressed(ByVal sender As Object, ByVal e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
        Dim colTasksToDo As New ArrayList

        ' A selected area number of 0 or less leaves the caller's tree unchanged.
        If cUtilities.ObjectToLong(comSeatingArea.SelectedItemData) > 0 Then

            For Each objThisNode As TreeNode In m_objTreeNode.Nodes
                If treeTaxGroupLinks.GetTreeNodeState(objThisNode) = CheckBoxState.Checked Then
                    Dim objTreeRec As cTaxGroupLinks.cTaxGroupsLinksTreeRec = CType(objThisNode.Tag, cTaxGroupLinks.cTaxGroupsLinksTreeRec)

                    ' The checked node's own link type and item offset locate the same item in the
                    ' caller's tree, and the selected area picks its link node.
                    Dim objFindNode As TreeNode = GetTreeNode(objTreeRec.m_eLinkType, objTreeRec.m_lItemOffset, CLng(comSeatingArea.SelectedItemData))

                    If Not objFindNode Is Nothing Then
                        ' A tax group below 1 queues the existing link for removal; any other
                        ' value is written onto the link record in place, and its text is
                        ' refreshed.
                        If cUtilities.ObjectToLong(comTaxGroup.SelectedItemData) < 1 Then
                            colTasksToDo.Add(objFindNode)
                        Else
                            Dim objLinkTreeRec As cTaxGroupLinks.cTaxGroupsLinksTreeRec = CType(objFindNode.Tag, cTaxGroupLinks.cTaxGroupsLinksTreeRec)
                            objLinkTreeRec.m_lSeatingArea = CLng(comSeatingArea.SelectedItemData)
                            objLinkTreeRec.m_lTaxGroup = CLng(comTaxGroup.SelectedItemData)
                            objFindNode.Text = objLinkTreeRec.NodeText
                        End If
                    Else
                        ' No link exists for this area yet, so the item node itself is found and a
                        ' new link is hung under it; with a tax group below 1 there is nothing to
                        ' remove, so nothing happens.
                        objFindNode = GetTreeNode(objTreeRec.m_eLinkType, objTreeRec.m_lItemOffset)
                        If Not objFindNode Is Nothing AndAlso cUtilities.ObjectToLong(comTaxGroup.SelectedItemData) >= 1 Then
                            Dim objLinkTreeRec As New cTaxGroupLinks.cTaxGroupsLinksTreeRec(cTaxGroupLinks.cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.ltn_TAXGROUP, objTreeRec.m_eLinkType, -1, CLng(comSeatingArea.SelectedItemData), CLng(comTaxGroup.SelectedItemData), objTreeRec.m_lItemOffset)
                            ' The new link node has no checkbox and is drawn blue; its record
                            ' carries the area, the tax group and the item offset.
                            m_objTreeControl.AddTreeNode(objFindNode.Nodes, objLinkTreeRec.NodeText, 0, CheckBoxState.None, objLinkTreeRec).ForeColor = Drawing.Color.Blue
                        End If
                    End If
                End If
            Next

            ' Queued removals are applied only after every checked item has been handled.
            For Each objTidyUpNode As TreeNode In colTasksToDo
                objTidyUpNode.Remove()
            Next

        End If

    End Sub

    ''' <summary>
    ''' Walks the caller's top-level headers with a matching link type and returns the first child
    ''' whose item offset equals lTypeOffset, or Nothing.
    ''' </summary>
    Private Function GetTreeNode(ByVal eLineType As cTaxGroupLinks.eLinkType, ByVal lTypeOffset As Long) As TreeNode

        For Each objNode As TreeNode In m_objTreeControl.Nodes
            If CType(objNode.Tag, cTaxGroupLinks.cTaxGroupsLinksTreeRec).m_eLinkType = eLineType Then
                For Each objChild As TreeNode In objNode.Nodes
                    If CType(objChild.Tag, cTaxGroupLinks.cTaxGroupsLinksTreeRec).m_lItemOffset = lTypeOffset Then
                        Return objChild
                    End If
                Next
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Like the two-argument overload but goes one level deeper, returning the first link node
    ''' under the matched item whose seating area equals the third argument.
    ''' </summary>
    Private Function GetTreeNode(ByVal eLineType As cTaxGroupLinks.eLinkType, ByVal lTypeOffset As Long, ByVal lItemOffset As Long) As TreeNode

        For Each objNode As TreeNode In m_objTreeControl.Nodes
            If CType(objNode.Tag, cTaxGroupLinks.cTaxGroupsLinksTreeRec).m_eLinkType = eLineType Then
                For Each objChild As TreeNode In objNode.Nodes
                    If CType(objChild.Tag, cTaxGroupLinks.cTaxGroupsLinksTreeRec).m_lItemOffset = lTypeOffset Then
                        For Each objSubChild As TreeNode In objChild.Nodes
                            If CType(objSubChild.Tag, cTaxGroupLinks.cTaxGroupsLinksTreeRec).m_lSeatingArea = lItemOffset Then
                                Return objSubChild
                            End If
                        Next
                        ' Only the first item with a matching offset under a header is searched;
                        ' the outer loop still goes on to any later header of the same link type.
                        Exit For
                    End If
                Next
            End If
        Next

        ' Reached when no header, item or seating area matched.
        Return Nothing

    End Function


End Class
