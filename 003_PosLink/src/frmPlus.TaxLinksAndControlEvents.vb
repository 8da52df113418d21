' Saves a PLU's tax group links and handles the form's barcode, tax-link tree, option and variant
' controls. Tax links are edited only in treeTaxGroupLinks. Removing a link node queues it in
' m_arrDeletedTaxGroups, and SaveTaxGroupLinks later deletes those rows by ID and writes every
' remaining link node to TaxGroupLinks. Barcodes are added and removed only in ListBoxExBarcodes,
' with duplicates checked against the list and the barcode cache. The constructor creates the
' recordsets and lists the form reads and sets up the variants list, whose description column
' m_objVariantsList_OnAddCustomField fills.
Imports EposDatabase


Partial Public Class frmPlus
    Inherits frmProgramBase

    ''' <summary>
    ''' Deletions run first, and the queue is cleared so a second save does not repeat them. Then
    ''' each link found three levels down the tree (root, tax group, link) is written as an upsert
    ''' keyed on LinkType, SeatingArea and LinkTypeOffset.
    ''' </summary>
    Private Sub SaveTaxGroupLinks()
        Dim Node As TreeNode
        Dim TaxGroupNode As TreeNode
        Dim TaxGroupLink As EposDatabase.cTaxGroupLinks.cTaxGroupsLinksTreeRec = Nothing
        Dim objTaxLinks As New EposDatabase.cTaxGroupLinks

        'first delete any deleted records
        For Each Node In m_arrDeletedTaxGroups
            TaxGroupLink = Node.Tag
            If Not TaxGroupLink Is Nothing Then
                ' Only links with a positive ID issue a delete; the others are simply dropped with
                ' the queue.
                If TaxGroupLink.m_lID > 0 Then
                    objTaxLinks.Execute("Delete FRom TaxGroupLinks Where ID = " & TaxGroupLink.m_lID, True)
                End If
            End If
        Next
        m_arrDeletedTaxGroups.Clear()

        For Each Node In treeTaxGroupLinks.Nodes
            For Each TaxGroupNode In Node.Nodes
                For Each LinkNode As TreeNode In TaxGroupNode.Nodes
                    TaxGroupLink = LinkNode.Tag
                    If TaxGroupLink.m_eNodeType = EposDatabase.cTaxGroupLinks.cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.TaxGroupLink Then
                        ' The row is found by link type, item offset and seating area, so the tax
                        ' group is the only field a save changes on an existing row. If Open
                        ' fails, nothing is written for this link, but Close still runs.
                        If objTaxLinks.Open("Select * From TaxGroupLinks Where LinkType=" & TaxGroupLink.m_eLinkType _
                                            & " AND SeatingArea=" & TaxGroupLink.m_lSeatingArea & " AND LinkTypeOffset = " & TaxGroupLink.m_lItemOffset, False) Then

                            ' When no row exists yet, the key fields are set, and this happens
                            ' only on insert because an edited row already holds them.
                            If objTaxLinks.EOF Then
                                'new record
                                objTaxLinks.AddNew()
                                objTaxLinks.SetFields("LinkType", TaxGroupLink.m_eLinkType)
                                objTaxLinks.SetFields("LinkTypeOffset", TaxGroupLink.m_lItemOffset)
                                objTaxLinks.SetFields("SeatingArea", TaxGroupLink.m_lSeatingArea)
                            Else
                                objTaxLinks.Edit()
                            End If
                            ' Set on both paths, so a link with tax group 2 writes 2 whether its
                            ' row was just added or already existed.
                            objTaxLinks.SetFields("TaxGroup", TaxGroupLink.m_lTaxGroup)
                            objTaxLinks.Update()
                        End If
                        objTaxLinks.Close()
                    End If
                Next
            Next
        Next

    End Sub
    ''' <summary>
    ''' Creates the recordsets and lists LoadRecord reads; the variants list keeps one row a
    ''' variant PLU (column 1) with its description (column 2).
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_rstPlu = New cPlu
        m_rstPluPrices = New cPluPrices
        m_arrPricesCache = New Hashtable
        m_rstBarCodes = New cBarcodes
        m_rstPluInfo = New cPluInfo
        m_rstPluStock = New cPluStock
        m_arrDeletedTaxGroups = New ArrayList
        m_rstPluCondimentOptionsHeader = New cCondimentOptionsHeader
        m_rstVariants = New cPLUVariants
        m_rstPluOptions = New cPluOptions
        m_arrAllergenControls = New ArrayList
        m_arrAllergenCombos = New ArrayList

        ' Binds the variants recordset to lstVariants with its add and delete buttons, keyed on
        ' VariantPlu. Column 2 has no field name, so its text comes from OnAddCustomField.
        m_objVariantsList = New cListHandler(m_rstVariants, "VariantPlu", lstVariants, btnAddNewVariants, btnDeleteVariants)
        m_objVariantsList.SetCol(1, "Variant Plu", "VariantPlu", 100, HorizontalAlignment.Left)
        m_objVariantsList.SetCol(2, "Description", String.Empty, 450, HorizontalAlignment.Left)
    End Sub

    ''' <summary>
    ''' Keeps the prices typed under the level that was shown, then shows the level chosen.
    ''' </summary>
    Private Sub comPriceLevel_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comPriceLevel.SelectedIndexChanged
        SavePrices()
        InitPrices()
    End Sub

    ''' <summary>
    ''' Adds a barcode to the list; one already listed, or carried by another PLU, is refused.
    ''' </summary>
    Private Sub btnAddBarcode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddBarcode.Click
        Dim frmChild As New frmAddBarcode()
        frmChild.StartPosition = FormStartPosition.CenterParent
        frmChild.ShowDialog(Me)

        If frmChild.DialogResult = DialogResult.OK AndAlso frmChild.m_szBarcode.Length > 0 Then
            Dim szBarcode As String = frmChild.m_szBarcode
            Dim lOnPlu As Long = 0
            ' A match already in the list counts as belonging to the PLU being edited,
            ' m_lCurrentOffset.
            For Each objItem As CustomControl.ListBoxEx.ListBoxExItem In ListBoxExBarcodes.Items
                If objItem IsNot Nothing AndAlso cUtilities.ObjectToString(objItem.Item(1, 1)) = szBarcode Then
                    lOnPlu = m_lCurrentOffset
                End If
            Next
            If lOnPlu = 0 Then
                ' The cache is checked only when the list has no match. A cached record on this
                ' same PLU is allowed, so a barcode removed and added again in one edit is
                ' accepted.
                Dim objRec As cBarcodeRec = m_rstBarCodes.FindCache(szBarcode)
                If objRec IsNot Nothing AndAlso objRec.m_lPluNo <> m_lCurrentOffset Then
                    lOnPlu = objRec.m_lPluNo
                End If
            End If

            If lOnPlu = 0 Then
                Dim objBarcodeRecord As New CustomControl.ListBoxEx.ListBoxExItem
                objBarcodeRecord.SetItem(1, 1, szBarcode)
                ListBoxExBarcodes.Items.Add(objBarcodeRecord)
            Else
                ShowError("Error", "Barcode Already Exists On Plu " & lOnPlu)
            End If
        End If

        ' The child form was shown modally, so it is disposed here whatever the result.
        frmChild.Dispose()
        frmChild = Nothing
    End Sub

    Private Sub btnRemoveBarcode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveBarcode.Click
        Dim objItem As CustomControl.ListBoxEx.ListBoxExItem = ListBoxExBarcodes.SelectedItem
        If objItem IsNot Nothing Then
            ListBoxExBarcodes.Items.Remove(objItem)
        Else
            ShowError("Error", "No Barcode Selected")
        End If
    End Sub

    ''' <summary>
    ''' Edits the tax group link double-clicked; Abort from the dialog removes it, and SaveTaxGroupLinks
    ''' then deletes its row.
    ''' </summary>
    Private Sub treeTaxGroupLinks_NodeMouseDoubleClick(ByVal sender As Object, ByVal e As TreeNodeMouseClickEventArgs) Handles treeTaxGroupLinks.NodeMouseDoubleClick
        Dim objNode As TreeNode = treeTaxGroupLinks.SelectedNode
        ' Nodes without a link record tag are ignored, and after the next check so are group
        ' nodes, so only link nodes open the editor.
        If objNode Is Nothing OrElse Not TypeOf objNode.Tag Is EposDatabase.cTaxGroupLinks.cTaxGroupsLinksTreeRec Then Exit Sub

        Dim objLink As EposDatabase.cTaxGroupLinks.cTaxGroupsLinksTreeRec = DirectCast(objNode.Tag, EposDatabase.cTaxGroupLinks.cTaxGroupsLinksTreeRec)
        If objLink.m_eNodeType <> EposDatabase.cTaxGroupLinks.cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.TaxGroupLink Then Exit Sub

        Dim frmChild As New frmTaxGroupLinksAdd(False, objLink, treeTaxGroupLinks, objNode)
        frmChild.ShowDialog()
        Select Case frmChild.DialogResult
            Case DialogResult.OK
                ' The node text is rebuilt from objLink, the same record the dialog was given.
                objNode.Text = objLink.NodeText
            Case DialogResult.Abort
                ' The removed node is kept in the queue because its Tag carries the ID that
                ' SaveTaxGroupLinks deletes by.
                m_arrDeletedTaxGroups.Add(objNode)
                objNode.Remove()
        End Select
        frmChild.Dispose()
        treeTaxGroupLinks.Focus()
    End Sub

    Private Sub btnDeleteRule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Node As TreeNode
        Dim TaxGroupLink As EposDatabase.cTaxGroupLinks.cTaxGroupsLinksTreeRec = Nothing

        Node = treeTaxGroupLinks.SelectedNode
        If Not Node Is Nothing Then
            TaxGroupLink = Node.Tag
            If Not TaxGroupLink Is Nothing Then
                ' Only link nodes can be removed, so selecting a root or tax group node does
                ' nothing.
                If TaxGroupLink.m_eNodeType = EposDatabase.cTaxGroupLinks.cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.TaxGroupLink Then
                    m_arrDeletedTaxGroups.Add(Node)
                    Node.Remove()
                End If
            End If
        End If
        treeTaxGroupLinks.Focus()

    End Sub
    Private Sub comPluOptionsList_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles comPluOptionsList.SelectionChangeCommitted
        ' SelectionChangeCommitted fires on user choices, so setting the combo from code does not
        ' reload the options.
        InitPluOptions()
    End Sub

    Private Sub txtReportQtyFactor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtReportQtyFactor.Load

    End Sub

    Private Sub comContainsDeitarySuitability_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comContainsDeitarySuitability.SelectedIndexChanged
        Dim objItem As CustomControl.ComboBoxExItem
        Dim lVal As Integer
        objItem = comContainsDeitarySuitability.SelectedItem
        ' Value 1 shows the diet suitability list and any other value hides it. With nothing
        ' selected, the visibility is left as it was.
        If Not objItem Is Nothing Then
            lVal = objItem.ItemData
            If lVal = 1 Then
                lstDietSuitability.Visible = True
            Else
                lstDietSuitability.Visible = False
            End If
        End If

    End Sub

    Private Sub m_objVariantsList_OnAddCustomField(ByVal sender As Object, ByVal iCol As Integer, ByVal objListView As System.Windows.Forms.ListView, ByRef objItem As cListHandler.cListItemRec) Handles m_objVariantsList.OnAddCustomField
        ' Only column 2 is built here. A temporary record holding just the variant PLU from column
        ' 1 supplies the description, so a row with variant PLU 1234 shows what GetDescription
        ' returns for 1234.
        Select Case iCol
            Case 2
                Dim lVarPLU As Long
                lVarPLU = objItem.GetValue(1) 'variant plu is col index 1
                Dim objTempRec As New EposDatabase.cPLUVariants.cPLUVariantsRec
                objTempRec.m_lVariantPlu = lVarPLU
                objItem.AddColItem(iCol, objTempRec.GetDescription)
        End Select
    End Sub

End Class
