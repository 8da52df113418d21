' Handles the engine's waiting-list, nutrition, stock-count, Stocknet, gift-card-reason and
' stock-countdown functions, plus the flags that mark keyboards for rebuilding. Most key functions
' return a KEYRETURN_STRUCT whose text, return code and bResetFunctionBarPage tell the caller what
' to show. Stock countdowns are cleared in a fixed order: ClearStockCountDowns moves to the base
' form's thread, loads every PluStock row, then calls ResetCountdownForType for each.
' ResetCountdownForType clears the stored level, sends the cleared state to other terminals by
' bridge tracking or a UDP job, and zeroes the matching buttons. NutritionInfo_Function leaves a
' PLU-select mode in the shared m_objPluSelectMode until it is pressed again.
#Region "Imports"
Imports CustomControl
Imports CustomControl.RoundedListview
Imports EposDatabase
Imports EposComms
Imports EposComms.cTCPClient2.cPrintDocument
Imports EposComms.cTCPClient2
Imports EposDatabase.cStockItems
Imports EposDatabase.cFunctionsRec.FunctionFlags
Imports Microsoft.Win32
Imports EposDatabase.cPluStockQtyBalance.cEngine.cBalanceRec
Imports EposWebComms
Imports EposDatabase.cFinalRecords
Imports BiometricsV2
Imports PosLink.EngineEnums

#End Region

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Variables"

#End Region

#Region "Functions"

    ''' <summary>
    ''' Opens the full-screen waiting list for one seating area. A seating area in the function
    ''' flags is used as it stands, so flag area 3 opens area 3 with no dialog. A value below 1
    ''' makes the operator pick from the areas ordered by AreaNo. Cancelling leaves the area at 0,
    ''' so no form is built.
    ''' </summary>
    Private Function ViewWaitingList_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, _
                                                  ByVal objRec As cFunctionsRec, ByVal bFromMacro As Boolean, _
                                                  ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearform As frmRearScreen, _
                                                  ByRef objCurrentClerk As cClerkRec) As KEYRETURN_STRUCT

        ' The struct starts at its default value. Both text fields are then set to empty so
        ' callers never get Nothing text from this function.
        Dim objReturn As KEYRETURN_STRUCT = Nothing
        objReturn.szText = String.Empty
        objReturn.szJournalText = String.Empty

        Dim objFlags As New FunctionFlags.cWaitingList(objRec)

        Dim lSelectedSeatingArea As Long = objFlags.m_lSeatingArea

        ' Zero and negative flag values both mean that no area is configured, and either one
        ' brings up the selection dialog.
        If lSelectedSeatingArea < 1 Then

            Dim objListSelection As New frmListSelection
            Dim listrs As New cSeatingAreas
            objListSelection.Title = cUsrTxt.Txt("Select Seating Area")

            listrs.OrderBy = "AreaNo"
            ' When Find returns False, no items are added, but the dialog below is still shown.
            If listrs.Find(String.Empty, False) Then

                Do Until listrs.EOF()
                    ' Areas with a seating-area restriction entry for this terminal's location are left
                    ' out of the list.
                    If m_rstLocationRestrict.FindCache(gblOptions.cThisECR.EcrLocation, cLocationsRestrict.eRestrictType.raSeatingAreas, CLng(listrs.Fields("AreaNo"))) Is Nothing Then
                        Dim objListItem As New RoundedListViewItem
                        ' ItemData carries the area number. Column 1 shows the same number and
                        ' column 2 shows the area description.
                        objListItem.ItemData = listrs.LongValue("AreaNo")
                        objListItem.SetItem(1, 1, listrs.LongValue("AreaNo"))
                        objListItem.SetItem(2, 1, listrs.StringValue("Description"))
                        objListSelection.AddItem(objListItem)
                    End If
                    listrs.MoveNext()
                Loop

            End If
            ' The recordset is closed before the modal dialog opens, so it is not held open while
            ' the operator chooses.
            listrs.Close()

            objListSelection.SetDisplayType(3, False, 2, 0)
            objListSelection.ShowDialog(m_ObjBaseForm)

            If objListSelection.DialogResult = System.Windows.Forms.DialogResult.OK Then
                lSelectedSeatingArea = CLng(objListSelection.SelectedItem())
            Else
                ' On cancel the function bar page is kept and the area is set to 0, which the
                ' check below treats as nothing chosen.
                objReturn.bResetFunctionBarPage = False
                lSelectedSeatingArea = 0
            End If

            objListSelection.Dispose()
            objListSelection = Nothing

        End If

        ' Only a positive area number reaches the form. The Long is narrowed with CInt for the
        ' frmWaitingList constructor, which also takes the clerk and the page type from the flags.
        If lSelectedSeatingArea > 0 Then
            ConstructFullScreenForm(objReturn, EngineEnums.eContainterForm.eShowWaitingList, New frmWaitingList(objCurrentClerk, CInt(lSelectedSeatingArea), objFlags.m_ePageType), objTrans)
        End If

        Return objReturn

    End Function

    ''' <summary>
    ''' Clears one PLU's stock countdown of one type. Nothing else happens unless ClearStockLevels
    ''' succeeds. The cached record, or a default disabled one, is stamped with the current time.
    ''' The cleared state is then sent to other terminals, and the stock display for this PLU and
    ''' type is zeroed and disabled on each keyboard that exists.
    ''' </summary>
    Public Sub ResetCountdownForType(ByVal lOffset As Long, ByVal eType As cPluStockRec.eNumCountDownType, ByVal bUnattended As Boolean, ByVal objThisEcr As cECRRec)

        Dim rsStock As New cPluStock

        If rsStock.ClearStockLevels(lOffset, eType) Then

            'Now Clear stock buttons with counters via PluID AND Type
            Dim objQtyDetails As CustomControl.KeyboardControl.cStockQty

            Dim objStockRec As cPluStockRec = rsStock.FindCache(eType, lOffset)
            If objStockRec Is Nothing Then
                objStockRec = New cPluStockRec
                objStockRec.m_lOffset = lOffset
                objStockRec.m_bEnablePluCountdown = False
                objStockRec.m_bPhohibitSaleBelowZero = False
                objStockRec.PluCountDownQty = 0
                objStockRec.m_eType = eType
            End If
            ' The record is stamped with the current time before sending. In the UDP path the
            ' LastUpdatedDate parts go out as separate day, month, year, hour, minute and second
            ' fields.
            objStockRec.SetDate(DateTime.Now)


            ' With the bridge option on, only eStandard countdowns are sent to other terminals.
            ' Other types are cleared only in the local database and on the buttons.
            If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eUseBridgePos) Then

                If (eType = cPluStockRec.eNumCountDownType.eStandard) Then
                    ' A new tracking connection is made for each reset and disconnected straight
                    ' after its single call.
                    Dim tracking As New cTracking()

                    Dim setStockQtys As New cTCPClient2.cSetAdvancedPLUStockQtyData()
                    setStockQtys.AddItem(cSetAdvancedPLUStockQtyData.ePLUItemType.ePlu, Date.Now, lOffset, 0, 0, cPluStockBuffer.BufferForPlu(lOffset))
                    tracking.SetAdvancedPLUStockQty(setStockQtys, Nothing, objThisEcr, bUnattended, gblOptions.szAppPath)
                    tracking.Disconnect()
                End If

            Else

                ' The command carries the PLU offset, the record's countdown flags, its quantity
                ' and its type. In the non-bridge path every countdown type is sent.
                Dim szCommand As String = cUDPSender.FormatSetPLUStockData(EngineEnums.EnumPluSelectMode.SetPluStockQty, _
                                                                           lOffset, 0, objStockRec.m_bEnablePluCountdown, _
                                                                           objStockRec.m_bPhohibitSaleBelowZero, _
                                                                           objStockRec.PluCountDownQty, objStockRec.m_eType, _
                                                                           objStockRec.LastUpdatedDate.Day, _
                                                                           objStockRec.LastUpdatedDate.Month, _
                                                                           objStockRec.LastUpdatedDate.Year, _
                                                                           objStockRec.LastUpdatedDate.Hour, _
                                                                           objStockRec.LastUpdatedDate.Minute, _
                                                                           objStockRec.LastUpdatedDate.Second, True, , , , 0, Nothing, 0)

                ' Whether the job is queued follows the eQueueFunctionsForIR global option. The
                ' job is logged under eSetStockCountData.
                RunUDPJob(gblOptions.szAppPath, cUDPSender.eIRCJobTypes.eSetCountDownStockQty, szCommand, objThisEcr, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eQueueFunctionsForIR), True, , cLog.eLogType.eSetStockCountData)

            End If

            ' The same PLU and type can appear on the main keyboard, the function bar and the
            ' quick service keyboard. Each one is checked separately and skipped when it does not
            ' exist or holds no stock record for this PLU.
            If m_objMainKeyboard IsNot Nothing Then

                objQtyDetails = m_objMainKeyboard.GetStockRec(lOffset, , eType)
                If objQtyDetails IsNot Nothing Then
                    objQtyDetails.m_dQty = 0
                    objQtyDetails.m_bEnabled = False
                End If

            End If

            If m_objFunctionBar IsNot Nothing Then

                objQtyDetails = m_objFunctionBar.GetStockRec(lOffset, , eType)
                If objQtyDetails IsNot Nothing Then
                    objQtyDetails.m_dQty = 0
                    objQtyDetails.m_bEnabled = False
                End If

            End If

            If m_ObjQuickServiceKeyboard IsNot Nothing Then

                objQtyDetails = m_ObjQuickServiceKeyboard.GetStockRec(lOffset, , eType)
                If objQtyDetails IsNot Nothing Then
                    objQtyDetails.m_dQty = 0
                    objQtyDetails.m_bEnabled = False
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Toggles nutrition-info PLU-select mode. If the mode is already active, Reset ends it.
    ''' Otherwise the operator is prompted to press a PLU, and the mode, its flags and the calling
    ''' keyboard are stored in m_objPluSelectMode. The returned struct only has empty text in both
    ''' paths.
    ''' </summary>
    Private Function NutritionInfo_Function(ByRef objJournal As CustomJournal, ByRef objTrans As cTransaction, _
                                            ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                            ByVal objFromKeyboard As KeyboardControl) As KEYRETURN_STRUCT


        Dim objReturn As KEYRETURN_STRUCT = Nothing
        objReturn.szJournalText = String.Empty
        objReturn.szText = String.Empty

        If m_objPluSelectMode.m_eMode = EngineEnums.EnumPluSelectMode.NutritionInfo Then
            m_objPluSelectMode.Reset(objJournal)
        Else
            SetJournalMessage(objJournal, cUsrTxt.Txt("Press PLU For Nutrition"), False)
            m_objPluSelectMode.m_eMode = EngineEnums.EnumPluSelectMode.NutritionInfo
            m_objPluSelectMode.m_objFlags = New FunctionFlags.cNutritionInfo(objRec)
            m_objPluSelectMode.m_objFromKeyboard = objFromKeyboard
            If m_objPluSelectMode.m_objFromKeyboard IsNot Nothing Then
                ' The keyboard that started the mode is told to ignore setting a sticky key while
                ' the mode is active.
                m_objPluSelectMode.m_objFromKeyboard.IgnoreSetStickeyKey = True
            End If
        End If

        Return objReturn

    End Function

    ''' <summary>
    ''' Prints a stock count sheet on this terminal's receipt printer. The flags must give both a
    ''' category and a level, or an error text is returned. Sub-categories for the category come
    ''' from the web service. Then, for each returned category, the products at the flag's level are
    ''' fetched and printed under their sub-category headers, each item followed by a blank line and
    ''' a dash line. Errors set the return text but do not stop printing of lines already collected.
    ''' </summary>
    Private Function PrintStockCount_Function(ByVal objRec As cFunctionsRec, _
                                         ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT

        Dim objReturn As KEYRETURN_STRUCT = Nothing

        ' This is created before the category and level checks. It is disposed after the fetches,
        ' or near the end of the method when a check fails first. Setting it to Nothing after the
        ' first dispose keeps the second check from disposing it again.
        Dim objImportRequests As New cEPOSFileImportRequests(cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.cThisECR, gblOptions.szAppPath, gblOptions.szVersionString, gblOptions.objProxyDetails)
        Dim objPrintStockCounts As New FunctionFlags.cPrintStockCount(objRec)

        Dim reSubCats As cEPOSFileImportRequests.CategoryResult = Nothing
        Dim reProducts As cEPOSFileImportRequests.StockItemResult = Nothing
        Dim rec As cEPOSFileImportRequests.StockItemResultRec
        ' Reset for each sub-category, so only that sub-category's first matching product prints
        ' its header.
        Dim bFirstAfterSubCat As Boolean = True
        ' Set to False after the first centred category header and not set back again in this
        ' method.
        Dim bFirstRecord As Boolean = True
        Dim objDocument As cPrintDocument
        Dim objLine As cPrintDocLine
        ' Once any sub-category header has printed, each later header is preceded by a partial cut
        ' line. The first section gets no cut.
        Dim bshowSubCat As Boolean

        If objPrintStockCounts.m_lCategory > 0 Then

            If objPrintStockCounts.m_lLevelNum > 0 Then

                objDocument = New cPrintDocument()
                bshowSubCat = False
                objDocument.PrinterNo = gblOptions.cThisECR.ReceiptPrinter
                objDocument.DocDesc = "Print Stock Count"
                objDocument.SendLogo = False

                reSubCats = objImportRequests.GetSubCats(objPrintStockCounts.m_lCategory)

                If reSubCats IsNot Nothing Then

                    If Not reSubCats.IsError Then

                        If reSubCats.Category IsNot Nothing Then

                            For Each cat In reSubCats.Category

                                If cat IsNot Nothing Then
                                    If cat.SubCats IsNot Nothing Then

                                        ' Used as a set of sub-category numbers already in
                                        ' cat.SubCats, so that products can be checked against it
                                        ' by key.
                                        Dim cats As New Hashtable

                                        For Each subCat In cat.SubCats
                                            If cats.ContainsKey(subCat.SubCat) = False Then
                                                cats.Add(subCat.SubCat, subCat.SubCat)
                                            End If
                                        Next

                                        reProducts = objImportRequests.GetProducts(0, cat.Category, objPrintStockCounts.m_lLevelNum, 0)

                                        If reProducts IsNot Nothing Then

                                            If Not reProducts.IsError Then

                                                If reProducts.Records IsNot Nothing Then

                                                    ' A product whose sub-category is not listed gets a
                                                    ' generated entry. For example, with sub-categories
                                                    ' 1 and 2 listed and products in 1, 2 and 5, an
                                                    ' entry "Sub Cat 5" is added at the end, so the
                                                    ' products in 5 are printed last rather than
                                                    ' dropped.
                                                    For Each rec In reProducts.Records
                                                        If cats.ContainsKey(rec.SubCat) = False Then
                                                            Dim SubCatItem As New cEPOSFileImportRequests.SubCatItem
                                                            SubCatItem.SubCat = rec.SubCat
                                                            SubCatItem.Description = "Sub Cat " & rec.SubCat
                                                            cat.SubCats.Add(SubCatItem)
                                                            cats.Add(rec.SubCat, rec.SubCat)
                                                        End If
                                                    Next

                                                    ' Every sub-category scans the full product list.
                                                    ' Sections follow the order of cat.SubCats, and
                                                    ' products within a section keep the order the
                                                    ' service returned. A sub-category with no products
                                                    ' prints nothing, not even its header.
                                                    For Each subCat In cat.SubCats
                                                        bFirstAfterSubCat = True
                                                        For Each rec In reProducts.Records
                                                            If rec.SubCat = subCat.SubCat Then

                                                                If bFirstRecord = True Then
                                                                    objLine = New cPrintDocLine
                                                                    objLine.AddHeader(cat.Description, True, True, True, cPrintDocLine.enumJustify.eCentre)
                                                                    objDocument.AddLine = objLine
                                                                    bFirstRecord = False
                                                                End If

                                                                If bFirstAfterSubCat = True Then

                                                                    If bshowSubCat = True Then
                                                                        objLine = New cPrintDocLine
                                                                        objLine.PartialCutLine()
                                                                        objDocument.AddLine = objLine
                                                                    End If

                                                                    objLine = New cPrintDocLine
                                                                    objLine.AddHeader(subCat.Description, True, True, True, cPrintDocLine.enumJustify.eLeft)
                                                                    objDocument.AddLine = objLine
                                                                    bFirstAfterSubCat = False
                                                                    bshowSubCat = True
                                                                End If

                                                                objLine = New cPrintDocLine
                                                                objLine.AddStockItem(rec.Description, rec.SKUnit)
                                                                objDocument.AddLine = objLine
                                                                objDocument.AddBlankLine()

                                                                objLine = New cPrintDocLine
                                                                objLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eNone)
                                                                objDocument.AddLine = objLine

                                                            End If
                                                        Next


                                                    Next

                                                Else

                                                    ' The category loop goes on after this error. A
                                                    ' later error replaces this text, and a later
                                                    ' success leaves it in place.
                                                    objReturn.bResetFunctionBarPage = False
                                                    objReturn.szText = cUsrTxt.Txt("No Records To Print")
                                                    objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError

                                                End If

                                            Else

                                                objReturn.bResetFunctionBarPage = False
                                                objReturn.szText = reProducts.ErrorMessage
                                                objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError

                                            End If

                                        Else

                                            objReturn.bResetFunctionBarPage = False
                                            ' A Nothing result is reported with the request
                                            ' object's last exception text instead of a service
                                            ' error message.
                                            objReturn.szText = objImportRequests.LastException
                                            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError

                                        End If

                                    End If
                                End If

                            Next

                        End If

                    Else

                        objReturn.bResetFunctionBarPage = False
                        objReturn.szText = reSubCats.ErrorMessage
                        objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError

                    End If

                Else

                    objReturn.bResetFunctionBarPage = False
                    objReturn.szText = objImportRequests.LastException
                    objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError

                End If

                objImportRequests.Dispose()
                objImportRequests = Nothing


                ' The document prints whenever it holds lines, even if the return struct carries
                ' an error from another category.
                If objDocument.Lines > 0 Then
                    objDocument.Print(gblOptions.szAppPath, gblOptions.cThisECR)
                End If

            Else

                ' These two validation errors leave bResetFunctionBarPage at its default, unlike
                ' the service errors above.
                objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
                objReturn.szText = cUsrTxt.Txt("No Level Set In Function")

            End If

        Else

            objReturn.iRetCode = EngineEnums.eNumRetCode.ResultError
            objReturn.szText = cUsrTxt.Txt("No Category Set In Function")

        End If

        If objImportRequests IsNot Nothing Then
            objImportRequests.Dispose()
            objImportRequests = Nothing
        End If

        Return objReturn

    End Function


    ''' <summary>
    ''' Opens the Stocknet dialog in send mode once a company code and a location code are both set.
    ''' If both are empty, the location message is the one shown because it is checked second. On
    ''' success the default, empty struct is returned after the dialog closes.
    ''' </summary>
    Private Function SendProgramToStocknet_Function(ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT

        Dim objReturn As KEYRETURN_STRUCT
        Dim objError As KEYRETURN_STRUCT = Nothing

        Dim szErrorText As String = String.Empty

        If cGlobalOptions.GetOption.CompanyCode.Length = 0 Then
            szErrorText = cUsrTxt.Txt("No Company Code Setup")
        End If

        If cGlobalOptions.GetOption.LocationCode.Length = 0 Then
            szErrorText = cUsrTxt.Txt("No Location Code Setup")
        End If

        If szErrorText.Length > 0 Then

            objError.bResetFunctionBarPage = False
            objError.iRetCode = EngineEnums.eNumRetCode.ResultError
            objError.szText = szErrorText

            objReturn = objError

        Else

            ' The dialog closes itself after the configured dialog timeout. It is disposed as soon
            ' as ShowDialog returns.
            Dim frmSend As New frmSendToStockNet(-1, True, Nothing, frmSendToStockNet.eNumMode.eSend)
            frmSend.InitList()
            frmSend.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
            frmSend.ShowDialog(m_ObjBaseForm)
            frmSend.Dispose()

            objReturn = objError

        End If

        Return objReturn

    End Function

    ''' <summary>
    ''' Same checks and flow as the send function, but the dialog opens in eGet mode.
    ''' </summary>
    Private Function GetProgramFromStocknet_Function(ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT

        Dim objReturn As KEYRETURN_STRUCT
        Dim objError As KEYRETURN_STRUCT = Nothing

        Dim szErrorText As String = String.Empty

        If cGlobalOptions.GetOption.CompanyCode.Length = 0 Then
            szErrorText = cUsrTxt.Txt("No Company Code Setup")
        End If

        If cGlobalOptions.GetOption.LocationCode.Length = 0 Then
            szErrorText = cUsrTxt.Txt("No Location Code Setup")
        End If

        If szErrorText.Length > 0 Then

            objError.bResetFunctionBarPage = False
            objError.iRetCode = EngineEnums.eNumRetCode.ResultError
            objError.szText = szErrorText

            objReturn = objError

        Else

            Dim frmSend As New frmSendToStockNet(-1, True, Nothing, frmSendToStockNet.eNumMode.eGet)
            frmSend.InitList()
            frmSend.AutoCloseTimeOut = cGlobalOptions.GetOption.DialogTimeoutSeconds
            frmSend.ShowDialog(m_ObjBaseForm)
            frmSend.Dispose()

            objReturn = objError

        End If

        Return objReturn

    End Function


    ''' <summary>
    ''' Returns the chosen gift card issue reason, or 0 when there is none. Reason codes are fetched
    ''' only when legacy point redemption is off. The chosen code goes through CLng, so code "12"
    ''' returns 12. bAbort is only ever set to True, on cancel, so callers must start it as False.
    ''' </summary>
    Private Function GetGiftCardReason(ByRef bAbort As Boolean) As Long

        Dim lReason As Long = 0

        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.eLegacyRedeemPoints) = False Then

            Dim objPosLinkLoyaltyRequests As New cPosLinkLoyaltyRequests(gblOptions.cThisECR, gblOptions.szAppPath, _
                                                                            cGlobalOptions.GetOption.CompanyCode, cGlobalOptions.GetOption.LocationCode, _
                                                                            cGlobalOptions.GetOption.WebServiceUserName, cGlobalOptions.GetOption.WebServicePassword, gblOptions.objLicenceInfo, _
                                                                            gblOptions.szVersionString, gblOptions.objProxyDetails)

            Dim result As SoapApis.Loyalty.GetCodesResult = objPosLinkLoyaltyRequests.GetCodes("GIFTCARD")
            ' The loyalty request object is disposed right after the fetch, before any dialog is
            ' shown.
            objPosLinkLoyaltyRequests.Dispose()

            If result IsNot Nothing Then
                If (result.m_eErrorCode = SoapApis.Loyalty.eNumErrorStatus.NoError) Then
                    If result.m_arrCodes IsNot Nothing Then

                        Dim objCodeRec As SoapApis.Loyalty.CodesRec
                        Dim objListSelection As New frmListSelection
                        Dim objListItem As RoundedListViewItem
                        ' The gift card description from the global options is inserted at the #1
                        ' placeholder in the title.
                        objListSelection.Title = cUsrTxt.Txt("Select #1 Issue Reason", (New String() {cGlobalOptions.GetOption.GiftCardDescription}))

                        Dim lAddCount As Integer = 0
                        For Each objCodeRec In result.m_arrCodes

                            ' Entries that are Nothing or have no code are skipped and not
                            ' counted, so lAddCount counts only items actually listed.
                            If (objCodeRec IsNot Nothing) AndAlso (objCodeRec.m_szCode IsNot Nothing) Then

                                objListItem = New RoundedListViewItem
                                objListItem.SetItem(1, 1, objCodeRec.m_szCode)
                                objListItem.SetItem(2, 1, objCodeRec.m_szTranslation)
                                objListItem.ItemData = objCodeRec.m_szCode
                                objListSelection.AddItem(objListItem)
                                lAddCount = lAddCount + 1

                            End If

                        Next

                        ' With no usable codes, no dialog is shown, the reason stays 0 and bAbort
                        ' is not touched.
                        If lAddCount > 0 Then

                            objListSelection.ShowDialog(m_ObjBaseForm)

                            If objListSelection.DialogResult = Windows.Forms.DialogResult.OK Then

                                If objListSelection.SelectedItem() IsNot Nothing Then

                                    lReason = CLng(objListSelection.SelectedItem())

                                Else

                                    ' OK with no selected item gives reason 0 without setting
                                    ' bAbort.
                                    lReason = 0

                                End If

                            Else

                                bAbort = True

                            End If

                        End If

                        ' The list form is disposed whether or not it was shown.
                        objListSelection.Dispose()
                        objListSelection = Nothing

                    End If

                End If

            End If

        End If

        Return lReason

    End Function

#End Region


    ''' <summary>
    ''' Clears every PLU stock countdown (here and on the other terminals), on the base form's
    ''' thread. bEOD marks the end of day's clear in the log.
    ''' </summary>
    Private Function ClearStockCountDowns(ByVal bEOD As Boolean) As KEYRETURN_STRUCT
        ' The default result is ResultOK. A call marshalled to the base form's thread replaces it
        ' with that call's result.
        Dim objReturn As New KEYRETURN_STRUCT
        objReturn.iRetCode = eNumRetCode.ResultOK
        objReturn.szText = String.Empty

        ' When called off the base form's thread, the method re-runs itself through Invoke, and
        ' there InvokeRequired is false. If Invoke throws, the exception goes to DoAssert and the
        ' ResultOK struct above is returned.
        If m_ObjBaseForm IsNot Nothing AndAlso InvokeRequired Then
            Try
                objReturn = CType(m_ObjBaseForm.Invoke(New DelegateClearStockCountDowns(AddressOf ClearStockCountDowns), New Object() {bEOD}), KEYRETURN_STRUCT)
            Catch ex As Exception
                DoAssert(ex)
            End Try
            Return objReturn
        End If

        cLog.Log(gblOptions.szAppPath, cLog.eLogType.eSTOCK, "ClearStockCountDowns EOD: " & bEOD)
        ' Every row is read into the list and the recordset is closed before any reset runs.
        ' Resets then run in PluNo and then CountDownType order.
        Dim arrStock As New ArrayList
        Dim objPluStock As New cPluStock
        If objPluStock.Open("Select * From PluStock Order By PluNo,CountDownType") Then
            While objPluStock.EOF = False
                Dim objPluStockRec As New cPluStockRec
                objPluStockRec.InitFromDatabase(objPluStock)
                arrStock.Add(objPluStockRec)
                objPluStock.MoveNext()
            End While
        End If
        objPluStock.Close()

        For Each objPluStockRec As cPluStockRec In arrStock
            ' Each reset runs as unattended and targets this terminal's own ECR record.
            ResetCountdownForType(objPluStockRec.m_lOffset, objPluStockRec.m_eType, True, gblOptions.cThisECR)
        Next
        Return objReturn
    End Function

    ''' <summary>
    ''' Marks the keyboards, function bar or table plan to be rebuilt when a table they are built
    ''' from has been read again. With a transaction the keyboards shown are rebuilt now.
    ''' </summary>
    Public Sub CheckForReinits(ByVal objRecordset As cRecordset, ByRef objTrans As cTransaction, ByRef objCurrentClerk As cClerkRec)
        ' The flags are only ever set to True here, never cleared. Calling with a recordset of
        ' another type changes nothing, though the keyboards can still be refreshed.
        If objRecordset Is Nothing Then Exit Sub

        ' cFunctions appears in both tests, so a functions table sets both the keyboard and the
        ' function bar flags.
        If TypeOf objRecordset Is cKeyboardDet OrElse TypeOf objRecordset Is cKeyboardHead OrElse TypeOf objRecordset Is cQuickServiceKeyboardDet OrElse
           TypeOf objRecordset Is cMainMenuKeybDet OrElse TypeOf objRecordset Is cPaymentKeybDet OrElse TypeOf objRecordset Is cProgramKeybDet OrElse
           TypeOf objRecordset Is cReportsKeybDet OrElse TypeOf objRecordset Is cPlu OrElse TypeOf objRecordset Is cFunctions Then
            ReInitKeybaord = True
        End If
        If TypeOf objRecordset Is cFunctionBarDet OrElse TypeOf objRecordset Is cFunctions Then ReInitFunctionBar = True
        If TypeOf objRecordset Is cTablePlanDet OrElse TypeOf objRecordset Is cTablePlanHead Then ReInitTablePan = True

        ' The transaction only decides whether the keyboards are refreshed now. Without one the
        ' flags stay set for later.
        If objTrans IsNot Nothing Then RefreshKeyboards(m_ObjJournal, objTrans)
    End Sub
End Class
