' Builds kitchen output for a sale. KPPreview assembles one consolidated kitchen-printer preview
' document and addresses it to the receipt printer. MakeQSRDocument builds a kitchen-video
' document for the first enabled kitchen video of the QSR model. Both start from item lines that
' GetKPPluArray filters by interval, ticket type and any active KP/KV consolidation timed event,
' and both create their document lazily on the first line that needs sending. CreateKVPrintDoc
' fills a new kitchen-video document's header from the transaction, clerk, till and seating area,
' while GetKVForType and MakeArrays map the sixteen per-till device slots to kitchen-video
' numbers. MakeQSRDocument writes check, course and item numbers back onto the transaction lines,
' so calling it changes the sale it reads.
Imports EposDatabase
Imports System.Threading

Partial Public Class cPrinting
    ''' <summary>
    ''' The preview is returned in m_objConsolidatedDoc, which stays unset when no line routes to
    ''' any kitchen device. m_bRet True with no document means the sale was deliberately skipped by
    ''' the wastage or track-type filter. m_bRet False with m_szError means nothing was flagged for
    ''' any KP/KV slot and no forced send was asked for.
    ''' </summary>
    Public Shared Function KPPreview(ByRef objTransaction As cTransaction, ByVal bFromQuickSend As Boolean, ByVal enumLocalOptions As cPrinting.eKPLocalSendOptions, ByVal iReceiptPrinterNo As Integer, ByRef objCurrentClerk As cClerkRec, ByVal objThisEcr As cECRRec, ByVal szDeliveryLocation As String) As cSendToKPsResult


        Dim objRet As New cSendToKPsResult

        ' A Nothing transaction skips the wastage check, the track-type filter and the per-slot
        ' counting below.
        If Not objTransaction Is Nothing Then
            ' A wastage sale returns m_bRet True with no document when
            ' fl_WastageSettings_NoKPorKV is set.
            If objTransaction.WastageFlags.IsWastage = True Then
                If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.fl_WastageSettings_NoKPorKV) = True Then
                    objRet.m_bRet = True
                    Return objRet
                End If
            End If
        End If

        ' OK - we have an order - check currency flags just for that alone.
        Dim rstCurrencyInfo As cGlobalSettings.cCurrencySettings = DirectCast(New EposDatabase.cGlobalSettings().GetInterFace(EposDatabase.cGlobalSettings.eGlobalSettingsType.eGlobalType_Currency), EposDatabase.cGlobalSettings.cCurrencySettings)

        Dim objOriginalTransLine As cTransItem = Nothing

        If bFromQuickSend = False Then     ' we already checked once.. 
            If Not objTransaction Is Nothing Then
                ' we don't want to printa kitchen order for this if 
                Dim bTrainingOK As Boolean = False
                Dim iBooleanCount As Integer = 0

                ' Each of the three OnlyPrintKPBill options that is on adds one to iBooleanCount
                ' and accepts one track type: _Training accepts eRestaurant, _Engineer accepts
                ' eBarTab and _Wastage accepts eQuickSale. With none of them on, every track
                ' passes. With any on, the sale passes only if its track matches one of the
                ' enabled options. Example: only _Engineer on and a restaurant sale gives count 1
                ' and bTrainingOK False, so the method returns m_bRet True with no document.
                If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.fl_Kitchen_OnlyPrintKPBill_Training) = True Then
                    If objTransaction.TrackType = cTransaction.eTrackType.eRestaurant Then
                        bTrainingOK = True
                    End If
                    iBooleanCount += 1
                End If
                If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.fl_Kitchen_OnlyPrintKPBill_Engineer) = True Then
                    If objTransaction.TrackType = cTransaction.eTrackType.eBarTab Then
                        bTrainingOK = True
                    End If
                    iBooleanCount += 1
                End If
                If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.fl_Kitchen_OnlyPrintKPBill_Wastage) = True Then
                    If objTransaction.TrackType = cTransaction.eTrackType.eQuickSale Then
                        bTrainingOK = True
                    End If
                    iBooleanCount += 1
                End If

                If iBooleanCount = 0 Then bTrainingOK = True

                If bTrainingOK = False Then
                    objRet.m_bRet = True
                    Return objRet
                End If
            End If
        End If

        ' cache all the peripherals up front - you probably need them if you are here! So in some cases this is just laziness.
        Dim objLocations As New cLocations
        Dim objThisLocation As cLocationsRec

        Dim szLocationDescription As String = String.Empty

        Dim szKPLocation As String = String.Empty

        Dim szCurrentTryingVoucherDescription As String = String.Empty
        Dim lCurrentTryingVoucherNo As Long = 0
        Dim lCurrentLocalReceiptNo As Long

        Dim objCurrentTransitem As cTransItem

        Dim objPrinters As New cPrinters

        Dim objSeatingAreaRec As cSeatingAreasRec = Nothing
        Dim objSeatAreaKPMappingRec As cSeatingAreasPrinterAssignMentRec  ' mapping table that identifies which KP / KV goes for an assigned seating area..

        Dim rstKpKvOptions As New cKPKVOptions


        ' Per-slot line counts, where the key is the device slot 1 to 16 and the value is how many
        ' unheld lines flag that slot for KP or KV. They are used only to pick the device number
        ' handed to CreateKPDoc for the consolidated document.
        Dim MapPrintToPrinterType As Hashtable = New Hashtable

        Dim ii As Integer
        Dim iSeatAreaMap As Integer

        If Not objTransaction Is Nothing Then
            For ii = 0 To objTransaction.TransItems.Items.Count - 1
                objOriginalTransLine = DirectCast(objTransaction.TransItems.Item(ii), cTransItem)
                If Not objOriginalTransLine Is Nothing Then
                    ' always key off the original stored pos
                    If objOriginalTransLine.ItemHeld = False Then

                        ' A line flagged for both KP and KV on the same slot adds 2 to that slot's
                        ' count, because both checks write to the same key. Both branches raise
                        ' m_bNeedsKPSending; nothing in this method ever raises m_bNeedsKVSending.
                        For iSeatAreaMap = 1 To 16
                            If objOriginalTransLine.WantKPSend(iSeatAreaMap) = True Then
                                objRet.m_bNeedsKPSending = True
                                If MapPrintToPrinterType.ContainsKey(iSeatAreaMap) = False Then
                                    MapPrintToPrinterType.Add(iSeatAreaMap, 1)
                                Else
                                    ' The first hit stores an Integer 1 and later hits store a
                                    ' Long, so CLng reads either. The entry is removed and
                                    ' re-added with the incremented value.
                                    Dim iLineCount As Long = CLng(MapPrintToPrinterType(iSeatAreaMap))
                                    MapPrintToPrinterType.Remove(iSeatAreaMap)
                                    iLineCount += 1
                                    MapPrintToPrinterType.Add(iSeatAreaMap, iLineCount)
                                End If
                            End If

                            If objOriginalTransLine.WantKVSend(iSeatAreaMap) = True Then
                                objRet.m_bNeedsKPSending = True
                                If MapPrintToPrinterType.ContainsKey(iSeatAreaMap) = False Then
                                    MapPrintToPrinterType.Add(iSeatAreaMap, 1)
                                Else
                                    Dim iLineCount As Long = CLng(MapPrintToPrinterType(iSeatAreaMap))
                                    MapPrintToPrinterType.Remove(iSeatAreaMap)
                                    iLineCount += 1
                                    MapPrintToPrinterType.Add(iSeatAreaMap, iLineCount)
                                End If
                            End If
                        Next
                    End If
                End If
            Next
        End If

        ' Picks the slot with the most flagged lines, using a strict greater-than. Ties keep
        ' whichever entry the Hashtable enumerates first, and that order is not sorted by key.
        ' Example: slot 2 counted 3 times and slot 5 once gives lCurrentHighestInt 2. With no
        ' flagged lines it stays 0.
        Dim lCurrentHighestCount As Long = 0
        Dim lCurrentHighestInt As Integer = 0

        For Each objKV As DictionaryEntry In MapPrintToPrinterType
            Dim lValueCount As Long = CLng(objKV.Value)
            If lValueCount > lCurrentHighestCount Then
                lCurrentHighestCount = lValueCount
                lCurrentHighestInt = CInt(objKV.Key)
            End If
        Next

        ' eSendToKPSLocal clears the KV need, and eSendToKPSForceSendAll forces the KP need so
        ' document building is reached even with no flagged lines. Any other option value leaves
        ' the needs as counted above.
        Select Case enumLocalOptions
            Case eKPLocalSendOptions.eSendToKPSLocal
                objRet.m_bNeedsKVSending = False
            Case eKPLocalSendOptions.eSendToKPSForceSendAll
                objRet.m_bNeedsKPSending = True
        End Select

        ' Reached with both needs False only when no unheld line flagged any slot and no forced
        ' send was asked for.
        If objRet.m_bNeedsKVSending = False And objRet.m_bNeedsKPSending = False Then
            ' don't need any KP printoouton the docket....
            objRet.m_bRet = False
            objRet.m_szError = "No KPS / KVS Flagged To Send To"
            Return objRet
        End If

        ' we could already be doing an order ticket preview... if so (and we don;t want kv order ticket for whatever reason, then get out of dodge)
        ' now lets go check if we have enabled KP Ticket for this ECR..
        ' if we are doing a receipt printout to the KP's (procedure 019) then we don;t do this... 
        ' default a special seating are mapping...
        objSeatAreaKPMappingRec = Nothing

        ' Both grouping options are read once and passed to every OutPutKPLine call, so all lines
        ' of the document are grouped the same way.
        Dim bWantLineGroup As Boolean = False
        Dim bWantCondGroup As Boolean = False

        bWantLineGroup = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.fl_Kitchen_Grp_PrintGroupedLine)
        bWantCondGroup = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.fl_Kitchen_Grp_CondimentsgroupedUnderLine)

        ' IF WE GOT HERE - WE ARE GOING TO DO A SEND ORDER ORKV 

        objThisLocation = objLocations.FindCache(objThisEcr.EcrLocation)
        ' When the till's location is not in the cache, the description falls back to the
        ' translated word Location plus the location number.
        If Not objThisLocation Is Nothing Then
            szLocationDescription = objThisLocation.m_szDescription
        Else
            szLocationDescription = cUsrTxt.Txt("Location") & " " & objThisEcr.EcrLocation
        End If

        ' DECIDE IF WE ARE GOING TO DO A GENERAL TABLE / SEATING AREA...
        Dim arrPLUItems As ArrayList = GetKPPluArray(objThisEcr, objTransaction, -1, szCurrentTryingVoucherDescription, lCurrentTryingVoucherNo, -1)

        ' The GetKPPluArray call above uses interval -1 and ticket type -1, so it takes every
        ' unheld item line, subject only to the consolidation timed-event filter. It also resets
        ' the voucher text and number, which only a trigger header with interval -1 can set again.
        ' InitSeatingArea is handed the seating-area and KP mapping records before the loop
        ' because ItemGoesToKPNo, ItemGoesToKVNo and CreateKPDoc all read them.
        InitSeatingArea(objTransaction, objThisEcr, objSeatingAreaRec, objSeatAreaKPMappingRec)

        Dim KPNo As Integer

        ' OK GO THROUGH THE ARRAY OF ONE LINE ITEMS... (CONSOLIDATED VERSION) AND SORTS WHAT GOES WHERE AND WHAT COPY_
        For jj As Integer = 0 To arrPLUItems.Count - 1
            objCurrentTransitem = DirectCast(arrPLUItems.Item(jj), cTransItem)

            ' A line is tried against kitchen printers first. Only when ItemGoesToKPNo returns 0
            ' is a kitchen video number tried, and both results land in KPNo.
            KPNo = ItemGoesToKPNo(objTransaction, objThisEcr, objCurrentTransitem, objSeatAreaKPMappingRec, enumLocalOptions, iReceiptPrinterNo)

            If KPNo = 0 Then
                KPNo = ItemGoesToKVNo(objTransaction, objThisEcr, objCurrentTransitem, objSeatAreaKPMappingRec, enumLocalOptions, iReceiptPrinterNo)
            End If


            ' OK - IF WE ARE HERE AND THE KPNo PARAMETER LAST CALL TO ITEM GOES TO KP NO OPOSOD HAS A VALUE GREATER THAN ZERO - 
            ' THIS LINE ITEM NEEDS TO GO A KP NUMBER...
            If KPNo > 0 Then
                ' The document is created on the first line that routes anywhere. Its device
                ' number is the busiest slot from the count above when there is one, otherwise
                ' that first line's KP/KV number. Example: slot 2 = 3 lines and slot 5 = 1 line
                ' creates it with 2 even if the first routed line went to 5. Lines that route
                ' nowhere (KPNo 0) are left out entirely.
                If (objRet.m_objConsolidatedDoc Is Nothing) Then
                    ' STILL need to decide which copy to make
                    If lCurrentHighestInt > 0 Then
                        CreateKPDoc(objRet.m_objConsolidatedDoc, lCurrentLocalReceiptNo, objTransaction, 0, lCurrentHighestInt, szCurrentTryingVoucherDescription, False, lCurrentTryingVoucherNo, objCurrentClerk, String.Empty, objSeatingAreaRec, rstKpKvOptions, rstCurrencyInfo.CurrencySymbol, szDeliveryLocation)
                    Else
                        CreateKPDoc(objRet.m_objConsolidatedDoc, lCurrentLocalReceiptNo, objTransaction, 0, KPNo, szCurrentTryingVoucherDescription, False, lCurrentTryingVoucherNo, objCurrentClerk, String.Empty, objSeatingAreaRec, rstKpKvOptions, rstCurrencyInfo.CurrencySymbol, szDeliveryLocation)
                    End If
                End If

                ' Every routed line is appended to the same single document, whichever device it
                ' resolved to. Its KPNo, the whole array and the index jj are passed along with
                ' it.
                OutPutKPLine(objRet.m_objConsolidatedDoc, arrPLUItems, objCurrentTransitem, objRet, jj, KPNo, bWantLineGroup, bWantCondGroup, rstKpKvOptions, rstCurrencyInfo.CurrencySymbol)
            End If

        Next
        ' Everything below runs only when at least one line was routed; otherwise the result
        ' carries no document.
        If objRet.m_objConsolidatedDoc Is Nothing = False Then
            ' only check for a KP order if we need you for the docket to the counter!

            Dim arrGroups As ArrayList = New cPrintGroup().PrintOrderCache


            Dim objKpGrp As cPrintGroupRec
            Dim oColPrintGrp As Collection = New Collection

            ' Print groups are keyed by their number as a string for SortKPItems. Collection.Add
            ' throws on a repeated key, so each m_lPrintGroupNo in the cache must be unique.
            For Each objKpGrp In arrGroups
                oColPrintGrp.Add(objKpGrp, CStr(objKpGrp.m_lPrintGroupNo))
            Next


            ' The preview is always addressed to the receipt printer, replacing the device number
            ' used at creation. szKPLocation becomes that printer's description, or the translated
            ' word Printer plus its number when the printer is not cached.
            objRet.m_objConsolidatedDoc.PrinterNo = iReceiptPrinterNo
            Dim rstThisInterface As cPrintersRec
            rstThisInterface = objPrinters.FindCache(CInt(objRet.m_objConsolidatedDoc.PrinterNo))
            If Not rstThisInterface Is Nothing Then
                szKPLocation = rstThisInterface.Description
            Else
                szKPLocation = cUsrTxt.Txt("Printer") & " " & objRet.m_objConsolidatedDoc.PrinterNo
            End If

            ' The printer cache object is closed once its single lookup is done and is not used
            ' again here.
            objPrinters.Close()

            ' The steps run in a fixed order: condiment regrouping when the option is on, then
            ' item consolidation, then sorting by the sale's seats and print-group order, then a
            ' blank separator line ahead of any header and footer text. Consolidation may prefix
            ' course numbers and may force descending course order, per two options.
            If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.fl_CondimentsToFollowCommon) = True Then
                objRet.m_objConsolidatedDoc.FixCondimentInDifferentGroups()
            End If

            objRet.m_objConsolidatedDoc.ConsolidateItems(rstCurrencyInfo.CurrencySymbol, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.fl_Kitchen_PrependCourseNumber), cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.fl_PrepentCourseNumber_ForceOrderInDescendingCourses))
            objRet.m_objConsolidatedDoc.SortKPItems(objTransaction.GetSeats, oColPrintGrp)
            objRet.m_objConsolidatedDoc.AddBlankLine()

            ' REALLY SHOULD ONLY DO THIS FOR THE FIRST TIME WE PRINT THIS KP... don't really care for printing it at the moment...
            ' bit cheap - we simulate the same settings ..

            ' We need to show the run number to break the order (multiple pass)...
            If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.fl_KitchenPrint_ShowRunNo) = True Then
                ' The run-number header is printed only when that option is on, with zero or empty
                ' run values and no seating mapping. The footer always carries the word PREVIEW,
                ' and the logo is suppressed.
                PrintKPHeader(objTransaction, objRet.m_objConsolidatedDoc, 0, String.Empty, False, 0, String.Empty, objSeatingAreaRec, Nothing)
            End If
            AddKPFooterLines(objRet.m_objConsolidatedDoc, objTransaction, objThisEcr, "PREVIEW")
            objRet.m_objConsolidatedDoc.SendLogo = False
        End If
        Return objRet

    End Function

    ''' <summary>
    ''' Builds a new kitchen-video document header into objKVPrintDoc. k is the KV slot whose
    ''' options set WantKPCats and WantKVConsolidate. An lKVDocumentID of 1 or more is used as
    ''' given; below 1, a new ID is drawn from GetDOCID for this till and written back to the
    ''' caller. When objTransaction is Nothing the method does nothing and objKVPrintDoc is left as
    ''' passed in.
    ''' </summary>
    Private Shared Sub CreateKVPrintDoc(ByRef objKVPrintDoc As cKVDocument, ByVal lKVNo As Long, ByVal objThisEcr As cECRRec, ByRef lKVDocumentID As Long, ByVal lHighestLineSequence As Long _
                                        , ByVal dtDocDate As DateTime, ByRef objCurrentClerk As cClerkRec _
                                        , ByVal objTransaction As cTransaction _
                                        , ByVal bOnlyPrintKPQtyGreaterThan1 As Boolean _
                                       , ByVal bOnlyPrintKPCondimentQtyGreaterThan1 As Boolean _
                                       , ByVal szLocation As String, ByVal iCovers As Integer _
                                        , ByVal objSeatingAreaRec As cSeatingAreasRec _
                                        , ByVal k As Integer _
                                       , ByRef rstKpKvOptions As cKPKVOptions _
                                       , ByVal szDeliveryLocation As String _
                                       , ByVal bDontMerge As Boolean, ByVal iTicketType As Integer)

        Dim szThisDocumentTag As String
        Dim rsKPKVOptions As cKPKVOptions.cKPKVOptionsRec
        Dim objOrderedBy As cTransItem
        Dim objCollectionBy As cTransItem

        If Not objTransaction Is Nothing Then
            rsKPKVOptions = Nothing

            ' Each call gets a fresh GUID as DocumentGUID, so two documents built for the same
            ' sale carry different tags.
            szThisDocumentTag = System.Guid.NewGuid.ToString

            ' Slot options are looked up only when an options object is passed. Without one,
            ' WantKPCats and WantKVConsolidate are not set here.
            If Not rstKpKvOptions Is Nothing Then
                rsKPKVOptions = rstKpKvOptions.FindCache(cKPKVOptions.ePrinterRecType.eKV, k)
            End If

            If lKVDocumentID < 1 Then
                lKVDocumentID = cKVDocument.GetDOCID(objThisEcr)
            End If


            objKVPrintDoc = New cKVDocument(lKVDocumentID, dtDocDate, gblOptions.szVersionString, objThisEcr.BusinessDate)
            ' STORE THE (dkek)
            objKVPrintDoc.KVNo = lKVNo
            objKVPrintDoc.TillNo = objThisEcr.EcrNo
            objKVPrintDoc.StartLineSequence = lHighestLineSequence
            objKVPrintDoc.DeliveryLocation = szDeliveryLocation
            objKVPrintDoc.DontMerge = bDontMerge
            objKVPrintDoc.KVDocTicketType = iTicketType

            objKVPrintDoc.WebOrderNamePrintFlags = objTransaction.WebOrderNamePrintFlags

            objKVPrintDoc.LoyaltyCustomerName = objTransaction.LoyaltyCustomerName()


            objKVPrintDoc.TillDescription = objThisEcr.Description
            ' Print Allergen on KV Order Ticket
            If Not objTransaction.Allergens Is Nothing Then
                ' Only allergens marked selected are copied, each tied to this document's ID with
                ' its offset, description and applies-to-all flag.
                For Each Allergen As EposDatabase.cAllergenRec In objTransaction.Allergens.Items()
                    If Allergen.m_bSelected = True Then
                        objKVPrintDoc.AddAllergen(objKVPrintDoc.DocID, Allergen.m_lOffset, Allergen.Desctiption, Allergen.m_bApplysToAll)
                    End If
                Next
            End If

            ' For a web order created on another till (EcrCreatedSale above 0 and WebOrderType not
            ' 0), the till number becomes the creating till instead of this one.
            If objTransaction.EcrCreatedSale > 0 Then
                If objTransaction.WebOrderType <> 0 Then
                    objKVPrintDoc.TillNo = objTransaction.EcrCreatedSale
                End If
            End If
            If Not objCurrentClerk Is Nothing Then
                objKVPrintDoc.ClerkName = objCurrentClerk.Description
                objKVPrintDoc.ClerkID = objCurrentClerk.ClerkID
            End If
            objKVPrintDoc.OrderNo = objTransaction.KVDocSeqNo

            If Not rsKPKVOptions Is Nothing Then
                objKVPrintDoc.WantKPCats = rsKPKVOptions.GetFlag(cKPKVOptions.cKPKVOptionsRec.eFlags1.eWantKPCats)
                objKVPrintDoc.WantKVConsolidate = rsKPKVOptions.GetFlag(cKPKVOptions.cKPKVOptionsRec.eFlags1.eConsolidateKV)
            End If
            ' SubTotal and Total are both taken from m_dSaleTotal, and TaxTotal from m_dPlusTax.
            Dim objTotals As cGetTotalsResult = objTransaction.GetTotals(False)

            objKVPrintDoc.SubTotal = Convert.ToDouble(objTotals.m_dSaleTotal)
            objKVPrintDoc.TaxTotal = objTotals.m_dPlusTax
            objKVPrintDoc.Total = Convert.ToDouble(objTotals.m_dSaleTotal)
            objKVPrintDoc.ShowQty = bOnlyPrintKPQtyGreaterThan1
            objKVPrintDoc.ShowCondQty = bOnlyPrintKPCondimentQtyGreaterThan1

            objKVPrintDoc.BillNo = objTransaction.BillNo
            objKVPrintDoc.TransOffset = objTransaction.Offset
            objKVPrintDoc.TransType = objTransaction.TrackType
            objKVPrintDoc.IsTraining = objTransaction.TrainingTrack
            objKVPrintDoc.IsEngineer = objTransaction.EngineerTrack
            objKVPrintDoc.IsWastage = objTransaction.WastageFlags.IsWastage


            objKVPrintDoc.DeliveryLocation = szDeliveryLocation

            objKVPrintDoc.LocationDesc = szLocation
            objKVPrintDoc.DocumentGUID = szThisDocumentTag

            objKVPrintDoc.TrackName = objTransaction.TrackName
            objKVPrintDoc.LocationNo = objTransaction.Location
            objKVPrintDoc.Covers = iCovers

            ' Add Phone Number to KVs/KPs
            objKVPrintDoc.WebOrderName = objTransaction.WebOrderName
            objKVPrintDoc.WebOrderPhone = objTransaction.WebOrderPhone

            objKVPrintDoc.WebOrderNo = objTransaction.WebOrderNo
            objKVPrintDoc.WebOrderDisplayNo = objTransaction.WebOrderDisplayNo
            objKVPrintDoc.WebOrderTimeFrom = objTransaction.WebOrderCollectionTimeFrom
            objKVPrintDoc.WebOrderTimeTo = objTransaction.WebOrderCollectionTimeTo
            objKVPrintDoc.WebOrderType = objTransaction.WebOrderType



            objKVPrintDoc.PriorityOrder = objTransaction.PriorityOrder

            objKVPrintDoc.TrackNumber = objTransaction.TrackNumber
            objKVPrintDoc.SaleType = cKVDocument.eSalesType.eNormal
            objKVPrintDoc.ShowTableDescription = cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.fl_Hide_Trans_Desc_On_KP)

            ' The mobile number is the description of the last ordered-by line. The pager fields
            ' come from the pager-number line that GetLineItem returns: its Offset and
            ' StringData1. An error-corrected line of either kind is ignored.
            objOrderedBy = objTransaction.GetLastLineItem(cTransItem.eLineTypes.eOrderedBy)
            If Not objOrderedBy Is Nothing Then
                If Not objOrderedBy.ErrorCorrected Then
                    objKVPrintDoc.MobileNo = objOrderedBy.Description
                End If
            End If

            objCollectionBy = objTransaction.GetLineItem(cTransItem.eLineTypes.eQSRPagerNumber)
            If Not objCollectionBy Is Nothing Then
                If Not objCollectionBy.ErrorCorrected Then
                    objKVPrintDoc.PagerNo = objCollectionBy.Offset
                    objKVPrintDoc.PagerOrderGUID = objCollectionBy.StringData1

                End If
            End If
            ' Only restaurant tracks look up a table record, keyed by the transaction's Offset. An
            ' empty table description leaves TableDescription untouched.
            If objTransaction.TrackType = cTransaction.eTrackType.eRestaurant Then
                Dim rsTable As cTablePlanDetRec
                ' THIS IS A BIT MORE OF A QUICK AND DIRTY WAY - CROSS TABLE TRANSACTION FINDING ROUTINE - TO BE RUN ON KITCHEN VIDEO TO LOOK FOR A PAYMENT HAS BEEN MADE NOTE 

                rsTable = (New cTablePlanDet()).FindCache(objTransaction.Offset())



                If Not rsTable Is Nothing Then
                    If rsTable.Description.Length > 0 Then
                        objKVPrintDoc.TableDescription = rsTable.Description
                    End If
                End If
            End If

            ' SaleType starts as eNormal, then training and engineer override it in that order, so
            ' a sale flagged as both ends as eEngineer.
            If objTransaction.TrainingTrack = True Then
                objKVPrintDoc.SaleType = cKVDocument.eSalesType.eTraining
            End If
            If objTransaction.EngineerTrack = True Then
                objKVPrintDoc.SaleType = cKVDocument.eSalesType.eEngineer
            End If

            ' Text lines are added in a fixed order: covers, only when above 0 and bold per
            ' fl_KV_Cover_Bold; the seating area, red per the area's PrintRed; the track name,
            ' skipped when empty or equal to the web order name; then the delivery line.
            If iCovers > 0 Then
                objKVPrintDoc.AddTextLine(cUsrTxt.Txt("Covers") & ": " & iCovers, True, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.fl_KV_Cover_Bold))

            End If

            If Not objSeatingAreaRec Is Nothing Then
                objKVPrintDoc.SeatingArea = objSeatingAreaRec.AreaNo
                objKVPrintDoc.SeatingAreaDesc = objSeatingAreaRec.Description
                objKVPrintDoc.AddTextLine(objSeatingAreaRec.Description, True, objSeatingAreaRec.PrintRed)
            End If

            If objTransaction.TrackName.Length > 0 Then
                If objTransaction.WebOrderName <> objTransaction.TrackName Then
                    objKVPrintDoc.AddTextLine(objTransaction.TrackName, True, False)
                End If
            End If
            If szDeliveryLocation.Length > 0 Then
                objKVPrintDoc.DeliveryLocation = szDeliveryLocation
                objKVPrintDoc.AddTextLine("Deliver to: " & szDeliveryLocation, True, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the unheld item lines that should go to the kitchen, in transaction order. lInterVal
    ''' -1 takes every interval, and a negative iTicketType skips the ticket-type filter. The ByRef
    ''' outputs are reset, then set from a voucher trigger header whose IntervalNumber equals
    ''' lInterVal; with several such headers, the last one wins.
    ''' </summary>
    Private Shared Function GetKPPluArray(ByVal objThisEcr As cECRRec, ByVal objTransaction As cTransaction, ByVal lInterVal As Long, ByRef szCurrentIntervalText As String, ByRef lIntervalBillNo As Long, ByVal iTicketType As Integer) As ArrayList
        Dim arrPLus As New ArrayList

        Dim objSinglePlu As cTransItem
        Dim bInCriteria As Boolean

        Dim bInKPTimedEvent As Boolean = False
        Dim objPrintGroup As New cPrintGroup
        Dim objPrintGroupRec As cPrintGroupRec

        Dim objCurrentTime As New cTimedEvent
        ' When a KP/KV consolidation timed event is active for the till's location and business
        ' date, the stricter condiment-based filter below applies.
        If Not objCurrentTime.InEvent(cTimedEventRec.eEventTypes.eKPKvConsolidation, objThisEcr.EcrLocation, objThisEcr.BusinessDate) Is Nothing Then
            bInKPTimedEvent = True
        End If

        lIntervalBillNo = 0
        szCurrentIntervalText = String.Empty

        ' GO NOW BUILD A VOUCHER FROM SCRATCH (WHICH WILL ONLY INCLUDE ONE LINE ITEM (THE CURRENT ONE THEN PROCESS IT.

        Dim rsArray As Hashtable = New Hashtable

        ' rsArray serves only as a set of keys of item lines that have condiments. It is filled
        ' while walking, so a child line is kept only if its parent comes earlier in TransItems.
        For i As Integer = 0 To objTransaction.TransItems.Items.Count - 1
            objSinglePlu = DirectCast(objTransaction.TransItems.Item(i), cTransItem)
            If Not objSinglePlu Is Nothing Then
                If objSinglePlu.ItemHeld = False Then

                    If objSinglePlu.LineType = cTransItem.eLineTypes.eVoucherTriggerHeader Then
                        If objSinglePlu.IntervalNumber = lInterVal Then
                            szCurrentIntervalText = objSinglePlu.Description
                            lIntervalBillNo = objSinglePlu.IntervalBillNumber
                        End If
                    End If

                    If lInterVal = -1 Then
                        bInCriteria = True
                    ElseIf objSinglePlu.IntervalNumber = lInterVal Then
                        bInCriteria = True
                    Else
                        bInCriteria = False
                        ' EXCEPTION - IF THIS ODER IS TABLE SERVICE ENABLED - VERY COOL.
                        ' IF WE ARE HERE - WE ARE 
                    End If

                    ' 20100804 - MORE CATEGORY STUFF...
                    ' If we are PRINTING BY KITCHEN VIDEO CATEGORY then we only include in the order any KV categories for this order.
                    ' which are from the seating area we just assigned to (hence the iTicketType variable)

                    If bInCriteria = True Then
                        ' A line's ticket type is its print group's KVTicketType, or 0 when it has
                        ' no print group or the group is not cached, and it must equal
                        ' iTicketType. Example: iTicketType 0 keeps lines with no print group,
                        ' while iTicketType 2 drops them.
                        If iTicketType >= 0 Then
                            Dim iSeatAreaAssigned As Integer = 0
                            If objSinglePlu.PrinterGroup > 0 Then
                                objPrintGroupRec = objPrintGroup.FindCache(CLng(objSinglePlu.PrinterGroup))
                                If Not objPrintGroupRec Is Nothing Then
                                    iSeatAreaAssigned = objPrintGroupRec.KVTicketType
                                End If
                            End If
                            If iSeatAreaAssigned <> iTicketType Then
                                bInCriteria = False
                            End If

                        End If
                    End If

                    If bInCriteria = True Then
                        ' During the timed event a line is kept only in three cases. It is an item
                        ' with condiments, and its key is then recorded. It is an item whose
                        ' MainPlu key was recorded. Or it is any line whose LinkedLineKey was
                        ' recorded. Example: item A with a condiment stays; plain item B with no
                        ' condiments and no parent is dropped.
                        If bInKPTimedEvent = True Then
                            bInCriteria = False
                            If objSinglePlu.LineType = cTransItem.eLineTypes.eItem Then
                                ' 20090122 stupid bug... only worked WITH very s[ecific conditions...
                                If objTransaction.GetCondimentsFromLineKey(objSinglePlu.LineKey).Count > 0 Then
                                    bInCriteria = True
                                    If rsArray.ContainsKey(objSinglePlu.LineKey) = False Then
                                        rsArray.Add(objSinglePlu.LineKey, Nothing)
                                    End If
                                End If
                                If Not objSinglePlu.MainPlu Is Nothing Then
                                    If rsArray.ContainsKey(objSinglePlu.MainPlu.LineKey) Then
                                        bInCriteria = True
                                    End If
                                End If

                            End If
                            If rsArray.ContainsKey(objSinglePlu.LinkedLineKey) Then
                                bInCriteria = True
                            End If
                        End If
                    End If

                    ' Only eItem lines are returned, so voucher headers and other line types that
                    ' passed the filters are still left out.
                    If bInCriteria = True Then
                        If objSinglePlu.LineType = cTransItem.eLineTypes.eItem Then
                            arrPLus.Add(objSinglePlu)
                        End If
                    End If
                End If
            End If
        Next
        GetKPPluArray = arrPLus
    End Function

    ''' <summary>
    ''' Builds one kitchen-video document for the QSR-model kitchen video from arrPLUItems. It
    ''' returns Nothing for a local send, a missing or empty array, or when no QSR kitchen video is
    ''' found. The lines it sends are changed in place: SentToKPKV is set, and zero QSR check,
    ''' course, item and parent numbers are filled in.
    ''' </summary>
    Private Shared Function MakeQSRDocument(ByRef objTransaction As cTransaction, ByVal objThisEcr As cECRRec _
                                       , ByVal iCovers As Integer, ByRef objCurrentClerk As cClerkRec _
                                       , ByVal szLocation As String, ByVal objSeatingAreaRec As cSeatingAreasRec _
                                       , ByVal bOnlyPrintKPQtyGreaterThan1 As Boolean _
                                       , ByVal bOnlyPrintKPCondimentQtyGreaterThan1 As Boolean _
                                       , ByVal rstKpKvOptions As cKPKVOptions _
                                       , ByVal bFinal As Boolean, ByRef arrPLUItems As ArrayList, ByVal lInterVal As Long, ByVal enumLocalOptions As cPrinting.eKPLocalSendOptions _
                                       , ByVal objSeatAreaKPMappingRec As cSeatingAreasPrinterAssignMentRec, ByVal iTicketType As Integer) As cKVDocument

        Dim objRet As cKVDocument
        objRet = Nothing


        If enumLocalOptions = cPrinting.eKPLocalSendOptions.eSendToKPSLocal Then
            Return objRet
        End If

        If arrPLUItems Is Nothing Then
            Return objRet
        ElseIf arrPLUItems.Count = 0 Then
            Return objRet
        End If

        Dim objTransItem As cTransItem


        Dim rsKV As cKitchenVideoRec
        ' GetKVForType returns the first enabled slot whose kitchen video is the QSR model, and
        ' that record's m_lKVNo becomes the document's KV number.
        rsKV = GetKVForType(cKitchenVideo.eNumKVModels.eKVQSR, objThisEcr)
        ' assign the template based on KV Type... not sure if this could change between tickets for the QSR screen

        If rsKV Is Nothing Then
            Return objRet
        End If

        Dim bWantToSend As Boolean = False


        Dim lCurrentQSRCourseNo As Integer
        Dim lCurrentQSRCheckNo As Integer

        lCurrentQSRCourseNo = 0
        lCurrentQSRCheckNo = 0

        Dim lCurrentQsrCourse As Long = 0

        ' curBusinessDate holds the current clock time and is used both as the document date and
        ' as every line's business date.
        Dim curBusinessDate As DateTime = DateTime.Now


        ' Scans every transaction line, not just arrPLUItems. The course number is the highest
        ' found, and the check number is the last non-zero one found. The next course is that
        ' highest plus 1: lines on courses 1, 2 and 2 give course 3, and a sale with no QSR
        ' numbers gives course 1 and check 0.
        For i As Integer = 0 To objTransaction.TransItems.Items.Count - 1
            objTransItem = DirectCast(objTransaction.TransItems.Item(i), cTransItem)
            If Not objTransItem Is Nothing Then
                If objTransItem.QSRCourseNo > lCurrentQSRCourseNo Then
                    lCurrentQSRCourseNo = objTransItem.QSRCourseNo
                End If
                If objTransItem.QSRCheckNo > 0 Then
                    lCurrentQSRCheckNo = objTransItem.QSRCheckNo
                End If
            End If
        Next
    
        lCurrentQSRCourseNo += 1
        ' Item numbers for newly numbered lines restart at 1 on every call and follow arrPLUItems
        ' order.
        Dim lLastQSRItemNumber As Integer = 0

        For i As Integer = 0 To arrPLUItems.Count - 1

            objTransItem = DirectCast(arrPLUItems.Item(i), cTransItem)

            If Not objTransItem Is Nothing Then
                bWantToSend = False
                If objTransItem.ItemHeld = False Then
                    Dim k As Integer
                    'First check that there no other check need make after Print KP
                    For k = 1 To 16
                        If DeviceEnabled(objThisEcr, cKPKVOptions.ePrinterRecType.eKV, k) = True Then
                            If TransTypeAllowed(objTransaction, cKPKVOptions.ePrinterRecType.eKV, k) = True Then
                                If objTransItem.WantKVSend(k) = True Then
                                    bWantToSend = True
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                End If

                If bWantToSend = True Then

                    ' The sent flag is written onto the transaction line itself, before the
                    ' document is even created.
                    objTransItem.SentToKPKV = True
                    If objRet Is Nothing Then
                        ' Create the object
                        Dim lKVDocumentID As Long = 0
                        ' The document is created on the first line to send, with KV slot 1
                        ' options and doc ID 0 so a new ID is drawn. Its start line sequence is 0,
                        ' since lCurrentQsrCourse is never changed. It has no delivery location,
                        ' DontMerge False, and the caller's ticket type.
                        CreateKVPrintDoc(objRet, rsKV.m_lKVNo, objThisEcr, lKVDocumentID, lCurrentQsrCourse, curBusinessDate, objCurrentClerk, objTransaction, bOnlyPrintKPQtyGreaterThan1 _
                                              , bOnlyPrintKPCondimentQtyGreaterThan1, szLocation, iCovers, objSeatingAreaRec, 1, rstKpKvOptions, String.Empty, False, iTicketType)
                        ' if for whatever reason the line has changed..
                        If objRet.SeatingArea = 0 Then
                            Dim objSeatingAreas As New cSeatingAreas
                            If objTransaction.SeatingArea > 0 Then
                                objRet.SeatingArea = objTransaction.SeatingArea
                            Else
                                objRet.SeatingArea = objThisEcr.DefaultSeatArea
                            End If
                            Dim objSeatingArea As cSeatingAreasRec
                            objSeatingArea = objSeatingAreas.FindCache(objRet.SeatingArea)
                            If Not objSeatingArea Is Nothing Then
                                objRet.SeatingAreaDesc = objSeatingArea.Description
                            End If
                        End If

                        objRet.RCount = objTransaction.RCount
                        objRet.QsrCourseNo = lCurrentQSRCourseNo

                        If lCurrentQSRCheckNo = 0 Then
                            ' Make a new check - new order
                            ' IF THIS IS THE FIRST TIME WE ARE CREATING THIS.. SET VARIABLE AS SUCH
                            ' then reserve from the control table yer next voucher number- which for KVQSR orders go to their asscoiated till as ther irst 2 digits then an incrementing number
                            ' once the new control number is reserved.. then create a sub check.....
                            Dim objControl As New cControl
                            objRet.NewQSRCheck = True
                            ' The check number is the next eNextKV control number with the till
                            ' number appended, padded to two digits. Example: NextNumber 57 on
                            ' till 3 gives "57" & "03", so check 5703. A value too large for
                            ' Integer makes the conversion throw, and the check number falls back
                            ' to 0.
                            Dim lCurrentControlNo As String = CStr(objControl.NextNumber(cControl.ControlTypes.eNextKV)) & objThisEcr.EcrNo.ToString.PadLeft(2, "0"c)
                            Try
                                lCurrentQSRCheckNo = CInt(CLng(lCurrentControlNo))
                            Catch ex As Exception
                                lCurrentQSRCheckNo = 0
                            End Try
                        Else
                            ' KV counter creating another sub check due to a voucher error - they keep adding to the original order.. THIS IS NOT SUPPOSED TO HAPPEN!. 
                            ' force a new camera. and cross fingers 
                            objRet.NewQSRCheck = False
                        End If
                        ' The check number is stored on the document once, when the document is
                        ' created.
                        objRet.QSRCheckNo = lCurrentQSRCheckNo
                    End If

                    ' Numbers already on a line are kept, and only zero check, course and item
                    ' numbers are assigned, so a line sent again keeps its first values.
                    If objTransItem.QSRCheckNo = 0 Then
                        objTransItem.QSRCheckNo = lCurrentQSRCheckNo
                    ElseIf objTransItem.ErrorCorrected = True Then
                        'do nothing
                    End If

                    'Take same number as initially no increment
                    If objTransItem.QSRCourseNo = 0 Then
                        objTransItem.QSRCourseNo = lCurrentQSRCourseNo
                    ElseIf objTransItem.ErrorCorrected = True Then
                        'do nothing
                    End If

                    ' RUN SOME VALIDATION

                    If objTransItem.QSRItemNumber = 0 Then
                        ' THIS IS A NEW ITEM BEING SOLD - NOT A VOICD...
                        lLastQSRItemNumber = lLastQSRItemNumber + 1
                        objTransItem.QSRItemNumber = lLastQSRItemNumber
                    ElseIf objTransItem.ErrorCorrected = True Then
                        'do nothing
                    End If

                    ' validate the parent..
                    ' IF MY OBJECT HAS A MAIN PLU or one has been deferred.. 
                    Dim lItemNumber As Integer = 0

                    ' a bit more grunt here..

                    If Not objTransItem.MainPlu Is Nothing Then

                        ' Walks the MainPlu links up to the top line and takes its QSRItemNumber
                        ' as the parent number. Example: condiment C under B under A, where A is
                        ' item 4, gives 4. After 50 hops the walk stops with lItemNumber still 0,
                        ' and Thread.Sleep(0) yields the thread on each hop.
                        Dim objSingleItem As cTransItem = objTransItem.MainPlu
                        Dim iSingleCount As Integer = 0

                        Do
                            Dim objNextMainPlu As cTransItem = objSingleItem.MainPlu
                            If Not objNextMainPlu Is Nothing Then
                                Thread.Sleep(0)
                                objSingleItem = objNextMainPlu
                                iSingleCount += 1
                            Else
                                lItemNumber = objSingleItem.QSRItemNumber
                                Exit Do
                            End If
                            If iSingleCount >= 50 Then ' error check
                                Exit Do
                            End If
                        Loop
                    End If

                    ' A linked modifier replaces the chain result. The parent number becomes the
                    ' main modifier item's MainPlu number when it has one, else the item's own
                    ' number, looking only one level up.
                    If objTransItem.LinkedPluModGUID.Length > 0 Then
                        Dim objLinkedItem As cTransItem = objTransaction.GetMainPluModItem(objTransItem.LinkedPluModGUID)
                        If Not objLinkedItem Is Nothing Then
                            If Not objLinkedItem.MainPlu Is Nothing Then
                                lItemNumber = objLinkedItem.MainPlu.QSRItemNumber
                            Else
                                lItemNumber = objLinkedItem.QSRItemNumber
                            End If
                        End If
                    End If


                    ' GET THE ITEM NUMBER...

                    If lItemNumber <> 0 Then
                        ' The parent number is written only when one was found and the line has
                        ' none yet.
                        If objTransItem.QSRParentItemNumber <> 0 Then
                            If objTransItem.ErrorCorrected = False Then
                            End If
                        Else
                            objTransItem.QSRParentItemNumber = lItemNumber
                        End If
                    End If

                    ' Each sent line is appended with its QSR numbers as they now stand, and
                    ' QSRCourseNo fills two argument positions.
                    objRet.AddQSRLine(objTransItem.LineKey, objTransItem.Offset, objTransItem.KPDescription, objTransItem.KPSendQty, objTransItem.TotalValue, objTransItem.SoldAsCondiment _
                                                            , objTransItem.ErrorCorrected, objTransItem.PrinterGroup, cKVDocument.cKVLine2.eNumKV2LineType.eJournalLine, objTransItem.ModifierNo _
                                                            , objTransItem.PriceLevel, objTransItem.PluWeight, objTransItem.DateTimeSold, objTransItem.CookingTimeMins _
                                                            , objTransItem.SeatNo, curBusinessDate, objTransItem.PluModGUID, objTransItem.LinkedPluModGUID, objTransItem.QSRCourseNo _
                                                            , objTransItem.SalesGroup, objTransItem.MajorGroup, objTransItem.QSRItemNumber, objTransItem.QSRParentItemNumber, objTransItem.QSRCourseNo, objTransItem.QSRCheckNo _
                                                            , objTransItem.QSRItemType, objTransItem.ItemPrice, objTransItem.CorrectedStatus)
                End If
            End If

        Next
        ' Nothing is returned when no line in the array wanted a KV send, even though a QSR
        ' kitchen video exists.
        Return objRet

    End Function
    ''' <summary>
    ''' Slots are checked in order 1 to 16, so the lowest enabled slot wins when several map to the
    ''' requested model. GetKVNo is called without a seating-area mapping. Returns Nothing when no
    ''' enabled slot maps to a cached record of that model.
    ''' </summary>
    Private Shared Function GetKVForType(ByVal eType As cKitchenVideo.eNumKVModels, ByVal objThisEcr As cECRRec) As cKitchenVideoRec
        Dim objKVs As New cKitchenVideo
        Dim lKV As Long
        Dim rstKV As cKitchenVideoRec

        For iKP As Integer = 1 To 16
            If DeviceEnabled(objThisEcr, cKPKVOptions.ePrinterRecType.eKV, iKP) = True Then
                lKV = GetKVNo(iKP, objThisEcr, Nothing)

                rstKV = objKVs.FindCache(lKV)
                If Not rstKV Is Nothing Then
                    If rstKV.m_eModelNo = eType Then
                        Return rstKV
                    End If
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' For one transaction line, marks each slot 1 to 16 that is enabled for this till, allows this
    ''' track type, is flagged on the line and maps to a KV number of 1 or more. The three arrays
    ''' are indexed by slot, so each needs an upper bound of at least 16. Slots without a hit are
    ''' left unchanged rather than cleared.
    ''' </summary>
    Private Shared Sub MakeArrays(ByVal rstKpKvOptions As cKPKVOptions, ByVal objSeatAreaKPMappingRec As cSeatingAreasPrinterAssignMentRec, ByVal objTransaction As cTransaction, ByVal objTransLine As cTransItem, ByVal objThisEcr As cECRRec, ByRef arrSendToKV() As Boolean, ByRef arrKVNos() As Integer, ByRef arrIgnorePriority() As Boolean)

        ' mark off the kp no assigned. the first time we have a hit.. 
        Dim iKv As Integer

        For iKv = 1 To 16

            If DeviceEnabled(objThisEcr, cKPKVOptions.ePrinterRecType.eKV, iKv) = True Then
                If TransTypeAllowed(objTransaction, cKPKVOptions.ePrinterRecType.eKV, iKv) = True Then
                    If objTransLine.WantKVSend(iKv) = True Then
                        ' The KV number honours the seating-area mapping record, and a result
                        ' below 1 leaves the slot unmarked.
                        Dim lKVNo As Integer = GetKVNo(iKv, objThisEcr, objSeatAreaKPMappingRec)
                        If lKVNo >= 1 Then
                            Dim objKpKVRec As cKPKVOptions.cKPKVOptionsRec
                            ' Options are looked up by slot number, not by KV number, and
                            ' rstKpKvOptions is used without a Nothing check, so it must be
                            ' passed. A slot with no options record does not ignore priority.
                            objKpKVRec = rstKpKvOptions.FindCache(cKPKVOptions.ePrinterRecType.eKV, iKv)

                            arrSendToKV(iKv) = True
                            arrKVNos(iKv) = lKVNo

                            If Not objKpKVRec Is Nothing Then
                                arrIgnorePriority(iKv) = objKpKVRec.GetFlag(cKPKVOptions.cKPKVOptionsRec.eFlags1.eSendIgnorePriority)
                            Else
                                arrIgnorePriority(iKv) = False
                            End If
                        End If
                    End If
                End If
            End If
        Next


    End Sub



End Class
