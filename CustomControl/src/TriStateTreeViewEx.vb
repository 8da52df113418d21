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

    ''' <summary>
    ''' Adds a node under the given nodes (Nothing: at the top of the tree) with its check state; objData is kept in the node's Tag.
    ''' A node added with a box state (UnCheckedCheckBox/CheckedCheckBox or Unchecked/Checked) has a box that a click on it or
    ''' Space ticks and unticks; a node of any other state takes no tick.
    ''' </summary>
    Public Function AddTreeNode(ByVal objNodes As TreeNodeCollection, ByVal szText As String, ByVal iImageIndex As Integer,
                                ByVal eState As CheckBoxState, ByVal objData As Object) As TreeNode
        If objNodes Is Nothing Then objNodes = Me.Nodes
        Dim objNode As New TreeNode(szText)
        objNode.ImageIndex = iImageIndex
        objNode.SelectedImageIndex = iImageIndex
        objNode.Tag = objData
        objNode.Checked = (eState = CheckBoxState.CheckedCheckBox OrElse eState = CheckBoxState.Checked)
        m_objStates(objNode) = eState
        If HasCheckBox(eState) Then Me.CheckBoxes = True
        objNodes.Add(objNode)
        Return objNode
    End Function

    ''' <summary>The node's state; for a node with a box, ticked or not as it stands now.</summary>
    Public Function GetTreeNodeState(ByVal objNode As TreeNode) As CheckBoxState
        Dim eState As CheckBoxState = CheckBoxState.NoAction
        If objNode IsNot Nothing Then m_objStates.TryGetValue(objNode, eState)
        Select Case eState
            Case CheckBoxState.UnCheckedCheckBox, CheckBoxState.CheckedCheckBox
                Return If(objNode.Checked, CheckBoxState.CheckedCheckBox, CheckBoxState.UnCheckedCheckBox)
            Case CheckBoxState.Unchecked, CheckBoxState.Checked
                Return If(objNode.Checked, CheckBoxState.Checked, CheckBoxState.Unchecked)
        End Select
        Return eState
    End Function

    Private Function HasCheckBox(ByVal eState As CheckBoxState) As Boolean
        Select Case eState
            Case CheckBoxState.UnCheckedCheckBox, CheckBoxState.CheckedCheckBox, CheckBoxState.Unchecked, CheckBoxState.Checked
                Return True
        End Select
        Return False
    End Function

    ''' <summary>A node without a box takes no tick.</summary>
    Protected Overrides Sub OnBeforeCheck(ByVal e As TreeViewCancelEventArgs)
        If Not HasCheckBox(GetTreeNodeState(e.Node)) Then e.Cancel = True
        MyBase.OnBeforeCheck(e)
    End Sub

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
        If (e.State And TreeNodeStates.Selected) <> 0 AndAlso (Me.Focused OrElse Not Me.HideSelection) Then
            ' The selected node drawn by default shows no text: it is drawn here in the highlight colours.
            e.Graphics.FillRectangle(SystemBrushes.Highlight, e.Bounds)
            TextRenderer.DrawText(e.Graphics, e.Node.Text, If(e.Node.NodeFont, Me.Font), e.Bounds, SystemColors.HighlightText, TextFormatFlags.VerticalCenter)
        Else
            e.DrawDefault = True
        End If
        MyBase.OnDrawNode(e)
        ' The tree draws a box before every node; one without a box state has it painted out.
        If Me.CheckBoxes AndAlso Not HasCheckBox(GetTreeNodeState(e.Node)) Then
            Using objBrush As New SolidBrush(Me.BackColor)
                e.Graphics.FillRectangle(objBrush, e.Bounds.Left - 18, e.Bounds.Top, 18, e.Bounds.Height)
            End Using
        End If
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
