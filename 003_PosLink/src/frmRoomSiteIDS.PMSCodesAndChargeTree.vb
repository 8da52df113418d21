' Fills the PMS item and media code lists for a room-charge site from whichever rooms interface is
' selected, and builds and saves the trees that map POS charge codes to those PMS codes. A button
' handler fetches codes from the external system, or falls back to local reason codes, and merges
' them into the list. MapAccross then pre-maps top-level tree nodes whose text matches a code's
' description. InitPosChargeCodesTree builds each tree from stored mappings and records every
' loaded mapping key in m_arrLoadedPosChargeCodes. SaveTree writes the mappings still present and
' deletes the loaded ones that were not written back.
Imports PosLink.cRezlynxSoapRequests
Imports EposDatabase
Imports CustomControl
Partial Public Class frmRoomSiteIDS
    Inherits frmProgramBase

    ''' <summary>
    ''' Fallback used by the media button when the selected system has no specific case: it merges
    ''' the cached payment-media reason codes into objList and then pre-maps the media tree.
    ''' </summary>
    Private Sub PopulateDefaultCodes_Medias(ByVal objList As cListHandler)

        ' If the cache returns Nothing or an empty list, nothing is cleared, merged or mapped, so
        ' the list keeps whatever it held before.
        Dim arrListValues As SortedList = (New cReasonCodes).GetCacheArray(cReasonCodes.eReasonCodes.ePaymentMedia)
        If arrListValues IsNot Nothing AndAlso arrListValues.Count > 0 Then
            ' Called only once there is data to merge, so a failed or empty lookup never empties
            ' the list.
            CheckClearEntries(objList)

            For Each objItem As cReasonCodesRec In arrListValues.Values
                With objItem
                    ' Disabled records and records with an empty description are skipped entirely,
                    ' so they never reach the list or the tree mapping.
                    If ((Not .m_bDisabled) AndAlso .Description.Length > 0) Then
                        Dim szItemData As String = .ItemData
                        ' With no ItemData the code number is used as the key; for example an
                        ' empty ItemData with m_lCodeNo 5 gives the key "5" through implicit
                        ' conversion.
                        If (szItemData.Length = 0) Then
                            szItemData = .m_lCodeNo
                        End If

                        ' A key already in column 1 only has its description refreshed, so running
                        ' this twice never duplicates a row.
                        Dim Item As ListViewItem = objList.ColValExists(1, szItemData)
                        If (Item Is Nothing) Then
                            objList.AddListItem(szItemData, .Description)
                        Else
                            objList.SetListValue(2, .Description, Item)
                        End If
                    End If
                End With
            Next

            ' Maps using the form's media list and media tree, not objList, so it pre-maps
            ' whatever lstPMSMediaCodes holds.
            MapAccross(lstPMSMediaCodes, treeMediaMappings, cRoomChargeCodeMappings.enumCodeType.eMedia)
        End If
    End Sub

    ''' <summary>
    ''' Pairs each list row with a top-level tree node by comparing the row's second-column text to
    ''' the node text, and records a default mapping through UpdateTree. Example: a row with Text
    ''' "A1" and second column "Bar Food" matches a childless node "Bar Food" whose PosChargeCode is
    ''' 12, giving code 12, seating 0, shift 0, mapped code "A1".
    ''' </summary>
    Private Sub MapAccross(ByVal list As ListView, ByVal treeItemMappings As TriStateTreeViewEx, ByVal eCodeType As cRoomChargeCodeMappings.enumCodeType)

        Dim treeNodes As TreeNodeCollection = treeItemMappings.Nodes
        ' An empty tree or a list without items makes the whole call a no-op.
        If (treeNodes IsNot Nothing AndAlso treeNodes.Count > 0 AndAlso list.Items IsNot Nothing) Then
            For Each objItem As ListViewItem In list.Items
                ' Rows with a blank second column are never matched.
                Dim szItem As String = objItem.SubItems(1).Text
                If (szItem.Length > 0) Then
                    For Each Node As TreeNode In treeNodes
                        Dim objNodeData As cTreeNodeData = Node.Tag
                        ' Only item nodes are candidates, and only the top-level collection is
                        ' searched, so seating-area and shift nodes are never compared.
                        If (objNodeData.m_eNodeType = cTreeNodeData.enumNodeType.eItem) Then
                            With Node
                                ' A node that already has children is left alone, so existing
                                ' seating or shift mappings are not overwritten by the automatic
                                ' match.
                                If (.Text = szItem AndAlso .Nodes.Count = 0) Then
                                    ' The "Default" node built with code 0 fails this test, so it
                                    ' is never auto-mapped even when its text matches.
                                    If (objNodeData.PosChargeCode > 0) Then
                                        ' Seating area and shift 0 make this a mapping for the
                                        ' whole charge code; the site is the one currently being
                                        ' edited (m_lCurrentOffset).
                                        Dim objMappingRec As New cRoomChargeCodeMappingsRec
                                        With objMappingRec
                                            .m_lPoSChargeCode = objNodeData.PosChargeCode
                                            .m_lSeatingArea = 0
                                            .m_lShiftNumber = 0
                                            .MappedChargeCode = objItem.Text
                                            .m_eCodeType = eCodeType
                                            .m_lSiteID = m_lCurrentOffset
                                        End With
                                        UpdateTree(treeItemMappings, objMappingRec)
                                    End If

                                    ' Stops at the first node with matching text, even when that
                                    ' node had code 0 and nothing was mapped, so a later duplicate
                                    ' name is never considered.
                                    Exit For
                                End If
                            End With
                        End If
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Loads the PMS item codes for the interface chosen in comInterface into m_objPMSItemList,
    ''' then pre-maps the item tree. Each branch clears the list only after it has codes to merge,
    ''' and shows an error instead when the call fails.
    ''' </summary>
    Private Sub btnGetPMSItemCodes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGetPMSItemCodes.Click

        Dim eSystem As cRoomSiteIdsDetail.enumRoomsSystem = comInterface.SelectedItemData
        Select Case eSystem
            Case cRoomSiteIdsDetail.enumRoomsSystem.eGuestWare, cRoomSiteIdsDetail.enumRoomsSystem.eOracleHotel
                ' GuestWare and Oracle Hotel take their item list from PopulateUsingMajorGroups
                ' instead of a remote call, and no tree mapping follows here.
                PopulateUsingMajorGroups(8, m_objPMSItemList)
            Case cRoomSiteIdsDetail.enumRoomsSystem.eRezlynx
                Dim szRezlynxSessionID As String = String.Empty
                Dim arrAnalList As cpmscfg_AnalList = Nothing

                ' szRezlynxSessionID is passed to LogIn and then reused for the list call and for
                ' LogOut, so all three share one session.
                With New cRezlynx(gblOptions.cThisECR, gblOptions.szAppPath, txtURL.Text, txtTimeOut.IntValue, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eConsoleCommsTrace), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eThrowExceptions))
                    Dim objResponse As cRezlynxSoapRequests.cResponse = .LogIn(txtRoomSiteID.Text, txtRoomAreaID.Text, txtUserName.Text, txtPassword.Text, szRezlynxSessionID)
                    ' A non-zero ExceptionCode from LogIn skips the list request and reports the
                    ' login failure.
                    If objResponse.ExceptionCode = 0 Then
                        objResponse = .GetAnalList(szRezlynxSessionID, arrAnalList)
                        If objResponse.ExceptionCode <> 0 Then
                            ShowError("Error", objResponse.ExceptionDescription)
                            arrAnalList = Nothing
                        Else
                            ' A successful call that returns no list, or a list with no codes,
                            ' does nothing and shows no message.
                            If arrAnalList IsNot Nothing AndAlso arrAnalList.AnalCodes IsNot Nothing Then
                                CheckClearEntries(m_objPMSItemList)

                                For Each objItem As cpmscfg_AnalList_AnalItem In arrAnalList.AnalCodes
                                    With objItem
                                        ' Codes whose Usage is eForSalesOnly are left out of the
                                        ' item list.
                                        If (.Usage <> enm_AnalCodeRestrictions.eForSalesOnly) Then
                                            Dim itemX As ListViewItem = m_objPMSItemList.ColValExists(1, .AnalCode)
                                            If (itemX Is Nothing) Then
                                                m_objPMSItemList.AddListItem(.AnalCode, .Description)
                                            Else
                                                m_objPMSItemList.SetListValue(2, .Description, itemX)
                                            End If
                                        End If
                                    End With
                                Next

                                MapAccross(lstPMSItemCodes, treeItemMappings, cRoomChargeCodeMappings.enumCodeType.eItem)
                            End If
                        End If
                    Else
                        ShowError("Error", "Failed To Logon To RezLynx " & objResponse.ExceptionDescription)
                    End If


                    ' LogOut and Dispose run on every Rezlynx path, including a failed login where
                    ' the session ID may still be empty.
                    .LogOut(szRezlynxSessionID)
                    .Dispose()
                End With

            ' Welcome Systems returns item and media codes in one list, so the loop below keeps
            ' only eItem records.
            Case cRoomSiteIdsDetail.enumRoomsSystem.eWelcomeSystemsHotel

                With New cWelcomeSystemsRooms(gblOptions.cThisECR, gblOptions.szAppPath, txtURL.Text, txtTimeOut.IntValue, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eConsoleCommsTrace), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eThrowExceptions), txtUserName.Text, txtPassword.Text, txtRoomSiteID.Text, cGlobalOptions.GetOption.LocationCode)
                    Dim objResult As cWelcomeSystemsRooms.cGetChargeCodesResult = .GetRoomChargeCodes
                    If (Not objResult.m_bError) Then
                        If (objResult.m_arrChargeCodes IsNot Nothing) Then
                            If (objResult.m_arrChargeCodes.Length > 0) Then
                                CheckClearEntries(m_objPMSItemList)

                                For Each objCodeRec As cWelcomeSystemsRooms.cChargeCodeRec In objResult.m_arrChargeCodes
                                    With objCodeRec
                                        ' Any other charge type falls through the Select silently,
                                        ' which can leave the list cleared but unfilled when every
                                        ' code is a media code.
                                        Select Case (.m_eType)
                                            Case cWelcomeSystemsRooms.cChargeCodeRec.eChargeType.eItem
                                                Dim itemX As ListViewItem = m_objPMSItemList.ColValExists(1, .m_szRef)
                                                If (itemX Is Nothing) Then
                                                    m_objPMSItemList.AddListItem(.m_szRef, .m_szDescription)
                                                Else
                                                    m_objPMSItemList.SetListValue(2, .m_szDescription, itemX)
                                                End If
                                        End Select
                                    End With
                                Next

                                MapAccross(lstPMSItemCodes, treeItemMappings, cRoomChargeCodeMappings.enumCodeType.eItem)
                            Else
                                ShowError("Error", "No Room Charge Codes")
                            End If
                        Else
                            ShowError("Error", "No Room Charge Codes")
                        End If
                    Else
                        ShowError("Error", objResult.m_szError)
                    End If

                    .Dispose()
                End With

            ' Mews records carry no type, so every returned code goes into the item list keyed by
            ' m_szId, with m_szName as the description.
            Case cRoomSiteIdsDetail.enumRoomsSystem.eMews
                With New cMewsRequests(gblOptions.cThisECR, gblOptions.szAppPath, txtURL.Text, txtTimeOut.IntValue, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eConsoleCommsTrace), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eThrowExceptions), txtUserName.Text, txtPassword.Text, cGlobalOptions.GetOption.LocationCode, gblOptions.szVersionString)

                    Dim objResult As cMewsRequests.cGetChargeCodesResult = .GetRoomChargeCodes
                    If (Not objResult.m_bError) Then
                        If (objResult.m_arrChargeCodes IsNot Nothing) Then
                            If (objResult.m_arrChargeCodes.Length > 0) Then
                                CheckClearEntries(m_objPMSItemList)

                                For Each objCodeRec As cMewsRequests.cChargeCodeRec In objResult.m_arrChargeCodes
                                    With objCodeRec
                                        Dim itemX As ListViewItem = m_objPMSItemList.ColValExists(1, .m_szId)
                                        If (itemX Is Nothing) Then
                                            m_objPMSItemList.AddListItem(.m_szId, .m_szName)
                                        Else
                                            m_objPMSItemList.SetListValue(2, .m_szName, itemX)
                                        End If
                                    End With
                                Next

                                MapAccross(lstPMSItemCodes, treeItemMappings, cRoomChargeCodeMappings.enumCodeType.eItem)
                            Else
                                ShowError("Error", "No Room Charge Codes")
                            End If
                        Else
                            ShowError("Error", "No Room Charge Codes")
                        End If
                    Else
                        ShowError("Error", objResult.m_szError)
                    End If
                End With

            ' With no interface configured, the list is left untouched and only an error is shown.
            Case cRoomSiteIdsDetail.enumRoomsSystem.eNone
                ShowError("Error", "No Rooms Interface Configured")

            ' Any other system value falls back to local reason codes through
            ' PopulateDefaultCodes_Items.
            Case Else
                PopulateDefaultCodes_Items(m_objPMSItemList)
        End Select
    End Sub

    ''' <summary>
    ''' Mirrors the item button for payment media: the same system branches fill m_objPMSMediaList
    ''' and then pre-map treeMediaMappings.
    ''' </summary>
    Private Sub btnGetPMSMediaCodes_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGetPMSMediaCodes.Click

        Dim eSystem As cRoomSiteIdsDetail.enumRoomsSystem = comInterface.SelectedItemData
        Select Case eSystem
            Case cRoomSiteIdsDetail.enumRoomsSystem.eGuestWare, cRoomSiteIdsDetail.enumRoomsSystem.eOracleHotel
                PopulateUsingMajorGroups(8, m_objPMSMediaList)
            Case cRoomSiteIdsDetail.enumRoomsSystem.eRezlynx
                Dim szRezlynxSessionID As String = String.Empty
                Dim arrPaymentMedias As cpmscfg_PayTypeList = Nothing

                With New cRezlynx(gblOptions.cThisECR, gblOptions.szAppPath, txtURL.Text, txtTimeOut.IntValue, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eConsoleCommsTrace), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eThrowExceptions))
                    Dim objResponse As cRezlynxSoapRequests.cResponse = .LogIn(txtRoomSiteID.Text, txtRoomAreaID.Text, txtUserName.Text, txtPassword.Text, szRezlynxSessionID)
                    If objResponse.ExceptionCode = 0 Then
                        ' Rezlynx media come from a separate pay-type call; unlike item codes, no
                        ' usage restriction is applied to them.
                        objResponse = .GetMediaAnalList(szRezlynxSessionID, arrPaymentMedias)
                        If objResponse.ExceptionCode <> 0 Then
                            ShowError("Error", objResponse.ExceptionDescription)
                            arrPaymentMedias = Nothing
                        Else
                            If arrPaymentMedias IsNot Nothing AndAlso arrPaymentMedias.PayCodes IsNot Nothing Then
                                CheckClearEntries(m_objPMSMediaList)

                                ' Each PayCode is the key and its Description the display text,
                                ' merged the same way as the item codes.
                                For Each objItem As cpmscfg_PayTypeList_PayTypeItem In arrPaymentMedias.PayCodes
                                    With objItem
                                        Dim itemX As ListViewItem = m_objPMSMediaList.ColValExists(1, .PayCode)
                                        If (itemX Is Nothing) Then
                                            m_objPMSMediaList.AddListItem(.PayCode, .Description)
                                        Else
                                            m_objPMSMediaList.SetListValue(2, .Description, itemX)
                                        End If
                                    End With
                                Next

                                MapAccross(lstPMSMediaCodes, treeMediaMappings, cRoomChargeCodeMappings.enumCodeType.eMedia)
                            End If
                        End If
                    Else
                        ShowError("Error", "Failed To Logon To RezLynx " & objResponse.ExceptionDescription)
                    End If


                    .LogOut(szRezlynxSessionID)
                    .Dispose()
                End With

            Case cRoomSiteIdsDetail.enumRoomsSystem.eWelcomeSystemsHotel
                With New cWelcomeSystemsRooms(gblOptions.cThisECR, gblOptions.szAppPath, txtURL.Text, txtTimeOut.IntValue, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eConsoleCommsTrace), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eThrowExceptions), txtUserName.Text, txtPassword.Text, txtRoomSiteID.Text, cGlobalOptions.GetOption.LocationCode)
                    Dim objResult As cWelcomeSystemsRooms.cGetChargeCodesResult = .GetRoomChargeCodes
                    If (Not objResult.m_bError) Then
                        If (objResult.m_arrChargeCodes IsNot Nothing) Then
                            If (objResult.m_arrChargeCodes.Length > 0) Then
                                CheckClearEntries(m_objPMSMediaList)

                                For Each objCodeRec As cWelcomeSystemsRooms.cChargeCodeRec In objResult.m_arrChargeCodes
                                    With objCodeRec
                                        ' Only eMedia records from the shared charge-code list are
                                        ' kept here.
                                        Select Case (.m_eType)
                                            Case cWelcomeSystemsRooms.cChargeCodeRec.eChargeType.eMedia
                                                Dim itemX As ListViewItem = m_objPMSMediaList.ColValExists(1, .m_szRef)
                                                If (itemX Is Nothing) Then
                                                    m_objPMSMediaList.AddListItem(.m_szRef, .m_szDescription)
                                                Else
                                                    m_objPMSMediaList.SetListValue(2, .m_szDescription, itemX)
                                                End If
                                        End Select
                                    End With
                                Next

                                MapAccross(lstPMSMediaCodes, treeMediaMappings, cRoomChargeCodeMappings.enumCodeType.eMedia)
                            Else
                                ShowError("Error", "No Room Charge Codes")
                            End If
                        Else
                            ShowError("Error", "No Room Charge Codes")
                        End If
                    Else
                        ShowError("Error", objResult.m_szError)
                    End If

                    .Dispose()
                End With

            ' Mews media use the same GetRoomChargeCodes call as items with no type filter, so
            ' both lists receive the same codes.
            Case cRoomSiteIdsDetail.enumRoomsSystem.eMews
                With New cMewsRequests(gblOptions.cThisECR, gblOptions.szAppPath, txtURL.Text, txtTimeOut.IntValue, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eConsoleCommsTrace), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eThrowExceptions), txtUserName.Text, txtPassword.Text, cGlobalOptions.GetOption.LocationCode, gblOptions.szVersionString)

                    Dim objResult As cMewsRequests.cGetChargeCodesResult = .GetRoomChargeCodes
                    If (Not objResult.m_bError) Then
                        If (objResult.m_arrChargeCodes IsNot Nothing) Then
                            If (objResult.m_arrChargeCodes.Length > 0) Then
                                CheckClearEntries(m_objPMSMediaList)

                                For Each objCodeRec As cMewsRequests.cChargeCodeRec In objResult.m_arrChargeCodes
                                    With objCodeRec
                                        Dim itemX As ListViewItem = m_objPMSMediaList.ColValExists(1, .m_szId)
                                        If (itemX Is Nothing) Then
                                            m_objPMSMediaList.AddListItem(.m_szId, .m_szName)
                                        Else
                                            m_objPMSMediaList.SetListValue(2, .m_szName, itemX)
                                        End If
                                    End With
                                Next

                                MapAccross(lstPMSMediaCodes, treeMediaMappings, cRoomChargeCodeMappings.enumCodeType.eMedia)
                            Else
                                ShowError("Error", "No Room Charge Codes")
                            End If
                        Else
                            ShowError("Error", "No Room Charge Codes")
                        End If
                    Else
                        ShowError("Error", objResult.m_szError)
                    End If
                End With

            Case cRoomSiteIdsDetail.enumRoomsSystem.eNone
                ShowError("Error", "No Rooms Interface Configured")

            ' Any other system falls back to cached payment-media reason codes.
            Case Else
                PopulateDefaultCodes_Medias(m_objPMSMediaList)
        End Select
    End Sub

    ''' <summary>
    ''' Writes the tree's seating-area and shift mappings for the current site and code type, then
    ''' deletes the stored mappings recorded at load time that were not written back. It needs
    ''' InitPosChargeCodesTree to have filled m_arrLoadedPosChargeCodes first.
    ''' </summary>
    Public Sub SaveTree(ByVal treeControl As TriStateTreeViewEx, ByVal eCodeType As cRoomChargeCodeMappings.enumCodeType)
        Dim objTreeData As cTreeNodeData
        Dim treeNodes As TreeNodeCollection = treeControl.Nodes

        ' Every save removes the keys it writes, so whatever is left in m_arrLoadedPosChargeCodes
        ' afterwards is a loaded mapping that no longer appears in the tree.
        If (treeNodes IsNot Nothing) Then
            For Each parentNode As TreeNode In treeNodes
                objTreeData = parentNode.Tag
                ' Only top-level item nodes are walked; each node's Offset supplies the POS charge
                ' code passed to UpdateItem.
                If (objTreeData.m_eNodeType = cTreeNodeData.enumNodeType.eItem) Then
                    Dim colChildNodes As TreeNodeCollection = parentNode.Nodes
                    For Each childNode As TreeNode In colChildNodes
                        Dim objSeatingData As cTreeNodeData = Nothing
                        Dim objShiftData As cTreeNodeData = Nothing
                        Dim objTempData As cTreeNodeData = childNode.Tag

                        ' Children that are not seating areas are skipped together with anything
                        ' under them.
                        If (objTempData.m_eNodeType = cTreeNodeData.enumNodeType.eSeatingArea) Then
                            objSeatingData = objTempData
                            ' A seating node with a non-empty mapping and shift 0 is saved as a
                            ' seating-wide mapping; an empty mapping is not written, so its loaded
                            ' key survives and is deleted below.
                            If (objSeatingData.ShiftNo = 0) Then
                                If (objSeatingData.Mapping.Length > 0) Then
                                    m_rstRoomChargeCodeMappings.UpdateItem(m_lCurrentOffset, eCodeType, objTreeData.Offset, objSeatingData.Offset, 0, objSeatingData.Mapping)
                                    If (m_arrLoadedPosChargeCodes.ContainsKey(objSeatingData.Key)) Then
                                        m_arrLoadedPosChargeCodes.Remove(objSeatingData.Key)
                                    End If
                                End If
                            End If

                            Dim colShiftChildNodes As TreeNodeCollection = childNode.Nodes
                            ' Shift nodes are only looked for under seating-area nodes, so
                            ' objSeatingData is always set when it is used in the shift update.
                            For Each shiftchildNode As TreeNode In colShiftChildNodes
                                Dim objShiftTempData As cTreeNodeData = shiftchildNode.Tag
                                If (objShiftTempData.m_eNodeType = cTreeNodeData.enumNodeType.eShiftNo) Then
                                    objShiftData = objShiftTempData
                                    If (objShiftData.Mapping.Length > 0) Then
                                        ' Saves the charge code, seating area and shift number
                                        ' together with the shift's mapping text.
                                        m_rstRoomChargeCodeMappings.UpdateItem(m_lCurrentOffset, eCodeType, objTreeData.Offset, objSeatingData.Offset, objShiftData.Offset, objShiftData.Mapping)
                                        If (m_arrLoadedPosChargeCodes.ContainsKey(objShiftData.Key)) Then
                                            m_arrLoadedPosChargeCodes.Remove(objShiftData.Key)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            Next
        End If

        ' Only leftovers of the code type being saved are deleted, so saving the item tree never
        ' removes media mappings.
        If (m_arrLoadedPosChargeCodes.Count > 0) Then
            For Each objData As cTreeNodeData In m_arrLoadedPosChargeCodes.Values
                If (objData.m_eCodeType = eCodeType) Then
                    m_rstRoomChargeCodeMappings.DeleteItem(m_lCurrentOffset, objData.m_eCodeType, objData.PosChargeCode, objData.SeatingArea, objData.ShiftNo)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds one top-level item node for a POS charge code, then, when arrMappings holds stored
    ''' mappings for that code, adds seating-area children and shift grandchildren under it. Every
    ''' stored mapping it shows is recorded in m_arrLoadedPosChargeCodes.
    ''' </summary>
    Private Sub InitTreeNode(ByVal eCodeType As cRoomChargeCodeMappings.enumCodeType, ByVal lPosChargeCode As Long, ByVal szDescription As String, ByVal objTreeControl As TriStateTreeViewEx, ByVal arrMappings As SortedList(Of Long, cRoomChargeCodeMappings.cPosChargeCode))


        ' Item nodes carry no seating area, shift or mapping; the code type travels with the node
        ' data.
        Dim objTreeData As New cTreeNodeData(eCodeType, cTreeNodeData.enumNodeType.eItem, lPosChargeCode, 0, 0, String.Empty)
        Dim parentNode As TreeNode = objTreeControl.AddTreeNode(Nothing, szDescription, 0, CustomControl.CheckBoxState.eNone, objTreeData)

        ' Codes with no stored mappings get a bare node, which MapAccross can later fill.
        If (arrMappings.ContainsKey(lPosChargeCode)) Then
            Dim objPosCharCodes As cRoomChargeCodeMappings.cPosChargeCode = arrMappings(lPosChargeCode)
            If (objPosCharCodes.m_arrSeatingAreas IsNot Nothing) Then
                For Each x As cRoomChargeCodeMappings.cPosSeatingArea In objPosCharCodes.m_arrSeatingAreas.Values
                    Dim objSeatingData As New cTreeNodeData(eCodeType, cTreeNodeData.enumNodeType.eSeatingArea, lPosChargeCode, x.m_lPosSeatingArea, 0, x.m_szMapping)
                    Dim ParentSeatingArea As TreeNode = objTreeControl.AddTreeNode(parentNode.Nodes, x.NodeDescription, 0, CustomControl.CheckBoxState.eNone, objSeatingData)
                    ' Seating areas are recorded as loaded only when they have mapping text, while
                    ' shift entries below are recorded even with an empty mapping.
                    If (objSeatingData.Mapping.Length > 0) Then
                        If (Not m_arrLoadedPosChargeCodes.ContainsKey(objSeatingData.Key)) Then
                            m_arrLoadedPosChargeCodes.Add(objSeatingData.Key, objSeatingData)
                        End If
                    End If

                    If (x.m_arrShiftNumbers IsNot Nothing) Then
                        For Each y As cRoomChargeCodeMappings.cPosShiftNumbers In x.m_arrShiftNumbers.Values
                            Dim objShiftData As New cTreeNodeData(eCodeType, cTreeNodeData.enumNodeType.eShiftNo, lPosChargeCode, objSeatingData.Offset, y.m_lPosShiftNo, y.m_szMapping)
                            objTreeControl.AddTreeNode(ParentSeatingArea.Nodes, y.NodeDescription & " - " & y.m_szMapping, 0, CustomControl.CheckBoxState.eNone, objShiftData)
                            ' ContainsKey guards keep a repeated key from throwing on Add, so the
                            ' first record for a key wins.
                            If (Not m_arrLoadedPosChargeCodes.ContainsKey(objShiftData.Key)) Then
                                m_arrLoadedPosChargeCodes.Add(objShiftData.Key, objShiftData)
                            End If
                        Next
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the mapping tree for one site and code type: a "Default" node with charge code 0
    ''' first, then one node per reason code of eReasonType in ReasonNo order, each showing its
    ''' stored mappings.
    ''' </summary>
    Public Sub InitPosChargeCodesTree(ByVal lSiteId As Long, ByVal eCodeType As cRoomChargeCodeMappings.enumCodeType, ByVal objTreeControl As TriStateTreeViewEx, ByVal eReasonType As cReasonCodes.eReasonCodes)
        Dim rstPosChargeCodes As New cReasonCodes
        ' Mappings are read once for the site and code type and shared across every node added
        ' below.
        Dim arrMappings As SortedList(Of Long, cRoomChargeCodeMappings.cPosChargeCode) = m_rstRoomChargeCodeMappings.GetMappings(lSiteId, eCodeType)

        ' The default node uses charge code 0, so stored mappings keyed by 0 appear under it.
        InitTreeNode(eCodeType, 0, "Default", objTreeControl, arrMappings)
        ' eReasonType is an enum and is concatenated into the query as its numeric value; if Open
        ' fails, only the default node is added.
        If (rstPosChargeCodes.Open("Select * From " & rstPosChargeCodes.TableName & " Where ReasonType=" & eReasonType & " Order By ReasonNo", False)) Then
            While Not rstPosChargeCodes.EOF
                InitTreeNode(eCodeType, rstPosChargeCodes.LongValue("ReasonNo"), rstPosChargeCodes.StringValue("Description"), objTreeControl, arrMappings)
                rstPosChargeCodes.MoveNext()
            End While
        End If
        ' Close runs whether or not Open succeeded.
        rstPosChargeCodes.Close()
    End Sub
End Class
