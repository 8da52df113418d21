' Loads and saves a PLU's side data: the adjustment-group baskets it belongs to, its dietary
' requirement and suitability links, its allergen answers, the tax-group links shown in a tree,
' and its modifier and condiment prices at each price level. Each Init or Load method reads
' database record sets for the current PLU number (m_lCurrentOffset) into list views, combos or
' caches. The matching Save method walks the same controls and adds, edits or deletes rows item by
' item. Prices pass through m_arrPricesCache, keyed by price level: LoadPrices fills it,
' InitPrices shows one level, and SavePrices copies the fields back before the level changes.
' SetControls fills the lookup combos only once per form, and LoadAllergens builds allergen combos
' at run time and hooks a handler that SaveAllergens and RemoveAlergenHandlers take off again.
Imports EposDatabase
Imports PosLink.modFormUtils
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports CustomControl


Partial Public Class frmPlus
    Inherits frmProgramBase


#Region "Declares"
    ''' <summary>Set once SetControls has filled the lists.</summary>
    Private m_bControlsSet As Boolean
#End Region


#Region "Private Methods"

    ''' <summary>
    ''' Rebuilds the basket list with one row for each adjustment group numbered above 0, then sets
    ''' each row's Status from how the current PLU belongs to that group. The toggle stays enabled
    ''' only for a direct PLU link that is not an exclusion, or for a group with no link at all.
    ''' Memberships through a major or sales group, and all exclusions, are shown as text and
    ''' locked, so SaveBasketStatus never touches them.
    ''' </summary>
    Private Sub InitBaskets()

        Dim objRomListViewItem As RoundedListview.RoundedListViewItem
        Dim objAdjustGroups As cAdjustMentGroups
        Dim objAdjustMentGroupsDetail As cAdjustMentGroupsDetail
        Dim objAdjustMentGroupDetailRec As cAdjustMentGroupsDetailCacheRec
        Dim objBasketStatus As cAdjustMentGroupsDetailCacheRec.cBasketStatus
        Dim objPluRec As cPluRec
        Dim objSalesGroupRec As cSalesGroupRec
        Dim objSalesGroups As cSalesGroups

        Dim lMajorGroup As Integer = 0

        lstBaskets.ClearCols()
        lstBaskets.ClearItems()

        lstBaskets.AddCol(1, 1, 50, StringAlignment.Near, "No")
        lstBaskets.AddCol(2, 1, 200, StringAlignment.Near, "Description")
        lstBaskets.AddCol(3, 1, 100, StringAlignment.Near, "Status")
        ' Column 3 is the toggle column: a toggled row shows "In Basket" and an untoggled row
        ' shows nothing.
        lstBaskets.SetToggleCol(3, "In Basket", "")

        lstBaskets.ShowHeaders = True
        lstBaskets.DisableDoubleClick = True
        lstBaskets.ItemPadding = 15
        lstBaskets.MultiToggleMode = True

        ' Load Basket details
        objAdjustGroups = New cAdjustMentGroups
        objAdjustGroups.Find("", True)
        While objAdjustGroups.EOF = False
            ' Groups numbered 0 or below are left out of the list.
            If objAdjustGroups.LongValue("AdjustMentNo") > 0 Then
                objRomListViewItem = New RoundedListview.RoundedListViewItem
                objRomListViewItem.SetItem(1, 1, objAdjustGroups.Fields("AdjustMentNo"))
                objRomListViewItem.SetItem(2, 1, objAdjustGroups.Fields("Description"))
                ' ItemData keeps the group number, so the status loop below and SaveBasketStatus
                ' can find the group again.
                objRomListViewItem.ItemData = objAdjustGroups.Fields("AdjustMentNo")
                lstBaskets.AddItem(objRomListViewItem)
            End If

            objAdjustGroups.MoveNext()
        End While
        objAdjustGroups.Close()

        ' Set current Basket status
        objPluRec = New cPluRec
        ' The temporary record carries the sales group currently selected on the form rather than
        ' the saved one, so an unsaved sales group change already affects the statuses shown.
        objPluRec.m_lPluNo = m_lCurrentOffset
        objPluRec.m_iSalesGroup = comSalesGroup.SelectedItemData

        objSalesGroups = New cSalesGroups
        objSalesGroupRec = objSalesGroups.FindCache(objPluRec.m_iSalesGroup)

        ' lMajorGroup stays 0 when the selected sales group is not in the cache.
        If Not objSalesGroupRec Is Nothing Then lMajorGroup = objSalesGroupRec.m_iMajorGroup

        objAdjustMentGroupsDetail = New cAdjustMentGroupsDetail

        ' Loop throught the list of basket details and check wether they contain the plu.
        For Each objRomListViewItem In lstBaskets.GetItems
            ' Every row starts untoggled and locked, and only the cases below unlock it.
            objRomListViewItem.ToggleState = False
            objRomListViewItem.DisableItemToggle = True

            ' A group with no cached detail record keeps its locked, untoggled start state.
            objAdjustMentGroupDetailRec = objAdjustMentGroupsDetail.FindCache(objRomListViewItem.ItemData)
            If Not objAdjustMentGroupDetailRec Is Nothing Then

                ' Add line to basket
                objBasketStatus = objAdjustMentGroupDetailRec.BelongsToBasket(objPluRec.m_lPluNo, objPluRec.m_iSalesGroup, lMajorGroup, 0)

                ' Example: the PLU's sales group is listed in basket 3 as a sales group link, so
                ' row 3 shows "In Sales Group" and stays locked.
                Select Case objBasketStatus.m_eInGroup

                    Case cAdjustMentGroupsDetailRec.enumLinkType.MajorGroup

                        If objBasketStatus.m_bExclude = True Then

                            objRomListViewItem.SetItem(3, 1, "Exclude In Major Group")

                        Else

                            objRomListViewItem.SetItem(3, 1, "In Major Group")

                        End If


                    Case cAdjustMentGroupsDetailRec.enumLinkType.SalesGroup

                        If objBasketStatus.m_bExclude = True Then

                            objRomListViewItem.SetItem(3, 1, "Exclude In Sales Group")

                        Else

                            objRomListViewItem.SetItem(3, 1, "In Sales Group")

                        End If

                    Case cAdjustMentGroupsDetailRec.enumLinkType.[Plu]

                        If objBasketStatus.m_bExclude = True Then

                            objRomListViewItem.SetItem(3, 1, "Exclude In Plu")

                        Else

                            ' A direct, non-excluded PLU link is the only membership the user can
                            ' remove here, so it shows as toggled on and editable.
                            objRomListViewItem.DisableItemToggle = False
                            objRomListViewItem.ToggleState = True

                        End If

                    Case Else

                        ' With no link at any level, the row is unlocked but off, so toggling it
                        ' adds the PLU to the basket.
                        objRomListViewItem.DisableItemToggle = False

                End Select
            End If

            ' Recording the state as loaded lets SaveBasketStatus write only the rows the user
            ' actually changed.
            objRomListViewItem.OriginalToggleState = objRomListViewItem.ToggleState
        Next

    End Sub

    ''' <summary>
    ''' Fills lstDietRequirements with every dietary requirement whose Offset is above 0, then ticks
    ''' the ones linked to the current PLU in PLUDietReq. Each link row is matched to a list row by
    ''' comparing DietRecOffset with the row's ItemData. A link to a requirement that is not in the
    ''' list is ignored.
    ''' </summary>
    Private Sub InitDietRequirements()


        Dim objRomListViewItem As RoundedListview.RoundedListViewItem
        Dim objDietaryRequirements As cDietaryRequirements
        Dim objPLUDietReq As cPLUDietReq

        lstDietRequirements.ClearItems()
        lstDietRequirements.ClearCols()

        lstDietRequirements.AddCol(1, 1, 50, StringAlignment.Near, "No")
        lstDietRequirements.AddCol(2, 1, 200, StringAlignment.Near, "Description")
        lstDietRequirements.AddCol(3, 1, 100, StringAlignment.Near, "")
        ' Ticked rows show "Yes" in column 3, and unticked rows show an empty string.
        lstDietRequirements.SetToggleCol(3, "Yes", String.Empty)

        lstDietRequirements.DisableDoubleClick = True
        lstDietRequirements.ShowHeaders = True
        lstDietRequirements.ItemPadding = 15
        lstDietRequirements.MultiToggleMode = True

        ' Load in Dietary Requirements.
        objDietaryRequirements = New cDietaryRequirements
        objDietaryRequirements.Find(String.Empty, True)
        While objDietaryRequirements.EOF = False
            If objDietaryRequirements.LongValue("Offset") > 0 Then
                objRomListViewItem = New RoundedListview.RoundedListViewItem
                objRomListViewItem.SetItem(1, 1, objDietaryRequirements.LongValue("Offset"))
                objRomListViewItem.SetItem(2, 1, objDietaryRequirements.StringValue("Description"))
                objRomListViewItem.ItemData = objDietaryRequirements.LongValue("Offset")
                lstDietRequirements.AddItem(objRomListViewItem)
            End If

            objDietaryRequirements.MoveNext()
        End While
        objDietaryRequirements.Close()

        ' Set Plu Values.
        objPLUDietReq = New cPLUDietReq

        ' If the query fails to open, the list stays fully unticked; Close is still called after
        ' the If block.
        If objPLUDietReq.Open("Select * From PLUDietReq Where PluNo=" & m_lCurrentOffset, False) Then
            While objPLUDietReq.EOF = False
                For Each objRomListViewItem In lstDietRequirements.GetItems
                    ' ItemData is an Object, so it is converted to a Long before being compared
                    ' with the stored offset.
                    If cUtilities.ObjectToLong(objRomListViewItem.ItemData) = objPLUDietReq.LongValue("DietRecOffset") Then
                        objRomListViewItem.ToggleState = True
                        ' Each link row ticks at most one list row.
                        Exit For
                    End If
                Next

                objPLUDietReq.MoveNext()
            End While
        End If
        objPLUDietReq.Close()


    End Sub

    ''' <summary>
    ''' Fills the "contains" combo with the answers Not Specified, Yes and No, with ItemData 0, 1
    ''' and 2. SaveDietSuitability reads these values back. It then lists every dietary suitability
    ''' whose Offset is above 0, in Offset order.
    ''' </summary>
    Private Sub InitDietSuitability()

        Dim objComboBoxExItem As ComboBoxExItem
        Dim objDietarySuitability As cDietarySuitability
        Dim objRomListViewItem As RoundedListview.RoundedListViewItem
        Dim objPLUDietReq As cPLUDietReq

        comContainsDeitarySuitability.Items.Clear()
        ' The ItemData values 0, 1 and 2 are the cases of the Select Case in SaveDietSuitability.
        comContainsDeitarySuitability.Items.Add(New ComboBoxExItem("Not Specified", 0))
        comContainsDeitarySuitability.Items.Add(New ComboBoxExItem("Yes", 1))
        comContainsDeitarySuitability.Items.Add(New ComboBoxExItem("No", 2))

        lstDietSuitability.ClearItems()
        lstDietSuitability.ClearCols()

        lstDietSuitability.AddCol(1, 1, 50, StringAlignment.Near, "No")
        lstDietSuitability.AddCol(2, 1, 200, StringAlignment.Near, "Description")
        lstDietSuitability.AddCol(3, 1, 100, StringAlignment.Near, "")
        lstDietSuitability.SetToggleCol(3, "Yes", String.Empty)

        lstDietSuitability.ShowHeaders = True
        lstDietSuitability.DisableDoubleClick = True
        lstDietSuitability.ItemPadding = 15
        lstDietSuitability.MultiToggleMode = True

        ' Load in Dietary Suitability.
        objDietarySuitability = New cDietarySuitability
        ' Ordering by Offset puts the list rows in offset order. If the query fails, the list
        ' stays empty but Close still runs.
        If objDietarySuitability.Open("Select * From DietarySuitability Order By Offset", True) Then
            While objDietarySuitability.EOF = False
                If objDietarySuitability.LongValue("Offset") > 0 Then
                    objRomListViewItem = New RoundedListview.RoundedListViewItem
                    objRomListViewItem.SetItem(1, 1, objDietarySuitability.LongValue("Offset"))
                    objRomListViewItem.SetItem(2, 1, objDietarySuitability.StringValue("Description"))
                    objRomListViewItem.ItemData = objDietarySuitability.LongValue("Offset")
                    lstDietSuitability.AddItem(objRomListViewItem)
                End If

                objDietarySuitability.MoveNext()
            End While
        End If
        objDietarySuitability.Close()

        ' Set Plu Values.
        objPLUDietReq = New cPLUDietReq

        If objPLUDietReq.Open("Select * From PLUDietReq Where PluNo=" & m_lCurrentOffset, False) Then
            While objPLUDietReq.EOF = False
                For Each objRomListViewItem In lstDietRequirements.GetItems
                    If cUtilities.ObjectToLong(objRomListViewItem.ItemData) = objPLUDietReq.LongValue("DietRecOffset") Then
                        objRomListViewItem.ToggleState = True
                        Exit For
                    End If
                Next

                objPLUDietReq.MoveNext()
            End While
        End If
        objPLUDietReq.Close()

    End Sub

    ''' <summary>
    ''' Writes one cPLUDietarySuitability row per unlocked list row, keyed by Plu and Offset, and
    ''' adds the row when it is missing. The combo's answer is stored in ContainsDietarySuitability
    ''' on every row. The row's tick becomes IsDietarySuitabilityPresent only when the answer is
    ''' Yes; otherwise that field is False. Example: with the answer No and row 4 ticked, the row
    ''' for offset 4 gets "No" and False.
    ''' </summary>
    Private Sub SaveDietSuitability()

        Dim objComboBoxExItem As ComboBoxExItem
        Dim objRomListViewItem As RoundedListview.RoundedListViewItem
        Dim objDietSuitability As cPLUDietarySuitability
        Dim iDietaryIndex As Integer

        ' With nothing selected, iDietaryIndex keeps its default of 0 and falls to the Not
        ' Specified branch.
        objComboBoxExItem = comContainsDeitarySuitability.SelectedItem
        If Not objComboBoxExItem Is Nothing Then
            iDietaryIndex = objComboBoxExItem.ItemData
        End If

        objDietSuitability = New cPLUDietarySuitability

        For Each objRomListViewItem In lstDietSuitability.GetItems

            If objRomListViewItem.DisableItemToggle = False Then
                ' Each list row gets its own query on PLU and offset. If the query cannot open,
                ' that row is skipped, but Close still runs.
                If objDietSuitability.Open("Select * From " & objDietSuitability.TableName & " Where Plu=" & m_lCurrentOffset & " AND Offset=" & cUtilities.ObjectToLong(objRomListViewItem.ItemData), False) = True Then
                    If objDietSuitability.EOF = True Then
                        objDietSuitability.AddNew()
                        objDietSuitability.SetFields("Plu", m_lCurrentOffset)
                        objDietSuitability.SetFields("Offset", cUtilities.ObjectToLong(objRomListViewItem.ItemData))
                    Else
                        objDietSuitability.Edit()
                    End If

                    Select Case iDietaryIndex

                        Case 1 ' Yes
                            objDietSuitability.SetFields("ContainsDietarySuitability", "Yes")
                            objDietSuitability.SetFields("IsDietarySuitabilityPresent", objRomListViewItem.ToggleState)

                        Case 2 ' No
                            objDietSuitability.SetFields("ContainsDietarySuitability", "No")
                            objDietSuitability.SetFields("IsDietarySuitabilityPresent", False)

                        Case Else ' Not Specified
                            objDietSuitability.SetFields("ContainsDietarySuitability", "Not Specified")
                            objDietSuitability.SetFields("IsDietarySuitabilityPresent", False)

                    End Select

                    ' Update runs only when a field value changed, so unchanged existing rows are
                    ' not rewritten.
                    If objDietSuitability.DataHasChanged = True Then
                        objDietSuitability.Update()
                    End If

                End If

                ' Closing on each pass lets the next Open start from a fresh record set.
                objDietSuitability.Close()

            End If

        Next
    End Sub

    ''' <summary>
    ''' For each generated allergen combo, reads the offset and linked allergen from the combo's
    ''' name and adds or edits the matching cPLUAllergens row for the PLU. The main combo's answer
    ''' goes into ContainsAllergens on every row, and each combo's selected text goes into
    ''' IsAllergenPresent. When LoadAllergens has not run, m_objMainAllergenCombo is Nothing and
    ''' nothing is written, but the handler removal at the end still runs.
    ''' </summary>
    Private Sub SaveAllergens()

        Dim objComboBoxExItem As ComboBoxExItem
        Dim iAllergentIndex As Integer
        Dim objPLUAllergen As cPLUAllergens
        Dim objControl As Control

        If Not m_objMainAllergenCombo Is Nothing Then

            objComboBoxExItem = m_objMainAllergenCombo.SelectedItem
            If Not objComboBoxExItem Is Nothing Then
                iAllergentIndex = objComboBoxExItem.ItemData
            End If

            objPLUAllergen = New cPLUAllergens

            For Each objControl In m_arrAllergenControls
                ' m_arrAllergenControls also holds the labels, and this exact type check skips
                ' them.
                If objControl.GetType Is GetType(ComboBoxEx) Then

                    Dim sAlergentText As String
                    Dim sSplitArray As String()
                    Dim iLinePosition As Integer
                    Dim iAllergent As Integer

                    ' Example: "comAllergen_7_2" splits into three parts, giving Offset 7 and
                    ' LinkedAllergen 2. A name that splits into any other number of parts is
                    ' skipped.
                    sSplitArray = objControl.Name.Split("_"c)
                    If sSplitArray.Length = 3 Then

                        sAlergentText = CType(objControl, ComboBoxEx).SelectedItemData

                        iLinePosition = CInt(sSplitArray(1))
                        iAllergent = CInt(sSplitArray(2))

                        If objPLUAllergen.Open("Select * From " & objPLUAllergen.TableName & " Where Plu=" & m_lCurrentOffset & " AND Offset=" & iLinePosition & " AND LinkedAllergen=" & iAllergent, False) = True Then
                            If objPLUAllergen.EOF = True Then
                                objPLUAllergen.AddNew()
                                objPLUAllergen.SetFields("Plu", m_lCurrentOffset)
                                objPLUAllergen.SetFields("Offset", iLinePosition)
                                objPLUAllergen.SetFields("LinkedAllergen", iAllergent)
                            Else
                                objPLUAllergen.Edit()
                            End If

                            ' All three branches store the combo's text unchanged in
                            ' IsAllergenPresent; only the ContainsAllergens text differs between
                            ' them.
                            Select Case iAllergentIndex

                                Case 1 ' Yes
                                    objPLUAllergen.SetFields("ContainsAllergens", "Yes")
                                    objPLUAllergen.SetFields("IsAllergenPresent", sAlergentText)

                                Case 2 ' No
                                    objPLUAllergen.SetFields("ContainsAllergens", "No")
                                    objPLUAllergen.SetFields("IsAllergenPresent", sAlergentText)

                                Case Else ' Not Specified
                                    objPLUAllergen.SetFields("ContainsAllergens", "Not Specified")
                                    objPLUAllergen.SetFields("IsAllergenPresent", sAlergentText)

                            End Select

                            If objPLUAllergen.DataHasChanged = True Then
                                objPLUAllergen.Update()
                            End If
                        End If
                        objPLUAllergen.Close()

                    End If
                End If
            Next
        End If

        ' LoadAllergens hooks the handler again the next time it builds the tab.
        RemoveAlergenHandlers()
    End Sub

    ''' <summary>
    ''' Brings PLUDietReq in line with the ticks of the unlocked rows. A ticked row with no link
    ''' gets a new link, and an unticked row that has a link has it deleted. A ticked row that
    ''' already has a link is left alone. Each row is checked against the database, not against the
    ''' state at load time, so every unlocked row costs one query.
    ''' </summary>
    Private Sub SaveDietReq()

        Dim objLineItem As RoundedListview.RoundedListViewItem
        Dim objPLUDietReq As cPLUDietReq

        objPLUDietReq = New cPLUDietReq

        For Each objLineItem In lstDietRequirements.GetItems

            If objLineItem.DisableItemToggle = False Then
                If objPLUDietReq.Open("Select * From PLUDietReq Where PluNo=" & m_lCurrentOffset & " AND DietRecOffset=" & cUtilities.ObjectToLong(objLineItem.ItemData), False) = True Then
                    If objLineItem.ToggleState = True Then
                        If objPLUDietReq.EOF = True Then
                            objPLUDietReq.AddNew()
                            objPLUDietReq.SetFields("PluNo", m_lCurrentOffset)
                            objPLUDietReq.SetFields("DietRecOffset", cUtilities.ObjectToLong(objLineItem.ItemData))
                            ' Only new links are written; an existing link is already correct and
                            ' is left untouched.
                            objPLUDietReq.Update()
                        End If
                    Else
                        If objPLUDietReq.EOF = False Then
                            objPLUDietReq.Delete()
                        End If
                    End If
                End If
                objPLUDietReq.Close()
            End If
        Next

    End Sub

    ''' <summary>
    ''' Handles only unlocked rows whose toggle differs from OriginalToggleState. A row toggled on
    ''' makes sure the group has a non-exclusion PLU line for this PLU. A row toggled off removes
    ''' that line with DeleteLine.
    ''' </summary>
    Private Sub SaveBasketStatus()

        Dim objLineItem As RoundedListview.RoundedListViewItem
        Dim objAdjustMentDetail As cAdjustMentGroupsDetail

        objAdjustMentDetail = New cAdjustMentGroupsDetail

        ' Add or remove the Plu line for baskets whose status has changed.
        For Each objLineItem In lstBaskets.GetItems
            If objLineItem.DisableItemToggle = False AndAlso objLineItem.OriginalToggleState <> objLineItem.ToggleState Then

                If objLineItem.ToggleState = True Then
                    ' An existing PLU line for this group and PLU is edited in place, which avoids
                    ' a duplicate line.
                    If objAdjustMentDetail.FindLine(objLineItem.ItemData, cAdjustMentGroupsDetailRec.enumLinkType.Plu, m_lCurrentOffset) = True Then
                        objAdjustMentDetail.Edit()
                    Else
                        objAdjustMentDetail.AddNew()
                        objAdjustMentDetail.SetFields("LineNum", objAdjustMentDetail.MaxNo("LineNum", "AdjustMentNo = " & cUtilities.ObjectToLong(objLineItem.ItemData)) + 1)
                        objAdjustMentDetail.SetFields("AdjustMentNo", cUtilities.ObjectToLong(objLineItem.ItemData))
                        objAdjustMentDetail.SetFields("LinkType", cAdjustMentGroupsDetailRec.enumLinkType.Plu)
                        objAdjustMentDetail.SetFields("IsExclusion", False)
                    End If

                    objAdjustMentDetail.SetFields("LinkOffset", m_lCurrentOffset)
                    objAdjustMentDetail.Update()
                    objAdjustMentDetail.Close()
                Else
                    objAdjustMentDetail.DeleteLine(objLineItem.ItemData, cAdjustMentGroupsDetailRec.enumLinkType.Plu, m_lCurrentOffset)
                End If

            End If
        Next

    End Sub

    ''' <summary>
    ''' Builds the tax tree with a "PLU" root and one child node for the current PLU, labelled with
    ''' its number and the description box text. Every cTaxGroupLinks row is then matched to a
    ''' second-level node by link type and item offset. Each matched row becomes a blue child node
    ''' reading "seating area = tax group". As the only second-level node is this PLU's node, only
    ''' PLU-type links whose offset matches the offset given to that node can appear.
    ''' </summary>
    Private Sub InitTaxTree()

        Dim objPLUPartsNode As System.Windows.Forms.TreeNode

        Dim objTaxRates As cTaxRates
        Dim objTaxRate As cTaxRatesRec

        objTaxRates = New cTaxRates

        treeTaxGroupLinks.Nodes.Clear()

        objPLUPartsNode = treeTaxGroupLinks.AddTreeNode(treeTaxGroupLinks.Nodes, "PLU", 0, CheckBoxState.NoAction, _
              New cTaxGroupLinks.cTaxGroupsLinksTreeRec(cTaxGroupLinks.cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.Plu, cTaxGroupLinks.eLinkType.Plu, -1, -1, -1, -1))

        If cGlobalOptions.GetOption.m_iDefaultTaxRate > 0 Then

            objTaxRate = objTaxRates.FindCache(cGlobalOptions.GetOption.m_iDefaultTaxRate)
            If Not objTaxRate Is Nothing Then
                Dim sText = " - " & objTaxRate.Description

            End If

        End If

        ' find the tax rate for details shown above/below
        Dim objSalesGroups = New cSalesGroups
        Dim objSalesGroupRec As cSalesGroupRec = Nothing
        Dim objMajorGroups = New cMajorGroups

        objTaxRate = objTaxRates.FindCache(comTaxCode.SelectedItemData)
        objSalesGroupRec = objSalesGroups.FindCache(comSalesGroup.SelectedItemData)

        If Not objSalesGroupRec Is Nothing Then
            objMajorGroups.FindCache(objSalesGroupRec.m_iMajorGroup)

        End If

        treeTaxGroupLinks.AddTreeNode(objPLUPartsNode.Nodes, m_lCurrentOffset & ": " & txtDescription.Text, 0, CheckBoxState.NoAction, _
            New cTaxGroupLinks.cTaxGroupsLinksTreeRec(cTaxGroupLinks.cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.Description, cTaxGroupLinks.eLinkType.Plu, -1, -1, -1, m_lCurrentOffset))

        ' add the data for the node
        Dim objCTaxGroupLinks = New cTaxGroupLinks
        Dim objSeatingAreas = New cSeatingAreas
        Dim objtax = New cTaxGroupsHeader

        Dim sLine As String = String.Empty

        objCTaxGroupLinks.Find("", True)

        Dim objTreeAreaNode As System.Windows.Forms.TreeNode
        Dim objTreeLinkNode As System.Windows.Forms.TreeNode

        Dim objSeatingAreaRec As cSeatingAreasRec
        Dim lLinkTypeOffset As Long
        Dim lSeatingArea As Long
        Dim lTax As Long
        Dim lID As Long
        Dim eLinkTypeNode As System.Windows.Forms.TreeNode
        Dim eLinkTypeFind As cTaxGroupLinks.cTaxGroupsLinksTreeRec
        Dim objtaxRec As cTaxGroupsHeader.cTaxGroupsHeaderRec
        Dim eLinkType As cTaxGroupLinks.eLinkType

        While Not objCTaxGroupLinks.EOF

            eLinkType = objCTaxGroupLinks.IntValue("LinkType")
            lLinkTypeOffset = objCTaxGroupLinks.LongValue("LinkTypeOffset")
            lSeatingArea = objCTaxGroupLinks.LongValue("SeatingArea")
            lTax = objCTaxGroupLinks.LongValue("TaxGroup")
            lID = objCTaxGroupLinks.LongValue("ID")

            eLinkTypeNode = Nothing
            eLinkTypeFind = Nothing

            ' find the link type node.
            For Each objTreeAreaNode In treeTaxGroupLinks.Nodes
                ' Only second-level nodes are searched, so the "PLU" root itself is never a match.
                For Each objTreeLinkNode In objTreeAreaNode.Nodes
                    eLinkTypeFind = objTreeLinkNode.Tag
                    If eLinkTypeFind.m_eLinkType = eLinkType And eLinkTypeFind.m_lItemOffset = lLinkTypeOffset Then
                        eLinkTypeNode = objTreeLinkNode
                        Exit For
                    End If
                Next
                If Not eLinkTypeNode Is Nothing Then
                    Exit For
                End If
            Next

            If Not eLinkTypeNode Is Nothing Then

                eLinkTypeFind = eLinkTypeNode.Tag

                objSeatingAreaRec = objSeatingAreas.FindCache(lSeatingArea)
                ' A seating area missing from the cache gets a placeholder; for example, area 3
                ' becomes "Seating Area 3". The exception is a Major link, whose record stays
                ' Nothing, and that row is skipped below.
                If objSeatingAreaRec Is Nothing AndAlso eLinkTypeFind.m_eLinkType <> cTaxGroupLinks.eLinkType.Major Then
                    objSeatingAreaRec = New cSeatingAreasRec
                    objSeatingAreaRec.AreaNo = lSeatingArea
                    objSeatingAreaRec.Description = "Seating Area " & lSeatingArea

                End If

                objtaxRec = objtax.FindCache(lTax)
                ' Missing tax groups follow the same rule: tax group 2 becomes "Tax Group 2"
                ' unless the link type is Major.
                If objtaxRec Is Nothing AndAlso eLinkTypeFind.m_eLinkType <> cTaxGroupLinks.eLinkType.Major Then

                    objtaxRec = New cTaxGroupsHeader.cTaxGroupsHeaderRec
                    objtaxRec.m_TaxGroupNo = lTax
                    objtaxRec.Description = "Tax Group " & lTax

                End If

                ' A link row becomes a node only when both a seating area and a tax group record
                ' are available, from the cache or as a placeholder.
                If Not objSeatingAreaRec Is Nothing And Not objtaxRec Is Nothing Then

                    sLine = objSeatingAreaRec.Description & " = " & objtaxRec.Description
                    ' The node's tag keeps the link ID, seating area, tax group and the parent
                    ' node's item offset.
                    treeTaxGroupLinks.AddTreeNode(eLinkTypeNode.Nodes, sLine, 0, CheckBoxState.NoAction, _
                                      New cTaxGroupLinks.cTaxGroupsLinksTreeRec(cTaxGroupLinks.cTaxGroupsLinksTreeRec.eTaxGroupLinkNodeType.LinkType, eLinkType, lID, lSeatingArea, lTax, eLinkTypeFind.m_lItemOffset)).ForeColor = Color.Blue

                End If
            End If

            objCTaxGroupLinks.MoveNext()

        End While

        objCTaxGroupLinks.Close()

        ' expand all
        treeTaxGroupLinks.ExpandAll()

    End Sub

    ''' <summary>
    ''' Rebuilds m_arrPricesCache from this PLU's PluPrices rows, with one cPluPricesRec per
    ''' PriceLevel. A second row with the same level is passed to the InitFromDatabase of the record
    ''' already cached for that level. If the query fails to open, the cache stays empty and every
    ''' level shows blank fields in InitPrices.
    ''' </summary>
    Private Sub LoadPrices()

        Dim objPluPrices As cPluPricesRec

        m_arrPricesCache.Clear()

        If m_rstPluPrices.Open("Select * From PluPrices Where PluNo = " & m_lCurrentOffset, False) = True Then

            While m_rstPluPrices.EOF = False

                If Not m_arrPricesCache.Contains(m_rstPluPrices.IntValue("PriceLevel")) Then
                    objPluPrices = New cPluPricesRec
                    m_arrPricesCache.Add(m_rstPluPrices.IntValue("PriceLevel"), objPluPrices)
                Else
                    objPluPrices = m_arrPricesCache.Item(m_rstPluPrices.IntValue("PriceLevel"))
                End If

                objPluPrices.InitFromDatabase(m_rstPluPrices)

                m_rstPluPrices.MoveNext()

            End While

        End If

        m_rstPluPrices.Close()

    End Sub

#End Region


#Region "Prices, lists and allergens"

    ''' <summary>
    ''' Shows the cached prices of the selected price level (level 1 with none selected); a level
    ''' with no cached record shows empty fields.
    ''' </summary>
    Private Sub InitPrices()
        Dim recPrice As cPluPricesRec = Nothing
        Dim objItem As ComboBoxExItem = CType(Me.comPriceLevel.SelectedItem, ComboBoxExItem)
        If objItem Is Nothing Then
            ' With no price level selected, the form falls back to level 1.
            m_iCurrentPriceLevel = 1
        Else
            m_iCurrentPriceLevel = cUtilities.ObjectToInt(objItem.ItemData)
        End If

        If m_arrPricesCache.ContainsKey(m_iCurrentPriceLevel) Then
            recPrice = CType(m_arrPricesCache.Item(m_iCurrentPriceLevel), cPluPricesRec)
        End If

        Dim arrMod() As CustomControl.InputBox = ModifierPriceFields(), arrCond() As CustomControl.InputBox = CondimentPriceFields()
        For iMod As Integer = 0 To arrMod.Length - 1
            ' Array index 0 is modifier 1, so both field arrays pair with the modifiers by index.
            Dim eMod As ePluModifiers = CType(iMod + 1, ePluModifiers)
            ' The format gives two decimals; for example, 2.5 shows as "2.50" and 0 as "0.00".
            arrMod(iMod).Text = If(recPrice Is Nothing, String.Empty, Format(recPrice.Price(eMod), "#0.00"))
            arrCond(iMod).Text = If(recPrice Is Nothing, String.Empty, Format(recPrice.CondimentPrice(eMod), "#0.00"))
        Next
    End Sub

    ''' <summary>The price fields of modifiers 1 to 18, and of their condiment prices.</summary>
    Private Function ModifierPriceFields() As CustomControl.InputBox()
        Return {txtModPrice1, txtModPrice2, txtModPrice3, txtModPrice4, txtModPrice5, txtModPrice6, txtModPrice7, txtModPrice8, txtModPrice9,
                txtModPrice10, txtModPrice11, txtModPrice12, txtModPrice13, txtModPrice14, txtModPrice15, txtModPrice16, txtModPrice17, txtModPrice18}
    End Function

    Private Function CondimentPriceFields() As CustomControl.InputBox()
        ' The order must match ModifierPriceFields, so that index i is the same modifier in both
        ' arrays.
        Return {txtCondPrice01, txtCondPrice02, txtCondPrice03, txtCondPrice04, txtCondPrice05, txtCondPrice06, txtCondPrice07, txtCondPrice08, txtCondPrice09,
                txtCondPrice10, txtCondPrice11, txtCondPrice12, txtCondPrice13, txtCondPrice14, txtCondPrice15, txtCondPrice16, txtCondPrice17, txtCondPrice18}
    End Function

    ''' <summary>
    ''' Copies the price fields into the cache entry of the level shown (m_iCurrentPriceLevel),
    ''' creating it when the PLU had none at that level. Runs before the level shown changes.
    ''' </summary>
    Private Sub SavePrices()
        ' A level of 0 or below writes nothing into the cache.
        If m_iCurrentPriceLevel > 0 Then
            Dim recPrice As cPluPricesRec
            If m_arrPricesCache.ContainsKey(m_iCurrentPriceLevel) Then
                recPrice = CType(m_arrPricesCache.Item(m_iCurrentPriceLevel), cPluPricesRec)
            Else
                ' A record created here did not come from the database, so it is given the PLU
                ' number and level itself.
                recPrice = New cPluPricesRec
                recPrice.m_lPluNo = m_lCurrentOffset
                recPrice.m_iPriceLevel = m_iCurrentPriceLevel
                m_arrPricesCache.Add(m_iCurrentPriceLevel, recPrice)
            End If

            Dim arrMod() As CustomControl.InputBox = ModifierPriceFields(), arrCond() As CustomControl.InputBox = CondimentPriceFields()
            For iMod As Integer = 0 To arrMod.Length - 1
                ' Each pair of fields writes both the modifier price and the condiment price of
                ' the same modifier.
                recPrice.SetPrice(CType(iMod + 1, ePluModifiers), arrMod(iMod).DoubleValue)
                recPrice.SetCondimentPrice(CType(iMod + 1, ePluModifiers), arrCond(iMod).DoubleValue)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Fills the lists the PLU's fields are chosen from, the flag captions and the modifier
    ''' captions. They are filled once: LoadRecord runs again for each PLU stepped to, and
    ''' refilling the price levels would move the prices shown to another level.
    ''' </summary>
    Private Sub SetControls()
        ' The flag is set before the combos are filled, so each later LoadRecord pass returns here
        ' at once.
        If m_bControlsSet Then Exit Sub
        m_bControlsSet = True

        Dim rstSalesGroups As New cSalesGroups
        Dim rstPrintGroups As New cPrintGroup
        Dim rstPriceLevels As New cPricelevels
        Dim rstTrig As New cKeyboardHead
        Dim rstPromptGroups As New cPrompGroupsHead
        Dim rstTaxRates As New cTaxRates
        Dim rstPlayLinkAreas As New cPlayLinkAreas
        Dim rstPrinters As New cPrinters
        Dim rstModifiers As New cModifiers
        Dim rstOptionsLists As New cCondimentOptionsHeader
        Dim rstKeyboardGroups As New cKeyboardGroups

        rstPriceLevels.InitCombo(comPriceLevel, "")
        rstSalesGroups.InitCombo(comSalesGroup, "")
        rstPrintGroups.InitCombo(comPrintGroup, "<<NONE>>")
        rstPromptGroups.InitCombo(comPromptGroup, "<<NONE>>")
        rstTaxRates.InitCombo(comTaxCode, "<<NONE>>")
        rstPlayLinkAreas.InitCombo(comPlayLinkGroup, "<<NONE>>")
        rstPrinters.InitCombo(comPriorityKPPrinter, "<<NONE>>")
        rstOptionsLists.InitCombo(comPluOptionsList, "<<NONE>>")
        rstKeyboardGroups.InitCombo(comKeyboardGroup, "<<NONE>>")
            ' All ten trigger combos list the same set of main keyboards.
            rstTrig.InitCombo(cKeyboardHeadRec.eKeyBoardType.MainKeyboard, Me.comTriggerList01, "<<NONE>>")
            rstTrig.InitCombo(cKeyboardHeadRec.eKeyBoardType.MainKeyboard, Me.comTriggerList02, "<<NONE>>")
            rstTrig.InitCombo(cKeyboardHeadRec.eKeyBoardType.MainKeyboard, Me.comTriggerList03, "<<NONE>>")
            rstTrig.InitCombo(cKeyboardHeadRec.eKeyBoardType.MainKeyboard, Me.comTriggerList04, "<<NONE>>")
            rstTrig.InitCombo(cKeyboardHeadRec.eKeyBoardType.MainKeyboard, Me.comTriggerList05, "<<NONE>>")
            rstTrig.InitCombo(cKeyboardHeadRec.eKeyBoardType.MainKeyboard, Me.comTriggerList06, "<<NONE>>")
            rstTrig.InitCombo(cKeyboardHeadRec.eKeyBoardType.MainKeyboard, Me.comTriggerList07, "<<NONE>>")
            rstTrig.InitCombo(cKeyboardHeadRec.eKeyBoardType.MainKeyboard, Me.comTriggerList08, "<<NONE>>")
            rstTrig.InitCombo(cKeyboardHeadRec.eKeyBoardType.MainKeyboard, Me.comTriggerList09, "<<NONE>>")
            rstTrig.InitCombo(cKeyboardHeadRec.eKeyBoardType.MainKeyboard, Me.comTriggerList10, "<<NONE>>")

        ' ItemData 1 takes the printer control flags from the PLU's sales group (see
        ' comPrinterControlFlagsFrom_SelectedIndexChanged); 0 keeps the PLU's own.
        comPrinterControlFlagsFrom.Items.Clear()
        comPrinterControlFlagsFrom.Items.Add(New ComboBoxExItem(cUsrTxt.Txt("Plu"), 0))
        comPrinterControlFlagsFrom.Items.Add(New ComboBoxExItem(cUsrTxt.Txt("Sales Group"), 1))

        ' The note's image: none, or a picture of the note images' folder (the one List Images shows), by its file name.
        comImage.Items.Clear()
        comImage.Items.Add(New ComboBoxExItem("<NO IMAGE>", ""))
        ' The search result is checked for Nothing before use, so a missing folder leaves only
        ' "<NO IMAGE>" in the list.
        Dim arrNoteImages() As String = cUtilities.GetFilesEx(gblOptions.szImageFolders & "PluNotes", "*.*")
        If arrNoteImages IsNot Nothing Then
            For Each szNoteImage As String In arrNoteImages
                ' Only files that GetFileType accepts are listed, and both the caption and the
                ' ItemData are the bare file name.
                If cFileItem.GetFileType(szNoteImage) Then comImage.Items.Add(New ComboBoxExItem(IO.Path.GetFileName(szNoteImage), IO.Path.GetFileName(szNoteImage)))
            Next
        End If

        ' The flag captions come from m_rstPlu, one flag group per field name.
        m_rstPlu.InitFlagDescriptions("KPFlag", KPFlags)
        m_rstPlu.InitFlagDescriptions("KVFlag", KVFlags)
        m_rstPlu.InitFlagDescriptions("Flag1", Flags1)
        m_rstPlu.InitFlagDescriptions("Flag2", Flags2)
        m_rstPlu.InitFlagDescriptions("PrinterFlags", PrinterControlFlags)

        ' A modifier with no row keeps its designer caption.
        If rstModifiers.Find("", True) Then
            While rstModifiers.EOF = False
                ' ModifierNo values outside 1 to 18 have no label and are ignored.
                Select Case rstModifiers.IntValue("ModifierNo")
                    Case 1
                        Me.lblModDesc1.Text = rstModifiers.StringValue("Description")
                    Case 2
                        Me.lblModDesc2.Text = rstModifiers.StringValue("Description")
                    Case 3
                        Me.lblModDesc3.Text = rstModifiers.StringValue("Description")
                    Case 4
                        Me.lblModDesc4.Text = rstModifiers.StringValue("Description")
                    Case 5
                        Me.lblModDesc5.Text = rstModifiers.StringValue("Description")
                    Case 6
                        Me.lblModDesc6.Text = rstModifiers.StringValue("Description")
                    Case 7
                        Me.lblModDesc7.Text = rstModifiers.StringValue("Description")
                    Case 8
                        Me.lblModDesc8.Text = rstModifiers.StringValue("Description")
                    Case 9
                        Me.lblModDesc9.Text = rstModifiers.StringValue("Description")
                    Case 10
                        Me.lblModDesc10.Text = rstModifiers.StringValue("Description")
                    Case 11
                        Me.lblModDesc11.Text = rstModifiers.StringValue("Description")
                    Case 12
                        Me.lblModDesc12.Text = rstModifiers.StringValue("Description")
                    Case 13
                        Me.lblModDesc13.Text = rstModifiers.StringValue("Description")
                    Case 14
                        Me.lblModDesc14.Text = rstModifiers.StringValue("Description")
                    Case 15
                        Me.lblModDesc15.Text = rstModifiers.StringValue("Description")
                    Case 16
                        Me.lblModDesc16.Text = rstModifiers.StringValue("Description")
                    Case 17
                        Me.lblModDesc17.Text = rstModifiers.StringValue("Description")
                    Case 18
                        Me.lblModDesc18.Text = rstModifiers.StringValue("Description")
                End Select
                rstModifiers.MoveNext()
            End While
        End If
        rstModifiers.Close()
    End Sub

    ''' <summary>
    ''' Builds the allergens tab for the PLU: the main answer in ComboBoxEx1 and one combo an
    ''' allergen, named "comAllergen_" with the allergen and its linked allergen after
    ''' underscores, as SaveAllergens reads them back. The controls of the PLU shown before are
    ''' taken away first.
    ''' </summary>
    Private Sub LoadAllergens()
        ' The same ComboBoxEx1 is reused on every load, so the old handler must come off first.
        ' Otherwise the AddHandler at the end would stack one more subscription on each load.
        RemoveAlergenHandlers()
        If m_arrAllergenControls IsNot Nothing Then
            For Each objControl As Control In m_arrAllergenControls
                ' The old PLU's labels and combos are removed from the tab and disposed before new
                ' ones are built.
                tabAllergens.Controls.Remove(objControl)
                objControl.Dispose()
            Next
        End If
        m_arrAllergenControls = New ArrayList
        m_arrAllergenCombos = New ArrayList

        m_objMainAllergenCombo = ComboBoxEx1
        m_objMainAllergenCombo.Items.Clear()
        m_objMainAllergenCombo.Items.Add(New ComboBoxExItem("Not Specified", 0))
        m_objMainAllergenCombo.Items.Add(New ComboBoxExItem("Yes", 1))
        m_objMainAllergenCombo.Items.Add(New ComboBoxExItem("No", 2))
        ' The main answer starts as Not Specified until a saved row says otherwise.
        m_objMainAllergenCombo.SelectedIndex = 0

        ' The first row sits 12 pixels below the main combo, and each later row is placed one
        ' combo height plus 6 below the previous one. For example, with Bottom 100 and Height 21,
        ' the rows sit at 112, 139 and 166.
        Dim iTop As Integer = m_objMainAllergenCombo.Bottom + 12
        Dim objAllergens As New cAllergens
        ' The row order on the tab follows the order of SortedCache.
        For Each objRec As cAllergens.cAllergenRec In objAllergens.SortedCache().Values
            Dim lblAllergen As New Label With {.Text = objRec.Description, .Location = New Point(Label34.Left, iTop),
                                              .Size = New Size(Label34.Width, Label34.Height), .TextAlign = ContentAlignment.MiddleRight}
            ' The name carries the record's m_lOffset and m_lLinkedAllergen, which is the format
            ' SaveAllergens splits on.
            Dim comAllergen As New ComboBoxEx With {.Name = "comAllergen_" & objRec.m_lOffset & "_" & objRec.m_lLinkedAllergen,
                                                    .DrawMode = DrawMode.OwnerDrawFixed, .DropDownStyle = ComboBoxStyle.DropDownList,
                                                    .Location = New Point(m_objMainAllergenCombo.Left, iTop), .Size = m_objMainAllergenCombo.Size}
            ' The text chosen is what IsAllergenPresent stores.
            comAllergen.Items.Add(New ComboBoxExItem("Not Specified", "Not Specified"))
            comAllergen.Items.Add(New ComboBoxExItem("Yes", "Yes"))
            comAllergen.Items.Add(New ComboBoxExItem("No", "No"))
            comAllergen.SelectedIndex = 0
            tabAllergens.Controls.Add(lblAllergen)
            tabAllergens.Controls.Add(comAllergen)
            m_arrAllergenControls.Add(lblAllergen)
            m_arrAllergenControls.Add(comAllergen)
            m_arrAllergenCombos.Add(comAllergen)
            iTop += m_objMainAllergenCombo.Height + 6
        Next

        ' The PLU's saved answers. All rows are read and this PLU's picked out, so the query
        ' carries no value.
        Dim objPLUAllergens As New cPLUAllergens
        If objPLUAllergens.Find(String.Empty, True) Then
            While objPLUAllergens.EOF = False
                ' Only rows for the current PLU are applied.
                If objPLUAllergens.LongValue("Plu") = m_lCurrentOffset Then
                    Dim szName As String = "comAllergen_" & objPLUAllergens.LongValue("Offset") & "_" & objPLUAllergens.LongValue("LinkedAllergen")
                    For Each comAllergen As ComboBoxEx In m_arrAllergenCombos
                        ' Each saved row sets the combo whose name carries the same Offset and
                        ' LinkedAllergen; a row with no such combo is ignored.
                        If comAllergen.Name = szName Then
                            comAllergen.SelectedItemData = objPLUAllergens.StringValue("IsAllergenPresent")
                        End If
                    Next
                    ' Every matching row sets the main answer again, so the last row read decides
                    ' it.
                    Select Case objPLUAllergens.StringValue("ContainsAllergens")
                        Case "Yes"
                            m_objMainAllergenCombo.SelectedItemData = 1
                        Case "No"
                            m_objMainAllergenCombo.SelectedItemData = 2
                        Case Else
                            m_objMainAllergenCombo.SelectedItemData = 0
                    End Select
                End If
                objPLUAllergens.MoveNext()
            End While
        End If
        objPLUAllergens.Close()

        ' The combos are enabled or disabled before the handler is attached, so the values set
        ' while loading do not raise it.
        ShowAllergenCombos()
        AddHandler m_objMainAllergenCombo.SelectedIndexChanged, AddressOf MainAllergenCombo_SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' Takes off the handler LoadAllergens put on the main allergen combo.
    ''' </summary>
    Private Sub RemoveAlergenHandlers()
        If m_objMainAllergenCombo IsNot Nothing Then
            RemoveHandler m_objMainAllergenCombo.SelectedIndexChanged, AddressOf MainAllergenCombo_SelectedIndexChanged
        End If
    End Sub

    Private Sub MainAllergenCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ShowAllergenCombos()
    End Sub

    ''' <summary>
    ''' The allergen combos can be set only while the main answer is Yes (ItemData 1), as the
    ''' dietary suitability list shows only then.
    ''' </summary>
    Private Sub ShowAllergenCombos()
        Dim bYes As Boolean = False
        Dim objItem As ComboBoxExItem = CType(m_objMainAllergenCombo.SelectedItem, ComboBoxExItem)
        ' With no item selected, bYes stays False and every allergen combo is disabled.
        If objItem IsNot Nothing Then bYes = (cUtilities.ObjectToInt(objItem.ItemData) = 1)
        For Each comAllergen As ComboBoxEx In m_arrAllergenCombos
            comAllergen.Enabled = bYes
        Next
    End Sub

#End Region

End Class
