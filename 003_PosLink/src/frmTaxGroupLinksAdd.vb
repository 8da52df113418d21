''' <summary>
''' Shows a dialog for adding or editing a rule that links a seating area to a tax group, for one
''' node of a tri-state tree whose Tag holds a tax group link tree record. The constructor reads the
''' node's Tag and looks at the nodes around it to find which seating areas other rules already use.
''' It fills the seating area combo with the areas that are still free, fills the tax group combo,
''' and adds the linked item's description to the title. When OK is pressed, the handler copies the
''' chosen area and tax group into the record object that was passed to the constructor.
''' AnyAreasValid lets the code that opens the form see whether any area was left to pick.
''' </summary>
Public Class frmTaxGroupLinksAdd

#Region " Declarations "

    Private m_rstTaxGroupLinks As New EposDatabase.cTaxGroupLinks
    Private m_objNode As TreeNode
    Private m_objTreeControl As CustomControl.TriStateTreeViewEx
    ''' <summary>
    ''' The node's Tag as a tree record. Its node type decides which nodes are checked for areas
    ''' already in use, and its link type decides what the title names.
    ''' </summary>
    Private m_objTreeData As EposDatabase.cTaxGroupLinks.cTaxGroupsLinksTreeRec
    Private m_bAnyAreasValid As Boolean
    ''' <summary>
    ''' The record passed to the constructor. OK writes the selected area and tax group back into
    ''' this same object.
    ''' </summary>
    Private m_objRec As EposDatabase.cTaxGroupLinks.cTaxGroupsLinksTreeRec
    Private m_bNewRecord As Boolean = False

#End Region

#Region " Properties "

    Public ReadOnly Property AnyAreasValid() As Boolean
        Get
            Return m_bAnyAreasValid
        End Get
    End Property

#End Region

#Region " Public Methods "

    Public Sub New(ByVal bNewRecord As Boolean, _
      ByRef objRec As EposDatabase.cTaxGroupLinks.cTaxGroupsLinksTreeRec, _
      ByVal objTreeControl As CustomControl.TriStateTreeViewEx, _
      ByVal objNode As TreeNode)

        InitializeComponent()

        m_bDoesNotBroadcast = True

        Dim oTaxGroupsHeader As New EposDatabase.cTaxGroupsHeader

        oTaxGroupsHeader.InitCombo(comTaxGroup, String.Empty)

        m_objTreeControl = objTreeControl
        m_objNode = objNode
        m_objTreeData = m_objNode.Tag
        m_objRec = objRec
        m_bNewRecord = bNewRecord

        WantDeleteConfirmation = False

        ' Delete is offered only when editing a rule that already exists.
        If bNewRecord Then
            DELETEButtonVisible = False
        Else
            DELETEButtonVisible = True
        End If

        Dim strTitle As String = String.Empty
        Dim objHtItems As New Hashtable
        Dim objNodes As TreeNodeCollection = Nothing

        ' Picks the node collection that holds the peer area rules. For a DateTypeNode the peers
        ' are its siblings, and for a TypeNode they are its children. A TimeNode leaves objNodes
        ' as Nothing, so no area is excluded.
        Select Case m_objTreeData.m_eNodeType
            Case EposDatabase.cTaxGroupLinks.cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.DateTypeNode
                objNodes = m_objNode.Parent.Nodes
            Case EposDatabase.cTaxGroupLinks.cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.TypeNode
                objNodes = m_objNode.Nodes
            Case EposDatabase.cTaxGroupLinks.cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.TimeNode
        End Select

        If Not objNodes Is Nothing Then

            For Each objNodeCheck As TreeNode In objNodes
                Dim objRecCheck As EposDatabase.cTaxGroupLinks.cTaxGroupsLinksTreeRec = objNodeCheck.Tag
                ' Only DateTypeNode entries mark an area as taken. The ContainsKey check is needed
                ' because Hashtable.Add throws on a key that is already present.
                If objRecCheck.m_eNodeType = EposDatabase.cTaxGroupLinks.cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.DateTypeNode Then
                    If Not (objHtItems.ContainsKey(objRecCheck.m_lSeatingArea)) Then objHtItems.Add(objRecCheck.m_lSeatingArea, Nothing)
                End If
            Next objNodeCheck

        End If

        If Not bNewRecord Then
            ' When editing, this rule's own area was collected as taken. Removing it keeps that
            ' area in the combo, so the later SelectedItemData assignment can find it. For
            ' example, if the peers use areas 1, 2 and 3 and this rule is area 2, the excluded set
            ' becomes {1, 3}.
            If objHtItems.Contains(m_objTreeData.m_lSeatingArea) Then objHtItems.Remove(m_objTreeData.m_lSeatingArea)
        End If

        Dim rsAreas As New EposDatabase.cSeatingAreas
        Dim objComboItem As CustomControl.ComboBoxExItem
        Dim lAreaNo As Long

        comSeatingArea.Items.Clear()
        comSeatingArea.AddCol(1, 400)

        ' Walks the area rows until EOF and lists only the areas not excluded. AreaNo is stored as
        ' ItemData, which is the value SelectedItemData returns when OK is pressed.
        If rsAreas.Find("", True) Then
            Do While Not rsAreas.EOF
                lAreaNo = rsAreas.Fields("AreaNo")

                If Not (objHtItems.Contains(lAreaNo)) Then
                    objComboItem = New CustomControl.ComboBoxExItem
                    objComboItem.SetItem(1, rsAreas.Fields("Description"))
                    objComboItem.ItemData = lAreaNo
                    comSeatingArea.Items.Add(objComboItem)
                End If
                rsAreas.MoveNext()
            Loop
        End If
        rsAreas.Close()

        ' When no free area is left, the combo stays empty with no selection and AnyAreasValid
        ' reports False.
        If comSeatingArea.Items.Count > 0 Then
            comSeatingArea.SelectedIndex = 0
            m_bAnyAreasValid = True
        Else
            m_bAnyAreasValid = False
        End If

        If comTaxGroup.Items.Count > 0 Then
            comTaxGroup.SelectedIndex = 0
        End If

        If Not m_objTreeData Is Nothing Then

            ' Looks up the linked item's description by m_lItemOffset for the kind of link it is.
            ' If the lookup finds nothing, strTitle stays empty and the title ends in " For ".
            Select Case m_objTreeData.m_eLinkType
                Case EposDatabase.cTaxGroupLinks.eLinkType.PluNode
                    Dim oRec As EposDatabase.cPluRec = New EposDatabase.cPlu().FindCache(m_objTreeData.m_lItemOffset)

                    If oRec IsNot Nothing Then
                        strTitle = oRec.Description
                    End If

                Case EposDatabase.cTaxGroupLinks.eLinkType.SalesGroupNode
                    Dim rRec As EposDatabase.cSalesGroupRec = New EposDatabase.cSalesGroups().FindCache(CInt(m_objTreeData.m_lItemOffset))

                    If rRec IsNot Nothing Then
                        strTitle = rRec.Description
                    End If

                Case EposDatabase.cTaxGroupLinks.eLinkType.MajorGroupNode
                    Dim rRec As EposDatabase.cMajorGroupRec = New EposDatabase.cMajorGroups().FindCache(CInt(m_objTreeData.m_lItemOffset))

                    If rRec IsNot Nothing Then
                        strTitle = rRec.Description
                    End If

                Case EposDatabase.cTaxGroupLinks.eLinkType.TaxRateNode
                    Dim rRec As EposDatabase.cTaxRatesRec = New EposDatabase.cTaxRates().FindCache(m_objTreeData.m_lItemOffset)

                    If rRec IsNot Nothing Then
                        strTitle = rRec.Description
                    End If

                Case EposDatabase.cTaxGroupLinks.eLinkType.System
                    strTitle = "System"
            End Select

            Title = Title & " For " & strTitle
        End If

        ' Runs after the first-item defaults, so an existing rule's stored area and tax group
        ' replace them; a new rule holds none yet (0) and keeps the defaults.
        If Not bNewRecord Then
            comSeatingArea.SelectedItemData = m_objRec.m_lSeatingArea
            comTaxGroup.SelectedItemData = m_objRec.m_lTaxGroup
        End If

    End Sub

#End Region

#Region " Event Handlers "

    Private Sub frmTaxGroupLinksAdd_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles Me.OnOKPressed

        Dim strTitle As String = String.Empty
        Dim lSeatingArea As Long = comSeatingArea.SelectedItemData
        Dim lTaxGroup As Long = comTaxGroup.SelectedItemData
        Dim objParentRec As EposDatabase.cTaxGroupLinks.cTaxGroupsLinksTreeRec = m_objNode.Parent.Tag
        Dim objCurrRec As EposDatabase.cTaxGroupLinks.cTaxGroupsLinksTreeRec = m_objNode.Tag
        ' Builds display text in the form "area = tax group". When a lookup fails it falls back to
        ' generic text; for example, tax group 5 with no matching row gives "Tax Group 5".
        Dim rsArea As EposDatabase.cSeatingAreasRec = New EposDatabase.cSeatingAreas().FindCache(lSeatingArea)

        If rsArea IsNot Nothing Then
            strTitle = strTitle & rsArea.Description & " = "
        Else
            strTitle = strTitle & "Seating Area = "
        End If

        Dim rsTax As New EposDatabase.cTaxGroupsHeader

        If rsTax.Find("TaxGroupNo=" & lTaxGroup, False) Then
            strTitle = strTitle & rsTax.StringValue("Description")
        Else
            strTitle = strTitle & "Tax Group " & lTaxGroup
        End If
        rsTax.Close()

        ' These assignments change the object the constructor received, so the values are seen
        ' through any other reference to that record.
        m_objRec.m_lTaxGroup = comTaxGroup.SelectedItemData
        m_objRec.m_lSeatingArea = comSeatingArea.SelectedItemData

    End Sub

#End Region

End Class
