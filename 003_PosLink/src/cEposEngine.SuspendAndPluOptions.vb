' These handlers on the POS engine assign a Dallas key or magnetic swipe card code to a clerk,
' toggle receipt printing, suspend and resume a clerk's sale, show the PLU options button list for
' the selected journal line, and arm the PLU allocate and edit selection modes. Each handler
' starts a KEYRETURN_STRUCT with empty texts, and on a refusal it sets iRetCode to ResultError
' with a user text. Suspend and resume both save the current transaction through StoreTrack, then
' load a sale back with GetTrack into the ByRef objTrans, so the caller ends up holding a
' different transaction object. The allocate and edit handlers only switch m_objPluSelectMode on
' or off.
Imports EposDatabase
Imports EposDatabase.FunctionFlags
Imports EposDatabase.ThemeReports
Imports EposComms
Imports PosLink.EngineEnums
Imports EposWebComms
Imports CustomControl
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports WebSocketSharp
Imports WebSocketSharp.Server

Partial Public Class cEposEngine
    Inherits cEngineBase

#Region "Set As Function"

    ''' <summary>
    ''' Picks a clerk, asking for a password when the function's ePassword flag is set, then shows
    ''' the allocation dialog and saves the scanned code and three restriction flags onto the clerk
    ''' chosen there. If another clerk already holds the same code, it offers a swap instead. The
    ''' value from GetSelectedClerkForFunction is returned unchanged, except that a cancelled dialog
    ''' clears bResetFunctionBarPage.
    ''' </summary>
    Private Function SetMagCardDallasKey_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objCurrentClerk As cClerkRec) As KEYRETURN_STRUCT

        Dim ReturnInfo As New KEYRETURN_STRUCT

        ReturnInfo.szJournalText = String.Empty
        ReturnInfo.szText = String.Empty

        ' objFlags was just created with New, so the Nothing check below always passes, and
        ' bPasssword takes whatever the function record's flag says.
        Dim objFlags As New cAllocateClerkDevice(objRec)
        Dim bPasssword As Boolean = False
        Dim iClerkID As Long = 0
        If Not objFlags Is Nothing Then
            bPasssword = objFlags.GetFlag(cAllocateClerkDevice.Flags.ePassword)
        End If

        ' This call replaces ReturnInfo and fills iClerkID by reference. The dialog opens only
        ' when the call reports ResultOK with a positive ID; otherwise its result goes straight
        ' back to the caller.
        ReturnInfo = GetSelectedClerkForFunction(objCurrentClerk, bPasssword, iClerkID)

        If iClerkID > 0 AndAlso ReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultOK Then

            Dim objSetClerkDevice As New frmAllocateClerkDevice(iClerkID)
            objSetClerkDevice.ShowDialog(m_ObjBaseForm)

            If objSetClerkDevice.DialogResult = System.Windows.Forms.DialogResult.OK Then
                Dim objClerk As New cClerk
                Dim OldClerkID As Long
                ' The dialog can change the clerk, so its SelectedClerk replaces the ID chosen
                ' earlier, and every write below targets it.
                iClerkID = objSetClerkDevice.SelectedClerk
                OldClerkID = -1

                ' DeviceMethod is tested as a Boolean, so the duplicate scan runs only when the
                ' reader type is non-zero.
                If objSetClerkDevice.DeviceMethod Then

                    'Update any other clerks using this code
                    objClerk.Find(String.Empty, False)
                    ' Walks the clerk rows, skipping the target clerk, and stops at the first
                    ' other clerk whose stored code for this reader type equals the code just
                    ' read. A blank stored code never counts as a match.
                    Do While Not objClerk.EOF
                        If objClerk.LongValue("ClerkID") <> iClerkID Then
                            Dim szCode As String = String.Empty
                            Select Case objSetClerkDevice.DeviceMethod
                                Case cKeyboardWedge.ReaderTypes.Dallas
                                    szCode = objClerk.StringValue("DallasCode")
                                Case cKeyboardWedge.ReaderTypes.Mag1
                                    szCode = objClerk.StringValue("SwipeCardCode")
                                ' Mag1 and Mag2 both compare against SwipeCardCode, so a card read
                                ' on either track clashes with the same column.
                                Case cKeyboardWedge.ReaderTypes.Mag2
                                    szCode = objClerk.StringValue("SwipeCardCode")
                            End Select
                            If szCode <> String.Empty AndAlso szCode = objSetClerkDevice.ReturnString Then
                                'This Clerk is using this key code
                                OldClerkID = objClerk.LongValue("ClerkID")
                                Exit Do
                            End If
                        End If
                        objClerk.MoveNext()
                    Loop

                    objClerk.Close()

                End If

                ' OldClerkID still at -1 means no other clerk holds the code, or no reader type
                ' was set, so the code is written directly onto the chosen clerk.
                If OldClerkID = -1 Then
                    'Only one clerk is using this key
                    If objClerk.Open("Select * From Clerks Where ClerkID=" & iClerkID, False) Then
                        If Not objClerk.EOF Then
                            objClerk.Edit()
                            ' An empty ReturnString leaves the stored code as it is, while the
                            ' three restriction flags below are written every time.
                            If objSetClerkDevice.ReturnString.Length > 0 Then
                                Select Case objSetClerkDevice.DeviceMethod
                                    Case cKeyboardWedge.ReaderTypes.Dallas
                                        objClerk.SetFields("DallasCode", objSetClerkDevice.ReturnString)
                                    Case cKeyboardWedge.ReaderTypes.Mag1, cKeyboardWedge.ReaderTypes.Mag2
                                        objClerk.SetFields("SwipeCardCode", objSetClerkDevice.ReturnString)
                                End Select
                            End If
                            objClerk.SetFields("OnlyAllowedOnEcr", objSetClerkDevice.OnlyAllowedOnEcr)
                            objClerk.SetFields("OnlyAllowedOnPosLocation", objSetClerkDevice.OnlyAllowedOnPosLocation)
                            objClerk.SetFields("PaymentOnlyOnECR", objSetClerkDevice.PaymentOnlyOnECR)
                            ' When a location code is set, an UpdateClerk StockNet command is
                            ' queued. Its fields each end in ChrW(31), in this order: clerk ID,
                            ' location, description, sign-on code, Dallas code and swipe code. For
                            ' example, clerk 12 at location L1 starts "12", separator, "L1",
                            ' separator.
                            If cGlobalOptions.GetOption.LocationCode.Length > 0 Then
                                'Add To Stock Net
                                Dim szCommand As String = String.Empty

                                szCommand &= iClerkID & ChrW(31)
                                szCommand &= cGlobalOptions.GetOption.LocationCode & ChrW(31)
                                szCommand &= objClerk.StringValue("Description") & ChrW(31)
                                szCommand &= objClerk.LongValue("SignOnCode") & ChrW(31)
                                szCommand &= objClerk.StringValue("DallasCode") & ChrW(31)
                                szCommand &= objClerk.StringValue("SwipeCardCode") & ChrW(31)

                                cReportTotals.CreateStockNetCommand(gblOptions.cThisECR.BusinessDate, gblOptions.szAppPath, gblOptions.cThisECR.EcrNo, _
                                              cReportTotals.eNumStockNetCommands.UpdateClerk, szCommand, GetCurrentSession)

                            End If
                            ' A failed save only shows an error popup. Execution then goes on to
                            ' update the in-memory clerk and send the IRC job below.
                            If Not objClerk.Update() Then
                                SafeShowMsgBox(cUsrTxt.Txt("Error"), "Failed To Update Clerk " & objClerk.GetLastError.Description, _
                                      30, "OK", String.Empty, String.Empty, String.Empty, _
                                           frmPopupBase.eButtonSelected.eButton1)
                            End If
                            ' When the edited clerk is the one signed on, the same values go into
                            ' the live cClerkRec, so the new restrictions apply without reloading
                            ' it. As with the database write, the code is copied only when it is
                            ' non-empty.
                            If Not objCurrentClerk Is Nothing AndAlso objCurrentClerk.ClerkID = iClerkID Then
                                objCurrentClerk.OnlyAllowedOnEcr = objSetClerkDevice.OnlyAllowedOnEcr
                                objCurrentClerk.PaymentOnlyOnECR = objSetClerkDevice.PaymentOnlyOnECR
                                objCurrentClerk.OnlyAllowedOnPosLocation = objSetClerkDevice.OnlyAllowedOnPosLocation
                                If objSetClerkDevice.ReturnString.Length > 0 Then
                                    Select Case objSetClerkDevice.DeviceMethod
                                        Case cKeyboardWedge.ReaderTypes.Dallas
                                            objCurrentClerk.DallasCode = objSetClerkDevice.ReturnString
                                        Case cKeyboardWedge.ReaderTypes.Mag1, cKeyboardWedge.ReaderTypes.Mag2
                                            objCurrentClerk.SwipeCardCode = objSetClerkDevice.ReturnString
                                    End Select
                                End If
                            End If
                            'Pass To IRC
                            RunUDPJob(gblOptions.szAppPath, cUDPSender.eIRCJobTypes.PassClerkDevice, _
                                cUDPSender.FormatIRCSetClerkDeviceData(iClerkID, objSetClerkDevice.DeviceMethod, objSetClerkDevice.ReturnString, _
                                                                        objSetClerkDevice.OnlyAllowedOnEcr, objSetClerkDevice.OnlyAllowedOnPosLocation, objSetClerkDevice.PaymentOnlyOnECR), _
                                        gblOptions.cThisECR, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.IRC_ClerkMaintenance), False, False, cLog.eLogType.eNone)
                        Else
                            SafeShowMsgBox(cUsrTxt.Txt("Error"), "Clerk Not Found " & iClerkID, _
                                   30, "OK", String.Empty, String.Empty, String.Empty, _
                                        frmPopupBase.eButtonSelected.eButton1)
                        End If
                    Else
                        SafeShowMsgBox(cUsrTxt.Txt("Error"), "Failed To Open Clerk " & objClerk.GetLastError.Description, _
                               30, "OK", String.Empty, String.Empty, String.Empty, _
                                    frmPopupBase.eButtonSelected.eButton1)

                    End If
                    ' Closes the row set opened for the single-clerk update, whether the open
                    ' succeeded or not.
                    objClerk.Close()
                Else
                    'Multiple Clerks Using This Key - Ask To Switch
                    Dim objNewClerk As cClerkRec = objClerk.FindCache(iClerkID)
                    Dim objOldClerk As cClerkRec = objClerk.FindCache(OldClerkID)
                    Dim bAddSwapButton As Boolean = False
                    Dim szOldName As String = String.Empty
                    If Not objOldClerk Is Nothing Then
                        szOldName = objOldClerk.ClerkNumberAndName
                    End If
                    If szOldName.Length = 0 Then szOldName = cUsrTxt.Txt("Clerk") & " " & OldClerkID
                    Dim szMessage As String = cUsrTxt.Txt("Already Assigned To") & " " & szOldName
                    If Not objNewClerk Is Nothing Then
                        szMessage &= ControlChars.CrLf & cUsrTxt.Txt("Assign To Clerk") & " " & objNewClerk.ClerkNumberAndName
                        bAddSwapButton = True
                    End If
                    Dim szButton2 As String = String.Empty
                    Dim szButton1 As String = String.Empty
                    If bAddSwapButton Then
                        szButton1 = cUsrTxt.Txt("Yes")
                        szButton2 = cUsrTxt.Txt("No")
                    Else
                        szButton1 = cUsrTxt.Txt("OK")
                    End If
                    ' eButton2 is passed as the default, which is "No" when the swap question is
                    ' asked.
                    Dim eResult As frmPopupBase.eButtonSelected = SafeShowMsgBox(cUsrTxt.Txt("Error"), szMessage, 30, szButton1, szButton2, String.Empty, String.Empty, frmPopupBase.eButtonSelected.eButton2)
                    ' The swap happens only if the Yes button was offered and pressed. On a
                    ' successful SwapSignOn, two IRC jobs go out in this order: first the old
                    ' clerk's code is cleared, with an empty string and -1 for each restriction
                    ' flag, and then the new clerk's code and flags are sent.
                    If bAddSwapButton And eResult = frmPopupBase.eButtonSelected.eButton1 Then
                        If objClerk.SwapSignOn(OldClerkID, iClerkID, objSetClerkDevice.DeviceMethod) Then
                            'Pass Undo
                            RunUDPJob(gblOptions.szAppPath, cUDPSender.eIRCJobTypes.PassClerkDevice, _
                                cUDPSender.FormatIRCSetClerkDeviceData(OldClerkID, objSetClerkDevice.DeviceMethod, String.Empty, -1, -1, -1), _
                                        gblOptions.cThisECR, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.IRC_ClerkMaintenance), False, False, cLog.eLogType.eNone)
                            'Pass To IRC
                            RunUDPJob(gblOptions.szAppPath, cUDPSender.eIRCJobTypes.PassClerkDevice, _
                                cUDPSender.FormatIRCSetClerkDeviceData(iClerkID, objSetClerkDevice.DeviceMethod, objSetClerkDevice.ReturnString, _
                                       objSetClerkDevice.OnlyAllowedOnEcr, objSetClerkDevice.OnlyAllowedOnPosLocation, objSetClerkDevice.PaymentOnlyOnECR), _
                                        gblOptions.cThisECR, cGlobalFlags.GetOption(cGlobalFlags.eFlagOptions.IRC_ClerkMaintenance), False, False, cLog.eLogType.eNone)
                        End If
                    End If

                End If

            Else
                'Cancelled
                ReturnInfo.bResetFunctionBarPage = False
            End If

            ' The dialog is disposed on both the OK path and the cancel path.
            objSetClerkDevice.Dispose()

            objSetClerkDevice = Nothing

        End If

        Return ReturnInfo

    End Function

#End Region

#Region "Receipt"

    ''' <summary>
    ''' Flips the receipt printing flag and refreshes its on-screen status. It returns with both
    ''' texts empty and sets nothing else.
    ''' </summary>
    Private Function ReceiptOnOff_Function(ByVal objRec As cFunctionsRec) As KEYRETURN_STRUCT

        Dim ReturnInfo As New KEYRETURN_STRUCT

        ReturnInfo.szJournalText = String.Empty
        ReturnInfo.szText = String.Empty

        RecieptOn = Not RecieptOn
        UpdateReceiptStatus()

        Return ReturnInfo

    End Function

#End Region

#Region "Resume Last Suspended"

    ''' <summary>
    ''' Resumes the current clerk's suspended sale. It first checks that one exists, then refuses if
    ''' the current transaction is itself a suspended sale. Otherwise it stores the current
    ''' transaction and loads the clerk's track back in its place. objCurrentClerk is read without a
    ''' Nothing check, so a clerk must be signed on.
    ''' </summary>
    Private Function ResumeSale_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen _
                                        , ByRef objCurrentClerk As cClerkRec, bUnattended As Boolean _
                                        , objRearDisplay As cRearDisplay, objCCTVDevice As cCCTVDevice _
                                        , objSalesBroadcast As cSalesBroadcast) As KEYRETURN_STRUCT

        Dim ReturnInfo As New KEYRETURN_STRUCT

        ReturnInfo.szJournalText = String.Empty
        ReturnInfo.szText = String.Empty

        If Not objTrans Is Nothing Then

            Dim objTrack As New cTracking
            ' Unlike SuspendSale_Function, this check passes no transaction GUID, so any suspended
            ' sale for this clerk counts.
            If Not objTrack.AnySalesSuspended(objCurrentClerk.ClerkID, String.Empty, objCurrentClerk.TrainingClerk, objCurrentClerk, gblOptions.cThisECR, bUnattended, gblOptions.szAppPath) Then
                ReturnInfo.szText = cUsrTxt.Txt("No Suspended Sale To Resume")
                ReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultError
            Else


                If objTrans.SuspendedSale = False Then


                    ' The reference is kept so it can be passed to GetTrack and put back into
                    ' objTrans if nothing is loaded.
                    Dim OldTrans As cTransaction = objTrans

                    ' StoreTrack saves the open transaction first. Only eOK goes on to load a
                    ' sale; any other status returns the store's own error text and leaves
                    ' objTrans as it was.
                    Dim oStoreTrackResult As cTracking.cStoreTrackResult = StoreTrack(objTrack, objJournal, objTrans, _
                        -1, False, False, False, False, False, False, True, False, False, m_objResInterface, m_ObjBaseForm, False, _
                        objCurrentClerk, objRearForm, False, False, m_objBillLodege, gblOptions.cThisECR, m_objPosError, "ResumeSale_Function", bUnattended, m_objTabNotifications, _
                        gblOptions.szAppPath, objRearDisplay, objCCTVDevice, objSalesBroadcast, GetCurrentSession)

                    Select Case oStoreTrackResult.m_eStatus

                        Case cTracking.cStoreTrackResult.eStoreTrackStatus.eOK

                            ' This call differs from the one in SuspendSale_Function in its sixth
                            ' argument (True here, False there) and in passing OldTrans instead of
                            ' Nothing.
                            Dim oGetTrack As cTracking.cGetTrackResult = objTrack.GetTrack(objJournal, True, cTransaction.eTrackType.eClerk, objCurrentClerk.ClerkID, True, True, objCurrentClerk.TrainingClerk, m_objStatusBarTop, m_objStatusBarBottom, -1, m_ObjBaseForm, String.Empty, String.Empty, False, False, objCurrentClerk.EngineerClerk, OldTrans, objRearForm, m_objBillLodege, CurrentMode, objCurrentClerk, objTrans, gblOptions.cThisECR, bUnattended, Nothing _
                                   , objRearDisplay, objCCTVDevice, objSalesBroadcast, "ResumeSale_Function", GetCurrentSession, gblOptions.szAppPath)

                            ' The ByRef objTrans now holds the loaded sale, so the caller
                            ' continues with it.
                            objTrans = oGetTrack.m_objTrans
                            If objTrans Is Nothing = False Then
                                'Tell IRC
                                objTrans.AddResumeSaleMarker(objJournal, CurrencySymbolFormatted, objCurrentClerk, gblOptions.cThisECR, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, objRearForm)
                                RearMessageSignOn(objCurrentClerk, objTrans, objRearDisplay)
                            Else
                                ReturnInfo.szText = cUsrTxt.Txt("Failed To Get Suspended Sale")
                                ReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultError

                                ' Loading failed, so the stored-but-still-held original
                                ' transaction is put back.
                                objTrans = OldTrans
                            End If

                        Case Else
                            ReturnInfo.szText = oStoreTrackResult.m_szError
                            ReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultError
                    End Select

                Else
                    ReturnInfo.szText = cUsrTxt.Txt("Current Sale Is Resumed Sale")
                    ReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultError
                End If
            End If

            ' Every path that created objTrack reaches this Disconnect.
            objTrack.Disconnect()
        Else

            ReturnInfo.bResetFunctionBarPage = False
            ReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultError
            ReturnInfo.szText = cUsrTxt.NoTransaction

        End If

        Return ReturnInfo

    End Function

    ''' <summary>
    ''' Suspends the current sale. Only clerk-tracked transactions with at least one track line
    ''' qualify, and the refusal is also given when a suspended sale already exists for this clerk
    ''' under the transaction's GUID. The suspend marker is added, the transaction is stored, and
    ''' the clerk's track is loaded back into objTrans.
    ''' </summary>
    Private Function SuspendSale_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs, ByRef objRearForm As CustomControl.frmRearScreen _
                                                , ByRef objCurrentClerk As cClerkRec, bUnattended As Boolean _
                                         , ByRef objRearDisplay As cRearDisplay, ByRef objSalesBroadcast As cSalesBroadcast, ByRef objCCTVDevice As cCCTVDevice, objThisEcr As cECRRec) As KEYRETURN_STRUCT

        Dim ReturnInfo As New KEYRETURN_STRUCT

        ReturnInfo.szJournalText = String.Empty
        ReturnInfo.szText = String.Empty

        If Not objTrans Is Nothing Then

            If objTrans.TrackType = cTransaction.eTrackType.eClerk Then

                If objTrans.TrackLines > 0 Then

                    Dim objTrack As New cTracking

                    ' The current TransactionGUID is passed here, so this check is tied to this
                    ' transaction, not only to the clerk.
                    If Not objTrack.AnySalesSuspended(objCurrentClerk.ClerkID, objTrans.TransactionGUID, objCurrentClerk.TrainingClerk, objCurrentClerk, gblOptions.cThisECR, bUnattended, gblOptions.szAppPath) Then

                        ' The marker is added before StoreTrack, so the stored copy includes it.
                        ' If storing fails, SuspendedSale is set back to False in the Case Else
                        ' below.
                        objTrans.AddSuspendSaleMarker(objJournal, CurrencySymbolFormatted, objCurrentClerk, gblOptions.cThisECR, objSalesBroadcast, objCCTVDevice, objKeyEventArgs.SecurityClerkOverride, objRearForm)

                        Dim oStoreTrackResult As cTracking.cStoreTrackResult = StoreTrack(objTrack, objJournal, objTrans, _
                            -1, False, False, False, False, False, False, True, False, False, m_objResInterface, m_ObjBaseForm, False, _
                            objCurrentClerk, objRearForm, False, False, m_objBillLodege, gblOptions.cThisECR, m_objPosError, "SuspendSale_Function", bUnattended, m_objTabNotifications, _
                            gblOptions.szAppPath, objRearDisplay, objCCTVDevice, objSalesBroadcast, GetCurrentSession)

                        Select Case oStoreTrackResult.m_eStatus

                            Case cTracking.cStoreTrackResult.eStoreTrackStatus.eOK
                                'Get Sale
                                Dim oGetTrack As cTracking.cGetTrackResult = objTrack.GetTrack(objJournal, True, cTransaction.eTrackType.eClerk, objCurrentClerk.ClerkID, True, False, objCurrentClerk.TrainingClerk, m_objStatusBarTop, m_objStatusBarBottom, -1, m_ObjBaseForm, String.Empty, String.Empty, False, False, objCurrentClerk.EngineerClerk, Nothing, objRearForm, m_objBillLodege, CurrentMode, objCurrentClerk, objTrans, gblOptions.cThisECR, bUnattended, Nothing _
                                   , objRearDisplay, objCCTVDevice, objSalesBroadcast, "SuspendSale_Function", GetCurrentSession, gblOptions.szAppPath)

                                ' On success the caller's objTrans becomes the loaded track,
                                ' marked to write a store marker, and the rear display is
                                ' refreshed for it.
                                objTrans = oGetTrack.m_objTrans
                                If objTrans Is Nothing = False Then
                                    objTrans.WriteStoreMarker = True
                                    RearMessageSignOn(objCurrentClerk, objTrans, objRearDisplay)
                                Else
                                    ReturnInfo.szText = cUsrTxt.Txt("Failed To Get Track")
                                    ReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultError

                                    ' When no track comes back after a successful store, the clerk
                                    ' is logged off with LogOffClerk rather than being left
                                    ' without a transaction.
                                    LogonLogoff(objJournal, String.Empty, cClerkRec.eLogonType.LogOffClerk, False, False, False, True, False, objRearForm, bUnattended, objRearDisplay, objSalesBroadcast, objCCTVDevice, objCurrentClerk, objTrans, "SuspendSale_Function", objThisEcr, False)
                                End If

                            Case Else
                                objTrans.SuspendedSale = False

                                ReturnInfo.szText = cUsrTxt.Txt("Cannot Store Track")
                                ReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultError
                        End Select
                    Else

                        ReturnInfo.szText = cUsrTxt.Txt("Sale Already Suspended")
                        ReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultError

                    End If

                    objTrack.Disconnect()
                Else
                    ReturnInfo.szText = cUsrTxt.Txt("No Sale To Suspend")
                    ReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultError
                End If
            Else
                ReturnInfo.szText = cUsrTxt.Txt("You Can Only Suspend A Clerk Transaction")
                ReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultError
            End If
        Else

            ReturnInfo.bResetFunctionBarPage = False
            ReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultError
            ReturnInfo.szText = cUsrTxt.NoTransaction
        End If

        Return ReturnInfo

    End Function

#End Region

#Region "Plu Options"

    ''' <summary>
    ''' Shows the options button list for a trading PLU line. If there is no transaction, the item
    ''' is not a TradingPLU, or its Offset is not above zero, it returns the empty struct with no
    ''' error. The PLU is found in the cache by Offset, its m_lPluOptionsList must be positive, and
    ''' the matching options header row must exist. The shared screen and list control are then
    ''' filled, the list is built, and the engine switches to ePluOptions mode.
    ''' </summary>
    Private Function ShowPluOptionsList(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction _
                           , ByVal objTransItem As cTransItem, ByRef objCurrentClerk As cClerkRec _
                           , ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT

        Dim ReturnInfo As New KEYRETURN_STRUCT

        ReturnInfo.szJournalText = String.Empty
        ReturnInfo.szText = String.Empty

        If Not objTrans Is Nothing AndAlso objTransItem Is Nothing = False AndAlso objTransItem.LineType = cTransItem.eLineTypes.TradingPLU AndAlso objTransItem.Offset > 0 Then


            Dim objOptions As New cPlu
            Dim objPluRec As cPluRec = objOptions.FindCache(objTransItem.Offset)

            If Not objPluRec Is Nothing Then
                If objPluRec.m_lPluOptionsList > 0 Then


                    Dim objHeader As New cCondimentOptionsHeader
                    If objHeader.Open("Select * From " & objHeader.TableName & " Where Offset=" & objPluRec.m_lPluOptionsList, False) Then
                        If objHeader.EOF = False Then
                            ' m_objButtonOptionScreen is created once and reused, so every field
                            ' on it is reassigned on each call.
                            If m_objButtonOptionScreen Is Nothing Then
                                m_objButtonOptionScreen = New cButtonOptionsScreen
                            End If

                            ' A line with a PluModGUID loads its existing modifier items so the
                            ' list can show them. Otherwise, items left over from the previous use
                            ' are cleared.
                            If objTransItem.PluModGUID.Length > 0 Then
                                m_objButtonOptionScreen.m_arrExistingItems = objTrans.GetPluModItems(objTransItem.PluModGUID)
                            ElseIf Not m_objButtonOptionScreen.m_arrExistingItems Is Nothing Then
                                m_objButtonOptionScreen.m_arrExistingItems.Clear()
                            End If

                            m_objButtonOptionScreen.m_objJournal = objJournal
                            m_objButtonOptionScreen.m_objMainPlu = objTransItem
                            m_objButtonOptionScreen.m_objTransaction = objTrans
                            m_objButtonOptionScreen.m_objClerk = objCurrentClerk

                            m_objButtonOptionScreen.m_objKeyEventArgs = objKeyEventArgs
                            m_objButtonOptionScreen.m_szOptionsGUID = objTransItem.PluModGUID

                            ' The shared list control is reset on each call: padding 5, 8 columns,
                            ' not in program mode, with background, colours, theme and font taken
                            ' from the base form and global options.
                            m_objButtonOptionsListControl.ItemPadding = 5
                            m_objButtonOptionsListControl.Cols = 8
                            m_objButtonOptionsListControl.ProgramMode = False
                            m_objButtonOptionsListControl.BackColor = m_ObjBaseForm.BackColor
                            m_objButtonOptionsListControl.DefaultFontBold = False

                            m_objButtonOptionsListControl.ButtonTextColour = cGlobalOptions.GetOption.m_ButtonTextColour
                            m_objButtonOptionsListControl.ButtonColour = cGlobalOptions.GetOption.m_ButtonColour
                            m_objButtonOptionsListControl.ButtonTheme = cGlobalOptions.GetOption.DefaultTheme

                            m_objButtonOptionsListControl.DefaultFontSize = GetDefaultFontSize()
                            m_objButtonOptionsListControl.DefaultFontName = cGlobalOptions.GetOption.DefaultFontName

                            ' BuildList gets the options list number, the PLU offset and the
                            ' existing items, and fills the control from them.
                            objHeader.BuildList(gblOptions.szAppPath, m_objButtonOptionsListControl, objPluRec.m_lPluOptionsList, objTransItem.Offset, m_objButtonOptionScreen.m_arrExistingItems)

                        Else

                            ' A header row that is missing and a header query that fails to open
                            ' produce the same message, with the list number inserted.
                            ReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultError
                            ReturnInfo.szText = cUsrTxt.Txt("Invalid PLU Options List #1", objPluRec.m_lPluOptionsList)

                        End If

                    Else

                        ReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultError
                        ReturnInfo.szText = cUsrTxt.Txt("Invalid PLU Options List #1", objPluRec.m_lPluOptionsList)

                    End If
                    objHeader.Close()

                    ' The mode switch happens only when no error was set. The old mode is passed
                    ' to SafeDoLayout together with the transaction.
                    If ReturnInfo.iRetCode <> EngineEnums.eNumRetCode.ResultError Then
                        Dim eOldMode As eMode = CurrentMode
                        CurrentMode = eMode.ePluOptions

                        SafeDoLayout(eOldMode, objTrans)
                    End If

                Else

                    ReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultError
                    ReturnInfo.szText = cUsrTxt.Txt("Plu Options Not Set For Plu #1", objTransItem.Offset)

                End If
            Else
                ReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultError
                ReturnInfo.szText = cUsrTxt.Txt("Plu Not Found")
            End If

        End If

        Return ReturnInfo
    End Function

    ''' <summary>
    ''' Takes the journal's selected line, maps its VisibleKey to a transaction item and hands it to
    ''' ShowPluOptionsList. When objJournal is Nothing, it returns the empty struct without
    ''' reporting an error.
    ''' </summary>
    Public Function PluOptions_Function(ByRef objJournal As CustomControl.CustomJournal, ByRef objTrans As cTransaction, objRec As cFunctionsRec _
                                         , ByRef objCurrentClerk As cClerkRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT

        Dim ReturnInfo As New KEYRETURN_STRUCT

        ReturnInfo.szJournalText = String.Empty
        ReturnInfo.szText = String.Empty

        If Not objTrans Is Nothing Then

            Dim objJournalLine As CustomControl.CustomJournal.CJournalItem = Nothing

            If objJournal Is Nothing = False Then
                objJournalLine = objJournal.SelectedItem()

                If objJournalLine Is Nothing Then
                    ReturnInfo.szText = cUsrTxt.Txt("No Item Selected")
                    ReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultError
                Else
                    ' VisibleKey is the key used to find the transaction item. A key with no
                    ' matching item gives the same "No Item Selected" text as having no selection.
                    Dim objTransItem As cTransItem = objTrans.Item(objJournalLine.VisibleKey)
                    If objTransItem Is Nothing = False Then
                        ReturnInfo = ShowPluOptionsList(objJournal, objTrans, objTransItem, objCurrentClerk, objKeyEventArgs)
                    Else
                        ReturnInfo.szText = cUsrTxt.Txt("No Item Selected")
                        ReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultError
                    End If

                End If

            End If

        Else

            ReturnInfo.bResetFunctionBarPage = False
            ReturnInfo.iRetCode = EngineEnums.eNumRetCode.ResultError
            ReturnInfo.szText = cUsrTxt.NoTransaction

        End If

        Return ReturnInfo

    End Function

#End Region

#Region "Allocate/Delete A Plu To A A Key"

    ''' <summary>
    ''' Works as a toggle. Pressing it while AllocatePLU is active resets the selection mode.
    ''' Otherwise it prompts for a key, sets AllocatePLU and stores the flags from the function
    ''' record. If EditPlu was active, it switches straight over without calling Reset.
    ''' </summary>
    Private Function AllocatePLUToKeyboard_Function(ByRef objJournal As CustomControl.CustomJournal _
                                      , ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT

        Dim ReturnInfo As New KEYRETURN_STRUCT
        ReturnInfo.szJournalText = String.Empty
        ReturnInfo.szText = String.Empty

        If m_objPluSelectMode.m_eMode = EnumPluSelectMode.AllocatePLU Then
            m_objPluSelectMode.Reset(objJournal)
        Else
            SetJournalMessage(objJournal, cUsrTxt.Txt("Press Key To Allocate"), False)
            m_objPluSelectMode.m_eMode = EnumPluSelectMode.AllocatePLU
            m_objPluSelectMode.m_objFlags = New cAllocatePLUToKeyboardFlags(objRec)
        End If

        Return ReturnInfo

    End Function

#End Region

#Region "Edit A Plu"

    ''' <summary>
    ''' Works like the allocate toggle, but for EditPlu. A second press resets the mode. A first
    ''' press prompts for a PLU and stores cEditPluFlags built from the function record, replacing
    ''' any allocate mode that was active.
    ''' </summary>
    Private Function EditPlu_Function(ByRef objJournal As CustomControl.CustomJournal _
                                      , ByVal objRec As cFunctionsRec, ByRef objKeyEventArgs As PosLinkKeyEventArgs) As KEYRETURN_STRUCT

        Dim ReturnInfo As New KEYRETURN_STRUCT
        ReturnInfo.szJournalText = String.Empty
        ReturnInfo.szText = String.Empty

        If m_objPluSelectMode.m_eMode = EnumPluSelectMode.EditPlu Then
            m_objPluSelectMode.Reset(objJournal)
        Else
            SetJournalMessage(objJournal, cUsrTxt.Txt("Press PLU To Edit"), False)
            m_objPluSelectMode.m_eMode = EnumPluSelectMode.EditPlu
            m_objPluSelectMode.m_objFlags = New cEditPluFlags(objRec)
        End If

        Return ReturnInfo

    End Function

#End Region


End Class
