' Applies a pre-sales booking to the open transaction, shuts the terminal down, loads the kiosk
' admin screen, picks a clerk's start keyboard and checks whether a track can be opened.
' HandlePreSalesDetRecs first records the booking header, track name, price level and seating area
' on the transaction. It then dispatches each detail row by item type to the PLU sale, media,
' preset tender, track spend or function-key handlers. ShutDownPC asks for confirmation, clears
' the stock-link update Running flag (as WaitForUpdatesToComplete also does) and stores the open
' track. Only if the store succeeds does it clear the transaction, journal the event, log the
' clerk off, wait for pending report processes and start the operating system shutdown.
' DisplayReservationError re-enters itself on the form's thread through Invoke when called from
' another thread, and CalcDestItems reads the local track list before falling back to the online
' one.
Option Strict On
Option Explicit On
Imports PosLink.cProductsFound
Imports SoapApis
Imports System.ComponentModel
Imports PosLink.cEposEngine.cDifferentialTableResult
Imports Newtonsoft.Json.Linq
Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Member Variables"
#End Region

#Region "Delegates"
    ''' <summary>
    ''' Returns the KEYRETURN_STRUCT from the last PLU sale in the rows. Media, service charge and
    ''' function rows never change it, and an earlier failed sale does not stop the loop. When
    ''' arrDetRecs is Nothing, nothing is added to the transaction, not even the booking header or
    ''' track name, and a fresh default result is returned.
    ''' </summary>
    Private Function HandlePreSalesDetRecs(ByVal objThisEcr As EposDatabase.cECRRec, _
                                            ByRef objJournal As CustomControl.CustomJournal, _
                                            ByRef objTrans As EposDatabase.cTransaction, _
                                            ByVal objSelectedBooking As SoapApis.EposDataImport.cPreSalesHeader, _
                                            ByVal szName As String, _
                                            ByVal arrDetRecs() As SoapApis.EposDataImport.cPreSalesDetail, _
                                            ByVal bUpgrade As Boolean, _
                                            ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                            ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                            ByRef objRearForm As CustomControl.frmRearScreen, _
                                            ByVal bUnattended As Boolean, _
                                            ByRef objFromKeyboard As CustomControl.KeyboardControl, _
                                            ByVal bFromMacro As Boolean, _
                                            ByVal objRearDisplay As EposDatabase.cRearDisplay, _
                                            ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, _
                                            ByRef objCCTVDevice As EposDatabase.cCCTVDevice _
                                            ) As KEYRETURN_STRUCT
        Dim objRet As New KEYRETURN_STRUCT
        Dim objDetail As SoapApis.EposDataImport.cPreSalesDetail
        Dim lPluOfANo As Long
        Dim dPrice As Double
        Dim objMediaCol As New EposDatabase.cMedia
        Dim objPriceLevles As New EposDatabase.cPricelevels
        Dim objAreas As New EposDatabase.cSeatingAreas
        Dim bInSale As Boolean = False

        Dim objClerkSecurity As New EposDatabase.cClerkSecurity
        ' The security record is looked up once for this clerk and terminal, then shared by every
        ' PLU sale and media call in the loop.
        Dim objbookingSecurity As EposDatabase.cClerkSecurityRec = objClerkSecurity.GetClerkSecurity(objCurrentClerk, objThisEcr)

        ' Passed to ProcessMediaFunction below. It is True only when the engine is on the payment screen.
        If Me.CurrentMode = EngineEnums.eMode.ePaymentScreen Then
            bInSale = True
        Else
            bInSale = False
        End If
        If arrDetRecs IsNot Nothing Then

            ' Price level and seating area arrive as Long and are narrowed with CInt here and
            ' below, which throws OverflowException for values outside the Integer range.
            objTrans.AddPreSalesBooking(objSelectedBooking.m_szBookingRef, _
                                    objThisEcr, _
                                    objSelectedBooking.m_iNoInParty, _
                                    CInt(objSelectedBooking.m_lPriceLevel), _
                                    CInt(objSelectedBooking.m_lSeatingArea), _
                                    objCurrentClerk, _
                                    objKeyEventArgs.SecurityClerkOverride)

            Me.EnterTrackName(objJournal, _
                               szName, _
                               objTrans, _
                               objCurrentClerk, _
                               objKeyEventArgs, _
                               objRearForm, _
                               objRearDisplay, _
                               objSalesBroadcast, _
                               objCCTVDevice)

            ' A booking price level is applied only when it is positive and found in the cache.
            ' Zero or an unknown level leaves the transaction's current price level in place.
            If objSelectedBooking.m_lPriceLevel > 0 Then
                Dim objPrice As EposDatabase.cPricelevelsRec = objPriceLevles.FindCache(objSelectedBooking.m_lPriceLevel)
                If objPrice IsNot Nothing Then
                    objTrans.SetPriceLevel(m_objStatusBarBottom, False, CInt(objSelectedBooking.m_lPriceLevel), False, objThisEcr, True)
                End If
            End If


            ' The seating area follows the same rule. Zero or an area missing from the cache
            ' leaves the current area unchanged.
            If objSelectedBooking.m_lSeatingArea > 0 Then
                Dim objArea As EposDatabase.cSeatingAreasRec = objAreas.FindCache(objSelectedBooking.m_lSeatingArea)
                If objArea IsNot Nothing Then
                    objTrans.ChangeSeatingArea(objJournal, objArea, CurrencySymbolFormatted, objCurrentClerk, objThisEcr, objSalesBroadcast, objCCTVDevice, False, objRearForm, False)
                End If
            End If

            ' Rows whose item type matches none of the four cases are skipped without any message.
            For Each objDetail In arrDetRecs
                Select Case objDetail.m_eItemType
                    Case SoapApis.EposDataImport.enumPreSalesItemType.ePLU
                        ' Only a quantity of exactly zero is skipped, so negative quantities are
                        ' still passed to the sale.
                        If objDetail.m_iQty = 0 Then Continue For
                        ' For an upgrade, the upgrade PLU is sold at the upgrade value. If the
                        ' upgrade offset is below 1 the normal offset is used, but the price stays
                        ' the upgrade value. Example: m_lUpgradeOffset 0, m_lOffset 25,
                        ' m_dUpgradeValue 2.50 sells PLU 25 at 2.50.
                        If bUpgrade Then
                            lPluOfANo = objDetail.m_lUpgradeOffset
                            If lPluOfANo < 1 Then lPluOfANo = objDetail.m_lOffset
                            dPrice = objDetail.m_dUpgradeValue
                        Else
                            lPluOfANo = objDetail.m_lOffset
                            dPrice = objDetail.m_dTotalValue
                        End If

                        ' objRet is overwritten on each PLU row, so only the outcome of the final
                        ' sale reaches the caller.
                        objRet = Me.SellPluPreSalesBooking(objThisEcr, objJournal, objTrans, lPluOfANo, _
                                       objDetail.m_iQty, dPrice, objCurrentClerk, objKeyEventArgs, objRearForm, _
                                       bUnattended, objDetail.m_lID, objbookingSecurity, objFromKeyboard, objSalesBroadcast, objRearDisplay, objCCTVDevice)

                    Case SoapApis.EposDataImport.enumPreSalesItemType.eMedia
                        ' Zero-value media rows are skipped; a media offset not found in the cache
                        ' is also ignored.
                        If objDetail.m_dTotalValue = 0 Then Continue For

                        Dim objMedia As EposDatabase.cMediaRec = objMediaCol.FindCache(objDetail.m_lOffset)
                        If objMedia IsNot Nothing Then
                            ' PrePayMedia is set on the clone, not on the record returned by
                            ' FindCache, so the flag applies only to this payment.
                            Dim objPreSaleMedia As EposDatabase.cMediaRec = objMedia.Clone
                            objPreSaleMedia.PrePayMedia = True
                            Me.ProcessMediaFunction(objJournal, gblOptions.szAppPath, objThisEcr, objPreSaleMedia, objDetail.m_dTotalValue, bInSale, String.Empty, EposDatabase.cKeyboardWedge.ReaderTypes.eUnknown, -1, False, objTrans, objbookingSecurity, False, objCurrentClerk, objKeyEventArgs, objRearForm, bUnattended, 1, m_eLastMediaMethod, m_ObjBaseForm, False, objThisEcr.EcrLocation, objFromKeyboard, bFromMacro, objRearDisplay, objSalesBroadcast, objCCTVDevice, False, False, cTransItem.eAddSource.eKeyboard, Nothing, String.Empty)

                        End If
                    Case SoapApis.EposDataImport.enumPreSalesItemType.eSvcCharge
                        ' A service charge row is applied through HandlePresetTender, with the
                        ' row's offset and total value as the tender and amount.
                        If objDetail.m_dTotalValue = 0 Then Continue For
                        Me.HandlePresetTender(objJournal, objTrans, 0, _
                                              objDetail.m_lOffset, objDetail.m_dTotalValue, _
                                              objCurrentClerk, objKeyEventArgs, _
                                              objRearForm, True, False, objFromKeyboard, bFromMacro, _
                                              objRearDisplay, objSalesBroadcast, objCCTVDevice, String.Empty, objThisEcr)
                    Case SoapApis.EposDataImport.enumPreSalesItemType.eFunction
                        ' Function rows with offset 0, an offset missing from the cache or an
                        ' unknown function type do nothing.
                        If objDetail.m_lOffset <> 0 Then
                            Dim objFuncs As New EposDatabase.cFunctions
                            Dim objFuncRet As EposDatabase.cFunctionsRec = objFuncs.FindCache(objDetail.m_lOffset)
                            Dim objFucKeyType As EposDatabase.cFunctions.cFunctionKeyTypes = Nothing
                            If objFuncRet IsNot Nothing Then
                                objFucKeyType = objFuncs.GetFunction(objFuncRet.m_eFunctionType)
                                If objFucKeyType IsNot Nothing Then
                                    Select Case objFucKeyType.m_eFunction
                                        ' A track-spend row with a positive value sets a spend
                                        ' limit, using the warning percentage from the function's
                                        ' own flags. A zero or negative value does nothing,
                                        ' because a VB Case block never falls through into Case
                                        ' Else.
                                        Case EposDatabase.cFunctions.FunctionKey.eTrackSpend
                                            If objDetail.m_dTotalValue > 0 Then
                                                Dim objSpendLimit As New EposDatabase.FunctionFlags.cTrackSpendLimit(objFuncRet)
                                                objTrans.AddTrackSpendLimit(objJournal, CurrencySymbolFormatted, objDetail.m_dTotalValue, _
                                                                        objCurrentClerk, objThisEcr, objRearForm, _
                                                                            objRearDisplay, objSalesBroadcast, _
                                                                            objCCTVDevice, CInt(objSpendLimit.m_lPercentWarning), _
                                                                            objKeyEventArgs.SecurityClerkOverride)
                                                Exit Select
                                            End If

                                        Case Else
                                            ' Every other function type gets a button object built
                                            ' in code, with the row's offset as its key. This lets
                                            ' Functions_KeyAction run the function as though that
                                            ' key had been pressed.
                                            Dim objKeyToFind As New CustomControl.KeyboardControl.cButton(EposDatabase.cGlobalOptions.GetOption.m_ButtonColour, 1, 1, 1, 1)
                                            objKeyToFind.KeyType = CustomControl.KeyboardControl.cButton.enumKeyTypes.eFunction
                                            objKeyToFind.KeyOffset = CInt(objDetail.m_lOffset)
                                            Me.Functions_KeyAction(objJournal, objTrans, objKeyToFind, Nothing, False, False, String.Empty, objKeyEventArgs, objRearForm, True, objRearDisplay, objSalesBroadcast, objCCTVDevice, String.Empty, objCurrentClerk, objThisEcr)
                                    End Select
                                End If
                            End If
                        End If
                End Select

            Next
        End If

        Return objRet
    End Function
    ''' <summary>
    ''' Takes the folder from a registry value under local machine. If that is empty, it uses the
    ''' directory part of the configured stock-link database path. A non-empty result always ends
    ''' with a backslash, e.g. "C:\Data" becomes "C:\Data\".
    ''' </summary>
    Private ReadOnly Property StockLinkFolder() As String
        Get
            Dim szFolder As String = String.Empty
            szFolder = (New EposDatabase.cRegestry).GetLocalMachineStringVal("SOFTWARE\DravaRia\StockLink\CurrentSettings\", "StocklinkPath")
            If szFolder.Length = 0 Then
                szFolder = System.IO.Path.GetDirectoryName(EposDatabase.cGlobalOptions.GetOption.StockLinkDataBasePath)
            End If

            ' Mid with the string length as start reads the last character (Mid is 1-based). An
            ' empty string is returned unchanged.
            If szFolder.Length > 0 AndAlso Mid(szFolder, szFolder.Length, 1) <> "\" Then
                szFolder = szFolder & "\"
            End If
            Return szFolder
        End Get
    End Property
    ''' <summary>
    ''' Only clears the Running flag of the stock-link update object and returns at once. It does
    ''' not block until that object stops.
    ''' </summary>
    Public Sub WaitForUpdatesToComplete()
        If Me.m_objGetStockLinkUpdates IsNot Nothing Then
            m_objGetStockLinkUpdates.Running = False
        End If
    End Sub
#End Region

#Region "Load Kiosk Admin"
    ''' <summary>
    ''' Forces the user text language to English before anything is shown. It then loads the
    ''' configured kiosk admin keyboard when its number is positive. Otherwise it logs on the given
    ''' clerk ID and leaves the current mode.
    ''' </summary>
    Private Sub LoadKioskAdmin(ByRef objJournal As CustomControl.CustomJournal, _
                               ByVal lClerkIDUsed As Long, _
                               ByRef objRearform As CustomControl.frmRearScreen, _
                               ByVal bUnattended As Boolean, _
                               ByRef objRearDisplay As EposDatabase.cRearDisplay, _
                               ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, _
                               ByRef objCCTVDevice As EposDatabase.cCCTVDevice, _
                               ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                               ByRef objTrans As EposDatabase.cTransaction, _
                               ByVal objThisEcr As EposDatabase.cECRRec)


        ' A fresh event-args object is used because this method receives none from its caller. The
        ' logon therefore runs without any security override state from a key press.
        Dim objKeyEventargs As New PosLinkKeyEventArgs
        If EposDatabase.cUsrTxt.AutoTransLateLang <> EposDatabase.cUsrTxt.eCountrys.eEnglish Then
            EposDatabase.cUsrTxt.AutoTransLateLang = EposDatabase.cUsrTxt.eCountrys.eEnglish
        End If

        If EposDatabase.cGlobalOptions.GetOption.KioskAdminKeyboard > 0 Then
            Me.SafeInitMainKeyboard(EposDatabase.cGlobalOptions.GetOption.KioskAdminKeyboard, False, False, False, objTrans, 1)
        Else


            Me.ClerkLogon_Function(objJournal, False, Nothing, lClerkIDUsed, True, objKeyEventargs, objRearform, bUnattended, String.Empty, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, objThisEcr)
            Me.ExitCurrentMode(objTrans)
        End If
    End Sub
    ''' <summary>
    ''' A positive keyboard level for this terminal in the clerk's security record gives a result
    ''' holding that record's m_lKeyboardLevel. A missing security record or a level of zero or less
    ''' falls back to MainDefaultKeyboardLevel.
    ''' </summary>
    Private Function GetStartKeyboardLevel(ByVal objClerkSecurity As EposDatabase.cClerkSecurityRec, ByRef objTrans As EposDatabase.cTransaction) As cMainDefaultKeyboardLevelResult
        If objClerkSecurity IsNot Nothing Then
            If objClerkSecurity.KeyboardLevel(gblOptions.cThisECR) > 0 Then
                GetStartKeyboardLevel = New cMainDefaultKeyboardLevelResult
                GetStartKeyboardLevel.m_lKeyboardNo = objClerkSecurity.m_lKeyboardLevel

            Else

                GetStartKeyboardLevel = Me.MainDefaultKeyboardLevel(False, objTrans)
            End If
        Else
            GetStartKeyboardLevel = Me.MainDefaultKeyboardLevel(False, objTrans)
        End If
    End Function
#End Region

#Region "Display Reservation Error"
    ''' <summary>
    ''' Returns eButton2 for a comms error, which is the choice that lets the caller carry on
    ''' without the reservation system. Returns eButton1 (OK) or eButton2 (Walk In) from the popup
    ''' for other errors. Unattended runs return eButton1 without showing anything.
    ''' </summary>
    Private Function DisplayReservationError(ByVal objRes As cResTableInterface.cResult, _
                                                ByVal bPrevCheck As Boolean, _
                                                ByVal bUnattended As Boolean _
                                                ) As frmPopupBase.eButtonSelected
        If Me.InvokeRequired Then
            Dim objtmp As Object = Nothing
            ' When called off the form's thread, eButton2 is the fallback used if Invoke throws or
            ' returns something that is not a button value.
            Dim eRet As frmPopupBase.eButtonSelected = frmPopupBase.eButtonSelected.eButton2
            Try
                objtmp = Me.m_ObjBaseForm.Invoke(Me.InvokeDisplayReservationError, New Object() {objRes, bPrevCheck, bUnattended})
            Catch ex As Exception
                cEngineBase.DoAssert(ex)
            End Try

            If objtmp IsNot Nothing AndAlso TypeOf objtmp Is frmPopupBase.eButtonSelected Then
                eRet = CType(objtmp, frmPopupBase.eButtonSelected)
            End If
            Return eRet
        Else


            Dim eRet As frmPopupBase.eButtonSelected
            ' A comms error shows a one-button notice only when attended, and eButton2 is returned
            ' either way.
            If objRes.ErrorState = cResTableInterface.eNumErrorState.eCommsError Then

                If bUnattended = False Then
                    Me.SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Reservation Error"), objRes.ErrorMessage, 30, EposDatabase.cUsrTxt.Txt("Open Without Reservation System"), _
                                         String.Empty, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                End If
                eRet = frmPopupBase.eButtonSelected.eButton2
            Else
                If objRes.ErrorMessage.Length > 0 Then

                    Dim bIsNoWalkIn As Boolean = False
                    ' The Walk In button is offered only on the first check (bPrevCheck False) and
                    ' only when the message contains that exact phrase.
                    If bPrevCheck = False AndAlso objRes.ErrorMessage.IndexOf("There is no booking assigned to this table") > -1 Then
                        bIsNoWalkIn = True
                    End If


                    ' The message may be an HTML page. Closing div, body and html tags are
                    ' removed, then only the text after the p opening tag is kept. Example:
                    ' "<html><body><p xmlns="">Table busy</p></body></html>" finds the tag at
                    ' index 12. Mid starts at 12+12+1 = 25 (1-based), giving "Table busy</p>", and
                    ' removing "</p>" leaves "Table busy".
                    Dim szStart As String = "<p xmlns="""">"
                    Dim szError As String = objRes.ErrorMessage
                    szError = szError.Replace("</div>", "")
                    szError = szError.Replace("</body>", "")
                    szError = szError.Replace("</html>", "")
                    Dim iPosn As Integer = szError.IndexOf(szStart)
                    If iPosn > -1 Then
                        szError = Mid(szError, iPosn + szStart.Length + 1)
                        szError = szError.Replace("</p>", "")
                    End If
                    Dim szText2 As String = String.Empty
                    If bIsNoWalkIn Then szText2 = EposDatabase.cUsrTxt.Txt("Walk In")

                    If bUnattended = False Then
                        eRet = Me.SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Reservation Error"), szError, 30, EposDatabase.cUsrTxt.Txt("OK"), _
                                                 szText2, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton1)
                    Else
                        eRet = frmPopupBase.eButtonSelected.eButton1
                    End If

                End If

            End If
            Return eRet
        End If


    End Function
#End Region
    Public Function ShutDownPC(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As EposDatabase.cTransaction, _
                               ByVal bFromMainScreen As Boolean, _
                                ByRef objKeyEventArgs As PosLinkKeyEventArgs, _
                                ByRef objRearForm As CustomControl.frmRearScreen, _
                                ByRef objCurrentClerk As EposDatabase.cClerkRec, _
                                ByVal bUnattended As Boolean, _
                                ByRef objRearDisplay As EposDatabase.cRearDisplay, _
                                ByRef objSalesBroadcast As EposDatabase.cSalesBroadcast, _
                                ByRef objCCTVDevice As EposDatabase.cCCTVDevice, _
                                ByVal objThisEcr As EposDatabase.cECRRec _
                                ) As KEYRETURN_STRUCT
        Dim objRet As New KEYRETURN_STRUCT
        objRet.iRetCode = EngineEnums.eNumRetCode.ResultOK
        objRet.szText = String.Empty

        ' The screen is unlocked before the confirmation prompt, whatever the answer turns out to
        ' be.
        Me.UnlockScreen(objThisEcr)

        ' Only eButton1 (OK) proceeds. Any other answer returns ResultOK with
        ' bResetFunctionBarPage set to False and nothing else changed.
        If Me.SafeShowMsgBox(EposDatabase.cUsrTxt.Txt("Shut Down"), EposDatabase.cUsrTxt.Txt("Shut Down Terminal") & " ?", 30, EposDatabase.cUsrTxt.Txt("OK"), EposDatabase.cUsrTxt.Txt("Cancel"), _
                            String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2) = frmPopupBase.eButtonSelected.eButton1 Then
            ' Stops the stock-link update loop in the same way as WaitForUpdatesToComplete, before
            ' the track is stored.
            If Me.m_objGetStockLinkUpdates IsNot Nothing Then
                m_objGetStockLinkUpdates.Running = False
            End If


            Dim objTracking As New cTracking
            Dim objResult As cTracking.cStoreTrackResult
            ' With no transaction there is nothing to store, so a result with status eOK is built
            ' and the shutdown goes ahead.
            If objTrans IsNot Nothing Then
                objResult = Me.StoreTrack(objTracking, objJournal, objTrans, objCurrentClerk.ClerkID, False, False, True, False, False, True, False, False, False, _
                             m_objResInterface, (m_ObjBaseForm), False, objCurrentClerk, objRearForm, False, False, m_objBillLodege, gblOptions.cThisECR, _
                                          m_objPosError, "ShutDownPC", True, m_objTabNotifications, gblOptions.szAppPath, objRearDisplay, objCCTVDevice, objSalesBroadcast, _
                                          Me.GetCurrentSession)
            Else
                objResult = New cTracking.cStoreTrackResult
                objResult.m_eStatus = cTracking.cStoreTrackResult.eStoreTrackStatus.eOK
            End If

            ' Clearing the transaction, journaling, logoff, the sales wait and the shutdown
            ' command all happen only when the track was stored. A failed store leaves the
            ' terminal running and returns the store error.
            If objResult.m_eStatus = cTracking.cStoreTrackResult.eStoreTrackStatus.eOK Then
                SetTransToNULL(gblOptions.szAppPath, objTrans, "ShutDownPC")
                Call EposDatabase.cJournalFile.AddJournalEntry(gblOptions.szAppPath, EposDatabase.cUsrTxt.Txt("ShutDown Terminal"), _
                                                               EposDatabase.cTransaction.eManualJournalTypes.eShutDownPC, gblOptions.cThisECR, _
                                                               objCurrentClerk, objTrans, False, 0, 0, Nothing, Me.GetCurrentSession, 0)

                Me.LogonLogoff(objJournal, String.Empty, _
                               EposDatabase.cClerkRec.eLogonType.eLogoff, False, _
                               False, True, False, True, objRearForm, bUnattended, _
                                objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, _
                                "ShutDownPC", objThisEcr, False)

                Try
                    ' If report totals processes are still running, a modal wait dialog is shown
                    ' over the base form first. Any exception is only asserted, and shutdown
                    ' continues.
                    If (EposDatabase.cReportTotals.ProcessCount > 0) Then
                        Dim objDialog As New frmDialogProcess(frmDialogProcess.eProcess.eWaitForSales)
                        objDialog.AutoCloseTimeOut = 0
                        objDialog.ShowDialog(m_ObjBaseForm)
                        objDialog.Dispose()
                    End If
                Catch ex As Exception
                    cEngineBase.DoAssert(ex)
                End Try


                Try
                    ' Runs the Windows shutdown command: -s shuts down, -f forces applications
                    ' closed and -t 05 waits five seconds. If it cannot start, the exit-mode event
                    ' is raised only when the call did not come from the main screen.
                    Process.Start("shutdown", "-s -f -t 05")
                Catch ex As Exception
                    If bFromMainScreen = False Then
                        Me.DoExitModeEvent(objTrans)
                    End If
                End Try
            Else
                ' The caller receives ResultError with the store's error text, and the terminal
                ' stays up.
                objRet.iRetCode = EngineEnums.eNumRetCode.ResultError
                objRet.szText = objResult.m_szError
            End If

            ' The tracking connection is closed after any confirmed shutdown attempt, whether the
            ' store succeeded or failed.
            objTracking.Disconnect()

        Else
            objRet.bResetFunctionBarPage = False
        End If


        Return objRet
    End Function

#Region "Can Func Open A Track"
    ''' <summary>
    ''' Counts the PLUs on tracks matching the given type and offset. It also reports a training or
    ''' engineer mismatch between the clerk and such a track. The local track list is used when it
    ''' has entries, and the online list is fetched otherwise.
    ''' </summary>
    Private Function CalcDestItems(ByVal objThisEcr As EposDatabase.cECRRec, ByRef objTracking As cTracking, ByVal eType As EposDatabase.cTransaction.eTrackType, ByVal lTempOffset As Long, _
                                   ByRef objCurrentClerk As EposDatabase.cClerkRec, ByRef objtrans As EposDatabase.cTransaction, _
                                   ByVal bUnattended As Boolean, _
                                   ByVal eLogID As EposDatabase.cLog.eLogType) As cCalcDestItemsResult
        Dim objRet As New cCalcDestItemsResult
        Dim objTrackingVals As cTracking.GetTracksListResult = objTracking.GetLocalTracksList(eType, False, eLogID, objCurrentClerk, objThisEcr, objtrans, bUnattended, gblOptions.szAppPath, lTempOffset)
        Dim bSearchedOnLine As Boolean = True
        If objTrackingVals.m_arrTracks IsNot Nothing AndAlso objTrackingVals.m_arrTracks.Count > 0 Then
            bSearchedOnLine = False
        End If
        If bSearchedOnLine Then
            objTrackingVals = objTracking.GetTracksList(eType, False, False, False, eLogID, objCurrentClerk, objThisEcr, objtrans, bUnattended, gblOptions.szAppPath, lTempOffset)
        End If

        objRet.m_collTracks = objTrackingVals.m_arrTracks
        objRet.m_iDestItems = 0
        objRet.m_szError = String.Empty
        ' A connection error is raised only outside local mode, when the online list came back
        ' empty and its connect-error flag is set. A Nothing list with that flag is not treated as
        ' an error.
        If gblOptions.bSystemInLocalMode = False AndAlso objTrackingVals.m_arrTracks IsNot Nothing AndAlso objTrackingVals.m_arrTracks.Count = 0 AndAlso objTrackingVals.m_bConnectError Then
            objRet.m_bError = True
            objRet.m_szError = "Failed To Connect To Master Terminal"
        End If

        If objRet.m_bError = False Then
            Dim bTraining As Boolean = False
            Dim bEngineer As Boolean = False
            Dim bFound As Boolean = False

            ' With no clerk, or a clerk ID of 0 or less, both flags stay False. Any training or
            ' engineer track then counts as a mismatch.
            If objCurrentClerk IsNot Nothing AndAlso objCurrentClerk.ClerkID > 0 Then
                bTraining = objCurrentClerk.TrainingClerk
                bEngineer = objCurrentClerk.EngineerClerk
            End If
            If objRet.m_collTracks IsNot Nothing Then
                For Each objTrack As EposDatabase.cTrackMasterRec In objRet.m_collTracks
                    ' PLU counts are added before the mismatch checks, and the loop exits on the
                    ' first mismatch. Example: a normal track with 3 PLUs, then a training track
                    ' with 2, for a non-training clerk gives m_iDestItems 5 and the "Cannot Open
                    ' Training Track If Not Training" text.
                    If objTrack IsNot Nothing AndAlso (objTrack.m_Type = eType And (objTrack.m_Offset = lTempOffset)) Then
                        objRet.m_iDestItems = CInt(objRet.m_iDestItems + objTrack.PLUCount)
                        ' The training mismatch is checked before the engineer one. Mismatches set
                        ' only m_szError, not m_bError, so callers must test the message as well.
                        If bFound = False AndAlso objTrack.m_bTraining <> bTraining Then
                            If objTrack.m_bTraining = True Then
                                objRet.m_szError = EposDatabase.cUsrTxt.Txt("Cannot Open Training Track If Not Training")
                            Else
                                objRet.m_szError = EposDatabase.cUsrTxt.Txt("Cannot Open Normal Track As Training")
                            End If
                            bFound = True
                            Exit For
                        End If

                        If bFound = False AndAlso objTrack.m_bEngineer <> bEngineer Then
                            If objTrack.m_bEngineer = True Then
                                objRet.m_szError = EposDatabase.cUsrTxt.Txt("Cannot Open Engineer Track If Not Engineer")
                            Else
                                objRet.m_szError = EposDatabase.cUsrTxt.Txt("Cannot Open Normal Track As Engineer")
                            End If
                            bFound = True
                            Exit For
                        End If
                    End If
                Next
            End If
        End If
        Return objRet
    End Function
#End Region

    ''' <summary>
    ''' Exposes the same tab notifications object that ShutDownPC passes to StoreTrack.
    ''' </summary>
    Public ReadOnly Property TabNotifications() As cTabNotifications
        Get
            Return m_objTabNotifications
        End Get
    End Property

End Class
