Option Explicit On
Imports EposDatabase
Imports EposComms
Imports EposWebComms.cWebRequest
Imports SoapApis.Loyalty

Partial Public Class cPrinting

#Region "Wastage"
    Public Shared Sub PrintWastageBook(ByVal objPrintDoc As cPrintDocument, _
                                    ByVal arrWastageRecs As ArrayList, _
                                    ByVal objThisEcr As EposDatabase.cECRRec, _
                                    ByVal dtBusDate As Date, _
                                    ByVal lWastageNo As Long, _
                                    ByVal objClerkRec As EposDatabase.cClerkRec)
        Dim thisLine As cPrintDocLine
        If Not objPrintDoc Is Nothing AndAlso Not arrWastageRecs Is Nothing AndAlso arrWastageRecs.Count > 0 Then
            thisLine = New cPrintDocLine
            thisLine.AddHeader("Wastage Book", False, False, True, cPrintDocLine.enumJustify.eCentre)
            objPrintDoc.AddLine = thisLine
            thisLine = New cPrintDocLine
            thisLine.AddHeader(EposDatabase.cUtilities.FormatDate(dtBusDate), False, False, True, cPrintDocLine.enumJustify.eCentre)
            objPrintDoc.AddLine = thisLine
            If lWastageNo > 0 Then
                thisLine = New cPrintDocLine
                thisLine.AddHeader("Wastage No:" & lWastageNo, False, False, True, cPrintDocLine.enumJustify.eCentre)
                objPrintDoc.AddLine = thisLine
            End If
            objPrintDoc.AddBlankLine()

            For Each objWastageRec As EposDatabase.cWastageBookDet.cWastageBookDetRec In arrWastageRecs
                Dim itemLine As New cPrintDocLine
                itemLine.AddItem(String.Empty, objWastageRec.m_dStockQty, objWastageRec.m_szDescription, objWastageRec.m_dTotalValue, False, False, True, True, String.Empty)
                objPrintDoc.AddLine = itemLine
            Next
            objPrintDoc.AddBlankLine()
            '
            thisLine = New cPrintDocLine
            objPrintDoc.AddFooterLine(objClerkRec, objThisEcr, "W")
            objPrintDoc.AddLine = thisLine

        End If
    End Sub

#End Region

#Region "Customer Address"
    ''' <summary>
    ''' Print all customer delivery addresses (In theory there can be more than 1) to the 
    ''' receipt passed in so the address sits at the bottom of the receipt.
    ''' If the customer has a postcode and the store has a postcode, get the distance
    ''' from the store postcode to the delivery address and add this to the receipt.
    ''' </summary>
    ''' <param name="objPrintDoc">Reciept to print the address to</param>
    ''' <param name="objTrans">Parent transaction containing the address</param>
    Public Shared Sub PrintCustomerAddress(ByVal objPrintDoc As cPrintDocument, _
                                          ByVal objTrans As EposDatabase.cTransaction, _
                                            ByVal objThisEcr As EposDatabase.cECRRec)
        Dim thisLine As cPrintDocLine
        Dim ovrResult As cGetDirectionsResult


        If Not objTrans Is Nothing Then
            For Each objItem As EposDatabase.cTransItem In objTrans.TransItems.Items
                If Not objItem Is Nothing AndAlso objItem.LineType = EposDatabase.cTransItem.eLineTypes.eHiddenInfo AndAlso objItem.ErrorCorrected = False Then
                    If objItem.MajorGroup = 1 Then

                        '
                        ' We are looking for hidden lines with the first group containing the customer details
                        '
                        If objItem.StringData1.Length > 0 Then
                            Dim custInfo As EposDatabase.cCustomerInfo
                            custInfo = New EposDatabase.cCustomerInfo()
                            custInfo.DecodeString(objItem.StringData1)
                            If custInfo.FormattedName.Length > 0 Then
                                thisLine = New cPrintDocLine
                                thisLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eFooters)
                                objPrintDoc.AddLine = thisLine

                                thisLine = New cPrintDocLine
                                thisLine.AddFooter("Customer Details", False, True, True, cPrintDocLine.enumJustify.eCentre, False)
                                objPrintDoc.AddLine = thisLine

                                thisLine = New cPrintDocLine
                                thisLine.BlankLine()
                                objPrintDoc.AddLine = thisLine

                                thisLine = New cPrintDocLine
                                thisLine.AddFooter(custInfo.FormattedName, False, False, False, cPrintDocLine.enumJustify.eCentre, False)
                                objPrintDoc.AddLine = thisLine
                                If custInfo.Address1.Length > 0 Then
                                    thisLine = New cPrintDocLine
                                    thisLine.AddFooter(custInfo.Address1, False, False, False, cPrintDocLine.enumJustify.eCentre, False)
                                    objPrintDoc.AddLine = thisLine
                                End If
                                If custInfo.Address2.Length > 0 Then
                                    thisLine = New cPrintDocLine
                                    thisLine.AddFooter(custInfo.Address2, False, False, False, cPrintDocLine.enumJustify.eCentre, False)
                                    objPrintDoc.AddLine = thisLine
                                End If
                                If custInfo.Address3.Length > 0 Then
                                    thisLine = New cPrintDocLine
                                    thisLine.AddFooter(custInfo.Address3, False, False, False, cPrintDocLine.enumJustify.eCentre, False)
                                    objPrintDoc.AddLine = thisLine
                                End If
                                If custInfo.Address4.Length > 0 Then
                                    thisLine = New cPrintDocLine
                                    thisLine.AddFooter(custInfo.Address4, False, False, False, cPrintDocLine.enumJustify.eCentre, False)
                                    objPrintDoc.AddLine = thisLine
                                End If
                                If custInfo.PostCode.Length > 0 Then
                                    thisLine = New cPrintDocLine
                                    thisLine.AddFooter(custInfo.PostCode, False, False, False, cPrintDocLine.enumJustify.eCentre, False)
                                    objPrintDoc.AddLine = thisLine
                                End If
                                If custInfo.PhoneNo.Length > 0 Then
                                    thisLine = New cPrintDocLine
                                    thisLine.AddFooter(custInfo.PhoneNo, False, False, False, cPrintDocLine.enumJustify.eCentre, False)
                                    objPrintDoc.AddLine = thisLine
                                End If

                                thisLine = New cPrintDocLine
                                thisLine.BlankLine()
                                objPrintDoc.AddLine = thisLine

                                '
                                ' Add the miles and the time from the Store postcode if available
                                '
                                Dim bLoyaltyUsed As Boolean = False

                                If EposDatabase.cGlobalOptions.GetOption.StorePostCode.Length > 0 AndAlso custInfo.PostCode.Length > 0 Then
                                    Dim objRequest As New EposWebComms.cWebRequest(gblOptions.szAppPath, gblOptions.szVersionString)
                                    ovrResult = objRequest.GetDirections(EposDatabase.cGlobalOptions.GetOption.StorePostCode, _
                                                                                                custInfo.PostCode)

                                    If ovrResult.m_eErrorCode = EposWebComms.cWebRequest.cGetDirectionsResult.eNumErrorCodes.eNoError AndAlso _
                                            ovrResult.Status = "OK" AndAlso _
                                            ovrResult.m_arrDirections IsNot Nothing Then
                                        '
                                        ' Print the delivery instructions if this is an Accounts customer
                                        '
                                        If objItem.PrimaryGroup = 1 Then
                                            thisLine = New cPrintDocLine
                                            thisLine.AddDeliveryInstructionLine("Instruction", "Dist", True, False, False)
                                            objPrintDoc.AddLine = thisLine

                                            thisLine = New cPrintDocLine
                                            thisLine.AddDeliveryInstructionLine("-----------", "----", True, False, False)
                                            objPrintDoc.AddLine = thisLine

                                            For Each ovrLegResult As EposWebComms.cWebRequest.cGetDirectionsResult.cDirectionResult In ovrResult.m_arrDirections
                                                Dim i As Integer = 0
                                                For Each szInstruction As String In ovrLegResult.m_szInstructions
                                                    If Not szInstruction Is Nothing AndAlso szInstruction.Length > 0 Then
                                                        If i = 0 Then
                                                            thisLine = New cPrintDocLine
                                                            thisLine.AddDeliveryInstructionLine(szInstruction, ovrLegResult.Miles, False, False, False)
                                                            objPrintDoc.AddLine = thisLine
                                                        End If
                                                        i += 1
                                                    End If
                                                Next
                                            Next

                                            thisLine = New cPrintDocLine
                                            thisLine.BlankLine()
                                            objPrintDoc.AddLine = thisLine

                                        End If


                                        thisLine = New cPrintDocLine
                                        thisLine.AddFooter("Delivery Miles: " & ovrResult.TotalMiles, False, False, True, cPrintDocLine.enumJustify.eCentre, False)
                                        objPrintDoc.AddLine = thisLine
                                        thisLine = New cPrintDocLine
                                        thisLine.AddFooter("Time Min(s): " & ovrResult.TotalMins, False, False, True, cPrintDocLine.enumJustify.eCentre, False)
                                        objPrintDoc.AddLine = thisLine
                                        bLoyaltyUsed = True
                                    End If
                                End If
                                If bLoyaltyUsed = False Then
                                    '
                                    ' Try on the Loyalty server
                                    '
                                    Dim objLoyaltyServer As New cPosLinkLoyaltyRequests(objThisEcr, _
                                                                                        gblOptions.szAppPath, EposDatabase.cGlobalOptions.GetOption.CompanyCode, _
                                                                                        EposDatabase.cGlobalOptions.GetOption.LocationCode, _
                                                                                        EposDatabase.cGlobalOptions.GetOption.WebServiceUserName, _
                                                                                        EposDatabase.cGlobalOptions.GetOption.WebServicePassword, _
                                                                                        gblOptions.objLicenceInfo, _
                                                                                        gblOptions.szVersionString, _
                                                                                        gblOptions.objProxyDetails)
                                    Dim objStoreResult As SoapApis.Loyalty.AddressResult
                                    Dim objCustResult As SoapApis.Loyalty.AddressResult
                                    objStoreResult = objLoyaltyServer.GetAddressFromPostCode(EposDatabase.cGlobalOptions.GetOption.StorePostCode)
                                    If Not objStoreResult Is Nothing AndAlso Not objStoreResult.m_szStatus Is Nothing AndAlso objStoreResult.m_szStatus = "OK" Then
                                        objCustResult = objLoyaltyServer.GetAddressFromPostCode(custInfo.PostCode)
                                        If Not objCustResult Is Nothing AndAlso Not objCustResult.m_szStatus Is Nothing AndAlso objCustResult.m_szStatus = "OK" Then
                                            Dim dMiles As Double = EposDatabase.cUtilities.GetMilesApart(objCustResult.m_dlng, objCustResult.m_dlat, _
                                                                       objStoreResult.m_dlng, objStoreResult.m_dlat, 1)
                                            If dMiles > 0 Then
                                                thisLine = New cPrintDocLine
                                                thisLine.AddFooter("Delivery Miles: " & dMiles, False, False, True, cPrintDocLine.enumJustify.eCentre, False)
                                                objPrintDoc.AddLine = thisLine

                                            End If
                                        End If
                                    End If
                                    objLoyaltyServer.Dispose()
                                    objLoyaltyServer = Nothing
                                End If

                                thisLine = New cPrintDocLine
                                thisLine.AddDashesLine(True, cPrintDocLine.enumJustify.eLeft, cPrintDocLine.eTemplateLineType.eFooters)
                                objPrintDoc.AddLine = thisLine
                            End If
                        End If


                    End If
                End If

            Next


        End If

    End Sub
#End Region

#Region "Move Table"
    Public Shared Sub PrintMoveTable(ByVal objTransaction As cTransaction, _
                            ByVal szSentToKPS As String, _
                            ByVal szSentToKVS As String, _
                                ByVal eFromType As cTransaction.eTrackType, _
                                ByVal lFromOffset As Long, _
                                ByVal eToType As cTransaction.eTrackType, _
                                ByVal lToOffset As Long, _
                                ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                ByVal objThisEcr As EposDatabase.cECRRec)
        Dim objFormats As New EposDatabase.cGlobalSettings
        Dim objCurrencyFormats As cGlobalSettings.cCurrencySettings
        Dim arrSentToKVSNo() As String
        Dim arrSentToKPSNo() As String
        Dim i As Long
        Dim szPrinterNo As String
        Dim colKPDocs As New Collection
        Dim colKVDocs As New Collection
        Dim lKPPrinterNo As Long
        Dim lKVPrinterNo As Long
        Dim thisLine As cPrintDocLine
        Dim objPrinters As New EposDatabase.cPrinters
        Dim objPrinterRec As cPrintersRec
        Dim thisPrintDoc As cPrintDocument
        Dim thisKVDoc As cKVDocument
        Dim szPrinterDesc As String
        Dim szFromType As String = String.Empty
        Dim szToType As String = String.Empty
        Dim objLocations As New EposDatabase.cLocations
        Dim objLocationRec As cLocationsRec
        Dim szLocation As String = String.Empty
        Dim objThisSeatingAreaRec As cSeatingAreasRec = Nothing
        Dim objThisSeatingAreaPrinterRec As cSeatingAreasPrinterAssignMentRec = Nothing
        Dim lNomFunc As Long = 0
        Dim lNomDept As Long = 0
        Dim objBusDate As Date = Date.Now
        Dim objKPKVOptions As New cKPKVOptions
        Dim objKVRec As cKitchenVideoRec
        Dim objKitchenVideo As cKitchenVideo
        '
        ' Only add KP and KV entries if the OptOutKitchenPrinter option is off!
        '
        If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.OptOutKitchenPrinter) Then
            Exit Sub
        End If

        If objCurrentClerk Is Nothing Then
            Exit Sub
        End If
        '
        ' Get the currency formats
        '
        objCurrencyFormats = objFormats.GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrencySettings)


        '
        ' Get the format text ready for the cancel line
        '
        Select Case eFromType
            Case cTransaction.eTrackType.eCLERK
                szFromType = EposDatabase.cUsrTxt.Txt("Clerk")
            Case cTransaction.eTrackType.eTab
                szFromType = EposDatabase.cUsrTxt.Txt("Tab")
            Case cTransaction.eTrackType.eTable
                szFromType = EposDatabase.cUsrTxt.Txt("Table")
        End Select
        Select Case eToType
            Case cTransaction.eTrackType.eCLERK
                szToType = EposDatabase.cUsrTxt.Txt("Clerk")
            Case cTransaction.eTrackType.eTab
                szToType = EposDatabase.cUsrTxt.Txt("Tab")
            Case cTransaction.eTrackType.eTable
                szToType = EposDatabase.cUsrTxt.Txt("Table")
        End Select

        objLocationRec = objLocations.FindCache(objThisEcr.EcrLocation)
        If Not objLocationRec Is Nothing Then
            szLocation = objLocationRec.m_szDescription
        Else
            szLocation = EposDatabase.cUsrTxt.Txt("Location") & " " & objThisEcr.EcrLocation
        End If

        InitSeatingArea(objTransaction, objThisEcr, objThisSeatingAreaRec, objThisSeatingAreaPrinterRec)

        '
        ' Only create KP documents if the move from is not from a clerk
        '
        If eFromType <> cTransaction.eTrackType.eCLERK Then
            '
            ' Decode the SentToKPS to get the printers to create the KP docs for
            '
            arrSentToKPSNo = Split(szSentToKPS, ",")
            If arrSentToKPSNo.Length = 16 Then
                '
                ' Create a KP doc for each printer that an item has been sent to
                '
                For i = 1 To 16
                    objKPKVOptions.FindCache(cKPKVOptions.ePrinterRecType.eOption_Kitchen_Printer, i)
                    If DeviceEnabled(objThisEcr, cKPKVOptions.ePrinterRecType.eOption_Kitchen_Printer, CInt(i)) AndAlso _
                                TransTypeAllowed(objTransaction, cKPKVOptions.ePrinterRecType.eOption_Kitchen_Printer, CInt(i)) AndAlso
                    arrSentToKPSNo(CInt(i - 1)) = "1" Then
                        '
                        ' If an item has been sent to this KP, create a printddoc for it (if its not there already)
                        '
                        szPrinterNo = CStr(i)
                        thisPrintDoc = Nothing
                        If colKPDocs.Contains(szPrinterNo) = False Then
                            '
                            ' Get the KP no
                            '
                            lKPPrinterNo = GetKPNo(CInt(i), objThisEcr, objThisSeatingAreaPrinterRec)

                            If lKPPrinterNo > 0 Then
                                '
                                ' Print the table move at the top
                                '
                                objKPKVOptions.FindCache(cKPKVOptions.ePrinterRecType.eOption_Kitchen_Printer, i)
                                Dim szFromDescription As String = lFromOffset
                                Dim szToDescription As String = lToOffset
                                '
                                ' Are we using table plans?
                                '
                                If cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.OptHospitalAreaPlaner) Then
                                    Dim objTablePlanDet As New EposDatabase.cTablePlanDet
                                    Dim objThisTablePlanDetRec As cTablePlanDetRec = Nothing
                                    '
                                    ' The table numbers will be numeric - we have to look for a description
                                    '
                                    If eFromType = cTransaction.eTrackType.eTable Then
                                        objThisTablePlanDetRec = objTablePlanDet.FindCache(lFromOffset)
                                        If Not objThisTablePlanDetRec Is Nothing Then
                                            If objThisTablePlanDetRec.Description.Length > 0 Then
                                                szFromDescription = objThisTablePlanDetRec.Description
                                            End If
                                        End If
                                    End If
                                    If eToType = cTransaction.eTrackType.eTable Then
                                        objThisTablePlanDetRec = objTablePlanDet.FindCache(lToOffset)
                                        If Not objThisTablePlanDetRec Is Nothing Then
                                            If objThisTablePlanDetRec.Description.Length > 0 Then
                                                szToDescription = objThisTablePlanDetRec.Description
                                            End If
                                        End If
                                    End If
                                End If
                                '
                                ' Create the kitchen printer docs
                                '
                                CreateKPDoc(thisPrintDoc, lKPPrinterNo, objTransaction, 0, i, String.Empty, _
                                    False, 0, objCurrentClerk, String.Empty, objThisSeatingAreaRec, _
                                             objKPKVOptions, objCurrencyFormats.CurrencySymbol, String.Empty)
                                '
                                ' Add the move information at the top of the KP doc
                                '
                                thisLine = New cPrintDocLine
                                thisLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                                thisPrintDoc.AddLine = thisLine
                                thisLine = New cPrintDocLine
                                thisLine.AddTableLine(szFromType & " ", szFromDescription, lFromOffset, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.OptWidebodyPrint), True, True)
                                thisPrintDoc.AddLine = thisLine
                                thisLine = New cPrintDocLine
                                thisLine.AddLine("Moved To", cPrintDocLine.enumJustify.eCentre, True, False, True, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.OptWidebodyPrint), False, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                                thisPrintDoc.AddLine = thisLine
                                thisLine = New cPrintDocLine
                                thisLine.AddTableLine(szToType & " ", szToDescription, lToOffset, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.OptWidebodyPrint), True, True)
                                thisPrintDoc.AddLine = thisLine
                                thisLine = New cPrintDocLine
                                thisLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                                thisPrintDoc.AddLine = thisLine
                                If Not objCurrentClerk Is Nothing Then
                                    thisLine = New cPrintDocLine
                                    thisLine.AddKPClerkTime(objCurrentClerk.Description, Date.Now)
                                    thisPrintDoc.AddLine = thisLine
                                End If
                                thisPrintDoc.AddBlankLine()
                                colKPDocs.Add(thisPrintDoc, szPrinterNo)
                            End If

                        Else
                            thisPrintDoc = CType(colKPDocs(szPrinterNo), cPrintDocument)
                        End If

                    End If

                Next

                '
                ' Now print all the KPs
                '
                szPrinterDesc = String.Empty
                If colKPDocs.Count > 0 Then
                    For i = 1 To 16
                        szPrinterNo = CStr(i)
                        If colKPDocs.Contains(szPrinterNo) Then
                            '
                            ' This printer has a printdoc assigned to it, print it!
                            ' Get the printer description
                            '
                            thisPrintDoc = CType(colKPDocs(szPrinterNo), cPrintDocument)
                            objPrinterRec = objPrinters.FindCache(CInt(thisPrintDoc.PrinterNo))
                            If Not objPrinterRec Is Nothing Then
                                szPrinterDesc = objPrinterRec.Description
                            Else
                                szPrinterDesc = EposDatabase.cUsrTxt.Txt("Printer") & " " & thisPrintDoc.PrinterNo
                            End If
                            objPrinters.Close()
                            thisPrintDoc.AddBlankLine()
                            ' Add the header and footer
                            AddKPFooterLines(thisPrintDoc, objTransaction, objThisEcr, "KP:" & szPrinterNo & " " & szPrinterDesc)
                            thisPrintDoc.SendLogo = False
                            thisPrintDoc.DocDesc = "PrintMoveTable"
                            thisPrintDoc.PrintOnThread(gblOptions.szAppPath, objThisEcr)
                        End If
                    Next

                End If
            End If
        End If

        '
        ' Decode the SentToKVS to get the printers to create the KV docs for
        '
        thisKVDoc = Nothing
        objKitchenVideo = New cKitchenVideo
        arrSentToKVSNo = Split(szSentToKVS, ",")
        If arrSentToKVSNo.Length = 16 Then
            '
            ' Create a KV doc for each printer that an item has been sent to
            '
            For i = 1 To arrSentToKVSNo.Length
                objKPKVOptions.FindCache(cKPKVOptions.ePrinterRecType.eOption_KitchenVideo, i)
                If DeviceEnabled(objThisEcr, cKPKVOptions.ePrinterRecType.eOption_KitchenVideo, CInt(i)) AndAlso _
                            TransTypeAllowed(objTransaction, cKPKVOptions.ePrinterRecType.eOption_KitchenVideo, CInt(i)) AndAlso
                            arrSentToKVSNo(CInt(i - 1)) = "1" Then
                    '
                    ' If an item has been sent to this KV, create a doc for it (if its not there already)
                    '
                    szPrinterNo = CStr(i)
                    thisKVDoc = Nothing
                    '
                    ' Get the KV no and create the doc
                    '
                    lKVPrinterNo = GetKVNo(CInt(i), objThisEcr, objThisSeatingAreaPrinterRec)
                    If lKVPrinterNo > 0 Then
                        objKVRec = objKitchenVideo.FindCache(lKVPrinterNo)
                        If Not objKVRec Is Nothing Then
                            ' Only add items to a specific KV throgh the ethernet (model 2) cable (not USB or QSR!)
                            Select Case objKVRec.m_eModelNo
                                Case cKitchenVideo.eNumKVModels.Model2
                                Case Else
                                    Continue For
                            End Select
                            If colKVDocs.Contains(szPrinterNo) = False Then
                                CreateKVPrintDoc(thisKVDoc, lKVPrinterNo, objThisEcr, lNomFunc, lNomDept, objBusDate, _
                                             objCurrentClerk, objTransaction, False, False, szLocation, _
                                                 0, Nothing, CInt(i), objKPKVOptions, String.Empty, False, 0)
                                thisKVDoc.MoveTable = True
                                thisKVDoc.AddTextLine(szFromType & " " & lFromOffset, True, False)
                                thisKVDoc.AddTextLine("Moved To", True, False)
                                thisKVDoc.AddTextLine(szToType & " " & lToOffset, True, False)
                                colKVDocs.Add(thisKVDoc, szPrinterNo)
                            End If
                        End If
                    End If
                End If
            Next
            UpdateKVStatus(gblOptions.szAppPath, objTransaction, cKVDocument.enumQSRStatus.eMoveTable, objThisEcr, objCurrentClerk, New String() {CStr(CInt(eFromType)), CStr(lFromOffset), CStr(CInt(eToType)), CStr(lToOffset)}, False)

            If colKVDocs.Count > 0 Then
                For i = 1 To arrSentToKVSNo.Length
                    'Get the printer description
                    szPrinterNo = CStr(i)
                    If colKVDocs.Contains(szPrinterNo) Then
                        thisKVDoc = CType(colKVDocs(szPrinterNo), cKVDocument)
                        objKVRec = objKitchenVideo.FindCache(thisKVDoc.KVNo)
                        If Not objKVRec Is Nothing AndAlso objKVRec.m_eModelNo = cKitchenVideo.eNumKVModels.Model2 Then
                            thisKVDoc.SendToKV(gblOptions.szAppPath, objThisEcr, True, False, False)
                        End If
                    End If
                Next
            End If

        End If

    End Sub

#End Region
#Region "InstantKP"

    Public Shared Sub PrintInstantKPMessage(ByVal objTransaction As cTransaction, _
                            ByVal szSentToKPS As String, ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                            ByVal szMessage As String, ByVal objThisEcr As EposDatabase.cECRRec, ByVal iOverridePrinterEnablement As Integer)
        Dim i As Long
        Dim arrSentToKPSNo() As String

        Dim colKPDocs As New Collection
        Dim lKPPrinterNo As Long
        Dim szPrinterNo As String
        Dim thisPrintDoc As cPrintDocument
        Dim objPrinters As New EposDatabase.cPrinters
        Dim thisLine As cPrintDocLine
        Dim objPrinterRec As cPrintersRec
        Dim szPrinterDesc As String
        Dim objThisSeatingAreaRec As cSeatingAreasRec = Nothing
        Dim objThisSeatingAreaPrinterRec As cSeatingAreasPrinterAssignMentRec = Nothing
        Dim objKPOptions As New cKPKVOptions
        Dim objFormats As New EposDatabase.cGlobalSettings
        Dim objCurrencyFormats As cGlobalSettings.cCurrencySettings
        Dim isPrinterEnabled As Boolean
        '
        ' Get the currency formats
        '
        objCurrencyFormats = objFormats.GetInterFace(cGlobalSettings.eGlobalSettingsType.eCurrencySettings)

        InitSeatingArea(objTransaction, objThisEcr, objThisSeatingAreaRec, objThisSeatingAreaPrinterRec)
        arrSentToKPSNo = Split(szSentToKPS, ",")

        If arrSentToKPSNo.Length = 16 Then
            '
            ' Create a KP doc for each printer that an item has been sent to
            '
            For i = 1 To 16
                If iOverridePrinterEnablement = 1 Then isPrinterEnabled = True Else isPrinterEnabled = DeviceEnabled(objThisEcr, cKPKVOptions.ePrinterRecType.eOption_Kitchen_Printer, CInt(i))

                If isPrinterEnabled AndAlso _
                    TransTypeAllowed(objTransaction, cKPKVOptions.ePrinterRecType.eOption_Kitchen_Printer, CInt(i)) AndAlso
                    arrSentToKPSNo(CInt(i - 1)) = "1" Then
                    '
                    ' If there is to an item has been sent to this KP, create a printddoc for it (if its not there already)
                    '
                    szPrinterNo = CStr(i)
                    thisPrintDoc = Nothing
                    If colKPDocs.Contains(szPrinterNo) = False Then
                        '
                        ' Get the KP no
                        '
                        lKPPrinterNo = GetKPNo(CInt(i), objThisEcr, objThisSeatingAreaPrinterRec)

                        If lKPPrinterNo > 0 Then
                            '
                            ' Create the kitchen printer docs
                            '
                            CreateKPDoc(thisPrintDoc, lKPPrinterNo, objTransaction, 0, i, String.Empty, _
                                           False, 0, objCurrentClerk, String.Empty, objThisSeatingAreaRec, _
                                             objKPOptions, objCurrencyFormats.CurrencySymbol, String.Empty)
                            thisLine = New cPrintDocLine
                            thisLine.AddHeader(EposDatabase.cUsrTxt.Txt("Message"), True, True, True, cPrintDocLine.enumJustify.eCentre)
                            thisPrintDoc.AddLine = thisLine
                            thisLine = New cPrintDocLine
                            thisLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                            thisPrintDoc.AddLine = thisLine
                            thisLine = New cPrintDocLine
                            thisLine.AddTextWrapLine(szMessage, False, False, False)
                            thisPrintDoc.AddLine = thisLine

                            thisLine = New cPrintDocLine
                            thisLine.AddDashesLine(True, cPrintDocLine.enumJustify.eCentre, cPrintDocLine.eTemplateLineType.eTransactionInfo)
                            thisPrintDoc.AddLine = thisLine

                            If Not objCurrentClerk Is Nothing Then
                                thisLine = New cPrintDocLine
                                thisLine.AddKPClerkTime(objCurrentClerk.Description, Date.Now)
                                thisPrintDoc.AddLine = thisLine
                            End If
                            thisPrintDoc.AddBlankLine()
                            colKPDocs.Add(thisPrintDoc, szPrinterNo)
                        End If

                    Else
                        thisPrintDoc = CType(colKPDocs(szPrinterNo), cPrintDocument)
                    End If

                End If

            Next
            '
            ' Now print all the KPs
            '
            szPrinterDesc = String.Empty
            For i = 1 To 16
                szPrinterNo = CStr(i)
                If colKPDocs.Contains(szPrinterNo) Then
                    '
                    ' This printer has a printdoc assigned to it, print it!
                    ' Get the printer description
                    '
                    thisPrintDoc = CType(colKPDocs(szPrinterNo), cPrintDocument)
                    objPrinterRec = objPrinters.FindCache(CInt(thisPrintDoc.PrinterNo))
                    If Not objPrinterRec Is Nothing Then
                        szPrinterDesc = objPrinterRec.Description
                    Else
                        szPrinterDesc = EposDatabase.cUsrTxt.Txt("Printer") & " " & thisPrintDoc.PrinterNo
                    End If
                    objPrinters.Close()
                    thisPrintDoc.AddBlankLine()
                    ' Add the header and footer
                    AddKPFooterLines(thisPrintDoc, objTransaction, objThisEcr, "KP:" & szPrinterNo & " " & szPrinterDesc)
                    thisPrintDoc.SendLogo = False
                    thisPrintDoc.PrintOnThread(gblOptions.szAppPath, objThisEcr)
                End If
            Next
        End If
    End Sub

#End Region

    Private Shared Function TransTypeAllowed(ByVal objTransaction As cTransaction, _
                                              ByVal ePrintType As EposDatabase.cKPKVOptions.ePrinterRecType, _
           ByVal k As Integer) As Boolean

        Dim bAllowed As Boolean = True

        Dim objKpKvOptions As New cKPKVOptions
        Dim objRec As cKPKVOptions.cKPKVOptionsRec
        If Not objTransaction Is Nothing Then
            objRec = objKpKvOptions.FindCache(ePrintType, k)

            If Not objRec Is Nothing AndAlso objRec.GetFlag(cKPKVOptions.cKPKVOptionsRec.eFlags1.eNoW_NotAsWaiting) Then
                ' do we not print clerk transactions on this KP
                If objTransaction.TrackType = cTransaction.eTrackType.eCLERK Then bAllowed = False
            End If
        End If
        Return bAllowed
    End Function


End Class
