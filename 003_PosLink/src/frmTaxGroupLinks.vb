' Lets the user edit rules that link tree items to a tax group per seating area, holding every
' edit in a tree view until it is saved. LoadRecord rebuilds the tree in three levels: five header
' nodes, item nodes under each header filled by the item classes, and stored link rows under the
' matching items. The add and double-click handlers open dialogs that create or change these link
' lines, and the delete button removes them, all in the tree only. SaveRecord, which also runs on
' OK, empties the table and writes the third-level display lines back as new rows.
Imports CustomControl
Imports EposDatabase
Imports EposDatabase.cTaxGroupLinks
Imports EposDatabase.cTaxGroupLinks.cTaxGroupsLinksTreeRec

Public Class frmTaxGroupLinks

  ''' <summary>
  ''' Recordset used only by SaveRecord, which closes it at the end of each save that gets past
  ''' DeleteALL.
  ''' </summary>
  Private m_rstTaxGroupLinks As New cTaxGroupLinks
  Sub New()

    ' This call is required by the Windows Form Designer.
    InitializeComponent()


    ' Add any initialization after the InitializeComponent() call.
    btnDeleteRule.ButtonImage = My.Resources.Delete
    btnaddRule.ButtonImage = My.Resources.AddNew

  End Sub

  ''' <summary>
  ''' The header tags carry each section's link type. The search and save loops cast item and link
  ''' tags to cTaxGroupsLinksTreeRec, so every node below a header needs such a tag.
  ''' </summary>
  Private Sub InitTree()
    Dim oTaxRates As New cTaxRates
    Dim oSeatingAreas As cSeatingAreas
    Dim oTaxGroupHeadr As cTaxGroupsHeader
    Dim oTaxLinks As cTaxGroupLinks
    Dim oSeatingArea As cSeatingAreasRec
    Dim oTaxGroup As cTaxGroupsHeader.cTaxGroupsHeaderRec
    Dim szLinkText As String
    Dim oLinkType As eLinkType
    Dim lLinkTypeOffset As Long
    Dim lSeatingArea As Long
    Dim lTaxGroup As Long
    Dim lID As Long
    Dim oTaxHeade As TreeNode
    Dim oMajorGroup As TreeNode
    Dim oSalesGroup As TreeNode
    Dim oPLU As TreeNode
    Dim oPluNode As TreeNode
    Dim oLink As cTaxGroupsLinksTreeRec
    Dim szDefaultRate As String


    ' Clearing first means a repeated LoadRecord rebuilds the tree rather than duplicating it, and
    ' any unsaved edits are dropped.
    treeTaxGroupLinks.Nodes.Clear()
    oTaxHeade = treeTaxGroupLinks.AddTreeNode(treeTaxGroupLinks.Nodes, "System", 0, CheckBoxState.Unchecked, New cTaxGroupsLinksTreeRec(cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.NODETYPE_HEADER, eLinkType.RULE_TYPE_INITIAL, -1, -1, -1, -1))
    oPLU = treeTaxGroupLinks.AddTreeNode(treeTaxGroupLinks.Nodes, "PLU Tax Code", 0, CheckBoxState.Unchecked, New cTaxGroupsLinksTreeRec(cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.NODETYPE_HEADER, eLinkType.RULE_TYPE_TAXGROUP_FOR_PRODUCT_CODE, -1, -1, -1, -1))
    oMajorGroup = treeTaxGroupLinks.AddTreeNode(treeTaxGroupLinks.Nodes, "Major Groups", 0, CheckBoxState.Unchecked, New cTaxGroupsLinksTreeRec(cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.NODETYPE_HEADER, eLinkType.RULE_TYPE_TAXGROUP_FOR_MAJORGROUP, -1, -1, -1, -1))
    oSalesGroup = treeTaxGroupLinks.AddTreeNode(treeTaxGroupLinks.Nodes, "Sales Groups", 0, CheckBoxState.Unchecked, New cTaxGroupsLinksTreeRec(cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.NODETYPE_HEADER, eLinkType.RULE_TYPE_TAXGROUP_FOR_SALESGROUP, -1, -1, -1, -1))
    oPluNode = treeTaxGroupLinks.AddTreeNode(treeTaxGroupLinks.Nodes, "PLU", 0, CheckBoxState.Unchecked, New cTaxGroupsLinksTreeRec(cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.NODETYPE_HEADER, eLinkType.RULE_TYPE_TAXGROUP_FOR_PRODUCT, -1, -1, -1, -1))

    ' Example: with m_iDefaultTaxRate 0 the node reads "0: Default - No Tax". A positive rate that
    ' is not in the cache also leaves "No Tax".
    szDefaultRate = " - No Tax"
    If (cGlobalOptions.GetOption.m_iDefaultTaxRate > 0) Then
      Dim oRate As cTaxRatesRec
      oRate = oTaxRates.FindCache(cGlobalOptions.GetOption.m_iDefaultTaxRate)
      If (Not oRate Is Nothing) Then szDefaultRate = " - " & oRate.Description
    End If

    ' The default line has link type RULE_TYPE_INITIAL and item offset 0, so stored rows with that
    ' type and offset 0 are placed under it.
    treeTaxGroupLinks.AddTreeNode(oTaxHeade.Nodes, "0: Default" & szDefaultRate, 0, CheckBoxState.Unchecked, New cTaxGroupsLinksTreeRec(cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.NODETYPE_LINE, eLinkType.RULE_TYPE_INITIAL, -1, -1, 0, 0))


    'Load The Tax Rates
    oTaxRates.InitTree(treeTaxGroupLinks, oPLU.Nodes, CheckBoxState.Unchecked)


    'Load Major Groups
    Dim oMajor As New cMajorGroups
    oMajor.InitTree(treeTaxGroupLinks, oMajorGroup.Nodes, CheckBoxState.Unchecked)

    'Sales Group
    Dim oSales As New cSalesGroups
    oSales.InitTree(treeTaxGroupLinks, oSalesGroup.Nodes, CheckBoxState.Unchecked)

    'PLU
    Dim oPluItems As New cPlu
    oPluItems.InitTree(treeTaxGroupLinks, oPluNode.Nodes, CheckBoxState.Unchecked)

    oTaxLinks = New cTaxGroupLinks
    oSeatingAreas = New cSeatingAreas
    oTaxGroupHeadr = New cTaxGroupsHeader
    szLinkText = String.Empty
    ' Find is given an empty filter, and the loop walks the rows it returns until EOF.
    oTaxLinks.Find("")
    While oTaxLinks.EOF <> True
      Dim oNode As TreeNode = Nothing
      oLinkType = oTaxLinks.Fields("LinkType")
      lLinkTypeOffset = oTaxLinks.Fields("LinkTypeOffset")
      lSeatingArea = oTaxLinks.Fields("SeatingArea")
      lTaxGroup = oTaxLinks.Fields("TaxGroup")
      lID = oTaxLinks.Fields("ID")
      oLink = Nothing

      'Find Node
      For Each oSubNode As TreeNode In treeTaxGroupLinks.Nodes
        For Each oTestNode As TreeNode In oSubNode.Nodes
          oLink = oTestNode.Tag
          If (oLink.m_eLinkType = oLinkType And oLink.m_lItemOffset = lLinkTypeOffset) Then
            oNode = oTestNode
            Exit For
          End If
        Next
        If Not oNode Is Nothing Then Exit For
      Next

      If oNode Is Nothing = False Then

        oLink = oNode.Tag
        oSeatingArea = oSeatingAreas.FindCache(lSeatingArea)
        ' A missing seating area gets a placeholder, so area 5 shows as "Seating Area 5" and the
        ' row stays visible and is saved again.
        If (oSeatingArea Is Nothing) Then
          oSeatingArea = New cSeatingAreasRec
          oSeatingArea.AreaNo = lSeatingArea
          oSeatingArea.Description = "Seating Area " & lSeatingArea
        End If

        oTaxGroup = oTaxGroupHeadr.FindCache(lTaxGroup)
        ' Under the default line a missing tax group gets no placeholder, so the check below hides
        ' that row.
        If (oTaxGroup Is Nothing AndAlso oLink.m_eLinkType <> eLinkType.RULE_TYPE_INITIAL) Then
          oTaxGroup = New cTaxGroupsHeader.cTaxGroupsHeaderRec()
          oTaxGroup.m_TaxGroupNo = lTaxGroup
          oTaxGroup.Description = "Tax Group " & lTaxGroup
        End If


        ' Example: seating area 2 with tax group 3, neither cached, displays as "Seating Area 2 =
        ' Tax Group 3".
        If (Not oSeatingArea Is Nothing And Not oTaxGroup Is Nothing) Then
          szLinkText = oSeatingArea.Description & " = " & oTaxGroup.Description
          ' The row ID is kept on the tag, but SaveRecord does not write it back, so rows get new
          ' IDs on each save.
          Dim oTaxNode As TreeNode = treeTaxGroupLinks.AddTreeNode(oNode.Nodes, szLinkText, 0, CheckBoxState.Unchecked, New cTaxGroupsLinksTreeRec(cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.NODETYPE_DISPLAY_LINE, oLinkType, lID, lSeatingArea, lTaxGroup, oLink.m_lItemOffset))
          oTaxNode.ForeColor = Color.Blue
        End If
      End If
      oTaxLinks.MoveNext()
    End While
    oTaxLinks.Close()

  End Sub


  ''' <summary>
  ''' Deleting a whole record is not offered. Single rules are removed with btnDeleteRule and then
  ''' saved.
  ''' </summary>
  Public Overrides Function DeleteRecord() As Boolean

    Return False
  End Function

  ''' <summary>
  ''' Replaces the whole table: all rows are deleted first, then each third-level display line is
  ''' inserted as a new row. If DeleteALL fails, nothing is written and False is returned. Lines
  ''' nested deeper than the third level are not visited.
  ''' </summary>
  Public Overrides Function SaveRecord() As Boolean
    If m_rstTaxGroupLinks.DeleteALL(String.Empty) = True Then

      ' FORCE REFRESH
      m_rstTaxGroupLinks.ClearCache()

      ' The recordset is opened with a filter on ID -1 before the AddNew calls. The ID field
      ' itself is never set here.
      m_rstTaxGroupLinks.Find("ID=-1", False)
      Dim oLinkitem As cTaxGroupsLinksTreeRec = Nothing
      For Each oNode As TreeNode In treeTaxGroupLinks.Nodes
        For Each oSubNode As TreeNode In oNode.Nodes
          For Each oChildNode As TreeNode In oSubNode.Nodes
            oLinkitem = oChildNode.Tag
            If (oLinkitem.m_eNodeType = cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.NODETYPE_DISPLAY_LINE) Then
              m_rstTaxGroupLinks.AddNew()
              m_rstTaxGroupLinks.SetFields("LinkType", oLinkitem.m_eLinkType)
              m_rstTaxGroupLinks.SetFields("LinkTypeOffset", oLinkitem.m_lItemOffset)
              m_rstTaxGroupLinks.SetFields("SeatingArea", oLinkitem.m_lSeatingArea)
              m_rstTaxGroupLinks.SetFields("TaxGroup", oLinkitem.m_lTaxGroup)
              m_rstTaxGroupLinks.Update()
            End If
          Next
        Next
      Next
      m_rstTaxGroupLinks.Close()
      Return True
    Else
      Return False
    End If

  End Function


  ''' <summary>
  ''' Both arguments are ignored, and the form always rebuilds the full tree.
  ''' </summary>
  Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
    InitTree()

    Return True
  End Function

  Private Sub btnaddRule_Click(sender As Object, e As EventArgs) Handles btnaddRule.Click
    Dim oSelectedNode As TreeNode
    Dim oSelectedParent As TreeNode

    ' Adding needs at least one cached tax group, one cached seating area and a selected node.
    ' Each missing one shows its own message and stops the handler.
    If (cTaxGroupsHeader.CacheCount() = 0) Then
      Dim oMsgBox As New frmMsgBox("Error", "No Tax Groups Defined")

      oMsgBox.initOK()
      oMsgBox.ShowDialog()
      oMsgBox.Dispose()
      Return
    End If

    If (cSeatingAreas.CacheCount = 0) Then
      Dim oMsgBox As New frmMsgBox("Error", "No Seating Areas Defined")

      oMsgBox.initOK()
      oMsgBox.ShowDialog()
      oMsgBox.Dispose()
      Return

    End If

    If (treeTaxGroupLinks.SelectedNode Is Nothing) Then
      Dim oMsgBox As New frmMsgBox("Error", "Select A Item From The Tree")

      oMsgBox.initOK()
      oMsgBox.ShowDialog()
      oMsgBox.Dispose()
      Return
    End If

    oSelectedParent = treeTaxGroupLinks.SelectedNode.Parent
    oSelectedNode = treeTaxGroupLinks.SelectedNode

    ' When an item line is selected (it has a parent and NODETYPE_LINE), the dialog fills a new
    ' display record preset with that item's link type and offset. On OK, a valid record becomes a
    ' blue child of the item. On Abort, the selected item node itself is removed. Selecting a
    ' display line does nothing.
    If (Not oSelectedNode Is Nothing AndAlso Not oSelectedNode.Tag Is Nothing) Then

      If (oSelectedParent Is Nothing = False) Then

        If (TypeOf oSelectedNode.Tag Is cTaxGroupsLinksTreeRec) Then
          Dim oLink As cTaxGroupsLinksTreeRec = oSelectedNode.Tag
          If (Not oLink Is Nothing AndAlso oLink.m_eNodeType = cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.NODETYPE_LINE) Then
            Dim oNewLink As New cTaxGroupsLinksTreeRec(cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.NODETYPE_DISPLAY_LINE, oLink.m_eLinkType, 0, 0, 0, oLink.m_lItemOffset)

            Dim oDialog As New frmTaxGroupLinksAdd(True, oNewLink, treeTaxGroupLinks, oSelectedNode)
            ' The dialog is shown only when it reports AnyAreasValid, but it is disposed either
            ' way.
            If (oDialog.AnyAreasValid) Then
              oDialog.ShowDialog()
              Select Case oDialog.DialogResult
                Case DialogResult.OK
                  If (oNewLink.IsValid = False) Then Exit Select
                  Dim oNode As TreeNode = treeTaxGroupLinks.AddTreeNode(oSelectedNode.Nodes, oNewLink.NodeText, 0, CheckBoxState.Unchecked, oNewLink)
                  oNode.ForeColor = Color.Blue
                Case DialogResult.Abort
                  oSelectedNode.Remove()
              End Select
            End If

            oDialog.Dispose()
            oDialog = Nothing
          End If
        End If

      Else

        ' A top-level header opens the bulk-add dialog for its section. The System header is
        ' excluded because its link type is RULE_TYPE_INITIAL.
        If (oSelectedNode Is Nothing = False) Then
          Dim oNodeTag As cTaxGroupLinks.cTaxGroupsLinksTreeRec

          oNodeTag = oSelectedNode.Tag
          If (Not oNodeTag Is Nothing AndAlso oNodeTag.m_eLinkType <> eLinkType.RULE_TYPE_INITIAL) Then
            Dim oBulkAdd As New frmTaxGroupLinksBulkAdd(treeTaxGroupLinks, oSelectedNode)
            oBulkAdd.ShowDialog()
            oBulkAdd.Dispose()
          End If

        End If
      End If
    End If

    ' Focus returns to the tree on every path, including when nothing was added.
    treeTaxGroupLinks.Focus()
  End Sub

  ''' <summary>
  ''' Only display lines are editable. The dialog changes the tag object in place, so OK just
  ''' refreshes the text from it, and Abort deletes the line.
  ''' </summary>
  Private Sub treeTaxGroupLinks_NodeMouseDoubleClick(sender As Object, e As TreeNodeMouseClickEventArgs) Handles treeTaxGroupLinks.NodeMouseDoubleClick

    Dim oSelectedNode As TreeNode

    oSelectedNode = treeTaxGroupLinks.SelectedNode
    If (oSelectedNode Is Nothing) Then Return
    If (TypeOf oSelectedNode.Tag Is cTaxGroupsLinksTreeRec) Then

      Dim oLink As cTaxGroupsLinksTreeRec = oSelectedNode.Tag
      If (oLink.m_eNodeType <> cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.NODETYPE_DISPLAY_LINE) Then Exit Sub

      Dim oDialog As New frmTaxGroupLinksAdd(False, oLink, treeTaxGroupLinks, oSelectedNode)
      oDialog.ShowDialog()
      If oDialog.DialogResult = Windows.Forms.DialogResult.OK Then
        oSelectedNode.Text = oLink.NodeText
      End If
      If oDialog.DialogResult = Windows.Forms.DialogResult.Abort Then
        oSelectedNode.Remove()
      End If
      oDialog.Dispose()

    End If

  End Sub


  ''' <summary>
  ''' The result of SaveRecord is ignored here.
  ''' </summary>
  Private Sub frmTaxGroupLinks_OnOKPressed(sender As Object, e As frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed
    SaveRecord()
  End Sub

  ''' <summary>
  ''' Only display lines can be deleted, while headers and item nodes stay. The removal is lost on
  ''' the next LoadRecord unless it is saved first.
  ''' </summary>
  Private Sub btnDeleteRule_Click(sender As Object, e As EventArgs) Handles btnDeleteRule.Click
    Dim oSelectedNode As TreeNode
    Dim oNodeTag As cTaxGroupsLinksTreeRec = Nothing


    oSelectedNode = treeTaxGroupLinks.SelectedNode
    If (Not oSelectedNode Is Nothing) Then
      oNodeTag = oSelectedNode.Tag
      If (Not oNodeTag Is Nothing) Then
        If (oNodeTag.m_eNodeType = cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.NODETYPE_DISPLAY_LINE) Then
          oSelectedNode.Remove()
        End If

      End If
    End If
    treeTaxGroupLinks.Focus()
  End Sub
End Class
