Public Class TriStateTreeViewEx
    Inherits TreeView
    Public Property ColStartPosition As Integer
    Public Property ToggleChecks As Boolean
    Private m_objStates As New Dictionary(Of TreeNode, CheckBoxState)

    ''' <summary>Adds a node under the given nodes with its check state; objData is kept in the node's Tag.</summary>
    Public Function AddTreeNode(ByVal objNodes As TreeNodeCollection, ByVal szText As String, ByVal iImageIndex As Integer,
                                ByVal eState As CheckBoxState, ByVal objData As Object) As TreeNode
        Dim objNode As New TreeNode(szText)
        objNode.ImageIndex = iImageIndex
        objNode.SelectedImageIndex = iImageIndex
        objNode.Tag = objData
        objNodes.Add(objNode)
        m_objStates(objNode) = eState
        Return objNode
    End Function

    Public Function GetTreeNodeState(ByVal objNode As TreeNode) As CheckBoxState
        Dim eState As CheckBoxState = CheckBoxState.NoAction
        If objNode IsNot Nothing Then m_objStates.TryGetValue(objNode, eState)
        Return eState
    End Function

    Public Sub Clear()
        Me.Nodes.Clear()
        m_objStates.Clear()
    End Sub
End Class
