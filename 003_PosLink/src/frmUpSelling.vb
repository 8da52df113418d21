' Edits one up-sell rule, made of a header row of display settings, detail rows that link the rule
' to sales groups or PLUs under two categories (apply-to and show), and a list of time
' restrictions. LoadRecord rebuilds both checkbox trees from the SalesGroups and PLUs tables and
' records every leaf node in a keyed cache. It then ticks each leaf whose key matches a stored
' detail row and copies that row's ID into the node's tag. SaveRecord writes the header, then
' turns tick changes into inserts and deletes. Because SaveRecord reads the tags that BuildTree
' creates, LoadRecord must have run for the current rule first.
Option Explicit On

Imports EposDatabase


Public Class frmUpSelling

    Private m_rstUpSellHead As New cUpSellRulesHead
    Private m_rstUpSellDet As New cUpSellRulesDet
    ''' <summary>
    ''' Maps each leaf's MakeKey string to its TreeNode for both trees at once. Collection.Add
    ''' throws on a repeated key, so a key may appear only once across both trees, and the cache
    ''' must be emptied before the trees are rebuilt.
    ''' </summary>
    Private m_objDataCache As New Collection
    Private m_rstTimeRestrictions As New cTimeRestrictions


    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Clears objTree and fills it with two unchecked roots, "Sales Group" and "PLU". Each leaf
    ''' gets a fresh cUpSellRulesDetRec tag holding the tree's category, the rule type and the group
    ''' or PLU number. Each leaf is also added to m_objDataCache under the tag's key, which is how
    ''' LoadRecord finds it again.
    ''' </summary>
    Public Sub BuildTree(ByVal objTree As CustomControl.TriStateTreeViewEx, ByVal etreeType As EposDatabase.cUpSellRulesDetRec.eRuleCat)
        Dim objTreeNode As TreeNode
        Dim objData As cUpSellRulesDetRec
        Dim objCacheKey As String
        Dim rstSaleGroups As New EposDatabase.cSalesGroups
        Dim rstPLU As New EposDatabase.cPlu
        Dim objRootNode As TreeNode = Nothing
        Dim strDescription As String
        Dim strTemp As String

        ' Stops the control from repainting while hundreds of nodes may be added; EndUpdate at the
        ' end re-enables it.
        objTree.BeginUpdate()

        objTree.Nodes.Clear()

        ' Root nodes have no checkbox and a Nothing tag; SaveRecord only inspects their children.
        objRootNode = objTree.AddTreeNode(objTree.Nodes, "Sales Group", 0, CustomControl.CheckBoxState.HideCheckBox, Nothing)
        rstSaleGroups.Open("Select * From SalesGroups Order By SalesGroupNo", True)

        Do While rstSaleGroups.EOF = False
            strDescription = rstSaleGroups.Fields("SalesGroupNo")
            ' For example, SalesGroupNo 7 with description "Drinks" becomes "[000007] Drinks".
            ' Numbers longer than six digits are not cut.
            strDescription = strDescription.PadLeft(6, "0")
            strDescription = "[" & strDescription & "] " & rstSaleGroups.StringValue("Description")
            objData = New cUpSellRulesDetRec
            objData.m_eRuleCat = etreeType
            objData.m_eRuleType = cUpSellRulesDetRec.eRuleType.SalesGroupRule
            objData.m_lRuleOffset = rstSaleGroups.Fields("SalesGroupNo")

            objTreeNode = objTree.AddTreeNode(objRootNode.Nodes, strDescription, 0, CustomControl.CheckBoxState.UnCheckedCheckBox, objData)
            objTreeNode.Checked = False
            strTemp = objData.MakeKey

            ' A duplicate key here raises an error and leaves the tree half built, because
            ' EndUpdate is not reached.
            m_objDataCache.Add(objTreeNode, strTemp)

            rstSaleGroups.MoveNext()
        Loop
        rstSaleGroups.Close()

        objRootNode = objTree.AddTreeNode(objTree.Nodes, "PLU", 0, CustomControl.CheckBoxState.HideCheckBox, Nothing)

        rstPLU.Open("Select * From PLUs Order By PLUNo", True)
        Do While rstPLU.EOF = False
            strDescription = rstPLU.Fields("PLUNo")
            strDescription = strDescription.PadLeft(6, "0")
            strDescription = "[" & strDescription & "] " & rstPLU.StringValue("Description")


            objData = New cUpSellRulesDetRec
            objData.m_eRuleCat = etreeType
            objData.m_eRuleType = cUpSellRulesDetRec.eRuleType.PluRule
            objData.m_lRuleOffset = rstPLU.Fields("PLUNo")

            objTreeNode = objTree.AddTreeNode(objRootNode.Nodes, strDescription, 0, CustomControl.CheckBoxState.UnCheckedCheckBox, objData)
            objTreeNode.Checked = False
            strTemp = objData.MakeKey

            m_objDataCache.Add(objTreeNode, strTemp)

            rstPLU.MoveNext()
        Loop
        rstPLU.Close()

        objTree.EndUpdate()

    End Sub

    ''' <summary>
    ''' Removes the header and detail rows for the current rule number, then its time restrictions.
    ''' The result reflects only the restriction delete. The trees and fields on screen are not
    ''' reset.
    ''' </summary>
    Public Overrides Function DeleteRecord() As Boolean

        m_rstUpSellHead.DeleteALL("RuleNo = " & m_lCurrentOffset)
        m_rstUpSellDet.DeleteALL("RuleNo = " & m_lCurrentOffset)
        DeleteRecord = m_rstTimeRestrictions.DeleteRestriction(cTimeRestrictionsRec.eNumRestrictionTypes.NumRestriction_UpSell, m_lCurrentOffset)

        ' Drops the cached copies so later Finds do not return the deleted rule.
        m_rstUpSellHead.RemoveCacheRec(m_lCurrentOffset)
        m_rstUpSellDet.RemoveCacheRec(m_lCurrentOffset)

    End Function

    Public Overrides Function SaveRecord() As Boolean
        Dim objApplyToNode As TreeNode
        Dim objApplyToChildNode As TreeNode
        Dim objApplyToData As cUpSellRulesDetRec
        Dim eNodeState As CustomControl.CheckBoxState

        ' Updates the existing header if one exists; otherwise inserts one keyed by the current
        ' rule number.
        If m_rstUpSellHead.Find("RuleNo=" & m_lCurrentOffset, False) = True Then
            m_rstUpSellHead.Edit()
        Else
            m_rstUpSellHead.AddNew()
            m_rstUpSellHead.SetLongValue("RuleNo", m_lCurrentOffset)
        End If

        m_rstUpSellHead.SetStringValue("Description", txtDescription.Text)
        m_rstUpSellHead.SetBoolValue("ChangeRule", chkChangeRule.Checked)
        m_rstUpSellHead.SetLongValue("MaxItemsToShow", txtMaxToShow.LongValue)
        m_rstUpSellHead.SetLongValue("TitleFontSize", txtTitleFontSize.LongValue)
        m_rstUpSellHead.SetLongValue("ItemsFontSize", txtItemFontSize.LongValue)
        m_rstUpSellHead.SetLongValue("SecondsToShow", txtSecondsToShow.LongValue)

        m_rstUpSellHead.Update()
        m_rstUpSellHead.Close()

        ' Walks only the second level, the leaves under each root. A ticked leaf with no stored ID
        ' gets a new detail row. An unticked leaf with an ID loses its row. Every other
        ' combination is left alone.
        For Each objApplyToNode In objTreeApplyTo.Nodes
            For Each objApplyToChildNode In objApplyToNode.Nodes
                objApplyToData = objApplyToChildNode.Tag
                eNodeState = objTreeApplyTo.GetTreeNodeState(objApplyToChildNode)

                If objApplyToData Is Nothing = False Then
                    ' A positive ID means LoadRecord matched this leaf to an existing row.
                    ' SaveRecord itself never writes new IDs back to the tags.
                    If objApplyToData.m_lDatabaseID > 0 Then
                        If eNodeState = CustomControl.CheckBoxState.UnCheckedCheckBox Then
                            m_rstUpSellDet.DeleteALL("ID=" & objApplyToData.m_lDatabaseID)
                        End If
                    Else
                        If eNodeState = CustomControl.CheckBoxState.CheckedCheckBox Then
                            ' Opens the detail set with a filter on ID -1 before AddNew, so the
                            ' insert is made on a freshly opened set rather than one left
                            ' positioned on rule rows.
                            m_rstUpSellDet.Find("ID=-1", False)
                            m_rstUpSellDet.AddNew()
                            m_rstUpSellDet.SetFields("RuleNo", m_lCurrentOffset)
                            m_rstUpSellDet.SetFields("RuleCat", objApplyToData.m_eRuleCat)
                            m_rstUpSellDet.SetFields("RuleType", objApplyToData.m_eRuleType)
                            m_rstUpSellDet.SetFields("RuleOffset", objApplyToData.m_lRuleOffset)
                            m_rstUpSellDet.Update()
                            m_rstUpSellDet.Close()
                        End If
                    End If
                End If
            Next
        Next

        ' Same handling for the show-items tree; its tags carry the Show category, so the rows
        ' differ from apply-to rows only in RuleCat.
        For Each objApplyToNode In objTreeShowItems.Nodes
            For Each objApplyToChildNode In objApplyToNode.Nodes
                objApplyToData = objApplyToChildNode.Tag
                eNodeState = objTreeShowItems.GetTreeNodeState(objApplyToChildNode)

                If objApplyToData Is Nothing = False Then
                    If objApplyToData.m_lDatabaseID > 0 Then
                        If eNodeState = CustomControl.CheckBoxState.UnCheckedCheckBox Then
                            m_rstUpSellDet.DeleteALL("ID=" & objApplyToData.m_lDatabaseID)
                        End If
                    Else
                        If eNodeState = CustomControl.CheckBoxState.CheckedCheckBox Then
                            m_rstUpSellDet.Find("ID=-1", False)
                            m_rstUpSellDet.AddNew()
                            m_rstUpSellDet.SetFields("RuleNo", m_lCurrentOffset)
                            m_rstUpSellDet.SetFields("RuleCat", objApplyToData.m_eRuleCat)
                            m_rstUpSellDet.SetFields("RuleType", objApplyToData.m_eRuleType)
                            m_rstUpSellDet.SetFields("RuleOffset", objApplyToData.m_lRuleOffset)
                            m_rstUpSellDet.Update()
                            m_rstUpSellDet.Close()
                        End If
                    End If
                End If
            Next
        Next

        ' Restrictions are persisted from whatever the list view holds now, including items added
        ' or removed in this session.
        Call m_rstTimeRestrictions.SaveListView(m_lCurrentOffset, lstRestrictions, cTimeRestrictionsRec.eNumRestrictionTypes.NumRestriction_UpSell)

        ' Reports success unconditionally; none of the database calls above are checked.
        SaveRecord = True
    End Function

    ''' <summary>
    ''' Rebuilds both trees and refills every control for rule lOffset. The cache is cleared first
    ''' because BuildTree re-adds the same keys and would otherwise fail on duplicates.
    ''' </summary>
    Public Overrides Function LoadRecord(ByVal lOffset As Long, ByVal szItemData As String) As Boolean
        Dim objNode As TreeNode
        Dim objQueryRule As New cUpSellRulesDetRec
        Dim eNodeState As CustomControl.CheckBoxState

        m_objDataCache.Clear()
        BuildTree(objTreeApplyTo, cUpSellRulesDetRec.eRuleCat.Apply)
        BuildTree(objTreeShowItems, cUpSellRulesDetRec.eRuleCat.Show)

        m_lCurrentOffset = lOffset
        txtOffset.Text = m_lCurrentOffset

        If m_rstUpSellHead.Find("RuleNo=" & m_lCurrentOffset, False) Then
            txtDescription.Text = m_rstUpSellHead.StringValue("Description")
            chkChangeRule.Checked = m_rstUpSellHead.BoolValue("ChangeRule")
            txtMaxToShow.Text = m_rstUpSellHead.LongValue("MaxItemsToShow")
            txtTitleFontSize.Text = m_rstUpSellHead.LongValue("TitleFontSize")
            txtItemFontSize.Text = m_rstUpSellHead.LongValue("ItemsFontSize")
            txtSecondsToShow.Text = m_rstUpSellHead.LongValue("SecondsToShow")
        Else
            ' No header means a new rule: there is nothing to delete, and defaults of 3 items with
            ' 12-point fonts are shown. Description and SecondsToShow keep whatever text they
            ' already hold.
            DELETEButtonVisible = False
            txtMaxToShow.Text = "3"
            txtTitleFontSize.Text = "12"
            txtItemFontSize.Text = "12"
        End If

        m_rstUpSellHead.Close()

        ' Steps through the detail rows returned for this rule number until EOF.
        If m_rstUpSellDet.Find("RuleNo=" & m_lCurrentOffset, False) Then
            Do While m_rstUpSellDet.EOF = False
                ' One record object is reused for every row; only its key is read here.
                objQueryRule.InitFromDatabase(m_rstUpSellDet)

                ' A row whose group or PLU no longer appears in the trees has no node. It is
                ' skipped and stays in the database untouched.
                If m_objDataCache.Contains(objQueryRule.MakeKey) Then
                    objNode = m_objDataCache(objQueryRule.MakeKey)
                    Dim objRule As cUpSellRulesDetRec

                    objRule = objNode.Tag
                    If objRule Is Nothing = False Then
                        ' Storing the row ID is what lets SaveRecord delete this row if the user
                        ' later unticks the node.
                        objRule.m_lDatabaseID = m_rstUpSellDet.Fields("ID")
                    End If

                    objNode.Checked = True

                End If


                m_rstUpSellDet.MoveNext()
            Loop
        End If
        m_rstUpSellDet.Close()

        ' Fills the restriction list for this rule; SaveRecord later writes the list back.
        Call m_rstTimeRestrictions.InitListView(m_lCurrentOffset, lstRestrictions, cTimeRestrictionsRec.eNumRestrictionTypes.NumRestriction_UpSell)

        LoadRecord = True
    End Function

    Private Sub frmCID_OnDeletePressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.OnDeletePressed
        DeleteRecord()
    End Sub

    ''' <summary>
    ''' SaveRecord's result is ignored, so OK proceeds whether or not the save worked.
    ''' </summary>
    Private Sub frmCID_OnOKPressed(ByVal sender As Object, ByVal e As PosLink.frmProgramBase.ProgramOKEventArgs) Handles MyBase.OnOKPressed
        SaveRecord()
    End Sub

    ''' <summary>
    ''' A ticked ChangeRule locks the apply-to tree. Its existing ticks are still saved as they
    ''' stand. Setting the box in LoadRecord also raises this event when the value changes, so the
    ''' lock follows the loaded flag.
    ''' </summary>
    Private Sub chkChangeRule_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkChangeRule.CheckedChanged
        objTreeApplyTo.Enabled = Not chkChangeRule.Checked
    End Sub

    Private Sub btnDeleteRestriction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDeleteRestriction.Click
        Call m_rstTimeRestrictions.RemoveSelectedItem(lstRestrictions)
    End Sub

    ''' <summary>
    ''' Opens the restriction dialog in add mode (True) with an empty record for the dialog to fill.
    ''' Only on OK is the record added to the list, and it reaches the database at the next
    ''' SaveRecord.
    ''' </summary>
    Private Sub btnAddNewRestriction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddNewRestriction.Click
        Dim objTimeRestrictionRec As New cTimeRestrictionsRec
        Dim frmRestriction As frmChangeTimeRestriction

        frmRestriction = New frmChangeTimeRestriction(True, m_lCurrentOffset, objTimeRestrictionRec, cTimeRestrictionsRec.eNumRestrictionTypes.NumRestriction_UpSell, m_rstTimeRestrictions.WantDescription)
        frmRestriction.StartPosition = FormStartPosition.CenterScreen
        frmRestriction.ShowDialog()

        If frmRestriction.DialogResult = Windows.Forms.DialogResult.OK Then
            Call m_rstTimeRestrictions.AddListItem(objTimeRestrictionRec, lstRestrictions)
        End If

        frmRestriction.Dispose()
    End Sub

    ''' <summary>
    ''' Edits the first selected restriction. OK refreshes the list row from the edited record, and
    ''' Abort from the dialog removes the row. Any other result leaves the row as it was, although
    ''' the record object may already have been changed by the dialog.
    ''' </summary>
    Private Sub lstRestrictions_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstRestrictions.DoubleClick
        Dim objListItem As ListViewItem = Nothing
        Dim objTimeRestriction As cTimeRestrictionsRec
        Dim frmRestriction As frmChangeTimeRestriction

        If lstRestrictions.SelectedItems.Count > 0 Then
            ' Guards the read of the first selected item; on failure objListItem stays Nothing and
            ' the handler does nothing.
            Try
                objListItem = lstRestrictions.SelectedItems.Item(0)
            Catch ex As Exception
                objListItem = Nothing
            End Try
        End If

        If objListItem Is Nothing = False Then
            objTimeRestriction = objListItem.Tag

            If objTimeRestriction Is Nothing = False Then
                frmRestriction = New frmChangeTimeRestriction(False, m_lCurrentOffset, objTimeRestriction, cTimeRestrictionsRec.eNumRestrictionTypes.NumRestriction_UpSell, m_rstTimeRestrictions.WantDescription)
                frmRestriction.StartPosition = FormStartPosition.CenterScreen
                frmRestriction.ShowDialog()

                If frmRestriction.DialogResult = Windows.Forms.DialogResult.OK Then
                    Call m_rstTimeRestrictions.InitItem(objListItem, objTimeRestriction)
                End If
                If frmRestriction.DialogResult = Windows.Forms.DialogResult.Abort Then
                    Call m_rstTimeRestrictions.RemoveItem(objListItem, lstRestrictions)
                End If

                frmRestriction.Dispose()
            End If
        End If
    End Sub

End Class
