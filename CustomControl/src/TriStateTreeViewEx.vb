Public Class TriStateTreeViewEx
    Inherits TreeView
    Public Class TriStateTreeTagData
        Private m_objColText As New Dictionary(Of Integer, String)
        Private m_objColData As New Dictionary(Of Integer, Object)

        ''' <summary>What the node stands for.</summary>
        Public Property ItemData As Object

        ''' <summary>The text shown in column iCol beside the node's own text.</summary>
        Public Sub SetColText(ByVal iCol As Integer, ByVal szText As String)
            m_objColText(iCol) = szText
        End Sub

        Public Function ColText(ByVal iCol As Integer) As String
            Dim szText As String = String.Empty
            m_objColText.TryGetValue(iCol, szText)
            Return szText
        End Function

        ''' <summary>The value column iCol stands for.</summary>
        Public Sub SetColData(ByVal iCol As Integer, ByVal objData As Object)
            m_objColData(iCol) = objData
        End Sub

        Public Function ColData(ByVal iCol As Integer) As Object
            Dim objData As Object = Nothing
            m_objColData.TryGetValue(iCol, objData)
            Return objData
        End Function
    End Class

    Public Property ColStartPosition As Integer
    Public Property ToggleChecks As Boolean
    Private m_objStates As New Dictionary(Of TreeNode, CheckBoxState)

    ''' <summary>Adds a node under the given nodes (Nothing: at the top of the tree) with its check state; objData is kept in the node's Tag.</summary>
    Public Function AddTreeNode(ByVal objNodes As TreeNodeCollection, ByVal szText As String, ByVal iImageIndex As Integer,
                                ByVal eState As CheckBoxState, ByVal objData As Object) As TreeNode
        If objNodes Is Nothing Then objNodes = Me.Nodes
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

    Private m_arrCols As New List(Of TriStateTreeCol)

    ''' <summary>
    ''' Adds a text column: each node then shows, at the column's position, the text its
    ''' TriStateTreeTagData holds for that column.
    ''' </summary>
    Public Sub AddCol(ByVal objCol As TriStateTreeCol)
        m_arrCols.Add(objCol)
        Me.DrawMode = TreeViewDrawMode.OwnerDrawText
        Invalidate()
    End Sub

    Protected Overrides Sub OnDrawNode(ByVal e As DrawTreeNodeEventArgs)
        e.DrawDefault = True
        MyBase.OnDrawNode(e)
        Dim objData As TriStateTreeTagData = TryCast(e.Node.Tag, TriStateTreeTagData)
        If objData Is Nothing Then Exit Sub
        For Each objCol As TriStateTreeCol In m_arrCols
            If objCol.m_bVisible AndAlso objCol.m_iPosition > e.Bounds.Left Then
                TextRenderer.DrawText(e.Graphics, objData.ColText(objCol.m_iCol), If(e.Node.NodeFont, Me.Font),
                                      New Point(objCol.m_iPosition, e.Bounds.Top), Me.ForeColor)
            End If
        Next
    End Sub

    Public Sub Clear()
        Me.Nodes.Clear()
        m_objStates.Clear()
    End Sub
End Class
