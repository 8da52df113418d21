' Builds KV documents from transaction lines and sends them over the LAN, and works out which KP
' or KV slot and device each line goes to. RealTimeKVSend is the entry point shown here. It works
' out the document ID and line sequence maxima from the transaction, gets the location text and
' seating-area mapping through InitSeatingArea, builds one document with MakeKV2Document, and then
' either records the sent quantities or clears the sent flag. MakeKV1Documents instead keeps one
' document per slot in a collection the caller owns. Every routing path checks DeviceEnabled,
' TransTypeAllowed and the item's per-slot wants. GetKPNo and GetKVNo let a seating-area mapping
' win over the global slot mapping.
Imports EposDatabase
Imports EposDatabase.cTransaction
Imports EposDatabase.cGlobalFlags
Imports System.Drawing.Printing
Imports CustomForm.MsgBox

Partial Public Class cPrinting
#Region "Kitchen Video LAN section"

    ''' <summary>
    ''' Builds one cKVDocument that holds every line in arrPLUItems routed to at least one KV slot,
    ''' plus footer lines from pending text-message items. Returns Nothing when the list is empty,
    ''' when no eLANPLINK_KV device is found for this ECR, or when no line qualifies. Each included
    ''' line gets SentToKPKV set and, where missing, a KVDocSeqNo and a KVDocID.
    ''' </summary>
    Private Shared Function MakeKV2Document(
                                   ByRef objTransaction As cTransaction,
                                   ByVal objThisEcr As cECRRec,
                                   ByVal iCovers As Integer,
                                   ByRef objCurrentClerk As cClerkRec,
                                   ByVal szLocation As String, _
                                   ByVal objSeatingAreaRec As cSeatingAreasRec,
                                   ByVal bOnlyPrintKPQtyGreaterThan1 As Boolean,
                                   ByVal bOnlyPrintKPCondimentQtyGreaterThan1 As Boolean,
                                   ByVal rstKpKvOptions As cKPKVOptions,
                                   ByVal bFinal As Boolean,
                                   ByRef arrPLUItems As ArrayList,
                                   ByVal lInterVal As Long,
                                   ByRef lKVDocumentID As Long,
                                   ByVal lHighestLineSequence As Long,
                                   ByVal enumLocalOptions As eKPLocalSendOptions,
                                   ByVal objSeatAreaKPMappingRec As cSeatingAreasPrinterAssignMentRec,
                                   ByVal bRealTime As Boolean,
                                   ByVal szDeliveryLocation As String,
                                   ByVal bDontMerge As Boolean,
                                   ByVal iTicketType As Integer) As cKVDocument

        Dim objKVReqd As cKitchenVideoRec
        Dim objNewDoc As cKVDocument
        Dim objTransItem As cTransItem
        Dim bPrintTran As Boolean
        Dim objDateToUse As Date
        Dim i As Integer
        Dim objMainMod As cTransItem
        Dim bPrintDbl1 As Boolean
        Dim bPrintDbl2 As Boolean
        Dim bPrintDbl2BeforeItem As Boolean
        Dim bPrintDbl2AfterCondiments As Boolean
        Dim bAsCondiment As Boolean
        Dim iPrinterOverride As Integer
        Dim iKVLoop As Integer
        Dim objCondimentLink As cTransItem
        Dim lMainPLUKey As Long
        Dim szText As String
        Dim arrMessageParts As String()
        Dim objPrintText As cPrintText
        Dim arrKVItems As ArrayList
        ' Working counter for new line sequence numbers. The incoming value is passed unchanged to
        ' CreateKVPrintDoc, while new lines take successive numbers from this copy.
        Dim lHighestLineSequenceCopy As Long = lHighestLineSequence
        Dim arrFooterTextItems As New ArrayList
        ' Footer candidates are text-message lines that are not corrected. Only those still
        ' flagged for KV send and with a non-empty PrintText1 are kept. They are added after all
        ' sold lines.
        Dim arrForFooters As ArrayList = objTransaction.GetLineItemsNotCorrected(cTransItem.eLineTypes.eKPKVTextMessage)
        If arrForFooters IsNot Nothing AndAlso arrForFooters.Count > 0 Then
            For Each objTransItem In arrForFooters
                If objTransItem.NeedKVSend Then
                    If objTransItem.PrintText1.Length > 0 Then
                        arrFooterTextItems.Add(objTransItem)
                    End If
                End If
            Next
        End If

        Dim iModelNo As cKitchenVideo.eNumKVModels

        ' This routine always targets the eLANPLINK_KV model, and the device record found for that
        ' model supplies the document's KV number.
        iModelNo = cKitchenVideo.eNumKVModels.eLANPLINK_KV

        If arrPLUItems IsNot Nothing AndAlso arrPLUItems.Count > 0 Then


            ' GetKVForType picks the device of this model for the ECR. Without one nothing is
            ' built, and because this check comes before the item loop no item flags are touched.
            objKVReqd = GetKVForType(iModelNo, objThisEcr)
            If objKVReqd Is Nothing Then
                Return Nothing
            End If


            bPrintTran = False
            ' One timestamp is taken before the loop and passed to the document and to every line,
            ' so all lines in this document share the same time.
            objDateToUse = Date.Now


            ' bPrintTran is reset on each pass so inclusion is decided per item.
            For i = 0 To arrPLUItems.Count - 1
                objTransItem = CType(arrPLUItems.Item(i), cTransItem)
                If objTransItem IsNot Nothing Then


                    bPrintTran = False

                    ' Held items are never included. Any other item qualifies at the first of
                    ' slots 1 to 16 that is enabled for KV on this ECR, allows this transaction
                    ' type and is wanted by the item. One match is enough because every included
                    ' line goes into the same document.
                    If Not objTransItem.ItemHeld Then
                        For iKVLoop = 1 To 16
                            If DeviceEnabled(objThisEcr, cKPKVOptions.ePrinterRecType.eKV, iKVLoop) Then
                                If TransTypeAllowed(objTransaction, cKPKVOptions.ePrinterRecType.eKV, iKVLoop) Then
                                    If objTransItem.WantKVSend(iKVLoop) Then
                                        bPrintTran = True
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If


                    If bPrintTran Then
                        ' The item is marked as sent before any send happens. RealTimeKVSend
                        ' clears the flag again if the send fails.
                        objTransItem.SentToKPKV = True

                        'Print the new document
                        If objNewDoc Is Nothing Then
                            ' The document is created lazily on the first qualifying item, so a
                            ' list with no routed items returns Nothing. Position 1 is passed
                            ' because one document serves all slots.
                            CreateKVPrintDoc(objNewDoc, objKVReqd.m_lKVNo, objThisEcr, lKVDocumentID, lHighestLineSequence, objDateToUse, objCurrentClerk, objTransaction, bOnlyPrintKPQtyGreaterThan1, bOnlyPrintKPCondimentQtyGreaterThan1, szLocation, iCovers, objSeatingAreaRec, 1, rstKpKvOptions, szDeliveryLocation, bDontMerge, iTicketType)
                            If objNewDoc IsNot Nothing Then
                                objNewDoc.RealTime = bRealTime
                                ' If CreateKVPrintDoc left the seating area at zero, the
                                ' transaction's area is used, or else the ECR default. The
                                ' description then comes from the seating-area cache, and a
                                ' missing cache entry leaves it unchanged.
                                If objNewDoc.SeatingArea = 0 Then
                                    If objTransaction.SeatingArea > 0 Then
                                        objNewDoc.SeatingArea = objTransaction.SeatingArea
                                    Else
                                        objNewDoc.SeatingArea = objThisEcr.DefaultSeatArea
                                    End If
                                    Dim objDocSeatingAreaRec As cSeatingAreasRec
                                    objDocSeatingAreaRec = New cSeatingAreas().FindCache(objNewDoc.SeatingArea)
                                    If objDocSeatingAreaRec IsNot Nothing Then
                                        objNewDoc.SeatingAreaDesc = objDocSeatingAreaRec.Description
                                    End If
                                End If
                            End If
                        End If

                        'if PLU contains modifiers then add the modifiers to the PLUitself
                        'so that they are always sent together
                        Dim objPLURec As cPluRec = New cPlu().FindCache(objTransItem.Offset)
                        ' GetPrinterFlags fills the print flags and the as-condiment flag from the
                        ' PLU record, taking into account whether the transaction is a refund. A
                        ' PLU with a KV priority printer has that slot resolved to a device number
                        ' through GetKVNo, with the seating-area mapping checked first.
                        If objPLURec IsNot Nothing Then
                            GetPrinterFlags(objPLURec, objTransItem.SoldAsCondiment, bPrintDbl1, bPrintDbl2, bPrintDbl2BeforeItem, bPrintDbl2AfterCondiments, bAsCondiment, objTransaction.RefundFlags.IsRefund)
                            If objPLURec.KVPriorityPrinter > 0 Then
                                iPrinterOverride = GetKVNo(objPLURec.KVPriorityPrinter, objThisEcr, objSeatAreaKPMappingRec)
                            Else
                                iPrinterOverride = 0
                            End If
                        Else
                            ' Without a PLU record the line carries no print flags and no priority
                            ' printer override.
                            bPrintDbl1 = False
                            bPrintDbl2 = False
                            bPrintDbl2BeforeItem = False
                            bPrintDbl2AfterCondiments = False
                            bAsCondiment = False
                            iPrinterOverride = 0
                        End If
                        ' lMainPLUKey stays 0 for a top-level item that has no linked modifier
                        ' GUID.
                        lMainPLUKey = 0
                        ' Walks the MainPlu links up to the root item and takes the root's
                        ' LineKey. Example: condiment C under modifier M under main P gives
                        ' P.LineKey after two steps. The walk stops after 50 levels, and if no
                        ' root is reached by then the key stays 0.
                        If objTransItem.MainPlu IsNot Nothing Then
                            objMainMod = objTransItem.MainPlu
                            Dim iLevelDone As Integer = 0
                            Do
                                objCondimentLink = objMainMod.MainPlu
                                If objCondimentLink Is Nothing Then
                                    lMainPLUKey = objMainMod.LineKey
                                    Exit Do
                                Else
                                    ' Sleep(0) gives up the rest of the thread's time slice on
                                    ' each step up the chain.
                                    System.Threading.Thread.Sleep(0)
                                    objMainMod = objCondimentLink
                                End If
                                iLevelDone += 1
                            Loop While iLevelDone < 50
                        End If

                        ' A linked modifier GUID overrides the chain walk. The key becomes the
                        ' linked item's LineKey, or its parent's LineKey when the linked item has
                        ' a main PLU itself. If the GUID is not found, the chain result stands.
                        If objTransItem.LinkedPluModGUID.Length > 0 Then
                            objCondimentLink = objTransaction.GetMainPluModItem(objTransItem.LinkedPluModGUID)
                            If objCondimentLink IsNot Nothing Then
                                If objCondimentLink.MainPlu Is Nothing Then
                                    lMainPLUKey = objCondimentLink.LineKey
                                Else
                                    lMainPLUKey = objCondimentLink.MainPlu.LineKey
                                End If
                            End If
                        End If


                        ' The arrays run from 0 to 16 so slots 1 to 16 can be indexed directly.
                        ' MakeArrays fills them for this item from the options, the seating
                        ' mapping and the transaction.
                        Dim bPrintAtPositionArray(16) As Boolean
                        Dim iPrintAtPositionArray(16) As Integer
                        Dim bPrinterEnabledArray(16) As Boolean

                        MakeArrays(rstKpKvOptions, objSeatAreaKPMappingRec, objTransaction, objTransItem, objThisEcr, bPrintAtPositionArray, iPrintAtPositionArray, bPrinterEnabledArray)

                        ' Only lines without a sequence number get one from the copy counter.
                        ' Example: with a highest existing sequence of 7, the first new line gets
                        ' 8 and the next gets 9. A line that is already numbered keeps its number.
                        If objTransItem.KVDocSeqNo = 0 Then
                            lHighestLineSequenceCopy += 1
                            objTransItem.KVDocSeqNo = lHighestLineSequenceCopy
                        End If

                        ' New lines are stamped with the current document ID, and lines that
                        ' already carry one keep it.
                        If objTransItem.KVDocID = 0 Then ' Its a new record
                            objTransItem.KVDocID = lKVDocumentID
                        Else ' It already exists, maybe was suspended
                            If objTransItem.ErrorCorrected Then

                            End If
                        End If

                        ' objNewDoc can still be Nothing here if CreateKVPrintDoc produced no
                        ' document. The line is then skipped, although its flags and numbers have
                        ' already been set above.
                        If objNewDoc IsNot Nothing Then
                            objNewDoc.AddKV2Line(objTransItem.LineKey, objTransItem.Offset, objTransItem.KPDescription, objTransItem.KPSendQty, objTransItem.TotalValue, objTransItem.SoldAsCondiment, objTransItem.ErrorCorrected, objTransItem.PrinterGroup, cKVDocument.cKVLine2.eNumKV2LineType.eMainPLU, bPrintDbl2, bPrintDbl1, bPrintDbl2AfterCondiments, bPrintDbl2BeforeItem, objTransItem.HasCondiments, objTransItem.ModifierNo, bAsCondiment, objTransItem.PriceLevel, objTransItem.PluWeight, objTransItem.DateTimeSold, objTransItem.CookingTimeMins, lMainPLUKey, objTransItem.SeatNo, bPrintAtPositionArray, iPrintAtPositionArray, objDateToUse, objTransItem.PluModGUID, objTransItem.LinkedPluModGUID, objTransItem.ManualMessage, iPrinterOverride, objTransItem.AdHocCondiment, bPrinterEnabledArray, objTransItem.PrinterGroupKVLineNo)
                        End If
                    End If
                End If
            Next


            ' Footers are added only after all sold lines, and only when a document exists, which
            ' means at least one line qualified.
            If arrFooterTextItems.Count > 0 Then
                ' This running offset is shared across every footer line of every message, so
                ' consecutive footer lines get distinct keys.
                Dim iLine4Ptr As Integer = 0
                For Each objTransItem In arrFooterTextItems
                    ' Chr(30) separates the messages held in one PrintText1, and empty parts are
                    ' skipped.
                    arrMessageParts = objTransItem.PrintText1.Split(Chr(30))
                    For Each szText In arrMessageParts
                        If szText IsNot Nothing AndAlso szText.Length > 0 Then

                            Dim bPrintAtPositionArray(16) As Boolean
                            Dim iPrintAtPositionArray(16) As Integer
                            Dim bPrinterEnabledArray(16) As Boolean
                            MakeArrays(rstKpKvOptions, objSeatAreaKPMappingRec, objTransaction, objTransItem, objThisEcr, bPrintAtPositionArray, iPrintAtPositionArray, bPrinterEnabledArray)

                            ' Each part is a data string that cPrintText decodes into text, style
                            ' flags and justification.
                            objPrintText = New cPrintText
                            objPrintText.DecodeDataString(szText)

                            If objNewDoc IsNot Nothing Then


                                ' SplitLine wraps the decoded text at 50, taking the double-width
                                ' flag into account, and may return several lines.
                                arrKVItems = cUtilities.SplitLine(objPrintText.m_szText, objPrintText.m_bDBLWidth, 50)


                                For Each szMyLine As String In arrKVItems
                                    ' The key is the message item's LineKey plus the running
                                    ' offset. Example: a message on LineKey 100 that wraps to two
                                    ' lines gives keys 100 and 101, and a second message on
                                    ' LineKey 200 then starts at 202.
                                    Dim lMyLineKey As Long = objTransItem.LineKey
                                    Try
                                        lMyLineKey += iLine4Ptr
                                    Catch ex As Exception

                                    End Try
                                    objNewDoc.AddKV2Footer(lMyLineKey, szMyLine, objTransItem.ErrorCorrected, objPrintText.m_bDBLWidth, objPrintText.m_bDBLHeight, objPrintText.m_bBold, False, bPrintAtPositionArray, iPrintAtPositionArray, bPrinterEnabledArray, objPrintText.m_eJustify, objDateToUse)
                                    iLine4Ptr += 1
                                Next

                            End If
                        End If
                    Next


                Next
            End If
        End If

        Return objNewDoc
    End Function

    ''' <summary>
    ''' Fills collKV1Docs with one document per KV slot, keyed by the slot number as a string, and
    ''' adds each item to every slot it is routed to. The collection is ByRef and owned by the
    ''' caller, so documents already in it from an earlier call are reused and extended rather than
    ''' recreated.
    ''' </summary>
    Private Shared Sub MakeKV1Documents(
        ByRef collKV1Docs As Microsoft.VisualBasic.Collection,
        ByRef objTransaction As cTransaction,
        ByVal objThisEcr As cECRRec,
        ByVal iCovers As Integer,
        ByRef objCurrentClerk As cClerkRec,
        ByVal szLocation As String,
        ByVal objSeatingAreaRec As cSeatingAreasRec,
        ByVal bOnlyPrintKPQtyGreaterThan1 As Boolean,
        ByVal bOnlyPrintKPCondimentQtyGreaterThan1 As Boolean,
        ByVal rstKpKvOptions As cKPKVOptions,
        ByVal bFinal As Boolean,
        ByRef arrPLUItems As ArrayList,
        ByVal lInterVal As Long,
        ByRef lKVDocumentID As Long,
        ByVal lHighestLineSequence As Long,
        ByVal enumLocalOptions As eKPLocalSendOptions,
        ByVal objSeatAreaKPMappingRec As cSeatingAreasPrinterAssignMentRec,
                        ByVal iTicketType As Integer)

        Dim objKVReqd As cKitchenVideoRec
        Dim objNewDoc As cKVDocument
        Dim objTransItem As cTransItem
        Dim objDateToUse As Date
        Dim i As Integer
        Dim objMainMod As cTransItem
        Dim bPrintDbl1 As Boolean
        Dim bPrintDbl2 As Boolean
        Dim bPrintDbl2BeforeItem As Boolean
        Dim bPrintDbl2AfterCondiments As Boolean
        Dim bAsCondiment As Boolean
        Dim lKVForThisPrinter As Long
        Dim iPrinterOverride As Integer
        Dim objCondimentLink As cTransItem
        Dim objKpkVkv1 As cKitchenVideo
        Dim lMainPLUKey As Long

        Dim iModelNo As cKitchenVideo.eNumKVModels

        ' The whole routine runs only if an eLANSpectrum device exists for this ECR. Each slot's
        ' document, however, is created for the device that slot resolves to.
        iModelNo = cKitchenVideo.eNumKVModels.eLANSpectrum


        If arrPLUItems IsNot Nothing AndAlso arrPLUItems.Count > 0 Then

            objKpkVkv1 = New cKitchenVideo

            objKVReqd = GetKVForType(iModelNo, objThisEcr)
            If objKVReqd Is Nothing Then
                Exit Sub
            End If

            objDateToUse = Date.Now
            objNewDoc = Nothing

            ' One clerk cache instance is reused for every item in the loop.
            Dim objClerkCache As New cClerk
            'Keep the doc to add successive items
            For i = 0 To arrPLUItems.Count - 1
                objTransItem = CType(arrPLUItems.Item(i), cTransItem)
                If objTransItem IsNot Nothing Then
                    'print new document for each KP for every item
                    'Now print the KV part
                    For iPrinterOverride = 1 To 16
                        ' Unlike MakeKV2Document, the loop does not stop at the first match, so
                        ' one item can be added to several slot documents.
                        If DeviceEnabled(objThisEcr, cKPKVOptions.ePrinterRecType.eKV, iPrinterOverride) Then
                            If TransTypeAllowed(objTransaction, cKPKVOptions.ePrinterRecType.eKV, iPrinterOverride) Then
                                If objTransItem.WantKVSend(iPrinterOverride) Then
                                    objTransItem.SentToKPKV = True
                                    Dim sDocKey As String = iPrinterOverride.ToString


                                    ' Reset for each slot so that, if creation fails below, the
                                    ' item is not added for that slot.
                                    objNewDoc = Nothing
                                    ' The first item for a slot creates its document, but only
                                    ' when the slot maps to a positive KV number whose cached
                                    ' record is an eLANSpectrum model. Otherwise nothing is stored
                                    ' under that key, and the lookup is repeated for the next item
                                    ' on the same slot.
                                    If Not collKV1Docs.Contains(sDocKey) Then


                                        'Print a new document
                                        lKVForThisPrinter = GetKVNo(iPrinterOverride, objThisEcr, objSeatAreaKPMappingRec)
                                        If lKVForThisPrinter > 0 Then
                                            Dim objKV1Rec As cKitchenVideoRec
                                            objKV1Rec = objKpkVkv1.FindCache(lKVForThisPrinter)
                                            If objKV1Rec IsNot Nothing Then
                                                If objKV1Rec.m_eModelNo = cKitchenVideo.eNumKVModels.eLANSpectrum Then
                                                    ' The slot number is passed as the printer position,
                                                    ' with an empty delivery location and False for
                                                    ' bDontMerge.
                                                    CreateKVPrintDoc(objNewDoc, lKVForThisPrinter, objThisEcr, lKVDocumentID, lHighestLineSequence, objDateToUse, objCurrentClerk, objTransaction, bOnlyPrintKPQtyGreaterThan1, bOnlyPrintKPCondimentQtyGreaterThan1, szLocation, iCovers, objSeatingAreaRec, iPrinterOverride, rstKpKvOptions, "", False, iTicketType)
                                                    collKV1Docs.Add(objNewDoc, sDocKey)
                                                End If
                                            End If
                                        End If
                                    Else
                                        ' Later items for the same slot reuse the document already
                                        ' stored under its key.
                                        objNewDoc = CType(collKV1Docs.Item(sDocKey), cKVDocument)
                                    End If

                                    If objNewDoc IsNot Nothing Then
                                        'if PLU contains modifiers then add the modifiers to the PLUitself
                                        'so that they are always sent together
                                        Dim szClerkSoldItem As String = String.Empty
                                        Dim objPLU As New cPlu
                                        ' Takes the clerk description from the cache. If the clerk
                                        ' record is missing, it falls back to the localised
                                        ' "Clerk" text followed by the clerk number.
                                        Dim objClerkRec As cClerkRec = objClerkCache.FindCache(objTransItem.ClerkSoldItem)
                                        If objClerkRec IsNot Nothing Then
                                            szClerkSoldItem = objClerkRec.Description
                                        Else
                                            szClerkSoldItem = cUsrTxt.Txt("Clerk") & " " & objTransItem.ClerkSoldItem
                                        End If
                                        Dim objPLURec As cPluRec = objPLU.FindCache(objTransItem.Offset)
                                        GetPrinterFlags(objPLURec, objTransItem.SoldAsCondiment, bPrintDbl1, bPrintDbl2, bPrintDbl2BeforeItem, bPrintDbl2AfterCondiments, bAsCondiment, objTransaction.RefundFlags.IsRefund)
                                        ' Same root walk as in MakeKV2Document, capped at 50
                                        ' levels, with the linked GUID check below overriding it.
                                        If objTransItem.MainPlu IsNot Nothing Then
                                            objMainMod = objTransItem.MainPlu
                                            Dim iLevelDone As Integer = 0
                                            Do
                                                objCondimentLink = objMainMod.MainPlu
                                                If objCondimentLink Is Nothing Then
                                                    lMainPLUKey = objMainMod.LineKey
                                                    Exit Do
                                                Else
                                                    System.Threading.Thread.Sleep(0)
                                                    objMainMod = objCondimentLink
                                                End If
                                                iLevelDone += 1
                                            Loop While iLevelDone < 50
                                        End If

                                        If objTransItem.LinkedPluModGUID.Length > 0 Then
                                            objCondimentLink = objTransaction.GetMainPluModItem(objTransItem.LinkedPluModGUID)
                                            If objCondimentLink IsNot Nothing Then
                                                If objCondimentLink.MainPlu Is Nothing Then
                                                    lMainPLUKey = objCondimentLink.LineKey
                                                Else
                                                    lMainPLUKey = objCondimentLink.MainPlu.LineKey
                                                End If
                                            End If
                                        End If
                                        With objNewDoc
                                            ' AddLine takes ECR, clerk text, sale time and refund
                                            ' details rather than the per-slot arrays used by
                                            ' AddKV2Line.
                                            .AddLine(objTransItem.EcrSoldItem, _
                                                     szClerkSoldItem, _
                                                     objTransItem.Offset, _
                                                     objTransItem.KPDescription, _
                                                     objTransItem.KPSendQty, _
                                                     objTransItem.TotalValue, _
                                                     objTransItem.SoldAsCondiment, _
                                                     objTransItem.ErrorCorrected, _
                                                     objTransItem.PrinterGroup, _
                                                     bPrintDbl2, _
                                                     bPrintDbl1, _
                                                     bPrintDbl2AfterCondiments, _
                                                     bPrintDbl2BeforeItem, _
                                                     objTransItem.HasCondiments, _
                                                     objTransItem.ModifierNo, _
                                                     bAsCondiment, _
                                                     objTransItem.PriceLevel, _
                                                     objTransItem.TimeSold, _
                                                     objTransItem.DateSold, _
                                                     objTransItem.ClerkSoldItem, _
                                                     objTransItem.Refunded, _
                                                     objTransItem.Key)
                                        End With
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Resolves KP slot k (1 to 16) to a printer number. A seating-area mapping with a KP override
    ''' wins when its value for k is positive and names a cached printer record. A positive value
    ''' with no printer record falls back to the global KP mapping from GetKpKvMapping.
    ''' </summary>
    Private Shared Function GetKPNo(ByVal k As Integer, ByVal objThisEcr As cECRRec, ByVal objSeatAreaKPMappingRec As cSeatingAreasPrinterAssignMentRec) As Long
        Dim lKp As Long
        Dim objPrinters As cPrinters
        Dim objKPKVOptions As cKPKVOptions
        Dim objPrinterRec As cPrinters.cPrinterRec

        ' -1 marks a slot that is not yet resolved, which is distinct from any printer number.
        lKp = -1 'Unset so we have to find one
        objPrinters = New cPrinters
        objKPKVOptions = New cKPKVOptions
        If objSeatAreaKPMappingRec IsNot Nothing AndAlso objSeatAreaKPMappingRec.OverrideKPAssignment Then
            lKp = objSeatAreaKPMappingRec.KPMapping(k)
            If lKp > 0 Then
                objPrinterRec = objPrinters.FindCache(CInt(lKp))
                If objPrinterRec Is Nothing Then
                    lKp = -1
                End If

            End If
        End If

        If lKp = -1 Then 'Not set by Seating mapping
            ' Reached both when there is no seating override and when the mapped printer does not
            ' exist.
            lKp = GetKpKvMapping(cKPKVOptions.ePrinterRecType.eKP, k, objKPKVOptions, objThisEcr)
        End If

        GetKPNo = lKp 'Return it

    End Function

    ''' <summary>
    ''' A slot counts as enabled if its own options record has the eOverriddenGlobalVideo flag.
    ''' Otherwise the ECR's enabled-KP or enabled-KV list for slot k decides. With no ECR record and
    ''' no override the result is False, and any type other than eKP or eKV is never enabled.
    ''' </summary>
    Public Shared Function DeviceEnabled(ByVal objThisEcr As cECRRec, ByVal eType As cKPKVOptions.ePrinterRecType, ByVal k As Integer) As Boolean
        Dim objKpKvOptions2 As New cKPKVOptions
        Dim objKpKvOptionsRec As cKPKVOptions.cKPKVOptionsRec
        Dim bEnabled As Boolean = False
        Select Case eType
            Case cKPKVOptions.ePrinterRecType.eKP
                objKpKvOptionsRec = objKpKvOptions2.FindCache(eType, k)
                If objKpKvOptionsRec IsNot Nothing Then
                    bEnabled = objKpKvOptionsRec.GetFlag(cKPKVOptions.cKPKVOptionsRec.eFlags1.eOverriddenGlobalVideo)
                End If
                If bEnabled = False Then
                    If objThisEcr IsNot Nothing Then
                        bEnabled = objThisEcr.GetEnabledKPs(k)
                    Else
                        bEnabled = False
                    End If
                End If
            Case cKPKVOptions.ePrinterRecType.eKV
                objKpKvOptionsRec = objKpKvOptions2.FindCache(eType, k)
                If objKpKvOptionsRec IsNot Nothing Then
                    bEnabled = objKpKvOptionsRec.GetFlag(cKPKVOptions.cKPKVOptionsRec.eFlags1.eOverriddenGlobalVideo)
                End If
                If bEnabled = False Then
                    If objThisEcr IsNot Nothing Then
                        bEnabled = objThisEcr.GetEnabledKVs(k)
                    End If

                End If
        End Select


        Return bEnabled

    End Function



    ''' <summary>
    ''' Returns the seating area's KV number for slot iKvPos only when the area overrides KV
    ''' assignment, the number is positive and a cached KV record exists for it. Every other case
    ''' returns -1.
    ''' </summary>
    Private Shared Function CheckSeatingAreaOverride(ByVal iKvPos As Integer, ByVal objSeatAreaKPMappingRec As cSeatingAreasPrinterAssignMentRec) As Integer

        If objSeatAreaKPMappingRec IsNot Nothing AndAlso objSeatAreaKPMappingRec.OverrideKVAssignment Then 'Seat Area has a Kitchen Override
            Dim objKitchenVideo As New cKitchenVideo

            Dim iKVNo As Integer
            iKVNo = objSeatAreaKPMappingRec.KVMapping(iKvPos)
            If iKVNo > 0 Then 'We have one
                If objKitchenVideo.FindCache(iKVNo) IsNot Nothing Then
                    Return iKVNo
                End If
            End If
        End If
        Return -1

    End Function


    ''' <summary>
    ''' Resolves KV slot k to a device number, using the seating-area override first and then the
    ''' global KV mapping for the ECR.
    ''' </summary>
    Private Shared Function GetKVNo(ByVal k As Integer, ByVal objThisEcr As cECRRec, ByVal objSeatAreaKPMappingRec As cSeatingAreasPrinterAssignMentRec) As Integer

        Dim iKV As Integer = CheckSeatingAreaOverride(k, objSeatAreaKPMappingRec)
        If iKV = -1 Then 'Not set by Seating mapping
            Dim objKPKVOptions As New cKPKVOptions
            iKV = GetKpKvMapping(cKPKVOptions.ePrinterRecType.eKV, k, objKPKVOptions, objThisEcr)
        End If
        Return iKV

    End Function

    ''' <summary>
    ''' Returns a slot number (1 to 16), not a printer number: the first slot that is enabled,
    ''' allowed for this transaction type, wanted by the line and resolves to an existing printer
    ''' record. 0 means no slot qualifies.
    ''' </summary>
    Private Shared Function ItemGoesToKPNo(ByVal objTransaction As cTransaction, ByVal objThisEcr As cECRRec, ByVal TransLine As cTransItem, ByVal objSeatAreaKPMappingRec As cSeatingAreasPrinterAssignMentRec, ByVal enumLocalOptions As eKPLocalSendOptions, ByVal iReceiptPrinterNo As Integer) As Integer

        'Returns the KP no that needs to get this transaction or zero indicating none at all
        Dim iKPNo As Long = 0
        Dim objKP As cKPKVOptions
        Dim objPtinter As cPrinters
        Dim objPrinterRec As cPrinters.cPrinterRec
        Dim bTryNextKP As Boolean = False


        objKP = New cKPKVOptions
        objPtinter = New cPrinters


        For iKPLoop As Integer = 1 To 16
            If DeviceEnabled(objThisEcr, cKPKVOptions.ePrinterRecType.eKP, iKPLoop) Then
                If TransTypeAllowed(objTransaction, cKPKVOptions.ePrinterRecType.eKP, iKPLoop) Then
                    If TransLine.WantKPSend(iKPLoop) Then
                        iKPNo = GetKPNo(iKPLoop, objThisEcr, objSeatAreaKPMappingRec)
                        ' With local sending, any slot with a positive global mapping is
                        ' redirected to iReceiptPrinterNo, or to 0 when there is no ECR record.
                        ' The existence check below then applies to that number.
                        If enumLocalOptions = eKPLocalSendOptions.eSendToKPSLocal Then
                            If GetKpKvMapping(cKPKVOptions.ePrinterRecType.eKP, iKPLoop, objKP, objThisEcr) > 0 Then
                                If objThisEcr IsNot Nothing Then
                                    iKPNo = iReceiptPrinterNo
                                Else
                                    iKPNo = 0
                                End If
                            End If
                        End If

                        ' A zero number, or one with no cached printer record, leaves bTryNextKP
                        ' False, and the loop moves on to the next slot.
                        If iKPNo > 0 Then
                            objPrinterRec = objPtinter.FindCache(CInt(iKPNo))
                            If objPrinterRec IsNot Nothing Then
                                bTryNextKP = True 'Be as this one exists
                            Else
                                bTryNextKP = False
                            End If
                        Else
                            bTryNextKP = False
                        End If
                        If bTryNextKP Then
                            Return iKPLoop
                        End If
                    End If
                End If
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' KV counterpart of ItemGoesToKPNo. It returns the first qualifying KV slot, checking the
    ''' resolved number against cached KV records, and 0 means none.
    ''' </summary>
    Private Shared Function ItemGoesToKVNo(ByVal objTransaction As cTransaction, ByVal objThisEcr As cECRRec, ByVal TransLine As cTransItem, ByVal objSeatAreaKPMappingRec As cSeatingAreasPrinterAssignMentRec, ByVal enumLocalOptions As eKPLocalSendOptions, ByVal iReceiptPrinterNo As Integer) As Integer

        'Returns the KV no that needs to get this transaction or zero indicating none at all
        Dim iKPNo As Long = 0
        Dim objKP As cKPKVOptions
        Dim objPtinter As cKitchenVideo
        Dim objPrinterRec As cKitchenVideoRec
        Dim bTryNextKP As Boolean = False
        objKP = New cKPKVOptions
        objPtinter = New cKitchenVideo
        For iKPLoop As Integer = 1 To 16
            If DeviceEnabled(objThisEcr, cKPKVOptions.ePrinterRecType.eKV, iKPLoop) Then
                If TransTypeAllowed(objTransaction, cKPKVOptions.ePrinterRecType.eKV, iKPLoop) Then
                    If TransLine.WantKVSend(iKPLoop) Then
                        iKPNo = GetKVNo(iKPLoop, objThisEcr, objSeatAreaKPMappingRec)
                        ' The local redirect substitutes iReceiptPrinterNo here as well, and that
                        ' number is then looked up among the KV records.
                        If enumLocalOptions = eKPLocalSendOptions.eSendToKPSLocal Then
                            If GetKpKvMapping(cKPKVOptions.ePrinterRecType.eKV, iKPLoop, objKP, objThisEcr) > 0 Then
                                If objThisEcr IsNot Nothing Then
                                    iKPNo = iReceiptPrinterNo
                                Else
                                    iKPNo = 0
                                End If
                            End If
                        End If
                        If iKPNo > 0 Then
                            objPrinterRec = objPtinter.FindCache(iKPNo)
                            If objPrinterRec IsNot Nothing Then
                                bTryNextKP = True 'Be as this one exists
                            Else
                                bTryNextKP = False
                            End If
                        Else
                            bTryNextKP = False
                        End If
                        If bTryNextKP Then
                            Return iKPLoop
                        End If
                    End If
                End If
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Sends the given lines at once to the eLANPLINK_KV device as a single document. An empty
    ''' list, or no such device, returns a result with an empty error and no documents counted.
    ''' </summary>
    Public Shared Function RealTimeKVSend(
                                   ByVal objTransaction As cTransaction,
                                   ByVal arrItems As ArrayList,
                                   ByVal objThisEcr As cECRRec,
        ByRef objCurrentClerk As cClerkRec) As cSendToKPsResult

        Dim objResult As New cSendToKPsResult
        objResult.m_szError = String.Empty

        If arrItems Is Nothing OrElse arrItems.Count < 1 Then
            Return objResult
        End If

        Dim objKVReqd As cKitchenVideoRec

        objKVReqd = GetKVForType(cKitchenVideo.eNumKVModels.eLANPLINK_KV, objThisEcr)

        If objKVReqd Is Nothing Then
            Return objResult
        End If

        Dim objDoc As cKVDocument = Nothing
        Dim lCovers As Integer
        Dim objLocations As cLocations
        Dim objLoc As cLocationsRec
        Dim szLoc As String
        Dim objSeatingAreaRec As cSeatingAreasRec
        Dim objSeatAreaKPMappingRec As cSeatingAreasPrinterAssignMentRec
        Dim objKPKVOptions As cKPKVOptions
        Dim bOnlyPrintKPQtyGreaterThan1 As Boolean
        Dim bOnlyPrintKPCondimentQtyGreaterThan1 As Boolean
        Dim lInterVal As Long
        Dim lKVDocumentID As Long
        Dim lHighestLineSequence As Long
        Dim objItem As cTransItem
        Dim objItem1 As cTransItem
        Dim i As Integer
        Dim iReprintQty As Integer
        Dim szDeliveryLocation As String = String.Empty
        Dim bIsDeliveryLocation As Boolean = False
        ' The quantity filters come from the global option flags. The interval is -1 and both
        ' counters start at zero before the scan below raises them.
        lCovers = objTransaction.Covers(False)
        objLocations = New cLocations()
        szLoc = String.Empty
        objSeatingAreaRec = Nothing
        objSeatAreaKPMappingRec = Nothing
        objKPKVOptions = New cKPKVOptions
        bOnlyPrintKPQtyGreaterThan1 = GetOption(eFlagOptions.PrintOnlyKPQTYOver1)
        bOnlyPrintKPCondimentQtyGreaterThan1 = GetOption(eFlagOptions.Print1KPCondimentOver1)
        lInterVal = -1
        lKVDocumentID = 0
        lHighestLineSequence = 0
        szDeliveryLocation = String.Empty
        bIsDeliveryLocation = False

        ' Only ECR number 95 takes the transaction's delivery location. A non-empty location also
        ' sets bIsDeliveryLocation, which is passed on as bDontMerge.
        If objThisEcr.EcrNo = 95 Then
            szDeliveryLocation = objTransaction.DeliveryLocation
            If szDeliveryLocation.Length > 0 Then
                bIsDeliveryLocation = True
            End If
        End If

        ' For each item, scans every transaction line for the highest KVDocID and KVDocSeqNo. It
        ' also copies a positive PrinterGroupKVLineNo from any line in the same printer group, and
        ' when several lines match, the last one in transaction order wins. MakeKV2Document stamps
        ' new lines with this ID and numbers their sequences after this maximum.
        For Each objItem In arrItems
            For i = 0 To objTransaction.TransItems.Items.Count - 1 'Need PrinterGroup so that we can get the Document Line Key 
                objItem1 = CType(objTransaction.TransItems.Item(i), cTransItem)
                If objItem1 IsNot Nothing Then 'Get Last KV Doc ID used
                    If objItem1.KVDocID > lKVDocumentID Then
                        lKVDocumentID = objItem1.KVDocID
                    End If
                    If objItem1.KVDocSeqNo > lHighestLineSequence Then
                        lHighestLineSequence = objItem1.KVDocSeqNo
                    End If
                    If objItem1.PrinterGroup = objItem.PrinterGroup AndAlso objItem1.PrinterGroupKVLineNo > 0 Then
                        objItem.PrinterGroupKVLineNo = objItem1.PrinterGroupKVLineNo
                    End If
                End If
            Next
        Next
        ' Location text comes from the location cache, or else from the localised "Location" text
        ' plus the ECR location number.
        objLoc = objLocations.FindCache(objThisEcr.EcrLocation)
        If objLoc IsNot Nothing Then
            szLoc = objLoc.m_szDescription
        Else
            szLoc = cUsrTxt.Txt("Location") & " " & objThisEcr.EcrLocation
        End If

        InitSeatingArea(objTransaction, objThisEcr, objSeatingAreaRec, objSeatAreaKPMappingRec)

        ' Built as real time, with eNone for local sending and ticket type 0. A Nothing result
        ' means no line was routed, and the send is skipped.
        objDoc = MakeKV2Document(objTransaction,
                                                    objThisEcr,
                          lCovers,
                          objCurrentClerk,
                         szLoc,
                          objSeatingAreaRec,
                          bOnlyPrintKPQtyGreaterThan1,
                          bOnlyPrintKPCondimentQtyGreaterThan1,
                          objKPKVOptions,
                          False,
                          arrItems,
                          lInterVal,
                          lKVDocumentID,
                          lHighestLineSequence,
                          eKPLocalSendOptions.eNone,
                          objSeatAreaKPMappingRec, True,
                          szDeliveryLocation,
                          bIsDeliveryLocation, 0)

        If objDoc IsNot Nothing Then
            Dim objSendResult As cKVDocument.cSendToKVResult = objDoc.SendToKV(gblOptions.szAppPath, objThisEcr, False, True, True)
            ' On success the document count rises by one. For each sold, non-held line, the last
            ' sent KV quantity on all 16 slots is set to KVSendQty, negated for error-corrected
            ' lines. Example: a corrected line with KVSendQty 2 records -2 on every slot.
            If objSendResult.m_bOK Then
                objResult.m_iKVDocPrinted += 1
                For Each objItem In arrItems
                    If objItem IsNot Nothing Then
                        If objItem.LineType = cTransItem.eLineTypes.eSold Then
                            If Not objItem.ItemHeld Then
                                iReprintQty = objItem.KVSendQty
                                If objItem.ErrorCorrected Then
                                    iReprintQty = iReprintQty * -1
                                End If
                                For i = 1 To 16
                                    If objItem.GetLastSentKVQty(i) <> iReprintQty Then
                                        objItem.SetLastSentKVQty(i, iReprintQty)
                                    End If
                                Next
                            End If
                        End If
                    End If
                Next
            Else
                ' On failure the error text is returned and SentToKPKV is cleared on every item,
                ' undoing the flag set while the document was built.
                objResult.m_szError = objSendResult.m_szError
                For Each objItem In arrItems
                    If objItem IsNot Nothing Then
                        objItem.SentToKPKV = False
                    End If
                Next
            End If
        End If

        Return objResult

    End Function
    ''' <summary>
    ''' Fills the two ByRef outputs and leaves either one unchanged when no record applies.
    ''' RealTimeKVSend sets both to Nothing before calling.
    ''' </summary>
    Private Shared Sub InitSeatingArea(ByVal objTransaction As cTransaction,
                                 ByVal objThisEcr As cECRRec,
                                 ByRef objSeatingAreaRec As cSeatingAreasRec,
                                 ByRef objSeatAreaKPMappingRec As cSeatingAreasPrinterAssignMentRec)

        Dim iSeatArea As Integer
        Dim bBillByBillPrinter As Boolean
        Dim objSeatStore As cSeatingAreas
        Dim objSeatingAreaPrinterAssignment As cSeatingAreasPrinterAssignment

        If objTransaction Is Nothing Then
            Exit Sub
        End If

        iSeatArea = objTransaction.SeatingArea
        bBillByBillPrinter = GetOption(eFlagOptions.BillByBillPrinter)
        objSeatStore = New cSeatingAreas
        objSeatingAreaPrinterAssignment = New cSeatingAreasPrinterAssignment

        ' A transaction without a seating area uses the ECR default. If the area is still not
        ' above zero, no seating-area record is looked up.
        If iSeatArea < 1 Then 'No Seating Area then use ECR default
            If objThisEcr Is Nothing = False Then
                iSeatArea = objThisEcr.DefaultSeatArea
            End If
        End If

        If iSeatArea > 0 Then
            objSeatingAreaRec = objSeatStore.FindCache(iSeatArea)
        End If

        ' With the bill-by-bill-printer option, the printer mapping comes from the bill number
        ' when it is positive, regardless of seating area. Otherwise the area's mapping is used
        ' only when no location restriction record exists for this ECR location and area. A
        ' restriction record leaves the mapping unset.
        If bBillByBillPrinter Then
            If objTransaction.BillNo > 0 Then
                objSeatAreaKPMappingRec = objSeatingAreaPrinterAssignment.FindWithBillNo(objTransaction.BillNo)
            End If
        Else 'check against allocations

            If objSeatingAreaRec IsNot Nothing Then
                If objThisEcr IsNot Nothing Then
                    Dim objLocationsRestrict As cLocationsRestrict
                    objLocationsRestrict = New cLocationsRestrict
                    Dim objLocationRec As cLocationsRestrictRec = objLocationsRestrict.FindCache(objThisEcr.EcrLocation, cLocationsRestrict.eRestrictType.eSeatingArea, objSeatingAreaRec.AreaNo)
                    If objLocationRec Is Nothing Then
                        objSeatAreaKPMappingRec = objSeatingAreaPrinterAssignment.FindCache(objSeatingAreaRec.AreaNo)
                    End If
                End If
            End If
        End If

    End Sub


#End Region
End Class
