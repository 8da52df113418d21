' Builds grouped room-charge posting lines from a POS transaction and posts a room settlement to
' whichever rooms system the room's site record selects. CreateRoomItems walks the transaction
' items and resolves each one's POS posting code through GetPosPostingCode, which gets a numeric
' code from GetRoomChargeCode. It maps that code, with site, seat area and shift, to an account
' string and accumulates the lines into keyed cRoomSummaryItems. AddRoomSettleMent works apart
' from that grouping: it clamps the tendered value to the settlement due, finds the room-number
' line and its site record, and then dispatches on the configured rooms system. Only an OK result
' adds the posted value to the room line's LastTopUpValue.
Imports SoapApis
Imports EposDatabase
Imports EposWebComms

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "   Rooms Details Methods"
    ''' <summary>
    ''' Returns a Collection of cRoomSummaryItems keyed by a string built from line type, grouping
    ''' value, account code and shift, so items sharing a key are summed into one posting line.
    ''' Running totals are kept in parallel in a cRatioTotals. When the transaction total differs
    ''' from dValueToPost, the collection and totals are handed to CalcRatio before returning.
    ''' objTrans is only read here, although it is passed ByRef.
    ''' </summary>
    Private Function CreateRoomItems(ByRef objTrans As cTransaction, ByVal dValueToPost As Decimal, ByVal bPostNonRooms As Boolean, ByVal objRoomsInterface As cRoomSiteIdsDetailRec) As Collection
        Dim colRoomsItems As New Collection
        Dim objRoomTotals As New cRatioTotals
        'get settings on what to post
        Dim bStoredValuePostNettOnly As Boolean = objRoomsInterface.GetFlag1(cRoomSiteIdsDetailRec.eNumFlags1.eStoredValuePostNettOnly)
        ' With ePostNonZeroOnly set, any line whose post value is 0 is dropped, media lines
        ' included; the second filter further down only applies to non-media lines.
        Dim bPostNonZeroOnly As Boolean = objRoomsInterface.GetFlag1(cRoomSiteIdsDetailRec.eNumFlags1.ePostNonZeroOnly)

        For Each objItem As cTransItem In objTrans.TransItems.Items
            ' Error-corrected items are skipped completely: they add no summary line and nothing
            ' to the running totals checked against dValueToPost.
            If objItem.ErrorCorrected = False Then
                'Get the room post totals
                Dim objRoomTotalVals As cTransItem.cRoomPostTotals = objItem.GetRoomPostTotals(bPostNonRooms)
                If objRoomTotalVals.bAddLine Then
                    'check if not posting zero value items
                    Dim bAddLine As Boolean
                    If bPostNonZeroOnly Then
                        If objRoomTotalVals.dPostVal = 0 Then
                            bAddLine = False
                        Else
                            bAddLine = True
                        End If
                    Else
                        'add
                        bAddLine = True
                    End If
                    'check not posting not selected to post
                    If bAddLine Then
                        ' A zero-value non-media line is still posted unless the item is marked
                        ' not to show on the receipt when zero; zero-value media lines always pass
                        ' this check.
                        If objRoomTotalVals.bIsMediaType = False Then
                            If objRoomTotalVals.dPostVal = 0 Then
                                'Check for posting don't post if zero value
                                If objItem.DontShowOnReceiptIfZeroValue Then
                                    bAddLine = False
                                End If
                            End If
                        End If
                    End If
                    If bAddLine Then
                        Dim datSold As Date = objItem.DateTimeSold
                        Dim lSeatArea As Long = objItem.SeatingArea
                        Dim szDesc As String = objItem.Description
                        ' Stays 0 when no POS posting code resolves, and that 0 is then what
                        ' GetMapping and the summary key receive.
                        Dim lPosNativeID As Long = 0
                        Dim objRoomChargeMapping As cRoomChargeCodeMappings.enumCodeType
                        If objRoomTotalVals.bIsMediaType Then
                            objRoomChargeMapping = cRoomChargeCodeMappings.enumCodeType.MediaType
                        Else
                            objRoomChargeMapping = cRoomChargeCodeMappings.enumCodeType.Items
                        End If
                        ' The mapping type chosen above decides both which reason-code table the
                        ' POS code is looked up in and which mapping table supplies the account.
                        Dim objCodeInterface As cReasonCodesRec = Me.GetPosPostingCode(objRoomsInterface, objRoomTotalVals.eLineType, objRoomsInterface.PostingItemMethod, objItem, objRoomChargeMapping)
                        Dim szPosDesc As String = ""
                        ' A missing POS code is only logged; the line is still posted with code 0
                        ' and an empty POS description, so it groups with other unresolved lines
                        ' of the same key.
                        If objCodeInterface Is Nothing Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.PosLink_Error, "No Pos Posting Code For " & objItem.Offset.ToString & " - " & objItem.Description)
                        Else
                            lPosNativeID = objCodeInterface.m_lCodeNo
                            szPosDesc = objCodeInterface.Description
                        End If
                        ' The shift is taken from the item's sale time, not the current time, so
                        ' items sold across a shift boundary land under different keys and
                        ' accounts.
                        Dim lShiftNo As Integer = Me.GetShiftNo(objRoomsInterface, datSold)

                        'Get Account to post to
                        Dim szRoomChargeCode As String = cRoomChargeCodeMappings.GetMapping(objRoomsInterface.m_lSiteID, objRoomChargeMapping, lPosNativeID, lSeatArea, lShiftNo)
                        ' An empty account code is logged but not rejected: the line is still
                        ' grouped, with an empty segment in its key, and passed to the summary
                        ' with that empty code.
                        If String.IsNullOrEmpty(szRoomChargeCode) Then
                            cLog.Log(gblOptions.szAppPath, cLog.eLogType.PosLink_Error, "No Hotel Rez Posting Code For " & objItem.Offset.ToString & " - " & objItem.Description & " Pos Code Was: " & lPosNativeID & " SeatArea: " & lSeatArea & " Shift: " & lShiftNo)
                        End If

                        Dim objRS As cRoomSummaryItems
                        Dim szKey As String
                        ' Only plain item lines follow the configured posting method; every other
                        ' line type (adjustments, tips, media and so on) is keyed by line type and
                        ' offset. For example, an item under ePostToSalesGroup with sales group
                        ' 12, account "ABC" and shift 2 gets the key "<line type>:12:ABC:2".
                        If objRoomTotalVals.eLineType = cTransItem.eLineTypes.eItem Then
                            Select Case objRoomsInterface.PostingItemMethod
                                Case cRoomSiteIdsDetail.eRoomsItemSummary.ePostToMediaGroup
                                    ' This key has no line type or group, so every item line with
                                    ' the same account and shift merges into one summary. The POS
                                    ' code description replaces the item description, falling back
                                    ' to the item's own text when the code has none.
                                    szKey = szRoomChargeCode & ":" & lShiftNo
                                    If Not String.IsNullOrEmpty(szPosDesc) Then
                                        szDesc = szPosDesc
                                    End If
                                Case cRoomSiteIdsDetail.eRoomsItemSummary.ePostToOffset
                                    szKey = objRoomTotalVals.eLineType & ":" & objRoomTotalVals.lOffset & ":" & szRoomChargeCode & ":" & lShiftNo
                                Case cRoomSiteIdsDetail.eRoomsItemSummary.ePostToSalesGroup
                                    szKey = objRoomTotalVals.eLineType & ":" & objItem.SalesGroup & ":" & szRoomChargeCode & ":" & lShiftNo
                                Case cRoomSiteIdsDetail.eRoomsItemSummary.ePostToMajorGroup
                                    szKey = objRoomTotalVals.eLineType & ":" & objItem.MajorGroup & ":" & szRoomChargeCode & ":" & lShiftNo
                                Case cRoomSiteIdsDetail.eRoomsItemSummary.ePostToPrimaryGroup
                                    szKey = objRoomTotalVals.eLineType & ":" & objItem.PrimaryGroup & ":" & szRoomChargeCode & ":" & lShiftNo
                                Case Else
                                    ' Any other posting method, including an unset one, groups
                                    ' items per offset, as ePostToOffset does.
                                    szKey = objRoomTotalVals.eLineType & ":" & objRoomTotalVals.lOffset & ":" & szRoomChargeCode & ":" & lShiftNo
                            End Select
                        Else
                            szKey = objRoomTotalVals.eLineType & ":" & objRoomTotalVals.lOffset & ":" & szRoomChargeCode & ":" & lShiftNo
                        End If

                        'Check for add line
                        Dim bCheckAddLine As Boolean = True
                        ' In nett-only stored-value mode, adjustment lines other than service
                        ' charges are left out of the summaries. They still reach the running
                        ' totals below when AddToSubTotal is set, which then makes the total
                        ' differ from what is summarised.
                        If bStoredValuePostNettOnly AndAlso objRoomTotalVals.eLineType = cTransItem.eLineTypes.eAdjustment Then
                            'Need to check if it is service charge and post that if it is..
                            If objItem.IsServiceCharge = False Then
                                bCheckAddLine = False
                            End If
                        End If
                        If bCheckAddLine Then
                            ' Microsoft.VisualBasic.Collection keys are case-insensitive, so
                            ' account codes differing only in letter case share a summary. The
                            ' summary's description, dates and seat area come from the first item
                            ' that created the key.
                            If Not colRoomsItems.Contains(szKey) Then
                                objRS = New cRoomSummaryItems(szDesc, szRoomChargeCode, szPosDesc, objRoomTotalVals.eLineType, lPosNativeID, datSold, lShiftNo, lSeatArea, szKey, bStoredValuePostNettOnly)
                                colRoomsItems.Add(objRS, szKey)
                            Else
                                objRS = CType(colRoomsItems(szKey), cRoomSummaryItems)
                            End If
                            ' Every item under a key is added to that key's summary, along with
                            ' its quantity, its post value and its tax, discount, service and
                            ' adjusted parts, so the summary carries per-line detail as well as
                            ' totals.
                            objRS.AddItem(objItem, objRoomsInterface.PostingItemMethod, objItem.Quantity, objRoomTotalVals.dPostVal, objRoomTotalVals.dNonAddOnTaxTotal, objRoomTotalVals.dAdjustedVal, objRoomTotalVals.dAddOnTaxTotal, objRoomTotalVals.dDiscountTotal, objRoomTotalVals.dServiceTotal, lShiftNo, szRoomChargeCode, objRoomTotalVals.bIsMediaType)
                        End If
                        ' The transaction total uses the item's raw TotalValue, while the other
                        ' running totals use the room-post breakdown; only items flagged
                        ' AddToSubTotal count toward either.
                        If objItem.AddToSubTotal Then
                            objRoomTotals.m_dTransactionTotal += cUtilities.FormatToDecimal(objItem.TotalValue)
                            objRoomTotals.m_dTransactionNonAddOnTaxTotal += objRoomTotalVals.dNonAddOnTaxTotal
                            objRoomTotals.m_dTransactionAddOnTaxTotal += objRoomTotalVals.dAddOnTaxTotal
                            objRoomTotals.m_dTransactionDiscountTotal += objRoomTotalVals.dDiscountTotal
                            objRoomTotals.m_dTransactionServiceTotal += objRoomTotalVals.dServiceTotal
                            objRoomTotals.m_dTransactionPLUAdjustedTotal += objRoomTotalVals.dAdjustedVal
                        End If
                    End If
                End If
            End If
        Next

        ' dValueToPost is what is actually being charged to the room, for example a partial
        ' payment of 30.00 against a 50.00 transaction. In that case the summaries built from full
        ' item values must be rescaled, so CalcRatio receives the target, the summaries, the
        ' totals and the site settings.
        If objRoomTotals.m_dTransactionTotal <> dValueToPost Then
            'Need to process the totals so that they are the same...
            CalcRatio(dValueToPost, colRoomsItems, objRoomTotals, objRoomsInterface)
            Dim dPostedTotalVal As Decimal = 0
            For Each objRS As cRoomSummaryItems In colRoomsItems
                dPostedTotalVal += objRS.TotalValueOfItems
            Next
            If dPostedTotalVal <> dValueToPost Then

            End If
        End If

        Return colRoomsItems
    End Function

    ''' <summary>
    ''' Returns a numeric room charge code for one transaction line, or 0 when none is found. For
    ''' media mapping the code always comes from the media record. Otherwise the line type decides
    ''' the source, and item lines try a chain of records whose order depends on the posting method.
    ''' The cache objects are created fresh on each call, and lookups go through their FindCache
    ''' methods.
    ''' </summary>
    Private Function GetRoomChargeCode(ByVal objRoomsInterface As cRoomSiteIdsDetailRec, ByVal eLineType As cTransItem.eLineTypes, ByVal ePostingMethod As cRoomSiteIdsDetail.eRoomsItemSummary, ByVal objItem As cTransItem, ByVal eMappingType As cRoomChargeCodeMappings.enumCodeType) As Long
        Dim objAdjusts As New cAdjustments

        Dim objTransItem As cAdjustmentsItem
        Dim objPG As New cPrimaryGroups
        Dim objPGItem As cPrimaryGroupsRec
        Dim objMG As New cMajorGroups
        Dim objMGItem As cMajorGroupRec
        Dim objSG As New cSalesGroups
        Dim objSGItem As cSalesGroupRec
        Dim objMedia As New cMedia
        Dim objMediaItem As cMediaRec

        Dim objX As New cPlu
        Dim objXrec As cPluRec

        Dim lRoomCode As Long = 0
        Dim objCodes As New cReasonCodes
        ' Media mapping overrides the line type: whatever kind of line it is, the media record at
        ' the item's offset supplies the code.
        If eMappingType = cRoomChargeCodeMappings.enumCodeType.MediaType Then
            'Need to force to get it all the time
            objMediaItem = objMedia.FindCache(objItem.Offset)
            If objMediaItem Is Nothing = False Then
                lRoomCode = objMediaItem.RoomChargeCode
            End If
        Else
            Select Case eLineType
                ' Service-charge lines resolve to 0 here, so GetPosPostingCode returns Nothing for
                ' them and CreateRoomItems logs a missing POS code.
                Case cTransItem.eLineTypes.eServiceCharge

                Case cTransItem.eLineTypes.eItem
                    Select Case ePostingMethod
                        ' Primary-group posting takes the group's code as it is, without the
                        ' eEodCodes reason-code check that the fallback chains below apply.
                        Case cRoomSiteIdsDetail.eRoomsItemSummary.ePostToPrimaryGroup
                            objPGItem = objPG.FindCache(objItem.PrimaryGroup)
                            If objPGItem Is Nothing = False Then
                                lRoomCode = objPGItem.m_lRoomChargeCode
                                Dim szName As String = objPGItem.Description
                            End If
                        Case cRoomSiteIdsDetail.eRoomsItemSummary.ePostToMajorGroup
                            ' Tries the major group and then the primary group, stopping at the
                            ' first code that is above 0 and exists as an eEodCodes reason code. A
                            ' code that fails the check is reset to 0, so a missing record on the
                            ' next step cannot leave a stale value behind.
                            For iChk As Integer = 1 To 2
                                Select Case iChk
                                    Case 1
                                        objMGItem = objMG.FindCache(objItem.MajorGroup)
                                        If objMGItem Is Nothing = False Then
                                            lRoomCode = objMGItem.m_lRoomChargeCode
                                            Dim szName As String = objMGItem.Description
                                        End If
                                    Case 2
                                        objPGItem = objPG.FindCache(objItem.PrimaryGroup)
                                        If objPGItem Is Nothing = False Then
                                            lRoomCode = objPGItem.m_lRoomChargeCode
                                        End If
                                End Select
                                ' For example, a major-group code of 22 that is absent from the
                                ' eEodCodes table becomes 0, and the loop moves on to the primary
                                ' group.
                                If lRoomCode > 0 Then
                                    If objCodes.FindCache(cReasonCodes.eReasonCodes.eEodCodes, lRoomCode) Is Nothing Then
                                        lRoomCode = 0
                                    End If
                                End If
                                If lRoomCode > 0 Then
                                    Exit For
                                End If
                            Next iChk
                        ' Same scheme as the major-group chain, starting one level lower: sales
                        ' group, then major group, then primary group.
                        Case cRoomSiteIdsDetail.eRoomsItemSummary.ePostToSalesGroup
                            For iChk As Integer = 1 To 3
                                Select Case iChk
                                    Case 1
                                        objSGItem = objSG.FindCache(objItem.SalesGroup)
                                        If objSGItem Is Nothing = False Then
                                            lRoomCode = objSGItem.m_lRoomChargeCode
                                            Dim szName As String = objSGItem.Description
                                        End If
                                    Case 2
                                        objMGItem = objMG.FindCache(objItem.MajorGroup)
                                        If objMGItem Is Nothing = False Then
                                            lRoomCode = objMGItem.m_lRoomChargeCode
                                        End If
                                    Case 3
                                        objPGItem = objPG.FindCache(objItem.PrimaryGroup)
                                        If objPGItem Is Nothing = False Then
                                            lRoomCode = objPGItem.m_lRoomChargeCode
                                        End If
                                End Select
                                If lRoomCode > 0 Then
                                    If objCodes.FindCache(cReasonCodes.eReasonCodes.eEodCodes, lRoomCode) Is Nothing Then
                                        lRoomCode = 0
                                    End If
                                End If
                                If lRoomCode > 0 Then
                                    Exit For
                                End If
                            Next iChk
                        Case Else
                            ' Used for offset, media-group and any other posting method: the PLU's
                            ' own code is tried first, then sales, major and primary group. For
                            ' example, PLU code 0 and sales-group code 15 missing from eEodCodes,
                            ' then major-group code 22 present, returns 22.
                            For iChk As Integer = 1 To 4
                                Select Case iChk
                                    Case 1
                                        objXrec = objX.FindCache(objItem.Offset)
                                        If objXrec Is Nothing = False Then
                                            lRoomCode = objXrec.m_lRoomChargeCode
                                        End If
                                    Case 2
                                        objSGItem = objSG.FindCache(objItem.SalesGroup)
                                        If objSGItem Is Nothing = False Then
                                            lRoomCode = objSGItem.m_lRoomChargeCode
                                        End If
                                    Case 3
                                        objMGItem = objMG.FindCache(objItem.MajorGroup)
                                        If objMGItem Is Nothing = False Then
                                            lRoomCode = objMGItem.m_lRoomChargeCode
                                        End If
                                    Case 4
                                        objPGItem = objPG.FindCache(objItem.PrimaryGroup)
                                        If objPGItem Is Nothing = False Then
                                            lRoomCode = objPGItem.m_lRoomChargeCode
                                        End If
                                End Select
                                If lRoomCode > 0 Then
                                    If objCodes.FindCache(cReasonCodes.eReasonCodes.eEodCodes, lRoomCode) Is Nothing Then
                                        lRoomCode = 0
                                    End If
                                End If
                                If lRoomCode > 0 Then
                                    Exit For
                                End If
                            Next iChk
                    End Select
                ' Adjustment lines take the code from the adjustment record at the item's offset,
                ' with no reason-code validation here.
                Case cTransItem.eLineTypes.eAdjustment
                    objTransItem = objAdjusts.FindCache(objItem.Offset)
                    If objTransItem Is Nothing = False Then
                        lRoomCode = objTransItem.m_lRoomChargeCode
                    End If
                ' All three tip line types share the site's single tips posting code, and the
                ' three paid-out types below share its paid-out code.
                Case cTransItem.eLineTypes.eTip1
                    lRoomCode = objRoomsInterface.TipsPostingCode
                Case cTransItem.eLineTypes.eTip2
                    lRoomCode = objRoomsInterface.TipsPostingCode
                Case cTransItem.eLineTypes.eTip3
                    lRoomCode = objRoomsInterface.TipsPostingCode
                Case cTransItem.eLineTypes.ePaidOut1
                    lRoomCode = objRoomsInterface.PaidOutPostingCode
                Case cTransItem.eLineTypes.ePaidOut2
                    lRoomCode = objRoomsInterface.PaidOutPostingCode
                Case cTransItem.eLineTypes.ePaidOut3
                    lRoomCode = objRoomsInterface.PaidOutPostingCode
                ' Reached only when the mapping type is not MediaType, for example when the totals
                ' report a media line type but bIsMediaType is false.
                Case cTransItem.eLineTypes.eMedia
                    'Get Posting Media Code That link's To Media
                    objMediaItem = objMedia.FindCache(objItem.Offset)
                    If objMediaItem Is Nothing = False Then
                        lRoomCode = objMediaItem.RoomChargeCode
                    End If
            End Select
        End If

        Return lRoomCode
    End Function

    ''' <summary>
    ''' Converts the numeric code from GetRoomChargeCode into its reason-code record, looked up
    ''' among media codes for media mapping and among eEodCodes otherwise. It returns Nothing when
    ''' the code is 0 or negative, or when no record has that number.
    ''' </summary>
    Private Function GetPosPostingCode(ByVal objRoomsInterface As cRoomSiteIdsDetailRec, ByVal eLineType As cTransItem.eLineTypes, ByVal ePostingMethod As cRoomSiteIdsDetail.eRoomsItemSummary, ByVal objItem As cTransItem, ByVal eMappingType As cRoomChargeCodeMappings.enumCodeType) As cReasonCodesRec
        Dim lPosCode As Long = Me.GetRoomChargeCode(objRoomsInterface, eLineType, ePostingMethod, objItem, eMappingType)
        Dim objCodeInterface As cReasonCodesRec = Nothing
        Dim objCodes As New cReasonCodes
        If lPosCode > 0 Then
            If eMappingType = cRoomChargeCodeMappings.enumCodeType.MediaType Then
                objCodeInterface = objCodes.FindCache(cReasonCodes.eReasonCodes.eMediaCodes, lPosCode)
            Else
                objCodeInterface = objCodes.FindCache(cReasonCodes.eReasonCodes.eEodCodes, lPosCode)
            End If
        End If
        Return objCodeInterface
    End Function

    ''' <summary>
    ''' Posts a room settlement of up to dTenderedVal against the room on the transaction's
    ''' room-number line and returns the outcome in a KEYRETURN_STRUCT. On success dRetValue holds
    ''' the amount actually posted and szText is empty; on failure iRetCode is ResultError and
    ''' szText holds a message, and for some errors szMsgBoxTitleText holds a title.
    ''' </summary>
    Private Function AddRoomSettleMent(ByVal objThisEcr As cECRRec, ByRef objTrans As cTransaction, ByRef dTotalRoomSettleMentVal As Double, ByVal objMediaRec As cMediaRec, ByVal dTenderedVal As Decimal, ByRef objMediaItem As cTransItem, ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByVal bUnattended As Boolean) As KEYRETURN_STRUCT
        Dim Toret As New KEYRETURN_STRUCT
        Toret.iRetCode = EngineEnums.eNumRetCode.ResultOK
        Toret.szText = String.Empty
        Toret.dRetValue = 0
        ' A zero settlement value skips all work and returns ResultOK with dRetValue 0;
        ' LastTopUpValue is not touched.
        If dTotalRoomSettleMentVal <> 0 Then
            'get tendered val for room post value
            Dim dTenderedValForRoomPost As Decimal = dTenderedVal
            ' The posted amount is capped at the settlement due. Values are negative for refunds,
            ' so the cap works the other way: with 20 due, 25 tendered posts 20; on a refund with
            ' -20 due, -25 tendered posts -20, and -15 posts -15.
            If objTrans.RefundFlags.IsRefund Then
                'put refund back to minus and dontr round up
                If dTenderedValForRoomPost < dTotalRoomSettleMentVal Then dTenderedValForRoomPost = CDec(dTotalRoomSettleMentVal)
            Else
                If dTenderedValForRoomPost > dTotalRoomSettleMentVal Then dTenderedValForRoomPost = CDec(dTotalRoomSettleMentVal)
            End If
            Toret.dRetValue = dTenderedValForRoomPost

            'Add The Settlement To The Room
            Dim objRoomMedia As cTransItem = objTrans.GetLineItem(cTransItem.eLineTypes.eRoomNumber)
            If objRoomMedia Is Nothing = False Then
                Dim objRoomsInterface As cRoomSiteIdsDetailRec = (New cRoomSiteIdsDetail).FindCache(objRoomMedia.RoomSiteIdOffset)
                If objRoomsInterface Is Nothing = False Then
                    ' Settlement uses the shift at the current time, unlike item postings, which
                    ' use the item's sale time.
                    Dim ShiftNo As Integer = Me.GetShiftNo(objRoomsInterface, Date.Now)
                    Select Case objRoomsInterface.RoomsSystem
                        Case cRoomSiteIdsDetail.enumRoomsSystem.eLochsGlens
                            Dim lMediaChargeNo As Long
                            ' A missing media record leaves the charge number at 0, and the error
                            ' message then shows an empty media number.
                            If objMediaRec Is Nothing = False Then
                                lMediaChargeNo = objMediaRec.RoomChargeCode
                            End If
                            ' The account comes from the media-type mapping for the till's default
                            ' seat area and the current shift; an empty result ends this branch
                            ' before any call to the external system.
                            Dim szAccountCode As String = cRoomChargeCodeMappings.GetMapping(objRoomsInterface.m_lSiteID,
                                                                                   cRoomChargeCodeMappings.enumCodeType.MediaType,
                                                                                   lMediaChargeNo,
                                                                                   objThisEcr.DefaultSeatArea,
                                                                                   ShiftNo)
                            If szAccountCode.Length = 0 Then
                                Toret.iRetCode = EngineEnums.eNumRetCode.ResultError
                                Toret.szText = cUsrTxt.Txt("No Media Posting Code For Media: " & If(objMediaRec Is Nothing, String.Empty, objMediaRec.m_lMediaNo.ToString))
                            End If
                            If Toret.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                                Dim szOperator As String = New String("")
                                Dim objResponse As New cRezlynxSoapRequests.cResponse
                                'LOGIN
                                Dim LX As New cRezlynx(objThisEcr, gblOptions.szAppPath, objRoomsInterface.URL, objRoomsInterface.TimeOut, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eRoomsUseLogging), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eUseCKOUTDateForPostDate))
                                Dim CurrentStage As EngineEnums.eRoomsCommsStageGetNames = EngineEnums.eRoomsCommsStageGetNames.eLogon
                                ' Advancing uses CurrentStage += 1, so the logon, get-names and
                                ' logoff enum values must stay consecutive in that order. The
                                ' logoff stage always ends the loop.
                                While objResponse.ExceptionCode = 0
                                    Select Case CurrentStage
                                        Case EngineEnums.eRoomsCommsStageGetNames.eLogon
                                            objResponse = RezLynxLogin(LX, objRoomMedia.RoomsSiteID, objRoomMedia.RoomsAreaID, objRoomsInterface.UserName, objRoomsInterface.Password, szOperator)
                                        Case EngineEnums.eRoomsCommsStageGetNames.eGetnames
                                            ' The stage named for getting names sends the room
                                            ' payment of dRetValue to the booking's folio, using
                                            ' the mapped account code.
                                            objResponse = LX.SendRoomPayment(szOperator, objRoomMedia.BookingRef, szAccountCode, Toret.dRetValue, cUtilities.StringToInt(objRoomMedia.RoomFolioID))
                                        Case EngineEnums.eRoomsCommsStageGetNames.eLogoff
                                            objResponse = RezLynxLogOff(szOperator, LX)
                                            Exit While
                                    End Select
                                    If Toret.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                                        ' A Nothing response or a non-zero exception code stops
                                        ' the sequence, records the error text and still logs off,
                                        ' so a failed payment never leaves the session logged on.
                                        If objResponse Is Nothing = False AndAlso objResponse.ExceptionCode = 0 Then
                                            'Carry On To The next Stage
                                            CurrentStage += 1
                                        Else
                                            If objResponse Is Nothing = False Then
                                                Toret.szText = objResponse.ExceptionDescription
                                            Else
                                                Toret.szText = cUsrTxt.Txt("Unknown Error")
                                            End If
                                            Toret.szMsgBoxTitleText = cUsrTxt.Txt("RezLynx Error")
                                            Toret.iRetCode = EngineEnums.eNumRetCode.ResultError
                                            objResponse = RezLynxLogOff(szOperator, LX)
                                            Exit While
                                        End If
                                    Else
                                        objResponse = RezLynxLogOff(szOperator, LX)
                                        Exit While
                                    End If
                                End While
                                ' Disposed after the loop, whether the sequence succeeded or
                                ' failed.
                                LX.Dispose()
                                LX = Nothing
                            End If
                        Case cRoomSiteIdsDetail.enumRoomsSystem.eRezLynxCanada
                            ' This system is called through cPosLinkRoomRequests, using the global
                            ' company, location and web-service credentials rather than the site
                            ' record's user name and password.
                            Dim objRL As New cPosLinkRoomRequests(objThisEcr, gblOptions.szAppPath, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, gblOptions.szVersionString, gblOptions.objProxyDetails)

                            ' Here the room's sales group, the till's business date and the media
                            ' number and description are sent, and no account mapping is looked
                            ' up.
                            Dim objSettleReturn As SoapApis.RoomsReference.cAddRoomSettleMentResult = objRL.AddRoomSettlement(objCurrentClerk.ClerkID, objRoomMedia.RoomsSiteID, objRoomMedia.RoomNo, objRoomMedia.SalesGroup, objThisEcr.BusinessDate, objMediaRec.m_lMediaNo, objMediaRec.Description, dTenderedValForRoomPost)
                            If objSettleReturn Is Nothing = False Then
                                If objSettleReturn.m_eErrorCode = RoomsReference.eNumRoomChargeStatus.eRoomChargeOK Then
                                    Toret.iRetCode = EngineEnums.eNumRetCode.ResultOK
                                    Toret.dRetValue = dTenderedValForRoomPost
                                    ' A returned balance of 0 means the settlement cleared the
                                    ' room, so check-out is offered.
                                    If objSettleReturn.m_dBalance = 0 Then
                                        'Check if there is any balance left
                                        Dim ckRes As frmPopupBase.eButtonSelected
                                        ' An operator gets a Yes/No prompt whose default button is
                                        ' No. Unattended runs choose Yes, so a cleared room is
                                        ' checked out automatically.
                                        If bUnattended = False Then
                                            ckRes = SafeShowMsgBox(cUsrTxt.Txt("Check Out"), cUsrTxt.Txt("Check Out Room #1 ?", objRoomMedia.RoomNo), 30, cUsrTxt.Txt("Yes"), cUsrTxt.Txt("No"), String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
                                        Else
                                            ckRes = frmPopupBase.eButtonSelected.eButton1
                                        End If
                                        If ckRes = frmPopupBase.eButtonSelected.eButton1 Then
                                            Dim objCkOutReturn As SoapApis.RoomsReference.cCheckOutRoomResult = objRL.CheckOutRoom(objCurrentClerk.ClerkID, objRoomMedia.RoomsSiteID, objRoomMedia.SalesGroup,
                                                                                                                                   objThisEcr.BusinessDate)
                                            If objCkOutReturn Is Nothing = False Then
                                                ' A failed check-out turns the whole result into an
                                                ' error, even though the settlement itself was
                                                ' accepted, so LastTopUpValue is not increased in
                                                ' that case.
                                                If objCkOutReturn.m_eErrorCode <> RoomsReference.eNumRoomChargeStatus.eRoomChargeOK Then
                                                    Toret.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                    Toret.szText = objCkOutReturn.m_szError
                                                End If
                                            Else
                                                Toret.iRetCode = EngineEnums.eNumRetCode.ResultError
                                                Toret.szText = objRL.LastException
                                            End If
                                        End If
                                    End If
                                Else
                                    Toret.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    Toret.szText = cUsrTxt.Txt("Failed To Add Settlement #1", objSettleReturn.m_szError)
                                End If
                            Else
                                Toret.iRetCode = EngineEnums.eNumRetCode.ResultError
                                Toret.szText = cUsrTxt.Txt("Failed To Add Settlement #1", objRL.LastException)
                            End If
                            objRL.Dispose()
                            objRL = Nothing
                        ' Reuses the media-type account mapping used by the first branch, then
                        ' posts the settlement as an array of posting items; here the array holds
                        ' one item.
                        Case cRoomSiteIdsDetail.enumRoomsSystem.eWelcomeSystems_Rooms
                            'Add A Number Of Settlement Lines To The Account

                            Dim lMediaChargeNo As Long
                            'Get Posting Charge code's From
                            If objMediaRec Is Nothing = False Then
                                lMediaChargeNo = objMediaRec.RoomChargeCode
                            End If
                            'Create lines
                            Dim szAccountCode As String = cRoomChargeCodeMappings.GetMapping(objRoomsInterface.m_lSiteID,
                                                                                   cRoomChargeCodeMappings.enumCodeType.MediaType,
                                                                                   lMediaChargeNo,
                                                                                   objThisEcr.DefaultSeatArea,
                                                                                   ShiftNo)
                            If szAccountCode.Length = 0 Then
                                Toret.iRetCode = EngineEnums.eNumRetCode.ResultError
                                Toret.szText = cUsrTxt.Txt("No Media Posting Code For Media: " & objMediaRec.m_lMediaNo)
                            Else
                                Dim aPostingItems() As cWelcomeSystemsRooms.cPostingItem = Nothing
                                ' The default currency settings supply the base currency for the
                                ' posting item when the media record does not name another
                                ' currency, and for the call as a whole.
                                Dim objCurrency As cGlobalSettings.cCurrencySettings = CType(m_rstGlobalSettings.GetInterFace(cGlobalSettings.eGlobalSettingsType.eDefaultCurrency), cGlobalSettings.cCurrencySettings)
                                Dim dRoomServiceVal As Decimal = 0

                                'Add Items
                                ReDim Preserve aPostingItems(0)
                                aPostingItems(0) = New cWelcomeSystemsRooms.cPostingItem
                                ' The single posting item carries the whole clamped settlement
                                ' value.
                                aPostingItems(0).m_dValue = Toret.dRetValue
                                aPostingItems(0).m_szCode = szAccountCode
                                If objMediaRec Is Nothing = False Then
                                    aPostingItems(0).m_szDescription = objMediaRec.Description
                                    ' Media flagged as another currency sends its own currency
                                    ' type, so the rooms system receives the amount in that
                                    ' currency rather than the base one.
                                    If objMediaRec.OtherCurrency Then
                                        aPostingItems(0).m_szCurrencyCode = objMediaRec.OtherCurrencyType
                                    Else
                                        aPostingItems(0).m_szCurrencyCode = objCurrency.BaseCurrency
                                    End If
                                Else
                                    aPostingItems(0).m_szDescription = "Media"
                                    aPostingItems(0).m_szCurrencyCode = objCurrency.BaseCurrency
                                End If
                                'Post it
                                If aPostingItems Is Nothing = False Then
                                    Dim objRS As New cWelcomeSystemsRooms(objThisEcr, gblOptions.szAppPath, objRoomsInterface.URL, objRoomsInterface.TimeOut,
                                                                          cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eRoomsUseLogging),
                                                                          cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eUseCKOUTDateForPostDate),
                                                                          objRoomsInterface.UserName, objRoomsInterface.Password, objRoomMedia.RoomsSiteID,
                                                                          cGlobalOptions.GetOption.LocationCode)
                                    ' Posts with the current time, a room service value of 0 and
                                    ' the room's folio ID. The result's m_bError flag alone
                                    ' decides success.
                                    Dim objPostResult As cWelcomeSystemsRooms.cPostToRoomResult = objRS.AddRoomSettleMent(objRoomMedia.RoomNo, objCurrentClerk, Date.Now, dRoomServiceVal, 0, 0, aPostingItems, objRoomMedia.RoomFolioID, objCurrency.BaseCurrency, objRoomMedia.RoomsSiteID)
                                    objRS.Dispose()
                                    If objPostResult.m_bError Then
                                        Toret.iRetCode = EngineEnums.eNumRetCode.ResultError
                                        Toret.szText = objPostResult.m_szError
                                    Else
                                        'post ok
                                    End If
                                Else
                                    Toret.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    Toret.szText = cUsrTxt.Txt("No Items To Post")
                                End If
                            End If
                        Case cRoomSiteIdsDetail.enumRoomsSystem.eTelvoLioRooms
                            Dim objLgTalk As New cTelvoLioRooms(objThisEcr, gblOptions.szAppPath, objRoomsInterface.URL, objRoomsInterface.TimeOut, cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, objRoomsInterface.UserName, objRoomsInterface.Password, gblOptions.objProxyDetails)
                            ' This system takes the media number and description directly and the
                            ' value as Double, with no account mapping.
                            Dim objResult As TelvoLio.RoomInfo = objLgTalk.AddRoomSettleMent(objRoomMedia.RoomNo, objRoomMedia.RoomsSiteID, objMediaRec.m_lMediaNo, CDbl(dTenderedValForRoomPost), objMediaRec.Description)
                            If objResult Is Nothing = False Then
                                If objResult.errorCode = TelvoLio.ErrorCode.eRoomChargeOK Then
                                    Toret.iRetCode = EngineEnums.eNumRetCode.ResultOK
                                    Toret.dRetValue = dTenderedValForRoomPost
                                Else
                                    Toret.iRetCode = EngineEnums.eNumRetCode.ResultError
                                    Toret.szText = cUsrTxt.Txt("Failed To Add Settlement #1", objResult.errorDescription)
                                End If
                            Else
                                Toret.iRetCode = EngineEnums.eNumRetCode.ResultError
                                Toret.szText = cUsrTxt.Txt("Failed To Add Settlement #1", objLgTalk.LastException)
                            End If
                            objLgTalk.Dispose()
                            objLgTalk = Nothing
                        ' A site record whose rooms system matches none of the handled values
                        ' fails with a configuration message rather than posting anything.
                        Case Else
                            Toret.iRetCode = EngineEnums.eNumRetCode.ResultError
                            Toret.szText = cUsrTxt.Txt("No Room System Configured")
                    End Select
                Else
                    Toret.iRetCode = EngineEnums.eNumRetCode.ResultError
                    Toret.szText = cUsrTxt.Txt("Failed To Load Room SiteId #1", objRoomMedia.RoomSiteIdOffset)
                End If
            Else
                Toret.iRetCode = EngineEnums.eNumRetCode.ResultError
                Toret.szText = cUsrTxt.Txt("No Room Settlements Added")
            End If
            ' Only a successful settlement adds its value to the room line's running
            ' LastTopUpValue, so repeated partial settlements on one transaction accumulate there.
            If Toret.iRetCode = EngineEnums.eNumRetCode.ResultOK Then
                If objRoomMedia Is Nothing = False Then
                    objRoomMedia.LastTopUpValue += Toret.dRetValue
                End If
            End If
        End If
        Return Toret
    End Function

#End Region

End Class
