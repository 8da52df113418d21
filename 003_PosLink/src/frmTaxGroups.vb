' Edits one tax group, which has a header row holding its description and detail rows that each
' place a tax rate into one of four ordered taxable subtotals with an add-on or non-add flag. The
' constructor builds five fixed top-level tree nodes. LoadRecord hangs the group's detail rows
' under the subtotal nodes and every other tax rate under the unassigned node. The move and toggle
' buttons rearrange or flag rate nodes in the tree only. SaveRecord then turns the tree back into
' detail rows, using each node's parent index and child index as its ordering.
Option Explicit On
Option Strict On

Imports EposDatabase
Imports CustomControl.TriStateTreeViewEx
Imports PosLink.frmProgramBase

Public Class frmTaxGroups
    Inherits frmProgramBase

    Private m_rstTaxGroupsHeader As cTaxGroupsHeader = New cTaxGroupsHeader
    Private m_rstTaxGroupsDetail As cTaxGroupsDetail = New cTaxGroupsDetail
    ''' <summary>
    ''' Keys are TaxNo strings of rates placed under a subtotal in LoadRecord, so that its second
    ''' pass does not list those rates again under the unassigned node.
    ''' </summary>
    Private m_CollLoadedRates As cCollection = New cCollection

    ''' <summary>
    ''' These top-level nodes are created in index order 0 to 4, and SaveRecord writes a child's
    ''' parent index as TaxOrder, so the unassigned node (index 0) is never stored.
    ''' </summary>
    Private m_objTreeNode_Unassigned As TreeNode
    Private m_objTreeNode_TaxOrder1 As TreeNode
    Private m_objTreeNode_TaxOrder2 As TreeNode
    Private m_objTreeNode_TaxOrder3 As TreeNode
    Private m_objTreeNode_TaxOrder4 As TreeNode

    ''' <summary>
    ''' Display text for column 1; the Boolean kept in the same column's data is what SaveRecord
    ''' writes as AddOn.
    ''' </summary>
    Private Const NONADD_TAX_STRING As String = "Non Add Tax"
    Private Const ADD_TAX_STRING As String = "Add On Tax"

    Private Const COL_STARTPOS As Integer = 300

    ''' <summary>
    ''' Stored as ItemData in each rate node's tag: m_lID is the detail row ID, or -1 for a rate
    ''' that has no row in this group yet, and m_lTaxNo is the tax rate number.
    ''' </summary>
    Private Class cTreeData
        Public m_lID As Long
        Public m_lTaxNo As Long
        Public Sub New(ByVal lID As Long, ByVal lTaxNo As Long)
            Me.m_lID = lID
            Me.m_lTaxNo = lTaxNo
        End Sub
    End Class

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        treeTaxRules.AddCol(New TriStateTreeCol(1, COL_STARTPOS, True))
        treeTaxRules.ColStartPosition = COL_STARTPOS

        ' The order of these calls fixes the node indices: unassigned is 0 and subtotals 1 to 4
        ' get indices 1 to 4, matching the TaxOrder values read in LoadRecord.
        m_objTreeNode_Unassigned = treeTaxRules.AddTreeNode(treeTaxRules.Nodes, "Unassigned Tax Rates", 0, CustomControl.CheckBoxState.Unchecked, Nothing)
        m_objTreeNode_TaxOrder1 = treeTaxRules.AddTreeNode(treeTaxRules.Nodes, "Taxable SubTotal 1", 0, CustomControl.CheckBoxState.Unchecked, Nothing)
        m_objTreeNode_TaxOrder2 = treeTaxRules.AddTreeNode(treeTaxRules.Nodes, "Taxable SubTotal 2", 0, CustomControl.CheckBoxState.Unchecked, Nothing)
        m_objTreeNode_TaxOrder3 = treeTaxRules.AddTreeNode(treeTaxRules.Nodes, "Taxable SubTotal 3", 0, CustomControl.CheckBoxState.Unchecked, Nothing)
        m_objTreeNode_TaxOrder4 = treeTaxRules.AddTreeNode(treeTaxRules.Nodes, "Taxable SubTotal 4", 0, CustomControl.CheckBoxState.Unchecked, Nothing)


        treeTaxRules.ExpandAll()
    End Sub

    ''' <summary>
    ''' Removes the header and every detail row of the current group. The result reflects only the
    ''' detail delete, and both cache entries are dropped afterwards.
    ''' </summary>
    Public Overrides Function DeleteRecord() As Boolean

        m_rstTaxGroupsHeader.DeleteALL("TaxGroupNo = " & m_lCurrentOffset)

        DeleteRecord = m_rstTaxGroupsDetail.DeleteALL("TaxGroupNo = " & m_lCurrentOffset)

        m_rstTaxGroupsHeader.RemoveCacheRec(CStr(Me.m_lCurrentOffset))
        m_rstTaxGroupsDetail.RemoveCacheRec(CStr(Me.m_lCurrentOffset))

    End Function

    Public Overrides Function SaveRecord() As Boolean
        Dim objTreeNodeOrder As TreeNode
        Dim objTreeNodeOrderChild As TreeNode

        ' The header's cache entry is cleared before the tree is written back.
        m_rstTaxGroupsHeader.RemoveCacheRec(m_lCurrentOffset.ToString)

        ' The outer loop runs over the five group nodes and the inner loop over their rate nodes.
        For Each objTreeNodeOrder In treeTaxRules.Nodes
            For Each objTreeNodeOrderChild In objTreeNodeOrder.Nodes

                Dim objTreeItemData As TriStateTreeTagData = CType(objTreeNodeOrderChild.Tag(), TriStateTreeTagData)


                Dim objTreeItem As cTreeData = CType(objTreeItemData.ItemData, cTreeData)
                ' A rate under a subtotal is written with its position. For example, the second
                ' child of "Taxable SubTotal 2" gets TaxOrder 2 and LineNum 1, because child
                ' indices start at 0.
                If objTreeNodeOrder.Index > 0 Then
                    m_rstTaxGroupsDetail.Find("ID=" & CStr(objTreeItem.m_lID), False)
                    ' A node with ID -1 finds no row, so a new detail row is added; otherwise the
                    ' existing row is edited in place.
                    If m_rstTaxGroupsDetail.EOF Then m_rstTaxGroupsDetail.AddNew() Else m_rstTaxGroupsDetail.Edit()

                    m_rstTaxGroupsDetail.SetFields("TaxGroupNo", m_lCurrentOffset)
                    m_rstTaxGroupsDetail.SetFields("TaxOrder", objTreeNodeOrder.Index)
                    m_rstTaxGroupsDetail.SetFields("LineNum", objTreeNodeOrderChild.Index)
                    m_rstTaxGroupsDetail.SetFields("TaxNo", objTreeItem.m_lTaxNo)
                    m_rstTaxGroupsDetail.SetFields("AddOn", objTreeItemData.ColData(1))

                    m_rstTaxGroupsDetail.Update()
                    ' Closed after each row so that the next Find starts on a fresh query.
                    m_rstTaxGroupsDetail.Close()


                Else

                    ' Only rates that have a stored row (ID above 0) and were moved to the
                    ' unassigned node need deleting; nodes with ID -1 never had a row.
                    If objTreeItem.m_lID > 0 Then
                        m_rstTaxGroupsDetail.DeleteALL("ID=" & CStr(objTreeItem.m_lID))
                        m_rstTaxGroupsDetail.Close()
                    End If

                End If

            Next
        Next


        ' The header is edited if it exists; otherwise a new one is created carrying the group
        ' number.
        If m_rstTaxGroupsHeader.Find("TaxGroupNo = " & m_lCurrentOffset, False) Then
            m_rstTaxGroupsHeader.Edit()
        Else
            m_rstTaxGroupsHeader.AddNew()
            m_rstTaxGroupsHeader.SetFields("TaxGroupNo", m_lCurrentOffset)
            'Group record not found so add a new one.
        End If

        m_rstTaxGroupsHeader.SetFields("Description", txtDescription.Text)
        m_rstTaxGroupsHeader.Update()
        m_rstTaxGroupsHeader.Close()

        Return True

    End Function

    ''' <summary>
    ''' lOffset is the tax group number. Rates are loaded in two passes: first the group's own
    ''' detail rows, then all remaining tax rates.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean

        Dim sDescription As String


        m_lCurrentOffset = lOffset
        txtOffset.Text = CStr(m_lCurrentOffset)

        If m_rstTaxGroupsHeader.Find("TaxGroupNo = " & m_lCurrentOffset, False) Then
            ' If no header row exists, the description box keeps whatever text it already held.
            txtDescription.Text = CStr(m_rstTaxGroupsHeader.Fields("Description"))
        End If
        m_rstTaxGroupsHeader.Close()

        ' Sorting by TaxOrder then LineNum makes the appends below rebuild each group's children
        ' in their saved order, so LineNum survives a load and save.
        If m_rstTaxGroupsDetail.Find("TaxGroupNo = " & m_lCurrentOffset & " ORDER BY TaxOrder,LineNum", False) Then

            While m_rstTaxGroupsDetail.EOF = False

                ' Rows with TaxOrder 0, and rows with values other than 1 to 4 (which get no
                ' parent below), are skipped.
                If m_rstTaxGroupsDetail.LongValue("TaxOrder") > 0 Then


                    Dim rstTaxRates As New cTaxRates

                    Dim recTaxRate As cTaxRatesRec = rstTaxRates.FindCache(m_rstTaxGroupsDetail.LongValue("TaxNo"))

                    If recTaxRate IsNot Nothing Then
                        sDescription = recTaxRate.Description
                    Else
                        ' Used when the rate is not in the cache, for example "Tax Rate 7" for
                        ' TaxNo 7.
                        sDescription = "Tax Rate " & m_rstTaxGroupsDetail.LongValue("TaxNo")
                    End If


                    Dim objParentNode As TreeNode = Nothing

                    Select Case m_rstTaxGroupsDetail.LongValue("TaxOrder")
                        Case 1
                            objParentNode = m_objTreeNode_TaxOrder1
                        Case 2
                            objParentNode = m_objTreeNode_TaxOrder2
                        Case 3
                            objParentNode = m_objTreeNode_TaxOrder3
                        Case 4
                            objParentNode = m_objTreeNode_TaxOrder4
                    End Select


                    If Not objParentNode Is Nothing Then
                        Dim objTreeData As New TriStateTreeTagData
                        objTreeData.ItemData = New cTreeData(CLng(m_rstTaxGroupsDetail.Fields("ID")), CLng(m_rstTaxGroupsDetail.Fields("TaxNo")))
                        'Add to correct TaxOrder group and indent from group.

                        If CBool(m_rstTaxGroupsDetail.Fields("AddOn")) Then
                            objTreeData.SetColText(1, ADD_TAX_STRING)
                            objTreeData.SetColData(1, True)
                        Else
                            objTreeData.SetColText(1, NONADD_TAX_STRING)
                            objTreeData.SetColData(1, False)
                        End If

                        treeTaxRules.AddTreeNode(objParentNode.Nodes, sDescription, 0, CustomControl.CheckBoxState.Unchecked, objTreeData)

                        ' Records the TaxNo so the second pass leaves this rate out of the
                        ' unassigned list.
                        m_CollLoadedRates.AddItem(m_rstTaxGroupsDetail.Fields("TaxNo").ToString, m_rstTaxGroupsDetail)
                    End If

                End If

                m_rstTaxGroupsDetail.MoveNext()

            End While
            ' The Delete button is shown only when the group has at least one detail row.
            DELETEButtonVisible = True
        Else
            DELETEButtonVisible = False
        End If
        m_rstTaxGroupsDetail.Close()


        Dim rstTaxRates1 As New cTaxRates


        ' Each tax rate not already placed is listed under the unassigned node, with ID -1 and the
        ' non-add flag as default.
        If rstTaxRates1.Open("Select TaxNo,Description From TaxRates Order By TaxNo", False) Then

            While rstTaxRates1.EOF = False

                If m_CollLoadedRates.Contains(CStr(rstTaxRates1.Fields("TaxNo"))) = False Then

                    Dim objTreeData As New TriStateTreeTagData

                    objTreeData.ItemData = New cTreeData(-1, CLng(rstTaxRates1.Fields("TaxNo")))
                    objTreeData.SetColText(1, NONADD_TAX_STRING)
                    objTreeData.SetColData(1, False)

                    treeTaxRules.AddTreeNode(m_objTreeNode_Unassigned.Nodes, CStr(rstTaxRates1.Fields("Description")), 0, CustomControl.CheckBoxState.Unchecked, objTreeData)
                End If

                rstTaxRates1.MoveNext()
            End While

        End If
        rstTaxRates1.Close()

        treeTaxRules.ExpandAll()

        Return True

    End Function

    ''' <summary>
    ''' Moves the selected rate one step down. A group node has no parent and so never moves, and
    ''' nothing happens when no visible node follows.
    ''' </summary>
    Private Sub btnTaxDown_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles btnTaxDown.MouseDown

        Dim objCurrentNode As TreeNode = treeTaxRules.SelectedNode

        If Not objCurrentNode Is Nothing Then

            Dim objParentNode As TreeNode = objCurrentNode.Parent
            Dim objSearchNode As TreeNode = objCurrentNode

            If Not objCurrentNode Is Nothing Then
                Do
                Loop While objSearchNode Is Nothing

                Dim objNextNode As TreeNode = objSearchNode.NextVisibleNode

                If Not objNextNode Is Nothing AndAlso Not objCurrentNode.Parent Is Nothing Then

                    objCurrentNode.Parent.Nodes.Remove(objCurrentNode)

                    Dim addAtIndex As Integer = 0

                    ' Inside the same group the node goes after its next sibling, because removal
                    ' has already lowered that sibling's index. For example, with children A, B, C
                    ' and B selected, C drops to index 1 and B is inserted at 2, giving A, C, B.
                    ' When the next node is a group header, the rate becomes the first child of
                    ' that group.
                    If objNextNode.Level > 0 Then
                        addAtIndex = objNextNode.Index + 1
                    Else
                        objParentNode = objNextNode

                    End If

                    If Not objParentNode Is Nothing Then
                        objParentNode.Nodes.Insert(addAtIndex, objCurrentNode)
                    End If

                    treeTaxRules.SelectedNode = objCurrentNode
                    objSearchNode = objNextNode
                End If
            End If
            treeTaxRules.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Moves the selected rate one step up, either within its group or out of it into the preceding
    ''' group.
    ''' </summary>
    Private Sub btnTaxUp_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles btnTaxUp.MouseDown

        Dim objCurrentNode As TreeNode = treeTaxRules.SelectedNode

        If Not objCurrentNode Is Nothing Then

            Dim objParentNode As TreeNode = objCurrentNode.Parent
            Dim objSearchNode As TreeNode = objCurrentNode

            Do
            Loop While objSearchNode Is Nothing


            Dim objPreviousNode As TreeNode = objSearchNode.PrevVisibleNode

            If Not objPreviousNode Is Nothing AndAlso Not objCurrentNode.Parent Is Nothing Then

                Dim addAtIndex As Integer = 0

                ' With a sibling above, inserting at that sibling's index puts the node before it.
                ' For example, with A, B, C and C selected, B keeps index 1 and C goes there,
                ' giving A, C, B.
                If objPreviousNode.Level > 0 Then


                    objCurrentNode.Parent.Nodes.Remove(objCurrentNode)
                    addAtIndex = objPreviousNode.Index

                    objParentNode.Nodes.Insert(addAtIndex, objCurrentNode)

                    treeTaxRules.SelectedNode = objCurrentNode
                    objSearchNode = objPreviousNode

                ElseIf Not objPreviousNode.Index = 0 Then


                    objParentNode = treeTaxRules.Nodes(objPreviousNode.Index - 1)

                    objCurrentNode.Parent.Nodes.Remove(objCurrentNode)

                    objParentNode.Nodes.Add(objCurrentNode)

                    treeTaxRules.SelectedNode = objCurrentNode
                    objSearchNode = objPreviousNode

                End If


            End If
            treeTaxRules.Focus()

        End If


    End Sub

    ''' <summary>
    ''' Returns keyboard focus to the tree instead of the button.
    ''' </summary>
    Private Sub btnTaxUp_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles btnTaxUp.MouseUp
        treeTaxRules.Focus()
    End Sub

    Private Sub btnTaxDown_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles btnTaxDown.MouseUp
        treeTaxRules.Focus()
    End Sub

    ''' <summary>
    ''' The result of DeleteRecord is not checked here.
    ''' </summary>
    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnDeletePressed
        'Overrides message for delete button
        DeleteRecord()
    End Sub

    ''' <summary>
    ''' The result of SaveRecord is not checked here.
    ''' </summary>
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As ProgramOKEventArgs) Handles MyBase.OnOKPressed
        'Overrides message for OK button
        SaveRecord()
    End Sub

    Private Sub btnToggleMethod_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles btnToggleMethod.MouseDown

        Dim True_ADD_TAX_STRING As Boolean = True


        Dim objSelectedNode As TreeNode = treeTaxRules.SelectedNode

        ' Only rates under a subtotal group (parent index above 0) can be toggled, so unassigned
        ' rates always stay non-add.
        If Not objSelectedNode Is Nothing AndAlso Not objSelectedNode.Parent Is Nothing AndAlso objSelectedNode.Parent.Index > 0 Then
            Dim tgTag As TriStateTreeTagData = CType(objSelectedNode.Tag, TriStateTreeTagData)

            If Not tgTag Is Nothing Then

                ' The column data and text are flipped together so that the AddOn value saved
                ' matches the label shown.
                Select Case CBool(tgTag.ColData(1))
                    Case True_ADD_TAX_STRING
                        tgTag.SetColData(1, False)
                        tgTag.SetColText(1, NONADD_TAX_STRING)
                    Case Else
                        tgTag.SetColData(1, True)
                        tgTag.SetColText(1, ADD_TAX_STRING)
                End Select

                ' Repaints the tree so the changed column text appears.
                treeTaxRules.Invalidate()

            End If

        End If


    End Sub

    ''' <summary>
    ''' Keeps keyboard focus on the tree after the toggle button is released.
    ''' </summary>
    Private Sub btnToggleMethod_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles btnToggleMethod.MouseUp
        treeTaxRules.Focus()
    End Sub

End Class
