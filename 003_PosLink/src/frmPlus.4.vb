Imports EposDatabase


Partial Public Class frmPlus
    Inherits frmProgramBase

    ''' <summary>
    ''' Deletes run before the upserts. Each link node is then written under the key LinkType,
    ''' SeatingArea and LinkTypeOffset. The tree is read three levels deep: top node, tax group
    ''' node, link node.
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
                ' An ID of zero or less means the record was never stored, so there is no row to
                ' delete.
                If TaxGroupLink.m_lID > 0 Then
                    objTaxLinks.Execute("Delete FRom TaxGroupLinks Where ID = " & TaxGroupLink.m_lID, True)
                End If
            End If
        Next
        ' Emptied so a later save does not send the same deletes again.
        m_arrDeletedTaxGroups.Clear()

        For Each Node In treeTaxGroupLinks.Nodes
            For Each TaxGroupNode In Node.Nodes
                For Each LinkNode As TreeNode In TaxGroupNode.Nodes
                    TaxGroupLink = LinkNode.Tag
                    ' Only link nodes become rows. Nodes of the other types only group them.
                    If TaxGroupLink.m_eNodeType = EposDatabase.cTaxGroupLinks.cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.TaxGroupLink Then
                        If objTaxLinks.Open("Select * From TaxGroupLinks Where LinkType=" & TaxGroupLink.m_eLinkType _
                                            & " AND SeatingArea=" & TaxGroupLink.m_lSeatingArea & " AND LinkTypeOffset = " & TaxGroupLink.m_lItemOffset, False) Then

                            ' No row for this key, so the key fields are set once. An existing row
                            ' only has its TaxGroup changed.
                            If objTaxLinks.EOF Then
                                'new record
                                objTaxLinks.AddNew()
                                objTaxLinks.SetFields("LinkType", TaxGroupLink.m_eLinkType)
                                objTaxLinks.SetFields("LinkTypeOffset", TaxGroupLink.m_lItemOffset)
                                objTaxLinks.SetFields("SeatingArea", TaxGroupLink.m_lSeatingArea)
                            Else
                                objTaxLinks.Edit()
                            End If
                            objTaxLinks.SetFields("TaxGroup", TaxGroupLink.m_lTaxGroup)
                            objTaxLinks.Update()
                        End If
                        ' Closed whether or not Open succeeded, so the object can be reused for
                        ' the next node.
                        objTaxLinks.Close()
                    End If
                Next
            Next
        Next

    End Sub
    Private Sub btnDeleteRule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Node As TreeNode
        Dim TaxGroupLink As EposDatabase.cTaxGroupLinks.cTaxGroupsLinksTreeRec = Nothing

        Node = treeTaxGroupLinks.SelectedNode
        If Not Node Is Nothing Then
            TaxGroupLink = Node.Tag
            If Not TaxGroupLink Is Nothing Then
                ' Only link nodes can be removed. Seating area and tax group nodes stay.
                If TaxGroupLink.m_eNodeType = EposDatabase.cTaxGroupLinks.cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.TaxGroupLink Then
                    Node.Remove()
                End If
            End If
        End If
        treeTaxGroupLinks.Focus()

    End Sub
    Private Sub comPluOptionsList_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles comPluOptionsList.SelectionChangeCommitted
        InitPluOptions()
    End Sub

    Private Sub txtReportQtyFactor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtReportQtyFactor.Load

    End Sub

    Private Sub comContainsDeitarySuitability_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles comContainsDeitarySuitability.SelectedIndexChanged
        Dim objItem As CustomControl.ComboBoxExItem
        Dim lVal As Integer
        objItem = comContainsDeitarySuitability.SelectedItem
        If Not objItem Is Nothing Then
            lVal = objItem.ItemData
            ' ItemData 1 shows the suitability list and any other value hides it. With nothing
            ' selected, visibility is left unchanged.
            If lVal = 1 Then
                lstDietSuitability.Visible = True
            Else
                lstDietSuitability.Visible = False
            End If
        End If

    End Sub

    Private Sub m_objVariantsList_OnAddCustomField(ByVal sender As Object, ByVal iCol As Integer, ByVal objListView As System.Windows.Forms.ListView, ByRef objItem As cListHandler.cListItemRec) Handles m_objVariantsList.OnAddCustomField
        Select Case iCol
            ' Column 2 shows a description built from the variant PLU held in column 1.
            Case 2
                Dim lVarPLU As Long
                lVarPLU = objItem.GetValue(1) 'variant plu is col index 1
                Dim objTempRec As New EposDatabase.cPLUVariants.cPLUVariantsRec
                objTempRec.m_lVariantPlu = lVarPLU
                objItem.AddColItem(iCol, objTempRec.GetDescription)
        End Select
    End Sub

End Class
