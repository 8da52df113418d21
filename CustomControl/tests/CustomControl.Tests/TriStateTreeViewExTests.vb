' ClickableTree feeds a press, a down then an up, to TriStateTreeViewEx at a given point, and the
' test reads the node states back through GetTreeNodeState. Two unchecked nodes are added and only
' the second is pressed. The first staying unchecked shows the click reaches just the node under
' it.
Imports CustomControl

Public Class TriStateTreeViewExTests
    Private Class ClickableTree
        Inherits TriStateTreeViewEx
        Public Sub Click(ByVal objPoint As Point)
            OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, objPoint.X, objPoint.Y, 0))
            OnMouseUp(New MouseEventArgs(MouseButtons.Left, 1, objPoint.X, objPoint.Y, 0))
        End Sub
    End Class

    ' The global flags screen (cGlobalFlags.BuildTree and its save) reads the state a click on a node's box gives it.
    <Fact>
    Public Sub AClickOnANodesBoxTicksIt()
        Using objTree As New ClickableTree With {.Size = New Size(300, 200)}
            objTree.AddTreeNode(objTree.Nodes, "Receipt Footer Text", 0, CheckBoxState.UnCheckedCheckBox, 1)
            Dim objNode As TreeNode = objTree.AddTreeNode(objTree.Nodes, "Receipt Header Text", 0, CheckBoxState.UnCheckedCheckBox, 2)
            ' In WinForms a TreeNode's Bounds are empty until the tree has its window, so this
            ' must come before the press point is worked out.
            objTree.CreateControl()
            ' This aims 8 pixels left of the node's label, at its vertical middle, where the tree
            ' draws the node's box.
            objTree.Click(New Point(objNode.Bounds.Left - 8, objNode.Bounds.Top + objNode.Bounds.Height \ 2))
            Assert.Equal(CheckBoxState.CheckedCheckBox, objTree.GetTreeNodeState(objNode))
            Assert.Equal(CheckBoxState.UnCheckedCheckBox, objTree.GetTreeNodeState(objTree.Nodes(0)))
        End Using
    End Sub
End Class
